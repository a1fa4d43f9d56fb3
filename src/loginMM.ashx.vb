Partial Public Class loginMM
    Inherits BaseAction

    ''' <summary>
    ''' Looks up the CardInfo row whose braname equals "no" and succeeds when its bramanager column
    ''' equals "pwd". It writes a JSON object with MSG and error either way.
    ''' </summary>
    Public Sub Get_Login(ByVal context As System.Web.HttpContext)
        Dim noStr As String = context.Request("no")
        Dim pwdStr As String = context.Request("pwd")

        Dim sPath As String = noStr
        Dim bok As Boolean = False
        Dim dic As New Dictionary(Of String, Object)
        Dim msgStr As String = ""
        Dim bramanagerCID As Short = 0

        Dim conn As New SqlClient.SqlConnection(strConnBase)
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable("temp")
        Dim sql As String = "select * from CardInfo where braname=@braname"
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, conn)
        ' A missing "no" becomes an empty-string parameter.
        cmd.Parameters.AddWithValue("@braname", If(noStr, ""))
        '验证密码
        Dim cardPwdStr As String = ""

        conn.Open()
        da.SelectCommand = cmd
        dt.Reset()
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            cardPwdStr = dt.Rows(0).Item("bramanager").ToString.Trim
            ' C_ID is narrowed to Short, so a non-numeric value or one beyond 32767 throws before
            ' the connection is closed.
            bramanagerCID = CInt(dt.Rows(0).Item("C_ID").ToString.Trim)
        End If
        conn.Close()


        If dt.Rows.Count > 0 AndAlso cardPwdStr = pwdStr Then
            ' On success, photoBe is "no" followed by the row's bratip.
            sPath = noStr + dt.Rows(0).Item("bratip").ToString.Trim
            bok = True
        End If
        If bok Then

            dic.Add("MSG", "成功")
            dic.Add("error", "no")
            dic.Add("name", noStr)
            dic.Add("pwd", pwdStr)
            dic.Add("photoBe", sPath)
            dic.Add("arrMTM", "未选择" + msgStr)
        Else
            ' A second route succeeds when strTestNo is non-empty and both inputs match strTestNo
            ' and strTestPwd. In that case photoBe stays as plain "no".
            If strTestNo <> "" AndAlso noStr = strTestNo And pwdStr = strTestPwd Then
                dic.Add("MSG", "成功")
                dic.Add("error", "no")
                dic.Add("name", noStr)
                dic.Add("pwd", pwdStr)
                dic.Add("photoBe", sPath)
                dic.Add("arrMTM", "未选择" + msgStr)
            Else

                dic.Add("MSG", "用户名或密码错误")
                dic.Add("error", "true")
            End If
        End If
        context.Response.Write(jss.Serialize(dic))
    End Sub

    ''' <summary>
    ''' Writes the request's measurement preferences into the BasicsInfo row given by id and answers
    ''' statusCode 200. The answer is wrapped as JSONP when a valid callback name is supplied.
    ''' </summary>
    Public Sub MeasureTip(ByVal context As System.Web.HttpContext)
        Dim idStr As String = context.Request("id")
        Dim likeClothStr As String = context.Request("likeCloth")
        Dim likeMTMStr As String = context.Request("likeMTM")
        Dim likeTIPStr As String = context.Request("likeTIP")
        Dim luLengthStr As String = context.Request("luLength")
        Dim luSleeveStr As String = context.Request("luSleeve")
        Dim luTrouStr As String = context.Request("luTrou")
        Dim luSizeStr As String = context.Request("luSize")
        Dim lphoneVipStr As String = context.Request("lphoneVip")
        Dim dic As New Dictionary(Of String, Object)

        Dim sqlStr As String = "update BasicsInfo set uLength=@uLength,uSleeve=@uSleeve,phoneVip=@phoneVip,uSize=@uSize,uTrou=@uTrou,targetLT=@targetLT,Age=@Age,tip=@tip where id=@id"

        Dim conn As New SqlClient.SqlConnection(strConnBase)
        conn.Open()
        Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlStr, conn)
        cmd.Parameters.AddWithValue("@uLength", If(luLengthStr, ""))
        cmd.Parameters.AddWithValue("@uSleeve", If(luSleeveStr, ""))
        cmd.Parameters.AddWithValue("@phoneVip", If(lphoneVipStr, ""))
        cmd.Parameters.AddWithValue("@uSize", If(luSizeStr, ""))
        cmd.Parameters.AddWithValue("@uTrou", If(luTrouStr, ""))
        ' Request names differ from column names: likeMTM goes to targetLT, likeCloth to Age, and
        ' likeTIP to tip.
        cmd.Parameters.AddWithValue("@targetLT", If(likeMTMStr, ""))
        cmd.Parameters.AddWithValue("@Age", If(likeClothStr, ""))
        cmd.Parameters.AddWithValue("@tip", If(likeTIPStr, ""))
        cmd.Parameters.AddWithValue("@id", If(idStr, ""))
        ' The affected-row count is not checked, so an unknown id still gets 200.
        cmd.ExecuteNonQuery()
        conn.Close()

        Dim cbStr As String = ""
        Try
            cbStr = context.Request("Callback")
        Catch ex As Exception
            cbStr = context.Request("jsonpCallback")
        End Try
        ' In VB, "= Nothing" is true for both null and empty strings, so an empty Callback also
        ' falls back to jsonpCallback.
        If cbStr = Nothing Then cbStr = If(context.Request("jsonpCallback"), "")
        ' A name that fails the callbackName pattern is dropped, which yields plain JSON.
        If Not callbackName.IsMatch(cbStr) Then cbStr = ""
        dic.Add("statusCode", 200)
        ' For example, Callback=cb produces cb({"statusCode":200}).
        context.Response.Write(If(cbStr = "", jss.Serialize(dic), cbStr + "(" + jss.Serialize(dic) + ")"))
    End Sub

End Class
