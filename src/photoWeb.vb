Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization
Imports System.Text
Imports System.Data.SqlClient
Imports System.Net
Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Web.Script.Services
Imports System.Web.Services

Partial Public Class photoWeb
    Inherits BaseAction
    Dim endpoint As String = "oss-cn-beijing.aliyuncs.com"
    Dim accessKeyId As String = "<yourAccessKeyId>"
    Dim accessKeySecret As String = "<yourAccessKeySecret>"
    Dim bucketName As String = "examplephoto"
    Dim objectName As String = "<yourObjectName>"
    Dim objectContent As String = "More than just cloud."
    Dim localFilename As String = "<yourLocalFilename>"
    Dim downloadFilename As String = "<yourDownloadFilename>"
    ' Keeps each upload's insert and its MAX(id) together, so that two uploads don't take the same id.
    Shared ReadOnly uploadLock As New Object()

    ''' <summary>
    ''' Echoes the request's phonenum back as MSG, or "NO" when it is missing; it never reads the
    ''' img_url value any further.
    ''' </summary>
    Public Sub Get_photo(ByVal context As HttpContext)

        Dim phonenum As String = context.Request("phonenum")
        Dim img_url As String = context.Request("img_url")

        Dim result = New Dictionary(Of String, Object)()
        ' VB's `And` evaluates both sides, but comparing Nothing with "" does not throw in VB,
        ' because a Nothing string equals "". So a missing value and an empty value both fall
        ' through to "NO".
        If (Not phonenum Is Nothing) And Not phonenum = "" Then


            result.Add("MSG", phonenum)

        Else
            result.Add("MSG", "NO")
        End If
        context.Response.Write(jss.Serialize(result))

    End Sub

    ''' <summary>
    ''' Lists the stock per size for one item as JSON or JSONP. A fixed "无" entry comes first, then
    ''' one entry per ItemStock row.
    ''' </summary>
    Public Sub GetSizeStock(ByVal context As HttpContext)
        Dim ItemNo As String = context.Request("ItemNo")
        Dim sql2 As String = "select * from ItemStock where ItemNo=@ItemNo"
        ' Reads its connection string from the "zc_ep" app setting. The other methods use
        ' strConnFigure or strConnBase instead.
        Dim pubconnstr = ConfigurationManager.AppSettings("zc_ep")

        Dim conn As SqlConnection = New SqlConnection(pubconnstr)
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql2, conn)
        ' A missing ItemNo is sent as "", so the query looks for rows whose ItemNo is empty rather
        ' than failing on a null parameter.
        sqlcmd.Parameters.AddWithValue("@ItemNo", If(ItemNo, ""))

        da.SelectCommand = sqlcmd

        Dim dt As DataTable = New DataTable("size")
        dt.Reset()
        da.Fill(dt)
        conn.Close()

        Dim rm = New Dictionary(Of String, Object)()
        Dim children = New ArrayList()

        ' The leading placeholder entry always carries state "0" and the class name "a active".
        ' Every row entry after it uses plain "a" and puts the row's Number value in state.
        Dim cc = New Dictionary(Of String, Object)()
        cc.Add("val", "无")
        cc.Add("name", "a active")
        cc.Add("state", "0")
        children.Add(cc)


        ' With no matching rows, the list holds only the placeholder. For example, two stock rows
        ' give a list of three entries.
        If dt.Rows.Count > 0 Then
            For index = 0 To dt.Rows.Count - 1

                cc = New Dictionary(Of String, Object)()
                cc.Add("val", dt.Rows(index)("SizeNo").ToString())
                cc.Add("name", "a")
                cc.Add("state", dt.Rows(index)("Number").ToString())
                children.Add(cc)

            Next

        End If


        ' Picks the JSONP callback name: "Callback" is tried first. If reading it throws, or it
        ' comes back Nothing or "", "jsonpCallback" is used, or "" when both are absent.
        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        ' A name that callbackName does not match is dropped, so the reply goes out as plain JSON
        ' instead of being wrapped in that name.
        If Not callbackName.IsMatch(callback) Then callback = ""


        rm.Add("statusCode", 200)
        rm.Add("list", children)
        ' An empty callback writes the bare JSON. Otherwise the JSON is wrapped as a call, e.g.
        ' callback "cb" gives cb({"statusCode":200,"list":[...]}).
        context.Response.Write(If(callback = "", jss.Serialize(rm), callback + "(" + jss.Serialize(rm) + ")"))
    End Sub


    ''' <summary>
    ''' Sets the username of the C_user row with the given id to the loginCard value, then reports
    ''' success.
    ''' </summary>
    Public Sub LinkCard(ByVal context As HttpContext)
        Dim userId = context.Request("userId")
        Dim username = context.Request("loginCard")
        Dim sql As String = "update C_user set username=@username where id=@id"
        Dim conn = New SqlConnection(strConnFigure)
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)
        sqlcmd.Parameters.AddWithValue("@username", If(username, ""))
        sqlcmd.Parameters.AddWithValue("@id", If(userId, ""))
        ' The affected-row count is not checked, so an id that matches no row still gets the "成功"
        ' reply. A database exception propagates out of the method before any reply is written.
        sqlcmd.ExecuteNonQuery()
        conn.Close()
        Dim result = New Dictionary(Of String, Object)()
        result.Add("MSG", "成功")
        result.Add("error", "no")
        context.Response.Write(jss.Serialize(result))
    End Sub

    ''' <summary>
    ''' Always answers {"phonenum":"ok"}, wrapped in the callback when one is valid. None of the
    ''' request values it reads change the reply.
    ''' </summary>
    Public Sub GetImg(ByVal context As HttpContext)
        Dim data2 = context.Request("data2")
        Dim jsonstring2 As String = jss.Serialize(data2)
        Dim s1 = context.Request("imgpath1")
        Dim s2 = context.Request("imgpath2")

        Dim result = New Dictionary(Of String, Object)()
        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""


        result.Add("phonenum", "ok")
        context.Response.Write(If(callback = "", jss.Serialize(result), callback + "(" + jss.Serialize(result) + ")"))


    End Sub


    ''' <summary>
    ''' Trades the client's login code for the caller's openid at the jscode2session endpoint under
    ''' strWxApi. Only that ID is returned.
    ''' </summary>
    Public Sub Wx_GetOpenID(ByVal context As HttpContext)
        Dim code = context.Request("code")
        Dim iv = context.Request("iv")
        Dim encryptedData = context.Request("encryptedData")
        Dim result = New Dictionary(Of String, Object)()
        Dim url2 = strWxApi + "/sns/jscode2session?appid=<yourAppId>" +
     "&secret=<yourAppSecret>&js_code=" + code +
      "&grant_type=authorization_code"

        ' The code value is appended to the URL exactly as it arrived.
        Dim res As Object = Wx_POST(url2)
        ' Wx_POST returns the deserialized JSON object, which is a dictionary. Reading the
        ' "openid" key throws KeyNotFoundException when the reply has no such field, for example
        ' an error reply.
        Dim ID As String = res("openid")

        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""
        result.Add("statusCode", 200)
        result.Add("ID", ID)

        context.Response.Write(If(callback = "", jss.Serialize(result), callback + "(" + jss.Serialize(result) + ")"))
    End Sub

    Public Sub Wx_Uplod2(ByVal context As HttpContext)

        Dim cwl As String = 123


    End Sub

    ''' <summary>
    ''' Saves a front and a back photo, then records the person in BasicsInfo and the two image
    ''' files in ImgInfo, all linked by the new BasicsInfo id.
    ''' </summary>
    Public Sub Wx_Uplod(ByVal context As HttpContext)
        Dim name As String = context.Request("name")
        Dim s1 = context.Request("imgpath1")
        Dim s2 = context.Request("imgpath2")
        Dim g = context.Request("gao")
        Dim z = context.Request("zhong")
        Dim cardid = context.Request("cardid")
        Dim phone = context.Request("phone")
        Dim sex As String = context.Request("sex")

        ' The "z" and "b" suffixes end up just before ".jpg" in the saved names. Wx_GetList and
        ' Wx_GetListorder rely on the "z.jpg" ending to tell the first image from the second.
        Dim img1 = SavePhoto(s1, phone + "z", name)
        Dim img2 = SavePhoto(s2, phone + "b", name)
        Dim sql As String = ""
        Dim result = New Dictionary(Of String, Object)()

        ' If either save fails, nothing is inserted and MSG is "False". A first photo that was
        ' saved before the second one failed stays on disk.
        If Not img1 = "F" And Not img2 = "F" Then

            Dim conn = New SqlConnection(strConnBase)
            conn.Open()
            Dim da As SqlDataAdapter = New SqlDataAdapter()
            Dim dt As DataTable = New DataTable("temp")
            ' CreateTime is stored as the server's local time, formatted as text in the current
            ' culture.
            Dim t = DateTime.Now.ToString()
            sql = "insert into BasicsInfo (Height,Weight,Sex,Name,State,CreateTime,phonenum)values(@Height,@Weight,@Sex,@Name,1,@CreateTime,@phonenum)"

            Dim sqlcmd2 As SqlCommand = New SqlCommand(sql, conn)
            sqlcmd2.Parameters.AddWithValue("@Height", If(g, ""))
            sqlcmd2.Parameters.AddWithValue("@Weight", If(z, ""))
            sqlcmd2.Parameters.AddWithValue("@Sex", If(sex, ""))
            sqlcmd2.Parameters.AddWithValue("@Name", If(name, ""))
            sqlcmd2.Parameters.AddWithValue("@CreateTime", t)
            sqlcmd2.Parameters.AddWithValue("@phonenum", If(phone, ""))
            ' The new row's id is taken as MAX(id) right after the insert. That only gives this
            ' upload's own row if no other insert lands in between.
            SyncLock uploadLock
                sqlcmd2.ExecuteNonQuery()


                sql = "select MAX(id) as id  from BasicsInfo"
                Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)

                da.SelectCommand = sqlcmd
                dt.Reset()
                da.Fill(dt)
            End SyncLock


            ' MAX(id) over a table that just received a row always returns one row, so Rows(0)
            ' exists here.
            Dim id As String = dt.Rows(0)("id")

            ' Both image rows share the same infoid, which is the new BasicsInfo id. That link is
            ' how the list methods find a person's photos.
            sql = "insert into ImgInfo (ImgName,ImgUrl,BasicsInfo_ID,infoid)values(@ImgName,@ImgUrl,@BasicsInfo_ID,@infoid)"
            Dim sqlcmd3 As SqlCommand = New SqlCommand(sql, conn)
            sqlcmd3.Parameters.AddWithValue("@ImgName", img1)
            ' ImgUrl joins strWxImg with the file name, the same directory prefix that SavePhoto
            ' writes into.
            sqlcmd3.Parameters.AddWithValue("@ImgUrl", strWxImg + img1)
            sqlcmd3.Parameters.AddWithValue("@BasicsInfo_ID", If(cardid, ""))
            sqlcmd3.Parameters.AddWithValue("@infoid", id)
            sqlcmd3.ExecuteNonQuery()
            sql = "insert into ImgInfo (ImgName,ImgUrl,BasicsInfo_ID,infoid)values(@ImgName,@ImgUrl,@BasicsInfo_ID,@infoid)"
            Dim sqlcmd4 As SqlCommand = New SqlCommand(sql, conn)
            sqlcmd4.Parameters.AddWithValue("@ImgName", img2)
            sqlcmd4.Parameters.AddWithValue("@ImgUrl", strWxImg + img2)
            sqlcmd4.Parameters.AddWithValue("@BasicsInfo_ID", If(cardid, ""))
            sqlcmd4.Parameters.AddWithValue("@infoid", id)
            sqlcmd4.ExecuteNonQuery()
            ' The connection is closed only on this success path. An exception from any command
            ' leaves this method before reaching the close.
            conn.Close()
            result.Add("MSG", "OK")

        Else
            result.Add("MSG", "False")

        End If

        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""

        context.Response.Write(If(callback = "", jss.Serialize(result), callback + "(" + jss.Serialize(result) + ")"))


    End Sub

    ''' <summary>
    ''' Sends an empty form-encoded POST to the URL and returns the UTF-8 JSON reply as a late-bound
    ''' object. A JSON object comes back as a Dictionary(Of String, Object).
    ''' </summary>
    Public Function Wx_POST(Url As String)
        Dim webClient As New System.Net.WebClient
        Dim postData As String = "" '这里对应的是账号登陆需要的参数
        Dim byteArray As Byte() = Encoding.UTF8.GetBytes(postData) '转化

        webClient.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
        webClient.Headers.Add("ContentLength", byteArray.Length.ToString)

        Dim responseData As Byte()


        ' UploadData throws a WebException for transport failures and non-success HTTP statuses,
        ' so callers get an exception instead of a reply.
        responseData = webClient.UploadData(Url, "POST", byteArray) '得到返回字符流
        webClient.Dispose()
        Dim srcString As String = Encoding.UTF8.GetString(responseData) '解码

        Dim js As JavaScriptSerializer = New JavaScriptSerializer()
        Return js.DeserializeObject(srcString)
    End Function


    ''' <summary>
    ''' Decodes a base64 image, saves it as JPEG in the strWxImg directory, and returns the bare
    ''' file name. It returns "F" on any failure.
    ''' </summary>
    Public Function SavePhoto(bs64 As String, Phone As String, code As String) As String
        Try
            ' The name is code, then the seconds elapsed since 1970-01-01 by local clock, then
            ' Phone. For example, code "Ann", N seconds and Phone "5551z" give "AnnN5551z".
            Dim ph = code & DateDiff("s", "1970-01-01 00:00:00", Now()) & Phone
            Dim arr As Byte()
            ' Invalid base64 throws FormatException here, and bytes that are not an image make the
            ' Bitmap constructor throw. Both end in the "F" return below.
            arr = System.Convert.FromBase64String(bs64)
            Dim stream As New System.IO.MemoryStream(arr)
            ' GDI+ needs the source stream to stay open for as long as the bitmap is used. That is
            ' why the stream is not closed before Save.
            Dim bitMap1 As New System.Drawing.Bitmap(stream)

            Dim baseDir As String = Path.GetFullPath(strWxImg)
            Dim s1 = Path.GetFullPath(Path.Combine(baseDir, ph + ".jpg"))
            ' The combined path must resolve to a file directly in the base directory, compared
            ' case-insensitively. For example, code "../x" resolves into the parent directory, so
            ' the names differ and "F" is returned before anything is written.
            If Not String.Equals(Path.GetDirectoryName(s1).TrimEnd(Path.DirectorySeparatorChar), baseDir.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase) Then
                Return "F"
            End If
            ' Whatever format the upload was, the file is always written as JPEG under the ".jpg"
            ' name.
            bitMap1.Save(s1, System.Drawing.Imaging.ImageFormat.Jpeg)
            bitMap1.Dispose()
            ' Only the file name is returned. Callers add the directory or URL prefix themselves.
            Return ph + ".jpg"
        Catch e As Exception

            Return "F"
        End Try

    End Function


    ''' <summary>
    ''' Builds a measurement grid for one BasicsInfo row as a flat list. Cells with consecutive ids
    ''' are read three at a time as part, value and allowance.
    ''' </summary>
    Public Sub MeasurePhoto(ByVal context As HttpContext)
        Dim id As String = context.Request("id")
        Dim likeCloth As String = context.Request("likeCloth")
        Dim re = New Dictionary(Of String, Object)()


        Dim sql As String = "select * from BasicsInfo where id=@id"

        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim conn As SqlConnection = New SqlConnection(strConnBase)
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)
        sqlcmd.Parameters.AddWithValue("@id", If(id, ""))

        da.SelectCommand = sqlcmd
        Dim dt As DataTable = New DataTable("size")
        dt.Reset()
        da.Fill(dt)
        conn.Close()

        Dim children = New ArrayList()
        Dim item As Dictionary(Of String, Object)
        Dim ind As Integer
        ' childind starts at -1 so the first header cell gets id 0. Every cell added afterwards
        ' takes the next integer.
        Dim childind As Integer = -1
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "部位")
        children.Add(item)
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "数值")
        children.Add(item)
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "放量")
        children.Add(item)

        If dt.Rows.Count > 0 Then
            ' mJingN and mJingV are comma-separated lists paired by position. mJingV needs at
            ' least as many items as mJingN, or indexing it throws.
            Dim mJingN As String() = dt.Rows(0)("mJingN").ToString().Split(",")
            Dim mJingV As String() = dt.Rows(0)("mJingV").ToString().Split(",")


            ' Each position adds one triple. For example, mJingN "胸围,腰围" with mJingV "90,70" adds
            ' cells 3 to 8: 胸围, 90, 0, 腰围, 70, 0. An empty mJingN still splits into one "" item,
            ' so it adds one triple of "", "" and "0".
            For ind = 0 To mJingN.Length - 1

                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", mJingN(ind))
                children.Add(item)
                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", mJingV(ind))
                children.Add(item)
                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", "0")
                children.Add(item)

            Next

        Else


            ' With no row for the id, one triple of fixed message text fills the grid in place of
            ' measurements.
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "衡衣工艺")
            children.Add(item)
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "大师暂时")
            children.Add(item)
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "还未量体")
            children.Add(item)

        End If


        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""


        re.Add("statusCode", 200)
        re.Add("list", children)
        ' The tip comes from the same row, or is "" when the id matched nothing.
        If dt.Rows.Count > 0 Then
            re.Add("tip", dt.Rows(0)("tip").ToString())
        Else
            re.Add("tip", "")
        End If
        context.Response.Write(If(callback = "", jss.Serialize(re), callback + "(" + jss.Serialize(re) + ")"))

    End Sub


    ''' <summary>
    ''' Looks up reference measurements whose height and weight exactly equal the person's. It
    ''' returns columns 6 through 12 of the first match as grid triples.
    ''' </summary>
    Public Sub MeasureAI2(ByVal context As HttpContext)
        Dim id As String = context.Request("id")
        Dim likeCloth As String = context.Request("likeCloth")
        Dim re = New Dictionary(Of String, Object)()
        Dim uv As String
        Dim uh As String
        Dim sql As String = "select * from BasicsInfo where id=@id"
        Dim sql1 As String = "select * from ImgInfo where infoid=@id"
        Dim sql2 As String = "select * from BasicDictionary where DDID='7'"

        Dim conn As SqlConnection = New SqlConnection(strConnBase)
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)
        sqlcmd.Parameters.AddWithValue("@id", If(id, ""))
        da.SelectCommand = sqlcmd
        Dim info As DataTable = New DataTable("tmp")
        info.Reset()
        da.Fill(info)
        ' Rows(0) throws when the id matches no person. A null Height or Weight fails the
        ' assignment to String, because these values are not converted with ToString.
        uv = info.Rows(0)("Height")
        uh = info.Rows(0)("Weight")
        Dim Sqlcmd1 As SqlCommand = New SqlCommand(sql1, conn)
        Sqlcmd1.Parameters.AddWithValue("@id", If(id, ""))
        da.SelectCommand = Sqlcmd1
        Dim dtimg As DataTable = New DataTable("temp")
        dtimg.Reset()
        da.Fill(dtimg)
        ' Matching uses exact equality on both columns, so values falling between table entries
        ' find nothing and get the fallback message.
        sql2 = "select * from BasicDictionary where 身高=@uv and 体重=@uh"
        Dim dt1 As DataTable = New DataTable("size")
        Dim sqlcmd2 As SqlCommand = New SqlCommand(sql2, conn)
        sqlcmd2.Parameters.AddWithValue("@uv", uv)
        sqlcmd2.Parameters.AddWithValue("@uh", uh)
        da.SelectCommand = sqlcmd2
        dt1.Reset()
        da.Fill(dt1)

        conn.Close()


        Dim children = New ArrayList()
        Dim item As Dictionary(Of String, Object)

        Dim childind As Integer = -1
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "部位")
        children.Add(item)
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "数值")
        children.Add(item)
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "放量")
        children.Add(item)

        If dt1.Rows.Count > 0 Then
            ' Field indexes refer to column positions in BasicDictionary. The table needs at least
            ' 13 columns, and reordering its columns changes what is returned. The column name
            ' becomes the part label.
            For field = 6 To 12

                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", dt1.Columns(field).ColumnName)
                children.Add(item)
                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                ' Only the first matching row is used when several match.
                item.Add("name", dt1.Rows(0)(field))
                children.Add(item)
                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", "0")
                children.Add(item)
            Next

        Else


            ' This fallback triple replaces the seven data triples when no reference row matches.
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "1.体型超范围")
            children.Add(item)
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "2.服装或背景")
            children.Add(item)
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "待建模量体")
            children.Add(item)

        End If

        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""
        re.Add("statusCode", 200)
        re.Add("list", children)
        context.Response.Write(If(callback = "", jss.Serialize(re), callback + "(" + jss.Serialize(re) + ")"))


    End Sub


    ''' <summary>
    ''' Finds the reference row in BasicData that matches the person's sex and falls within its
    ''' height and weight ranges. It returns columns 12 to 14 of that row after a fixed block of
    ''' notice cells.
    ''' </summary>
    Public Sub MeasureAI(ByVal context As HttpContext)
        Dim id As String = context.Request("id")
        Dim likeCloth As String = context.Request("likeCloth")
        Dim re = New Dictionary(Of String, Object)()
        Dim uh As String
        Dim us As String
        Dim sql As String = "select * from BasicsInfo where id=@id"
        Dim sql1 As String = "select * from ImgInfo where infoid=@id"
        Dim sql2 As String = "select * from BasicDictionary where 参考类型='DATA' and ='7'"

        Dim conn As SqlConnection = New SqlConnection(strConnBase)
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)
        sqlcmd.Parameters.AddWithValue("@id", If(id, ""))

        da.SelectCommand = sqlcmd
        Dim info As DataTable = New DataTable("tmp")
        info.Reset()
        da.Fill(info)
        ' Values go through ToString, so null columns become "" instead of throwing. A missing
        ' person row still throws at Rows(0).
        Dim uv As String = info.Rows(0)("Height").ToString()
        uh = info.Rows(0)("Weight").ToString()
        us = info.Rows(0)("sex").ToString()

        Dim Sqlcmd1 As SqlCommand = New SqlCommand(sql1, conn)
        Sqlcmd1.Parameters.AddWithValue("@id", If(id, ""))
        da.SelectCommand = Sqlcmd1
        Dim dtimg As DataTable = New DataTable("temp")
        dtimg.Reset()
        da.Fill(dtimg)
        ' The height range is open at the bottom and closed at the top, while the weight range is
        ' the reverse. Height 170 matches 165–170 but not 170–175, and weight 60 matches 60–65 but
        ' not 55–60.
        sql2 = "select * from BasicData where 参考类型='DATA' and 性别=@us and 身高1 < @uv and 身高2 >= @uv and 体重1 <= @uh And 体重2 > @uh"
        Dim dt1 As DataTable = New DataTable("size")
        Dim sqlcmd2 As SqlCommand = New SqlCommand(sql2, conn)
        sqlcmd2.Parameters.AddWithValue("@us", us)
        sqlcmd2.Parameters.AddWithValue("@uv", uv)
        sqlcmd2.Parameters.AddWithValue("@uh", uh)

        da.SelectCommand = sqlcmd2
        dt1.Reset()
        da.Fill(dt1)

        conn.Close()


        Dim children = New ArrayList()
        Dim item As Dictionary(Of String, Object)

        Dim childind As Integer = -1
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "部位")
        children.Add(item)
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "数值")
        children.Add(item)
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "放量")
        children.Add(item)

        ' Six notice cells follow the three headers and fill two grid rows, so the data triples
        ' start at id 9.
        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "仅用于参考")
        children.Add(item)

        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "和校正照片")
        children.Add(item)

        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "大数据库是")
        children.Add(item)

        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "衡衣20年")
        children.Add(item)

        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "量体经验与")
        children.Add(item)

        childind = childind + 1
        item = New Dictionary(Of String, Object)
        item.Add("id", childind)
        item.Add("name", "院校国库结合")
        children.Add(item)


        If dt1.Rows.Count > 0 Then
            ' Three columns by position, 12, 13 and 14, each give a name, value and "0" triple.
            ' BasicData needs at least 15 columns.
            For field = 12 To 14

                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", dt1.Columns(field).ColumnName)
                children.Add(item)
                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", dt1.Rows(0)(field))
                children.Add(item)
                childind = childind + 1
                item = New Dictionary(Of String, Object)
                item.Add("id", childind)
                item.Add("name", "0")
                children.Add(item)
            Next

        Else
            ' With no range match, one message triple follows the notice cells in place of data.
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "身高或体重，")
            children.Add(item)
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "超数据库范围")
            children.Add(item)
            childind = childind + 1
            item = New Dictionary(Of String, Object)
            item.Add("id", childind)
            item.Add("name", "请建模量体！")
            children.Add(item)

        End If

        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""
        re.Add("statusCode", 200)
        re.Add("list", children)
        context.Response.Write(If(callback = "", jss.Serialize(re), callback + "(" + jss.Serialize(re) + ")"))


    End Sub

    ''' <summary>
    ''' Lists every BasicsInfo row with its name, creation time and up to two photo URLs. The URLs
    ''' are found by matching ImgInfo.infoid against the person's id.
    ''' </summary>
    Public Sub Wx_GetList(ByVal context As HttpContext)
        Dim code = context.Request("code")
        Dim re = New Dictionary(Of String, Object)()

        ' Both tables are loaded in full and joined in memory. The work grows with people times
        ' images.
        Dim sql As String = "select * from BasicsInfo"
        Dim sql1 As String = "select * from ImgInfo"


        Dim conn As SqlConnection = New SqlConnection(strConnBase)
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)

        da.SelectCommand = sqlcmd

        Dim dt As DataTable = New DataTable("tmp")
        dt.Reset()
        da.Fill(dt)

        Dim sqlcmd1 As SqlCommand = New SqlCommand(sql1, conn)

        da.SelectCommand = sqlcmd1

        Dim dt1 As DataTable = New DataTable("temp")
        dt1.Reset()
        da.Fill(dt1)

        conn.Close()


        Dim children = New ArrayList()
        Dim item As Dictionary(Of String, Object)
        Dim imgname1 = ""
        Dim imgname2 = ""
        Dim i As Integer

        ' imgname1, imgname2 and the match count are reset for each person, so a missing photo
        ' gives an empty name, not the previous person's.
        For rowindex = 0 To dt.Rows.Count - 1
            item = New Dictionary(Of String, Object)
            item.Add("id", dt.Rows(rowindex)("id"))
            item.Add("name", dt.Rows(rowindex)("Name"))
            item.Add("time", dt.Rows(rowindex)("CreateTime").ToString())
            i = 0
            imgname1 = ""
            imgname2 = ""
            For colindex = 0 To dt1.Rows.Count - 1
                ' Ids are compared as trimmed strings, so numeric and text column types still
                ' match.
                If (dt.Rows(rowindex)("id").ToString().Trim() = dt1.Rows(colindex)("infoid").ToString().Trim()) Then
                    i = i + 1
                    ' A name ending in "z.jpg" is the first image, as Wx_Uplod names it. Any other
                    ' matching name is treated as the second image.
                    If (dt1.Rows(colindex)("ImgName").ToString().EndsWith("z.jpg")) Then
                        imgname1 = dt1.Rows(colindex)("ImgName")
                    Else
                        imgname2 = dt1.Rows(colindex)("ImgName")
                    End If

                End If
                ' The scan stops after two matches in table order. Further images for the same
                ' person are ignored, and two non-"z" images leave the later one in src2.
                If i >= 2 Then
                    Exit For
                End If
            Next
            ' A missing image still yields a URL that ends in "/wx_img/" with no file name.
            item.Add("src1", strWWWimg + "/wx_img/" + imgname1)
            item.Add("src2", strWWWimg + "/wx_img/" + imgname2)
            children.Add(item)

        Next


        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""


        re.Add("statusCode", 200)
        re.Add("list", children)
        context.Response.Write(If(callback = "", jss.Serialize(re), callback + "(" + jss.Serialize(re) + ")"))
    End Sub

    ''' <summary>
    ''' Returns one person's summary line and two photo URLs. It uses the same "z.jpg" rule and
    ''' two-match limit as Wx_GetList.
    ''' </summary>
    Public Sub Wx_GetListorder(ByVal context As HttpContext)

        Dim id = context.Request("id")
        Dim re = New Dictionary(Of String, Object)()

        Dim sql As String = "select * from BasicsInfo where id=@id"
        Dim sql1 As String = "select * from ImgInfo where infoid=@id"


        Dim conn As SqlConnection = New SqlConnection(strConnBase)
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        conn.Open()
        Dim sqlcmd As SqlCommand = New SqlCommand(sql, conn)
        sqlcmd.Parameters.AddWithValue("@id", If(id, ""))

        da.SelectCommand = sqlcmd

        Dim dt As DataTable = New DataTable("tmp")
        dt.Reset()
        da.Fill(dt)

        Dim sqlcmd1 As SqlCommand = New SqlCommand(sql1, conn)
        sqlcmd1.Parameters.AddWithValue("@id", If(id, ""))

        da.SelectCommand = sqlcmd1

        Dim dt1 As DataTable = New DataTable("temp")
        dt1.Reset()
        da.Fill(dt1)

        conn.Close()

        Dim imgname1 = ""
        Dim imgname2 = ""
        Dim index As Integer = 0
        Dim i As Integer
        i = 0
        ' The query already limits images to this id, so the id check inside the loop matters only
        ' for counting toward the two-image limit.
        For colindex = 0 To dt1.Rows.Count - 1
            If (dt.Rows(index)("id").ToString().Trim() = dt1.Rows(colindex)("infoid").ToString().Trim()) Then
                i = i + 1
                If (dt1.Rows(colindex)("ImgName").ToString().EndsWith("z.jpg")) Then
                    imgname1 = dt1.Rows(colindex)("ImgName")
                Else
                    imgname2 = dt1.Rows(colindex)("ImgName")
                End If

            End If
            If i >= 2 Then
                Exit For
            End If
        Next
        re.Add("MSG", "0")
        ' Rows(index) with index 0 throws when the id matches no person. Otherwise the summary
        ' reads, e.g., "姓名:Ann 身高:170 体重:60".
        re.Add("Name", "姓名:" & dt.Rows(index)("Name") & " 身高:" & dt.Rows(index)("Height") & " 体重:" & dt.Rows(index)("Weight"))
        re.Add("IMG1", strWWWimg + "/wx_img/" + imgname1)
        re.Add("IMG2", strWWWimg + "/wx_img/" + imgname2)

        Dim callback As String = ""
        Try
            callback = context.Request("Callback")
        Catch ex As Exception
            callback = context.Request("jsonpCallback")
        End Try
        If (callback = Nothing) Then callback = If(context.Request("jsonpCallback"), "")
        If Not callbackName.IsMatch(callback) Then callback = ""
        re.Add("statusCode", 200)
        context.Response.Write(If(callback = "", jss.Serialize(re), callback + "(" + jss.Serialize(re) + ")"))
    End Sub


End Class
