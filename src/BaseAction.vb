Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports WebPhoto.PublicCommand
''' <summary>
''' Routes each request to a public method on the concrete subclass, named by the "action" parameter
''' with its first letter upper-cased, so action=getList calls GetList(context). The lookup requires
''' exactly one HttpContext parameter and a method declared on a subclass of BaseAction, so the
''' methods of BaseAction itself cannot be reached. Any failure, including a missing or empty
''' action, sets status 501 and writes a JSON errmsg. That message comes from the inner exception
''' when there is one, because reflection wraps errors thrown by the invoked method. A new handler
''' serves each request, and session state is available to it.
''' </summary>
Public Class BaseAction : Implements IHttpHandler, IRequiresSessionState
    Protected jss As New JavaScriptSerializer()
    ' A JSONP callback must be a plain script name; any other callback is dropped.
    Protected Shared ReadOnly callbackName As New System.Text.RegularExpressions.Regex("^[A-Za-z_$][0-9A-Za-z_$]*(\.[A-Za-z_$][0-9A-Za-z_$]*)*$")

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/html"
        Dim action As String = context.Request("action")
        Dim funstr As String = UCase(Left(action, 1))
        Dim t As Type = Me.GetType()
        Try
            Dim methodName As String = funstr & Right(action, Len(action) - 1)
            Dim method As Reflection.MethodInfo = t.GetMethod(methodName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static, Nothing, New Type() {GetType(HttpContext)}, Nothing)
            If method Is Nothing OrElse method.DeclaringType Is Nothing OrElse Not method.DeclaringType.IsSubclassOf(GetType(BaseAction)) Then
                Throw New MissingMethodException(t.FullName, methodName)
            End If
            method.Invoke(Me, New Object() {context})
        Catch ex As Exception
            context.Response.StatusCode = 501
            Dim info As String = ex.Message
            If (Not ex.InnerException Is Nothing) Then
                info = ex.InnerException.Message
            End If
            context.Response.Write("{""errmsg"":" + jss.Serialize(info) + "}")
        End Try
    End Sub
End Class
