Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Globalization
Imports System.Threading

''' <summary>
''' Sets the thread culture for every page derived from it, taking the language from the "global"
''' cookie or, on a first visit, from the browser's first preferred language with any ";q=" weight
''' stripped, which is then saved to the cookie. The name is applied only when it matches a known
''' culture name case-insensitively; otherwise, including when it is empty, en-US is used. UI
''' culture takes the name as given, while formatting culture goes through CreateSpecificCulture, so
''' "en" gives UI culture en and formatting en-US. Once the cookie exists the browser header is no
''' longer read, even if the cookie holds an empty value. GetLanguage repeats the cookie lookup but
''' returns the raw name without checking it.
''' </summary>
Public Class BasePage
    Inherits Page

#Region "多国语言处理"
    ''' <summary>
    ''' 初始化语言类型
    ''' </summary>
    Protected Overrides Sub InitializeCulture()
        Dim myLanguage As String = String.Empty
        If Request.Cookies.Get("global") Is Nothing Then
            If Request.UserLanguages IsNot Nothing AndAlso Request.UserLanguages.Length > 0 Then
                myLanguage = Request.UserLanguages(0).Split(";"c)(0).Trim()
            End If
            CreateCookies(myLanguage)
        Else
            myLanguage = Request.Cookies.Get("global").Value.Trim()
        End If
        If myLanguage <> String.Empty AndAlso CultureInfo.GetCultures(CultureTypes.AllCultures).Any(Function(c) String.Equals(c.Name, myLanguage, StringComparison.OrdinalIgnoreCase)) Then
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(myLanguage)
            Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture(myLanguage)
        Else
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture("en-US")
        End If
        MyBase.InitializeCulture()
    End Sub


    ''' <summary>
    ''' 创建cookies
    ''' </summary>
    ''' <param name="language">语言类型</param>
    Public Sub CreateCookies(language As String)
        Dim myLanguage As New HttpCookie("global")
        myLanguage.Value = language
        myLanguage.Expires = DateTime.MaxValue
        Response.Cookies.Add(myLanguage)
    End Sub

    ''' <summary>
    ''' 获取当前语言类型
    ''' </summary>
    ''' <returns>Cookie值</returns>
    Public Function GetLanguage()
        Dim myLanguage As String = String.Empty
        If Request.Cookies.Get("global") Is Nothing Then
            If Request.UserLanguages IsNot Nothing AndAlso Request.UserLanguages.Length > 0 Then
                myLanguage = Request.UserLanguages(0).Split(";"c)(0).Trim()
            End If
            CreateCookies(myLanguage)
        Else
            myLanguage = Request.Cookies.Get("global").Value.Trim()
        End If
        Return myLanguage
    End Function


#End Region

End Class
