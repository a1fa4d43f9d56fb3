Imports System.Net.Http

''' <summary>
''' Talks to the running site at http://127.0.0.1:8080/ (started by test.sh).
''' </summary>
Module Site
    Public ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    Public Function [Get](url As String) As HttpResponseMessage
        Return Client.GetAsync(url).Result
    End Function

    Public Function Body(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function
End Module
