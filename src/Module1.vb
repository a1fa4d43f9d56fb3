''' <summary>
''' Holds settings shared across the whole process, read from AppSettings when the module is first
''' used, with built-in fallbacks for the server address, the web API base and the image folder.
''' Fields initialise in textual order, so the two connection strings, which differ only in database
''' name, embed the account values declared above them. Later assignments to those fields do not
''' rebuild the strings. The module also holds the test account settings and the image file
''' extensions that are accepted.
''' </summary>
Module Module1
    Public strBaseSa As String = ConfigurationManager.AppSettings("strBaseSa")
    Public strBaseCode As String = ConfigurationManager.AppSettings("strBaseCode")
    Public strBaseName As String = "MTMzc"
    Public strBasefigure As String = "figure"
    Public strBaseIP As String = If(ConfigurationManager.AppSettings("strBaseIP"), "203.0.113.10")
    Public strConnBase As String = "Persist Security Info=True;User ID=" + strBaseSa + ";Password=" & strBaseCode & ";database=" & strBaseName & ";server=" & strBaseIP & ";Connect Timeout=10"
    Public strConnFigure As String = "Persist Security Info=True;User ID=" + strBaseSa + ";Password=" & strBaseCode & ";database=" & strBasefigure & ";server=" & strBaseIP & ";Connect Timeout=10"
    Public strWWWimg As String = "https://images.example"
    Public strWxApi As String = If(ConfigurationManager.AppSettings("strWxApi"), "https://api.weixin.qq.com")
    Public strWxImg As String = If(ConfigurationManager.AppSettings("strWxImg"), "D:\MTM\wx_img\")
    Public strTestNo As String = ConfigurationManager.AppSettings("strTestNo")
    Public strTestPwd As String = ConfigurationManager.AppSettings("strTestPwd")
    Public strImgTypes As String() = {".jpg", ".jpeg", ".png", ".gif", ".bmp"}
End Module
