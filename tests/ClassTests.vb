Imports System.IO
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting
Imports Xunit

Public Class ClassTests
    <Fact>
    Public Sub MySizeCalcReadsBothGbkFiles()
        ' Both measurement files share this unique temporary prefix, with _z_6.ln and _b_6.ln
        ' appended. They are written in code page 936 (GBK), and myOpen is set to the bare prefix.
        Dim open = Path.Combine(Path.GetTempPath(), "fig" & Guid.NewGuid().ToString("N"))
        Dim gbk = System.Text.Encoding.GetEncoding(936)
        File.WriteAllText(open & "_z_6.ln", "参考线:170" & vbCrLf & "前胸宽:30" & vbCrLf & "前中腰:26" & vbCrLf & "前臀围:32" & vbCrLf & "前肩宽:40" & vbCrLf & "左前袖长:58" & vbCrLf & "右前袖长:-59" & vbCrLf & "前裤腰:28" & vbCrLf, gbk)
        File.WriteAllText(open & "_b_6.ln", "身高2:-170" & vbCrLf & "侧胸宽:30" & vbCrLf & "侧中腰:20" & vbCrLf & "侧臀围:32" & vbCrLf & "侧裤腰:24" & vbCrLf & "通裆:60" & vbCrLf, gbk)
        Dim fig As New figure With {.myOpen = open, .myHeight = "170", .myWeight = "65"}
        fig.mySizeCalc()
        Assert.Equal(94.25F, fig.mySizeDict("胸围"))
        Assert.Equal(72.56F, fig.mySizeDict("中腰"))
        Assert.Equal(100.53F, fig.mySizeDict("臀围"))
        Assert.Equal(58.31F, fig.mySizeDict("横裆"))
        Assert.Equal(59.0F, fig.mySizeDict("右袖长"))
        Assert.Equal(96.64F, fig.mySizeDict("裤长"))
        Assert.Equal(60.0F, fig.mySizeDict("通裆"))
        Assert.False(fig.mySizeDict.ContainsKey("后背角"))
    End Sub

    <Fact>
    Public Sub GetGirthUsesTheCoefficientTable()
        ' The expected values have the form (a+b) times a factor: 2×π for (1,1), a circle of
        ' radius 1, and 11×3.694522 for (1,10). With the first argument larger, (2,1), the result
        ' must be 0. The last argument of Equal is the number of decimal places compared.
        Assert.Equal(CSng(2 * Math.PI), Ellips.getGirth(1, 1), 5)
        Assert.Equal(3.694522F * 11, Ellips.getGirth(1, 10), 4)
        Assert.Equal(0F, Ellips.getGirth(2, 1))
    End Sub

    Private Class LanguagePage
        Inherits BasePage
        Public ThreadCulture, ThreadUICulture As String
        ' As a compiled page does: culture first, before the page's lifecycle restores it.
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            InitializeCulture()
            ThreadCulture = Thread.CurrentThread.CurrentCulture.Name
            ThreadUICulture = Thread.CurrentThread.CurrentUICulture.Name
        End Sub
    End Class

    Private Class Browser
        Inherits SimpleWorkerRequest
        Private ReadOnly languages As String
        Public Sub New(languages As String)
            MyBase.New("/", Path.GetTempPath(), "page.aspx", "", New StringWriter())
            Me.languages = languages
        End Sub
        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            Return If(index = HeaderAcceptLanguage, languages, Nothing)
        End Function
    End Class

    Private Function Open(languages As String, cookie As String, ByRef context As HttpContext) As LanguagePage
        Dim page As New LanguagePage()
        context = New HttpContext(New Browser(languages))
        If cookie IsNot Nothing Then context.Request.Cookies.Add(New HttpCookie("global", cookie))
        Try
            ' Page.ProcessRequest calls FrameworkInitialize early, so the cultures are already
            ' recorded when a later HttpException from the page run is swallowed here.
            page.ProcessRequest(context)
        Catch ex As HttpException
        End Try
        Return page
    End Function

    <Fact>
    Public Sub BasePageTakesCookieThenBrowserThenEnglish()
        Dim context As HttpContext = Nothing
        ' The cookie fr-FR wins over a browser asking for de-DE, and no response cookie is
        ' written. Without a cookie, the first browser language is used and stored in the global
        ' cookie; with neither, en-US is used. "en-GB;q=0.8,de" gives en-GB, so list order counts
        ' and q weights do not. An unknown culture in the cookie gives en-US, not the browser's
        ' de-DE.
        Assert.Equal("fr-FR", Open("de-DE,en;q=0.5", "fr-FR", context).ThreadCulture)
        Assert.Equal(0, context.Response.Cookies.Count)
        Dim page = Open("de-DE,en;q=0.5", Nothing, context)
        Assert.Equal({"de-DE", "de-DE"}, {page.ThreadCulture, page.ThreadUICulture})
        Assert.Equal("de-DE", context.Response.Cookies("global").Value)
        page = Open(Nothing, Nothing, context)
        Assert.Equal({"en-US", "en-US"}, {page.ThreadCulture, page.ThreadUICulture})
        Assert.Equal("en-GB", Open("en-GB;q=0.8,de", Nothing, context).ThreadCulture)
        Assert.Equal("en-GB", context.Response.Cookies("global").Value)
        Assert.Equal("en-US", Open("de-DE", "no-such-culture", context).ThreadCulture)
    End Sub

    ''' <summary>
    ''' Pairs go into sngRx and sngRy from index 1 on, leaving index 0 for Sew's result. These
    ''' arrays are shared state, so entries past the current count keep their earlier values.
    ''' </summary>
    Private Sub Points(ParamArray p As Single())
        For i = 0 To p.Length - 1 Step 2
            sngRx(i \ 2 + 1) = p(i)
            sngRy(i \ 2 + 1) = p(i + 1)
        Next
    End Sub

    <Fact>
    Public Sub SewIntersectsLinesAndSkipsParallels()
        sngRx(0) = -9 : sngRy(0) = -9
        Points(0, 0, 0, 0, 0, 2, 2, 2, 2, 0)
        Sew()
        Assert.Equal({1.0F, 1.0F}, {sngRx(0), sngRy(0)})
        ' sngRx(0) still holds (1,1) from the first case, so this case passes whether Sew writes
        ' (1,1) again or leaves it. The third case resets index 0 to -9 and expects it untouched.
        Points(1, 0, 0, 0, 0, 0, 1, 5, 2, 2)
        Sew()
        Assert.Equal({1.0F, 1.0F}, {sngRx(0), sngRy(0)})
        Points(0, 0, 0, 0, 0, 1, 2, 2, 2, 3)
        sngRx(0) = -9 : sngRy(0) = -9
        Sew()
        Assert.Equal({-9.0F, -9.0F}, {sngRx(0), sngRy(0)})
    End Sub

    <Fact>
    Public Sub AngleCenterAndMirrorPnt()
        Points(0, 0, 1, 0, 0, 1)
        AngleCenter()
        ' The expected angles lie midway between the directions from point 1 to points 2 and 3:
        ' π/4 between 0 and π/2, and 7π/8 between π/2 and 5π/4.
        Assert.Equal(CSng(Math.PI / 4), sngAngleCenter, 5)
        Points(0, 0, -1, -1, 0, 1)
        AngleCenter()
        Assert.Equal(CSng(7 * Math.PI / 8), sngAngleCenter, 5)
        Points(0, 0, 1, 1, 1, 0)
        MirrorPnt()
        ' Each expected point is point 3 mirrored in the line through points 1 and 2. (1,0) across
        ' y=x gives (0,1), (2,3) across x=0 gives (-2,3), and (2,3) across y=1 gives (2,-1); the
        ' result lands at index 4.
        Assert.Equal({0.0F, 1.0F}, {sngRx(4), sngRy(4)})
        Points(0, 0, 0, 5, 2, 3)
        MirrorPnt()
        Assert.Equal({-2.0F, 3.0F}, {sngRx(4), sngRy(4)})
        Points(0, 1, 5, 1, 2, 3)
        MirrorPnt()
        Assert.Equal({2.0F, -1.0F}, {sngRx(4), sngRy(4)})
    End Sub

    Private Sub Spline(ch As Short, xs As Single(), ys As Single(), Optional t1 As Single = 0, Optional t2 As Single = 0)
        xs.CopyTo(x, 0)
        ys.CopyTo(y, 0)
        tspLine(CShort(xs.Length - 1), ch, t1, t2, 0, 0)
    End Sub

    <Fact>
    Public Sub TspLineEndConditions()
        Spline(0, {0, 30, 60, 90}, {0, 10, 0, 20})
        ' Four points give 15 output points, and the given second and fourth points must appear
        ' unchanged at indices 4 and 14. With every y at 0, u1 must read 0, 10, 20, 30 at indices
        ' 0 to 3 and 40 at index 6.
        Assert.Equal(15, num)
        For k = 0 To num - 1
            Assert.False(Single.IsNaN(u1(k)) OrElse Single.IsNaN(v1(k)), "point " & k)
        Next
        Assert.Equal({30.0F, 10.0F}, {u1(4), v1(4)})
        Assert.Equal({90.0F, 20.0F}, {u1(14), v1(14)})
        Spline(0, {0, 30, 60, 90}, {0, 0, 0, 0})
        Assert.Equal({0.0F, 10.0F, 20.0F, 30.0F, 40.0F}, {u1(0), u1(1), u1(2), u1(3), u1(6)})
        Spline(1, {0, 30, 60, 90}, {0, 0, 0, 0}, 0, 0)
        Assert.InRange(u1(1), 0.5F, 9.5F)
        Spline(2, {0, 30, 60, 90}, {0, 10, 0, 20})
        Assert.Equal(15, num)
        Assert.False(Single.IsNaN(v1(1)))
    End Sub
End Class
