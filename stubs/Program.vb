' Starts the stand-ins for the servers that can't be had here (see README): SqlServer on 127.0.0.1:1433 and
' WeChat's sign-in on http://127.0.0.1:8081/sns/.
' Arguments: the folder of the schema files (src/App_Data) and the folder for the SQLite files.
Module Program
    Sub Main(args As String())
        Call New SqlServer(args(0), args(1)).Start(1433)
        WeChat.Start("http://127.0.0.1:8081/sns/")
        Console.WriteLine("stand-ins ready")
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
