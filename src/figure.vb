Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.SessionState
Imports System.Drawing.Imaging
Imports System
Imports System.IO
Imports System.Data.SqlClient
Imports System.Web.HttpServerUtility

''' <summary>
''' Turns landmark pixel distances from two text files into body measurements. The results are in
''' the same unit as myHeight.
''' </summary>
Public Class figure
    ''' <summary>
    ''' Path prefix for the input files. mySizeCalc appends "_z_6.ln" for the front view and
    ''' "_b_6.ln" for the back view.
    ''' </summary>
    Private Property _myOpen As String
    ''' <summary>
    ''' Height as text. mySizeCalc converts it implicitly to Single and throws if it is not numeric.
    ''' It scales every pixel value and chooses the trouser-length formula.
    ''' </summary>
    Public myHeight As String
    Public myWeight As String
    ''' <summary>
    ''' Map from landmark name to pixel value. Each mySizeCalc call rebuilds it from both files.
    ''' </summary>
    Private Property _myNameValue As Dictionary(Of String, Single)

    ''' <summary>
    ''' Output map from measurement name to a value rounded to two decimals. Each call replaces it
    ''' with a new dictionary, so read it after mySizeCalc returns.
    ''' </summary>
    Public mySizeDict As Dictionary(Of String, Single)

    Public Property myOpen As String
        Get
            Return _myOpen
        End Get
        Set(value As String)
            _myOpen = value
        End Set
    End Property

    Public Property myNameValue As Dictionary(Of String, Single)
        Get
            Return _myNameValue
        End Get
        Set(value As Dictionary(Of String, Single))
            _myNameValue = value
        End Set
    End Property

    Public Sub iniNew()
    End Sub
    Public Sub closeQuit()

    End Sub
    ''' <summary>
    ''' Needs myOpen and myHeight set first. It computes the two scale ratios before any
    ''' measurement, because every later section multiplies by them.
    ''' </summary>
    Public Sub mySizeCalc()
        Dim reader As StreamReader
        Dim lnstr As String
        Dim kvstr() As String

        '身上的数据字典
        _myNameValue = New Dictionary(Of String, Single)

        '正面-数据字典
        Dim path As String = _myOpen & "_z_6.ln"
        ' Code page 936 is the Simplified Chinese GBK encoding, which the Chinese landmark names
        ' need in order to decode.
        reader = New StreamReader(path, System.Text.Encoding.GetEncoding(936))

        Do
            lnstr = reader.ReadLine()
            ' Reading stops at end of file or at the first blank line, so any lines after a blank
            ' line are ignored.
            If lnstr Is Nothing Or lnstr = "" Then Exit Do
            kvstr = lnstr.Split(":")
            ' Each line is "name:value", and the second field converts implicitly to Single. A
            ' line without a colon, a non-numeric value, or a name repeated within or across the
            ' two files throws here.
            _myNameValue.Add(kvstr(0), kvstr(1))
        Loop
        reader.Close()

        '背面-数据字典
        path = _myOpen & "_b_6.ln"
        reader = New StreamReader(path, System.Text.Encoding.GetEncoding(936))

        Do
            lnstr = reader.ReadLine()
            If lnstr Is Nothing Or lnstr = "" Then Exit Do
            kvstr = lnstr.Split(":")
            _myNameValue.Add(kvstr(0), kvstr(1))
        Loop
        reader.Close()


        ' A multiplies each elliptical girth, and at 1 it leaves the girth unchanged.
        Dim A As Single = 1  '前后高方向像素比
        Dim B As Single = 1  '左右宽方向像素比

        '身高 与 体重
        Dim myH As Single = myHeight
        Dim myW As Single = myWeight
        Dim myBMI As Single = Math.Round(CSng(myWeight) / (0.0001 * myH * myH), 2)

        Dim myChestGirth, myHipGirth As Single
        Dim sB As Single = 1.32     '角-弧换算
        Dim valuePix As Single = 0  '对应的距离
        mySizeDict = New Dictionary(Of String, Single)

        Dim zRatio, cRatio, mySizeValuePix, myD2 As Single
        Dim d1, d2, mySizeValue As Single

        '正面比例：身高 / 参考线
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            ' zRatio converts front-view pixels to height units. For example, a height of 170 and
            ' a 参考线 of 850 px give 0.2 per pixel. If the key is absent, zRatio stays 0 and every
            ' front measure becomes 0.
            If kv.Key = "参考线" Then
                zRatio = myH / Math.Abs(kv.Value)
                Exit For
            End If
        Next

        '侧面比例：身高 / 身高2
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            ' cRatio does the same for side-view distances, using the 身高2 landmark as the full
            ' height.
            If kv.Key = "身高2" Then
                cRatio = myH / Math.Abs(kv.Value)
                Exit For
            End If
        Next

        '胸围
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            ' There is no Exit For because two keys are needed. A missing key leaves its variable
            ' holding the value from an earlier section.
            If kv.Key = "前胸宽" Then mySizeValuePix = Math.Abs(kv.Value) * zRatio
            If kv.Key = "侧胸宽" Then myD2 = Math.Abs(kv.Value) * cRatio
        Next

        ' Halving the two widths gives semi-axes. The larger always becomes d1, so the argument
        ' order to Ellips.getGirth stays fixed whichever view is wider. For example, widths 32 and
        ' 24 give d1 16 and d2 12.
        d1 = Math.Max(mySizeValuePix, myD2) / 2
        d2 = Math.Min(mySizeValuePix, myD2) / 2

        mySizeValue = Ellips.getGirth(d2, d1) * A
        mySizeDict.Add("胸围", Math.Round(mySizeValue, 2))
        ' Chest and hip girths are kept because the arm and crotch values below are proportions of
        ' them.
        myChestGirth = mySizeValue


        '--腰围
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            ' As with the chest, a missing waist key silently reuses the chest-section value.
            If kv.Key = "前中腰" Then mySizeValuePix = Math.Abs(kv.Value) * zRatio
            If kv.Key = "侧中腰" Then myD2 = Math.Abs(kv.Value) * cRatio
        Next

        d1 = Math.Max(mySizeValuePix, myD2) / 2
        d2 = Math.Min(mySizeValuePix, myD2) / 2

        mySizeValue = Ellips.getGirth(d2, d1) * A
        mySizeDict.Add("中腰", Math.Round(mySizeValue, 2))


        '----臀
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "前臀围" Then mySizeValuePix = Math.Abs(kv.Value) * zRatio
            If kv.Key = "侧臀围" Then myD2 = Math.Abs(kv.Value) * cRatio
        Next

        d1 = Math.Max(mySizeValuePix, myD2) / 2
        d2 = Math.Min(mySizeValuePix, myD2) / 2
        '臀围
        mySizeValue = Ellips.getGirth(d2, d1) * A
        mySizeDict.Add("臀围", Math.Round(mySizeValue, 2))
        myHipGirth = mySizeValue

        '------------秋衣类

        '肩宽，按胸围比例
        If myChestGirth <= 80 Then mySizeValue = myChestGirth * 0.51
        If myChestGirth > 80 And myChestGirth <= 85 Then mySizeValue = myChestGirth * 0.5
        If myChestGirth > 85 And myChestGirth < 90 Then mySizeValue = myChestGirth * 0.48
        If myChestGirth >= 90 And myChestGirth <= 95 Then mySizeValue = myChestGirth * 0.45
        If myChestGirth > 95 And myChestGirth <= 100 Then mySizeValue = myChestGirth * 0.45
        If myChestGirth > 100 And myChestGirth <= 105 Then mySizeValue = myChestGirth * 0.45
        If myChestGirth > 105 And myChestGirth <= 110 Then mySizeValue = myChestGirth * 0.43
        If myChestGirth > 110 Then mySizeValue = myChestGirth * 0.41

        '肩宽
        '用公式计算
        '前肩宽-参考线
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "前肩宽" Then mySizeValuePix = Math.Abs(kv.Value) * zRatio
            ' Both values are scaled by zRatio, so sSOH below equals the raw pixel ratio of front
            ' shoulder to reference line.
            If kv.Key = "参考线" Then myD2 = Math.Abs(kv.Value) * zRatio
        Next


        '以下用SOH公式
        Dim sSOH As Single
        '侧面距离=ab，ac=ab，曲线距离，弧度sAsinSoh/3.1415926*180
        Dim mySizeValuec, mySizeValueb, mySizeValueC2, sAsinSoh As Single

        sSOH = 0.238
        sSOH = mySizeValuePix / myD2

        '存储一个肩高比
        mySizeDict.Add("前肩高比", Math.Round(sSOH, 2))
        mySizeValue = mySizeValue
        mySizeValuec = 7.5    '后中到-侧面参考线距离是一个固定值
        mySizeValueb = mySizeValuePix + 4

        ' Treats b as a chord and c = 7.5 as the arc height, giving the circle radius R = c/2 +
        ' b²/(8c). For example, b = 40 gives R = 3.75 + 1600/60 ≈ 30.42.
        mySizeValueC2 = mySizeValuec / 2 + (mySizeValueb ^ 2) / (8 * mySizeValuec)
        ' The central angle is 2·asin(b/2R). With b = 40, 2·asin(0.6575) ≈ 1.435 rad, which is
        ' about 82.2° after the next line.
        sAsinSoh = 2 * Math.Asin(mySizeValueb / 2 / mySizeValueC2)
        sAsinSoh = 180 * sAsinSoh / Math.PI

        '弧长 = 圆周率 * 半径 * sAsinSoh/180
        mySizeValue = Math.PI * mySizeValueC2 * sAsinSoh / 180
        mySizeDict.Add("肩宽", Math.Round(mySizeValue, 2))


        '左前袖长
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            ' Stops at the first match. If the key is absent, the front-shoulder pixel value
            ' carries into 左袖长.
            If kv.Key = "左前袖长" Then
                mySizeValuePix = Math.Abs(kv.Value) * zRatio
                Exit For
            End If
        Next
        mySizeDict.Add("左袖长", Math.Round(mySizeValuePix, 2))

        '右前袖长
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "右前袖长" Then
                mySizeValuePix = Math.Abs(kv.Value) * zRatio
                Exit For
            End If
        Next
        mySizeDict.Add("右袖长", Math.Round(mySizeValuePix, 2))


        '衣长 秋衣
        mySizeValue = 0.5 * (myH / 7 * 6) - 2
        mySizeDict.Add("后衣长", Math.Round(mySizeValue, 2))

        '胸围*0.32
        mySizeValue = myChestGirth * 0.32
        ' For example, a chest of 90 gives 28.8, and the next value, 0.46 × 90, gives 41.4.
        mySizeDict.Add("上臂围", Math.Round(mySizeValue, 2))

        '胸围 * 0.46
        mySizeValue = myChestGirth * 0.46
        mySizeDict.Add("臂根围", Math.Round(mySizeValue, 2))

        '裤腰
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "前裤腰" Then mySizeValuePix = Math.Abs(kv.Value) * zRatio
            If kv.Key = "侧裤腰" Then myD2 = Math.Abs(kv.Value) * cRatio
        Next

        d1 = Math.Max(mySizeValuePix, myD2) / 2
        d2 = Math.Min(mySizeValuePix, myD2) / 2

        mySizeValue = Ellips.getGirth(d2, d1) * A
        mySizeDict.Add("裤腰", Math.Round(mySizeValue, 2))


        '横裆=臀围*0.58
        mySizeValue = myHipGirth * 0.58
        ' For example, a hip of 95 gives 55.1.
        mySizeDict.Add("横裆", Math.Round(mySizeValue, 2))

        '裤长
        If myH <= 170 Then
            mySizeValue = myH / 7 * 4 - 0.5
        Else
            mySizeValue = myH / 7 * 4 - 2
        End If
        mySizeDict.Add("裤长", Math.Round(mySizeValue, 2))
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            ' Side-view lengths use cRatio and are added only when their key exists, so readers of
            ' mySizeDict cannot assume these names are present.
            If kv.Key = "通裆" Then
                mySizeValuePix = Math.Abs(kv.Value) * cRatio
                mySizeValue = mySizeValuePix
                mySizeDict.Add("通裆", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '前后腰差
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "前后腰差" Then
                mySizeValuePix = Math.Abs(kv.Value) * cRatio
                mySizeValue = mySizeValuePix
                mySizeDict.Add("前后腰差", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '后节长
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "后节长" Then
                mySizeValuePix = Math.Abs(kv.Value) * cRatio
                mySizeValue = mySizeValuePix
                mySizeDict.Add("后节长", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '前节长
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "前节长" Then
                mySizeValuePix = Math.Abs(kv.Value) * cRatio
                mySizeValue = mySizeValuePix
                mySizeDict.Add("前节长", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '前后节差
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "前后节差" Then
                mySizeValuePix = Math.Abs(kv.Value) * cRatio
                mySizeValue = mySizeValuePix
                mySizeDict.Add("前后节差", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '后背角
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "后背角" Then
                ' Angles and shoulder slopes are stored as absolute raw values with no ratio
                ' applied.
                mySizeValuePix = Math.Abs(kv.Value)
                mySizeValue = mySizeValuePix
                mySizeDict.Add("后背角", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '后臀角
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "后臀角" Then
                mySizeValuePix = Math.Abs(kv.Value)
                mySizeValue = mySizeValuePix
                mySizeDict.Add("后臀角", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '左肩斜
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "左肩斜" Then
                mySizeValuePix = Math.Abs(kv.Value)
                mySizeValue = mySizeValuePix
                mySizeDict.Add("左肩斜", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


        '右肩斜
        For Each kv As KeyValuePair(Of String, Single) In _myNameValue
            If kv.Key = "右肩斜" Then
                mySizeValuePix = Math.Abs(kv.Value)
                mySizeValue = mySizeValuePix
                mySizeDict.Add("右肩斜", Math.Round(mySizeValue, 2))
                Exit For
            End If
        Next


    End Sub


End Class
