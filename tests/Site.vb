Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Text.RegularExpressions

' One test at a time: the site's uploads are the only writers of BasicsInfo while wx_Uplod's test runs.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Talks to the running site at http://127.0.0.1:8080/ and to its SQL Server stand-in (started by test.sh).
''' </summary>
Module Site
    ' Without cookies, as the mini program's requests come: no session holds one request behind another.
    Public ReadOnly Client As New HttpClient(New HttpClientHandler With {.UseCookies = False}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    Public ReadOnly SiteRoot As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src"))

    Public Function [Get](url As String) As HttpResponseMessage
        Return Client.GetAsync(url).Result
    End Function

    Public Function Body(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Posts WebForm1.aspx back as its form does: hidden fields from a fresh GET, then the given fields; a file without a name comes with its own headers.</summary>
    Public Function PostBack(fields As Dictionary(Of String, String), Optional file As HttpContent = Nothing, Optional fileName As String = Nothing) As String
        Dim form As New MultipartFormDataContent()
        For Each hidden As Match In Regex.Matches(Body([Get]("WebForm1.aspx")), "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form.Add(New StringContent(hidden.Groups(2).Value), hidden.Groups(1).Value)
        Next
        For Each field In fields
            form.Add(New StringContent(field.Value), field.Key)
        Next
        If fileName IsNot Nothing Then
            form.Add(file, "FileUp1", fileName)
        ElseIf file IsNot Nothing Then
            form.Add(file)
        End If
        Return Body(Client.PostAsync("WebForm1.aspx", form).Result)
    End Function

    ''' <summary>Runs SQL on a database of the stand-in with @p0, @p1 ... as NVARCHAR parameters; a query answers its first row.</summary>
    Public Function Sql(database As String, text As String, ParamArray values As String()) As Object()
        Using conn As New SqlConnection("User ID=sa;Password=test;server=127.0.0.1;database=" & database)
            conn.Open()
            Dim command As New SqlCommand(text, conn)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Dim row(reader.FieldCount - 1) As Object
                reader.GetValues(row)
                Return row
            End Using
        End Using
    End Function

    ''' <summary>Adds a BasicsInfo row and answers its id.</summary>
    Public Function NewRecord(height As String, weight As String, sex As String, Optional name As String = "张三") As String
        Sql("MTMzc", "insert into BasicsInfo (Height, Weight, Sex, Name, State, phonenum) values (@p0, @p1, @p2, @p3, 1, '13800001111')", height, weight, sex, name)
        Return Sql("MTMzc", "select MAX(id) from BasicsInfo")(0).ToString()
    End Function
End Module
