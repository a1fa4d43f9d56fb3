Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services

Public Class Uploader : Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' Only the first posted file in the request is handled; any further files are ignored.
        Dim file As HttpPostedFile = context.Request.Files.Get(0)
        Dim root As String
        root = context.Server.MapPath("~/")
        Dim goalFileName As String
        ' Backslashes become slashes before GetFileName, so a full client path such as
        ' C:\pics\a.jpg reduces to a.jpg, saved under wxImg in the site root.
        goalFileName = root + "wxImg\" + System.IO.Path.GetFileName(file.FileName.Replace("\"c, "/"c))
        ' The extension is lowercased, so .JPG and .jpg match alike; a rejected type ends with
        ' HTTP 400 before anything is written.
        If Not strImgTypes.Contains(System.IO.Path.GetExtension(goalFileName).ToLower()) Then Throw New HttpException(400, "Invalid file type.")
        file.SaveAs(goalFileName)
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property


End Class
