Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Xunit

''' <summary>
''' Drives the running site's upload endpoints over HTTP, then checks what they left in the database
''' and under SiteRoot, using the Client, Sql and PostBack helpers from Site. Each test builds its
''' own keys: phone numbers from clock ticks, and file names and codes from GUIDs. Lookups therefore
''' find only rows and files made by this run. Upload wraps the form-encoded wx_Uplod post and is
''' reused for the single, concurrent and failing cases.
''' </summary>
Public Class UploadTests
    ' A 1x1 PNG.
    Private Shared ReadOnly Png As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAIAAACQd1PeAAAADElEQVR4nGP4z8AAAAMBAQDJ/pLvAAAAAElFTkSuQmCC")

    <Fact>
    Public Sub WxGetOpenIDAsksWeChat()
        ' The same code must answer the same ID, a different code a different one, and an empty
        ' code a 501 whose body carries the error message.
        Dim first = Body([Get]("photoWeb.ashx?action=wx_GetOpenID&code=061abc"))
        Assert.Matches("^\{""statusCode"":200,""ID"":""o\w+""\}$", first)
        Assert.Equal(first, Body([Get]("photoWeb.ashx?action=wx_GetOpenID&code=061abc")))
        Assert.NotEqual(first, Body([Get]("photoWeb.ashx?action=wx_GetOpenID&code=061abd")))
        Dim refused = [Get]("photoWeb.ashx?action=wx_GetOpenID&code=")
        Assert.Equal(CType(501, HttpStatusCode), refused.StatusCode)
        Assert.Contains("""errmsg"":", Body(refused))
    End Sub

    ''' <summary>
    ''' The back image is always the PNG; only the front varies, so a bad front alone can make the
    ''' upload fail, and phone is the key each check uses to find the record.
    ''' </summary>
    Private Shared Function Upload(phone As String, front As String) As String
        Dim form As New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"action", "wx_Uplod"}, {"name", "赵六"}, {"imgpath1", front}, {"imgpath2", Convert.ToBase64String(Png)},
            {"gao", "168"}, {"zhong", "60"}, {"cardid", "卡1"}, {"phone", phone}, {"sex", "女"}})
        Return Body(Client.PostAsync("photoWeb.ashx", form).Result)
    End Function

    <Fact>
    Public Sub WxUplodSavesTwoJpegsAndTheRows()
        ' Keeps the fast-changing tail of the tick count, so repeated runs get different phone
        ' numbers.
        Dim phone = "139" & DateTime.Now.Ticks.ToString().Substring(10)
        Assert.Equal("{""MSG"":""OK""}", Upload(phone, Convert.ToBase64String(Png)))
        Dim id = Sql("MTMzc", "select id from BasicsInfo where phonenum = @p0", phone)(0).ToString()
        ' State comes back as 1 and is compared as its text.
        Assert.Equal({"168", "60", "女", "赵六", "1"}, Sql("MTMzc", "select Height, Weight, Sex, Name, State from BasicsInfo where id = @p0", id).Select(Function(v) v.ToString()))
        ' Front images end in z.jpg and back images in b.jpg; this query also reads the cardid
        ' sent in the form back from BasicsInfo_ID.
        Dim front = Sql("MTMzc", "select ImgName, BasicsInfo_ID from ImgInfo where infoid = @p0 and ImgName like '%z.jpg'", id)
        Dim back = Sql("MTMzc", "select ImgName from ImgInfo where infoid = @p0 and ImgName like '%b.jpg'", id)
        Assert.Equal("卡1", front(1))
        For Each name In {front(0), back(0)}
            Dim bytes = File.ReadAllBytes(Path.Combine(SiteRoot, "wx_img", CStr(name)))
            ' FF D8 opens every JPEG, so both PNG uploads must have been re-encoded, not copied.
            Assert.Equal({&HFF, &HD8}, {bytes(0), bytes(1)})
        Next
        Assert.Contains("""src1"":""https://images.example/wx_img/" & CStr(front(0)) & """,""src2"":""https://images.example/wx_img/" & CStr(back(0)) & """", Body([Get]("photoWeb.ashx?action=wx_GetList")))
        ' Uploads at the same time each keep their own record.
        Dim phones = Enumerable.Range(10, 8).Select(Function(i) phone & i).ToArray()
        Threading.Tasks.Parallel.ForEach(phones, Sub(p) Assert.Equal("{""MSG"":""OK""}", Upload(p, Convert.ToBase64String(Png))))
        For Each p In phones
            Dim own = Sql("MTMzc", "select id from BasicsInfo where phonenum = @p0", p)(0).ToString()
            Assert.NotNull(Sql("MTMzc", "select ImgName from ImgInfo where infoid = @p0 and ImgName like @p1", own, "%" & p & "z.jpg"))
        Next
        Dim badPhone = phone & "9"
        ' Three bytes are no image: the handler answers False and must leave no BasicsInfo row
        ' behind.
        Assert.Equal("{""MSG"":""False""}", Upload(badPhone, Convert.ToBase64String({1, 2, 3})))
        Assert.Null(Sql("MTMzc", "select id from BasicsInfo where phonenum = @p0", badPhone))
    End Sub

    <Fact>
    Public Sub UploaderSavesTheFileByItsName()
        Dim name = "up" & Guid.NewGuid().ToString("N") & ".png"
        Dim form As New MultipartFormDataContent()
        ' The file is stored byte for byte under wxImg, by the name the client sent.
        form.Add(New ByteArrayContent(Png), "file", name)
        Assert.True(Client.PostAsync("Uploader.ashx", form).Result.IsSuccessStatusCode)
        Assert.Equal(Png, File.ReadAllBytes(Path.Combine(SiteRoot, "wxImg", name)))
        ' A script extension must be refused with a non-success status, and nothing may be
        ' written.
        Dim script = "up" & Guid.NewGuid().ToString("N") & ".aspx"
        form = New MultipartFormDataContent()
        form.Add(New ByteArrayContent(Png), "file", script)
        Assert.False(Client.PostAsync("Uploader.ashx", form).Result.IsSuccessStatusCode)
        Assert.False(File.Exists(Path.Combine(SiteRoot, "wxImg", script)))
    End Sub

    <Fact>
    Public Sub WebForm1UploadButtonsSaveUnderMens()
        For Each button In {"btnMpic", "btnSmallFabric", "btnSmallDetail"}
            Dim code = button & Guid.NewGuid().ToString("N").Substring(0, 6)
            ' The client name is a full path; only its extension is kept, and the saved name is
            ' the code plus .png under wx_img\mens.
            Dim page = PostBack(New Dictionary(Of String, String) From {{"txtOScode", code}, {button, "上传"}}, New ByteArrayContent(Png), "C:\pics\photo.png")
            Assert.Contains("src=""wx_img\mens\" & code & ".png""", page)
            Assert.Equal(Png, File.ReadAllBytes(Path.Combine(SiteRoot, "wx_img", "mens", code & ".png")))
        Next
        Dim outside = "x" & Guid.NewGuid().ToString("N")
        ' Codes climbing out of the folder are refused for both separator styles.
        For Each code In {"../../" & outside, "..\..\" & outside}
            Assert.Contains("Invalid file name.", PostBack(New Dictionary(Of String, String) From {{"txtOScode", code}, {"btnMpic", "上传"}}, New ByteArrayContent(Png), "photo.png"))
        Next
        For Each name In {"photo.aspx", "photo"}
            Assert.Contains("Invalid file name.", PostBack(New Dictionary(Of String, String) From {{"txtOScode", outside}, {"btnMpic", "上传"}}, New ByteArrayContent(Png), name))
        Next
        ' No file chosen: the browser still sends the field, with an empty file name.
        Dim none As New ByteArrayContent({})
        ' The header needs its quotes spelled out; an empty quoted file name matches what a
        ' browser sends.
        none.Headers.ContentDisposition = New Headers.ContentDispositionHeaderValue("form-data") With {.Name = """FileUp1""", .FileName = """"""}
        Assert.DoesNotContain("Exception", PostBack(New Dictionary(Of String, String) From {{"txtOScode", outside}, {"btnMpic", "上传"}}, none))
        Assert.False(File.Exists(Path.Combine(SiteRoot, outside & ".png")))
        ' Finding no file with this prefix anywhere under SiteRoot also proves the refused posts
        ' above wrote nothing.
        Assert.Empty(Directory.GetFiles(SiteRoot, outside & "*", SearchOption.AllDirectories))
    End Sub
End Class
