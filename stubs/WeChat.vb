' Stand-in for WeChat's mini program sign-in API, not WeChat itself: GET or POST /sns/jscode2session?js_code=
' on the given address answers an openid and a session_key made from the js_code, or WeChat's error answer
' (errcode, errmsg) when the code is empty. No real sign-in happens here.
Imports System.Security.Cryptography

Public Class WeChat
    Public Shared Sub Start(prefix As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim serve As New Thread(
            Sub()
                Do
                    Dim context = listener.GetContext()
                    Dim code = context.Request.QueryString("js_code")
                    Dim answer As String
                    If String.IsNullOrEmpty(code) Then
                        answer = "{""errcode"":40029,""errmsg"":""invalid code""}"
                    Else
                        Dim hash = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(code))
                        answer = "{""openid"":""o" & BitConverter.ToString(hash, 0, 14).Replace("-", "") & """,""session_key"":""" & Convert.ToBase64String(hash, 16, 16) & """}"
                    End If
                    Dim bytes = Encoding.UTF8.GetBytes(answer)
                    context.Response.ContentType = "application/json"
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                    context.Response.Close()
                Loop
            End Sub) With {.IsBackground = True}
        serve.Start()
    End Sub
End Class
