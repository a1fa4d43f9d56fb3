Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Public Class WebForm1

    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

    ''' <summary>
    ''' Resolves a name inside the wx_img\mens folder beside the current page. It throws HTTP 400 if
    ''' the result leaves that folder or if its lowercased extension is not in strImgTypes, so
    ''' callers can pass it user-built names.
    ''' </summary>
    Private Function MensImagePath(ByVal file As String) As String
        ' The trailing separator is trimmed so that exactly one separator is added back when
        ' building paths and prefixes.
        Dim baseDir As String = System.IO.Path.GetFullPath(Server.MapPath("wx_img\mens")).TrimEnd(System.IO.Path.DirectorySeparatorChar)
        ' GetFullPath collapses ".." segments. For example, "..\x.jpg" resolves to the parent
        ' folder, and the prefix test below then rejects it.
        Dim fullPath As String = System.IO.Path.GetFullPath(baseDir & System.IO.Path.DirectorySeparatorChar + file)
        ' The prefix includes the trailing separator, so a sibling folder such as mens2 does not
        ' pass as mens. Case is ignored, as in Windows paths.
        If Not fullPath.StartsWith(baseDir & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) OrElse Not strImgTypes.Contains(System.IO.Path.GetExtension(fullPath).ToLower()) Then
            Throw New System.Web.HttpException(400, "Invalid file name.")
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Saves the upload as the txtOScode text plus the uploaded file's extension. For example, code
    ''' A01 and upload C:\p\x.JPG give A01.JPG. Nothing happens when no file was chosen.
    ''' </summary>
    Protected Sub btnMpic_Click(sender As Object, e As EventArgs) Handles btnMpic.Click
        If FileUp1.HasFile Then
            Dim url As String
            Dim ImgPath As String    '获取上传文件的路径  

            ImgPath = FileUp1.PostedFile.FileName
            Dim idx As Integer

            ' The last dot anywhere in the client-supplied name is used. A name with no dot yields
            ' an empty extension, which is then judged by MensImagePath's extension check.
            idx = ImgPath.LastIndexOf(".")
            Dim filetp As String = If(idx < 0, "", ImgPath.Substring(idx))
            url = txtOScode.Text

            Dim file As String
            file = url + filetp

            Dim idx1 As Integer = ImgPath.LastIndexOf("\") + 1    '获取保存的名字  

            Dim FName As String = ImgPath.Substring(idx1)
            ' MensImagePath throws before SaveAs is reached, so an invalid name writes no file and
            ' none of the following display updates run.
            FileUp1.PostedFile.SaveAs(MensImagePath(file))  '这是保存文件的具体路径  
            Image1.Visible = True
            ' The preview URL is relative to the page and points into the same folder the file was
            ' saved to.
            Image1.ImageUrl = "wx_img\mens\" & file
            lblOScode0.Text = file
            ' Response.Write emits the script ahead of the page markup, so the browser shows the
            ' alert as the page loads.
            Response.Write("<Script Language=JavaScript>alert('" & "成功上传该量体图片!" & "');</Script>")
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnMpic_Click, with only the alert text differing. Uploads with the same code
    ''' and extension from any of the three buttons save to the same file name.
    ''' </summary>
    Protected Sub btnSmallFabric_Click(sender As Object, e As EventArgs) Handles btnSmallFabric.Click
        If FileUp1.HasFile Then
            Dim url As String
            Dim ImgPath As String    '获取上传文件的路径  

            ImgPath = FileUp1.PostedFile.FileName
            Dim idx As Integer

            idx = ImgPath.LastIndexOf(".")
            Dim filetp As String = If(idx < 0, "", ImgPath.Substring(idx))
            url = txtOScode.Text

            Dim file As String
            file = url + filetp

            Dim idx1 As Integer = ImgPath.LastIndexOf("\") + 1    '获取保存的名字  

            Dim FName As String = ImgPath.Substring(idx1)
            FileUp1.PostedFile.SaveAs(MensImagePath(file))  '这是保存文件的具体路径  
            Image1.Visible = True
            Image1.ImageUrl = "wx_img\mens\" & file
            lblOScode0.Text = file
            Response.Write("<Script Language=JavaScript>alert('" & "成功上传该缩略图片1!" & "');</Script>")
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnMpic_Click, with only the alert text differing.
    ''' </summary>
    Protected Sub btnSmallDetail_Click(sender As Object, e As EventArgs) Handles btnSmallDetail.Click
        If FileUp1.HasFile Then
            Dim url As String
            Dim ImgPath As String    '获取上传文件的路径  

            ImgPath = FileUp1.PostedFile.FileName
            Dim idx As Integer

            idx = ImgPath.LastIndexOf(".")
            Dim filetp As String = If(idx < 0, "", ImgPath.Substring(idx))
            url = txtOScode.Text

            Dim file As String
            file = url + filetp

            Dim idx1 As Integer = ImgPath.LastIndexOf("\") + 1    '获取保存的名字  

            Dim FName As String = ImgPath.Substring(idx1)
            FileUp1.PostedFile.SaveAs(MensImagePath(file))  '这是保存文件的具体路径  
            Image1.Visible = True
            Image1.ImageUrl = "wx_img\mens\" & file
            lblOScode0.Text = file
            Response.Write("<Script Language=JavaScript>alert('" & "成功上传该工艺小图片!" & "');</Script>")
        End If
    End Sub

    ''' <summary>
    ''' Inserts a BasicFit row keyed by the txtOScode text, with each field box's trimmed text bound
    ''' as a parameter. No check is made for an existing row with that key.
    ''' </summary>
    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim conn As New SqlConnection(strConnBase)
        conn.Open()

        Dim SqlText As String
        SqlText = "insert into [BasicFit] " & _
            "([FItImg],[ImgTip],[ImgFace],[ImgTime],[FitAll],[ImgSex],[FitAge],[FitState],[FitLine]) " & _
                   "values " & _
                    "(@FItImg,@ImgTip,@ImgFace,'" & Now() & "','" & 0 & "',@ImgSex,@FitAge,@FitState,@FitLine)"
        Dim comm As New SqlCommand(SqlText, conn)
        comm.Parameters.AddWithValue("@FItImg", txtOScode.Text.Trim())
        comm.Parameters.AddWithValue("@ImgTip", ImgTip.Text.Trim)
        comm.Parameters.AddWithValue("@ImgFace", ImgFace.Text.Trim)
        comm.Parameters.AddWithValue("@ImgSex", ImgSex.Text.Trim)
        comm.Parameters.AddWithValue("@FitAge", FitAge.Text.Trim)
        comm.Parameters.AddWithValue("@FitState", FitState.Text.Trim)
        comm.Parameters.AddWithValue("@FitLine", FitLine.Text.Trim)
        comm.ExecuteNonQuery()

        conn.Close()
        Response.Write("<Script Language=JavaScript>alert('" & "成功维护图片!" & "');</Script>")
    End Sub



    ''' <summary>
    ''' Loads the first BasicFit row whose FItImg matches txtOScode into the field boxes. When no
    ''' row matches, the boxes keep their current text, yet the success alert is still written.
    ''' </summary>
    Protected Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click


        Dim conn As New SqlConnection(strConnBase)
        conn.Open()

        Dim SqlText As String
        SqlText = "select * from [BasicFit] where FItImg =@FItImg"
        Dim Comm As New SqlCommand(SqlText, conn)
        Comm.Parameters.AddWithValue("@FItImg", txtOScode.Text.Trim())
        Dim da As New SqlDataAdapter()
        Dim dt As DataTable
        da.SelectCommand = Comm
        dt = New DataTable("temp")
        dt.Reset()
        da.Fill(dt)

        If dt.Rows.Count > 0 Then

            ' Item returns Object, and VB converts it to String implicitly when assigning to Text.
            ImgTip.Text = dt.Rows(0).Item("ImgTip") '大图片描述
            ImgFace.Text = dt.Rows(0).Item("ImgFace")
            ImgSex.Text = dt.Rows(0).Item("ImgSex")
            FitAge.Text = dt.Rows(0).Item("FitAge")
            FitState.Text = dt.Rows(0).Item("FitState")
            FitLine.Text = dt.Rows(0).Item("FitLine")


        End If
        conn.Close()
        Response.Write("<Script Language=JavaScript>alert('" & "查询图片成功!" & "');</Script>")
    End Sub

    ''' <summary>
    ''' Updates the six descriptive columns of every row matching txtOScode; ImgTime and FitAll are
    ''' left unchanged. When no row matches, no error is raised and the success alert still appears.
    ''' </summary>
    Protected Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click


        Dim conn As New SqlConnection(strConnBase)
        conn.Open()

        Dim SqlText As String
        SqlText = "update [BasicFit] set "
        SqlText = SqlText + "[ImgTip]=@ImgTip,"
        SqlText = SqlText + "[ImgFace]=@ImgFace,"
        SqlText = SqlText + "[ImgSex]=@ImgSex,"
        SqlText = SqlText + "[FitAge]=@FitAge,"
        SqlText = SqlText + "[FitState]=@FitState,"
        SqlText = SqlText + "[FitLine]=@FitLine"
        SqlText = SqlText + " where FItImg =@FItImg"

        Dim comm As New SqlCommand(SqlText, conn)
        comm.Parameters.AddWithValue("@ImgTip", ImgTip.Text.Trim())
        comm.Parameters.AddWithValue("@ImgFace", ImgFace.Text.Trim())
        comm.Parameters.AddWithValue("@ImgSex", ImgSex.Text.Trim())
        comm.Parameters.AddWithValue("@FitAge", FitAge.Text.Trim())
        comm.Parameters.AddWithValue("@FitState", FitState.Text.Trim())
        comm.Parameters.AddWithValue("@FitLine", FitLine.Text.Trim())
        ' The key parameter is added last, but SqlClient binds parameters by name, so the order of
        ' additions does not matter.
        comm.Parameters.AddWithValue("@FItImg", txtOScode.Text.Trim())
        comm.ExecuteNonQuery()

        conn.Close()
        Response.Write("<Script Language=JavaScript>alert('" & "成功维护图片!" & "');</Script>")
    End Sub
End Class
