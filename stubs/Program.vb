' Starts the stand-ins for the servers that can't be had here (see README): SqlServer on 127.0.0.1:1433.
' Arguments: the folder of the schema files (src/App_Data) and the folder for the SQLite files.
Module Program
    Sub Main(args As String())
        Call New SqlServer(args(0), args(1)).Start(1433)
        Console.WriteLine("stand-ins ready")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
