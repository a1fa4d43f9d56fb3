Imports System.Net
Imports Xunit

Public Class HandlerTests
    <Fact>
    Public Sub GetPhotoEchoesThePhoneNumberOrNo()
        Assert.Equal("{""MSG"":""13800001111""}", Body([Get]("photoWeb.ashx?action=get_photo&phonenum=13800001111")))
        Assert.Equal("{""MSG"":""NO""}", Body([Get]("photoWeb.ashx?action=get_photo&phonenum=")))
    End Sub

    <Fact>
    Public Sub GetImgAnswersOkWithItsCallback()
        Assert.Equal("cb({""phonenum"":""ok""})", Body([Get]("photoWeb.ashx?action=getImg&Callback=cb")))
        ' A callback name starting with a digit, 1cb, is dropped and plain JSON is returned.
        Assert.Equal("{""phonenum"":""ok""}", Body([Get]("photoWeb.ashx?action=getImg&Callback=1cb")))
    End Sub

    <Fact>
    Public Sub UnknownOrInheritedActionAnswers501()
        ' Method names that every handler or object has, written in lower camel case, must still
        ' get 501 like an unknown action.
        For Each action In {"noSuchThing", "processRequest", "getHashCode"}
            Dim response = [Get]("photoWeb.ashx?action=" & action)
            Assert.Equal(CType(501, HttpStatusCode), response.StatusCode)
            Assert.Contains("""errmsg"":", Body(response))
        Next
        ' %22 arrives as a quote. errmsg must still parse as JSON and hold the action with its
        ' first letter upper-cased, No"such.
        Dim quoted = [Get]("photoWeb.ashx?action=no%22such")
        Assert.Equal(CType(501, HttpStatusCode), quoted.StatusCode)
        Assert.Contains("No""such", CStr(Newtonsoft.Json.Linq.JObject.Parse(Body(quoted))("errmsg")))
    End Sub

    <Fact>
    Public Sub PagesAndServiceOpen()
        Dim page = Body([Get]("WebForm1.aspx"))
        For Each id In {"txtOScode", "ImgTip", "ImgFace", "ImgSex", "FitAge", "FitState", "FitLine", "Button1", "Button2", "Button3", "FileUp1", "btnMpic", "btnSmallFabric", "btnSmallDetail"}
            Assert.Contains("id=""" & id & """", page)
        Next
        Assert.Contains("multipart/form-data", page)
        Assert.DoesNotContain("id=""Image1""", page)
        Assert.Contains("id=""form1""", Body([Get]("photoList.aspx")))
        ' The service method is reached by a form-encoded POST to /HelloWorld. Its answer is XML,
        ' hence the check for the closing string tag.
        Dim hello = Client.PostAsync("WebService1.asmx/HelloWorld", New Net.Http.StringContent("", System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
        Assert.Contains(">Hello World</string>", Body(hello))
    End Sub
End Class
