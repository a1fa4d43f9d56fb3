' Holds the program's shared drawing state (scale factors, canvas size, pens, brushes, transform
' matrices, selection and move indices, plot buffers) and a few geometry routines that pass data
' through the public sngRx/sngRy and x/y/u1/v1 arrays rather than through parameters. Sew finds
' where two lines cross, using Interf to choose the formula. AngleCenter and MirrorPnt read the
' same sngRx/sngRy slots, and MirrorPnt writes a reflected point into slot 4, which Sew reads as
' the far end of its first line. tspLine fits a chord-length cubic spline through x/y and fills
' u1/v1 with sampled points, leaving their count in num. Callers must load the input slots before
' each call, and each call overwrites the outputs of the previous one.
Imports System.Drawing

Module modParam

    Public gloBrand As String = "品牌"
    Public gloMTM As String = "upper"
    Public strUnit As String   '单位

    '长袖，夹袖，大身
    Public sng3Neck7 As Single = 0.1      '3号 箱围尺寸       -0.1
    Public sng2Neck7 As Single = 0.18              ' 2号 箱围尺寸
    Public sng1Xiong As Single = 0.5               ' 1号 箱围尺寸

    '裤子和裙子的设定
    Public sng2XiongS1 As Single = 0.06            ' 2号 腰围尺寸离开C_LINE_1
    Public sng2XiongS2 As Single = 0.02            ' 2号 腰围尺寸离开C_LINE_25
    Public boo1ZhongyaoR As Boolean = False        ' 1号 是否需要在右侧出现中腰的点
    Public boo1ZhongyaoL As Boolean = False        ' 1号 是否需要在左侧出现中腰的点
    Public sng1ZhongyaoS As Single = 0.08          ' 1号 中腰向下的尺寸
    Public sng1Zhongyao As Single = 0.65           ' 1号 中腰横档尺寸
    Public sng2ZhongyaoS1 As Single = 0.12         ' 2号 中腰尺寸离开C_LINE_7
    Public sng2ZhongyaoS2 As Single = 0.01         ' 2号 中腰尺寸离开C_LINE_25
    Public boo3ZhongyaoR As Boolean = False        ' 3号 是否需要在右侧出现中腰的点
    Public boo3ZhongyaoL As Boolean = False        ' 3号 是否需要在左侧出现中腰的点
    Public sng3ZhongyaoS As Single = 0.08          ' 3号 中腰向下的尺寸
    Public boo1KuyaoR As Boolean = False           ' 1号 是否需要在右侧出现裤腰的点
    Public boo1KuyaoL As Boolean = False           ' 1号 是否需要在左侧出现裤腰的点
    Public sng1KuyaoS As Single = 0.08             ' 1号 裤腰向下的尺寸
    Public sng2KuyaoS1 As Single = 0.08            ' 2号 裤腰尺寸离开C_LINE_7
    Public sng2KuyaoS2 As Single = 0.02            ' 2号 裤腰尺寸离开C_LINE_25
    Public boo3KuyaoR As Boolean = False           ' 3号 是否需要在右侧出现裤腰的点
    Public boo3KuyaoL As Boolean = False           ' 3号 是否需要在左侧出现裤腰的点
    Public sng3KuyaoS As Single = 0.08             ' 3号 裤腰向下的尺寸
    Public boo1HipR As Boolean = False             ' 1号 是否需要在右侧出现臀围的点
    Public boo1HipL As Boolean = False             ' 1号 是否需要在左侧出现臀围的点
    Public sng1HipS As Single = 0.08               ' 1号 臀围向下的尺寸
    Public sng2HipS1 As Single = 0.08              ' 2号 臀围尺寸离开C_LINE_20
    Public sng2HipS2 As Single = 0.02              ' 2号 臀围尺寸离开C_LINE_24
    Public boo3HipR As Boolean = False             ' 3号 是否需要在右侧出现臀围的点
    Public boo3HipL As Boolean = False             ' 3号 中腰是否需要在左侧出现臀围的点
    Public sng3HipS As Single = 0.08               ' 3号 裤腰向下的尺寸
    Public sng1HengdangS As Single = 0.06          ' 1号 横裆向下的尺寸
    Public sng1Knee As Single = 0.06               ' 1号 膝盖向下的尺寸
    Public sng1Xiaotui As Single = 0.06            ' 1号 小腿底边向上的尺寸
    Public sng2HengdangS1 As Single = 0.06         ' 2号 横裆向下的尺寸
    Public sng2HengdangS2 As Single = 0.06         ' 2号 横裆尺寸离开C_LINE_24
    Public sng2Knee1 As Single = 0.06              ' 2号 膝盖向下的尺寸
    Public sng2Knee2 As Single = 0.19              ' 2号 膝盖尺寸离开C_LINE_24
    Public sng2Xiaotui As Single = 0.12            ' 2号 小腿底边向上的尺寸
    Public sng3HengdangS As Single = 0.06          ' 3号 横裆向下的尺寸
    Public sng3Knee As Single = 0.06               ' 3号 膝盖向下的尺寸
    Public sng3Xiaotui As Single = 0.06            ' 3号 小腿底边向上的尺寸

    Public sngScale As Single = 1000  '比例尺
    Public sngInch As Single = 2.54 '厘米转化为英寸

    Public sngScaleAidX As Single = 1     ' 辅助横向比例尺
    Public sngScaleAidY As Single = 1    ' 辅助纵向比例尺

    '+++(Scale)创建世界变换组合矩阵+++
    Public scaleMatrix As New Drawing2D.Matrix
    Public sngscaleMatrix As Single = 0.02
    ' 控制点移动量
    Public sngMoveCir As Single = 0.08 * sngScale
    Public pathSelectBlock As New Drawing2D.GraphicsPath
    '画布大小
    Public intPicMainL As Integer = 5
    Public intPicMainT As Integer = 73
    Public intPicMainW As Integer = 1200
    Public intPicMainH As Integer = 700
    Public intPicMainLength As Integer = 1920
    Public intPicMainWidth As Integer = 1080

    Public designGraphic As Graphics  ' 设计图形
    Public backGraphic As Graphics    ' 背景图片
    Public backPhotoX As Integer      ' 背景图片
    Public backPhotoY As Integer      ' 背景图片
    Public sngPhotoScreenX As Single  ' 背径图片－缩放
    Public sngPhotoScreenY As Single  ' 背径图片－缩放
    Public intOldFun As Integer
    Public pntZoom As Point
    Public pntPicE As Point
    Public screenXw As Short
    Public screenYh As Short
    Public intEXLminus As Integer
    Public intEYLminus As Integer

    Public myPenSelect As New Pen(Color.Blue, 5)
    Public myPen As New Pen(Color.Gold, 2)
    Public myPen2 As New Pen(Color.Blue, 2)
    Public myPenAid As New Pen(Color.Red, 1)
    Public myPenGrade As New Pen(Color.Yellow, 1)
    Public myBrushGreen As SolidBrush = New SolidBrush(Color.Green)
    Public myBrushGrade As SolidBrush = New SolidBrush(Color.Yellow)
    Public penGrade() As Pen
    '备注文字
    Public intTextYarn As Integer = 0
    Public intTextANNO As Integer = 1
    Public family As New FontFamily("宋体")
    Public myfontStyle As Integer = 0
    Public format As StringFormat = StringFormat.GenericDefault
    Public translateMatrix As New Drawing2D.Matrix
    Public strMTMabc As String               ' 每码间距表
    Public sngMTMpm As Single                ' 每码间距乘数
    Public intMTMpnt(2) As Integer           ' 每码间距指定点
    Public sngMTMshare(2) As Single          ' 每码间距均摊数
    Public intMTMpntNum As Integer           ' 生成必需要的点数
    Public sngArea() As Single          ' 块号放置的位置
    Public intPntNum() As Integer       ' 缩放点数
    Public strPntNum(,) As String      ' 存放可以还没有写入的点的字符数
    Public pntPntNum(,) As Point        ' 结合点三个点的数组,点+线+块
    Public pathPntNum(,) As Drawing2D.GraphicsPath   ' 点+线
    Public intTempPiece As Integer    ' 临时变量 - 第几片的标识号
    Public intTempLine As Integer     ' 临时变量 - 第几条线
    Public intTempPoint As Integer     ' 临时变量 - 第几个点
    Public intMovePiece As Integer  ' 移动中的点号－块号
    Public intMoveLine As Integer   ' 移动中的点号－线号
    Public intMovePoint As Integer    ' 移动中的点号－点号
    Public sngValue As Single         '用于插入时  点
    Public pntBlockCenter As PointF     ' 旋转中心
    Public pntBlockRotate() As Point    ' 对象旋转
    Public strAuthor As String
    '客户端的信息
    Public strGlobalSTYLE As String = "SAMPLEUSER"
    Public strGlobalAUTHOR As String = "SAMPLEUSER"
    Public strGlobalVERTION As String = "2009"

    Public strGlobalRulTable As String
    Public strSavePath As String           '放款 存档 截图的地址
    Public strOpenSaveTemp As String       '打开或保存临时的时候文件的路径
    Public strRedoPath As String = "C:\WINDOWS\Temp\"       '放置redo文件的目录
    Public intRedoTimes As Integer = 20               '放置允许redo文件的存储文件个数
    Public intRedoNow As Integer = -1                 '现在的redo文件的个数
    Public strMarkerGenCate As String = "ALL"
    Public intBlockMerger As Integer        ' 块归拢变量（非0归拢开始，－1归拢取消）

    Public strBrand As String
    Public intMarkerGenSize() As Integer
    Public intLayerP As Integer        ' 将要成批输出的快插入层 0－据块，1－工艺 2－标注

    Public strBundleA As String = "一件一方向"
    Public booSQL As Boolean = False
    Public strAllFormula As String
    Public sngAllFormulaResult As Single
    Public sngAngleCenter As Single          ' 线段上的会经线（长度1/2）的角度

    Public intPltPntNum(500) As Integer        ' 次数     ( WZ2
    Public strPltPntA(500, 680) As String      ' 点的状态 ( WZ2
    Public sngPltX(500, 680) As Single         ' 点的X坐标  ( WZ2
    Public sngPltY(500, 680) As Single         ' 点的y坐标  ( WZ2
    Public sngCurveX(500, 680) As Single       ' Curve的点的X坐标
    Public sngCurveY(500, 680) As Single       ' Curve的点的Y坐标
    Public intCurvePnt(500) As Integer         ' Curve的次数
    Public sngRotateAt As Single = 30

    Public intModiSort As Short = 0
    Public intMove As Short = 2
    Public intPolyXSort As Short = 1


    Public pathBlockRotate As New Drawing2D.GraphicsPath      '旋转时候的路径
    ''' <summary>
    ''' Point slots shared by the geometry routines: Sew reads 1, 3, 4 and 5 and writes 0;
    ''' AngleCenter reads 1, 2 and 3; MirrorPnt reads 1, 2 and 3 and writes 4.
    ''' </summary>
    Public sngRx(5) As Single
    Public sngRy(5) As Single
    ''' <summary>
    ''' Knots read by tspLine at indices 0 to n, so a spline can have at most 100 segments.
    ''' </summary>
    Public x(100) As Single
    Public y(100) As Single


    ''' <summary>
    ''' First line runs from slot 1 to slot 4, second from slot 3 to slot 5; the crossing point of
    ''' the two infinite lines goes to slot 0.
    ''' </summary>
    Public Sub Sew()

        Dim x1, y1, x2, y2, x3, y3, x4, y4 As Single
        x1 = sngRx(1) : y1 = sngRy(1) : x2 = sngRx(4)
        y2 = sngRy(4) : x3 = sngRx(3) : y3 = sngRy(3)
        x4 = sngRx(5) : y4 = sngRy(5)
        Dim dx, dy As Single
        Dim lx, ly As Single
        Dim rx, ry As Single
        ' Direction vectors of the two lines, which are all Interf needs to classify the pair.
        lx = x2 - x1 : ly = y2 - y1 : dx = x4 - x3 : dy = y4 - y3
        Select Case Interf(lx, ly, dx, dy)
            Case 1          '不相交
                Exit Sub
            Case 2          '一条直线与x平行
                rx = x1
                ' First line is vertical (no x change), so the crossing has its x and y comes from
                ' the second line's equation.
                ry = dy / dx * (rx - x3) + y3
            Case 3          '另一条直线与x平行
                rx = x3
                ry = ly / lx * (rx - x1) + y1
            Case 4
                ' Equates the two point-slope forms. Example: (0,0)-(2,2) against (0,2)-(2,0)
                ' gives rx = (2-0+0-0)/(1-(-1)) = 1, then ry = 1.
                rx = (y3 - y1 + ly / lx * x1 - dy / dx * x3) / (ly / lx - dy / dx)
                ry = ly / lx * (rx - x1) + y1
        End Select
        ' When Interf returns 1 the Sub exits above, so slot 0 keeps whatever it held before.
        sngRx(0) = rx
        sngRy(0) = ry
    End Sub

    ''' <summary>
    ''' Returns 1 when the lines cannot cross (both vertical, both horizontal, or equal slopes), 2
    ''' when only the first is vertical, 3 when only the second is, and 4 otherwise; the checks run
    ''' in that order, so the slope division below never sees a zero x change. The arguments are
    ''' only read.
    ''' </summary>
    Public Function Interf(ByRef Dxa As Single, ByRef Dya As Single, ByRef Dxb As Single, ByRef Dyb As Single) As Integer
        If (Dxa = 0 And Dxb = 0) Then 'AB与CD都与x平行，不相交
            Return 1
        End If
        If (Dya = 0 And Dyb = 0) Then
            Return 1
        End If
        ' Equal slopes means parallel or coincident; both count as no crossing.
        If (Dxa <> 0 And Dxb <> 0) Then
            If Dya / Dxa = Dyb / Dxb Then
                Return 1 'AB、Cd与x所成角度一样，平行，不能相交
            End If
        End If
        If (Dxa = 0 And Dxb <> 0) Then 'Ab与x平行，Cd与x不平行
            Return 2
        End If
        If (Dxb = 0 And Dxa <> 0) Then 'Cd与x平行，Ab与x不平行
            Return 3
        End If
        Return 4 'Ab、Cd都不与x平行，但与x成角不同，判断是否在同侧
    End Function

    ''' <summary>
    ''' Stores in sngAngleCenter, in radians, the mean of the directions from point 1 to point 2 and
    ''' from point 1 to point 3.
    ''' </summary>
    Public Sub AngleCenter()

        Dim dblAD, dblBD As Single         ' 计算会经线的两端点

        ' 计算反正玹值
        Dim AB As Single, temp As Single

        AB = Math.Sqrt(Math.Pow((sngRx(1) - sngRx(2)), 2) + Math.Pow((sngRy(1) - sngRy(2)), 2))
        ' Asin of |dy|/length gives an angle in 0..π/2; the branches below move it into its
        ' quadrant over 0..2π using the signs of the x and y differences.
        temp = Math.Asin(Math.Abs(sngRy(2) - sngRy(1)) / AB)
        If sngRx(2) >= sngRx(1) Then
            If sngRy(2) >= sngRy(1) Then
                temp = temp
            Else
                temp = 2 * Math.PI - temp
            End If
        End If
        If sngRx(2) < sngRx(1) Then
            If sngRy(2) >= sngRy(1) Then
                temp = Math.PI - temp
            Else
                temp = Math.PI + temp
            End If
        End If

        dblAD = Math.Asin(1 / 2)
        dblBD = Math.Sqrt(Math.Pow((sngRx(1) - sngRx(3)), 2) + Math.Pow((sngRy(1) - sngRy(3)), 2))
        dblAD = Math.Asin(Math.Abs(sngRy(3) - sngRy(1)) / dblBD)
        If sngRx(3) >= sngRx(1) Then
            If sngRy(3) >= sngRy(1) Then
                dblAD = dblAD
            Else
                dblAD = 2 * Math.PI - dblAD
            End If
        End If
        If sngRx(3) < sngRx(1) Then
            If sngRy(3) >= sngRy(1) Then
                dblAD = Math.PI - dblAD
            Else
                dblAD = Math.PI + dblAD
            End If
        End If

        ' Example: point 1 (0,0), point 2 (1,0), point 3 (0,1) gives 0 and π/2, so the stored
        ' value is π/4.
        sngAngleCenter = (dblAD + temp) / 2

    End Sub

    ' 计算Mirror的点和反射的点

    Public Sub MirrorPnt()
        '反射的点

        If Math.Round(sngRx(1), 0) <> Math.Round(sngRx(2), 0) And Math.Round(sngRy(1), 0) <> Math.Round(sngRy(2), 0) Then
            Dim k, b, a As Single

            ' Slope taken with y negated, so the line is Y = kx + b in a y-up frame where Y = -y.
            k = -(sngRy(1) - sngRy(2)) / (sngRx(1) - sngRx(2))
            b = -sngRy(1) - k * sngRx(1)
            a = 1
            ' Reflects point 3 across kx - Y + b = 0. Example: points (0,0) and (2,2) give k = -1,
            ' b = 0, and point (2,0) maps to x = 0.
            sngRx(4) = ((a ^ 2 - k ^ 2) * sngRx(3) - 2 * k * a * sngRy(3) - 2 * k * a * b) / (a ^ 2 + k ^ 2)
            ' The segment from point 3 to its image is perpendicular to the line, which in screen
            ' y gives a slope of 1/k; the example above gives y = (0-2)/(-1) = 2, so the image is
            ' (0,2).
            sngRy(4) = a * (sngRx(4) - sngRx(3)) / k + sngRy(3)
        End If

        ' Points 1 and 2 share a rounded x, so the line is vertical and only x is mirrored about
        ' x1.
        If Math.Round(sngRx(1), 0) = Math.Round(sngRx(2), 0) Then
            sngRx(4) = -sngRx(3) + 2 * sngRx(1)
            sngRy(4) = sngRy(3)
        End If

        ' Horizontal line: only y is mirrored about y1. If both rounded coordinates match, this
        ' runs after the vertical branch and its values are the ones kept.
        If Math.Round(sngRy(1), 0) = Math.Round(sngRy(2), 0) Then
            sngRy(4) = -sngRy(3) + 2 * sngRy(1)
            sngRx(4) = sngRx(3)
        End If
    End Sub

    ''' <summary>
    ''' Euclidean length, used by tspLine as the chord length of each segment.
    ''' </summary>
    Public Function hypot(ByVal x As Single, ByVal y As Single)
        Return Math.Sqrt(x * x + y * y)
    End Function
    ''' <summary>
    ''' Spline samples written by tspLine from index 0 up to num-1; every sample of one call must
    ''' fit within index 4000.
    ''' </summary>
    Public u1(4000) As Single
    Public v1(4000) As Single
    Public num As Short

    ''' <summary>
    ''' Finds the tangent at each knot by solving a tridiagonal system, then samples each segment as
    ''' a cubic. ch selects the end conditions (0 estimates the end slopes, 1 takes tx1/ty1/tx2/ty2,
    ''' 2 and 3 use slope-free end rows). Consecutive knots must differ, since every chord length is
    ''' a divisor; ch 0 and 3 also read x(n-2), so they need n of at least 2.
    ''' </summary>
    Sub tspLine(ByVal n As Short, ByVal ch As Short, ByVal tx1 As Single, ByVal tx2 As Single, ByVal ty1 As Single, ByVal ty2 As Single)
        Dim aa(100) As Single, bb(100) As Single, cc(100) As Single
        Dim dd(100) As Single, h(100) As Single, hx(100) As Single
        Dim w1(100) As Single, w2(100) As Single
        Dim xx As Single, yy As Single, q As Single, v As Single, qc As Single, vc As Single, i As Single
        Dim mx(100) As Single
        Dim my(100) As Single
        Dim dx(3) As Single
        Dim dy(3) As Single
        Dim j As Short
        num = 0
        ' h(j) is the length of the chord from knot j-1 to knot j and is the curve parameter range
        ' of segment j.
        For j = 1 To n
            h(j) = hypot(x(j) - x(j - 1), y(j) - y(j - 1))
        Next j
        If ch = 0 Then
            ' Slope at knot 0 of the quadratic through the first three knots, from divided
            ' differences; the block below does the same at knot n. The parameters are ByVal, so
            ' these values last only for this call.
            dx(0) = (x(1) - x(0)) / h(1)
            dx(1) = (x(2) - x(1)) / h(2)
            dx(2) = (dx(1) - dx(0)) / (h(2) + h(1))
            tx1 = dx(0) - dx(2) * h(1)
            dy(0) = (y(1) - y(0)) / h(1)
            dy(1) = (y(2) - y(1)) / h(2)
            dy(2) = (dy(1) - dy(0)) / (h(2) + h(1))
            ty1 = dy(0) - dy(2) * h(1)

            dx(0) = (x(n) - x(n - 1)) / h(n)
            dx(1) = (x(n - 1) - x(n - 2)) / h(n - 1)
            dx(2) = (dx(0) - dx(1)) / (h(n) + h(n - 1))
            tx2 = dx(0) + dx(2) * h(n)
            dy(0) = (y(n) - y(n - 1)) / h(n)
            dy(1) = (y(n - 1) - y(n - 2)) / h(n - 1)
            dy(2) = (dy(0) - dy(1)) / (h(n) + h(n - 1))
            ty2 = dy(0) + dy(2) * h(n)
        End If
        Select Case ch
            ' Clamps the end slopes. Row 0 reduces to m = (tx1, ty1) and row n to m = (tx2, ty2),
            ' as derivatives per unit of chord length. ch = 0 takes these rows with the end slopes above.
            Case 0, 1
                aa(0) = 1
                cc(0) = 0
                dd(0) = tx1
                hx(0) = ty1
                aa(n) = 1
                bb(n) = 0
                dd(n) = tx2
                hx(n) = ty2
            ' Rows 2m0 + m1 = 3Δ/h and m(n-1) + 2m(n) = 3Δ/h make the second derivative zero at
            ' both ends.
            Case 2
                aa(0) = 2
                cc(0) = 1
                dd(0) = 3 * (x(1) - x(0)) / h(1)
                hx(0) = 3 * (y(1) - y(0)) / h(1)
                aa(n) = 2
                bb(n) = 1
                dd(n) = 3 * (x(n) - x(n - 1)) / h(n)
                hx(n) = 3 * (y(n) - y(n - 1)) / h(n)
            ' Same row shape as case 2, with a term from the neighbouring chord added to each
            ' end's right side.
            Case 3
                aa(0) = 2
                cc(0) = 1
                dd(0) = 3 * (x(1) - x(0)) / h(1) - (h(1) * (x(2) - x(1)) / h(2) - x(1) + x(0)) / (h(1) + h(2)) : hx(0) = 3 * (y(1) - y(0)) / h(1) - (h(1) * (y(2) - y(1)) / h(2) - y(1) + y(0)) / (h(1) + h(2))
                aa(n) = 2
                bb(n) = 1
                dd(n) = 3 * (x(n) - x(n - 1)) / h(n)
                dd(n) = dd(n) + (x(n) - x(n - 1) - h(n) * (x(n - 1) - x(n - 2)) / h(n - 1)) / (h(n) + h(n - 1))
                hx(n) = 3 * (y(n) - y(n - 1)) / h(n)
                hx(n) = hx(n) + (y(n) - y(n - 1) - h(n) * (y(n - 1) - y(n - 2)) / h(n - 1)) / (h(n) + h(n - 1))
        End Select
        ' Interior rows make the second derivative continuous at knot j: h(j+1)·m(j-1) +
        ' 2(h(j)+h(j+1))·m(j) + h(j)·m(j+1) equals the weighted chord slopes on the right.
        For j = 1 To n - 1
            aa(j) = 2 * (h(j) + h(j + 1))
            bb(j) = h(j + 1)
            cc(j) = h(j)
            dd(j) = 3 * (h(j) * (x(j + 1) - x(j)) / h(j + 1) + h(j + 1) * (x(j) - x(j - 1)) / h(j))
            hx(j) = 3 * (h(j) * (y(j + 1) - y(j)) / h(j + 1) + h(j + 1) * (y(j) - y(j - 1)) / h(j))
        Next j
        ' Forward elimination: cc becomes each row's upper coefficient divided by its reduced
        ' diagonal, one row at a time.
        cc(0) = cc(0) / aa(0)
        For j = 1 To n - 1
            aa(j) = aa(j) - bb(j) * cc(j - 1)
            cc(j) = cc(j) / aa(j)
        Next j
        ' After the loop j equals n, so this subtracts using cc(n-1) and completes elimination on
        ' the last row; for n = 1 the loop does not run and j is 1, giving cc(0).
        aa(n) = aa(n) - bb(n) * cc(j - 1)
        w1(0) = dd(0) / aa(0)
        w2(0) = hx(0) / aa(0)
        For j = 1 To n
            w1(j) = (dd(j) - bb(j) * w1(j - 1)) / aa(j)
            w2(j) = (hx(j) - bb(j) * w2(j - 1)) / aa(j)
        Next j
        ' Back substitution: mx and my end up as the x and y tangents at every knot, per unit
        ' chord length.
        mx(n) = w1(n)
        my(n) = w2(n)
        For j = n - 1 To 0 Step -1
            mx(j) = w1(j) - cc(j) * mx(j + 1)
            my(j) = w2(j) - cc(j) * my(j + 1)
        Next j
        For j = 0 To n - 1
            ' Coefficients of x(j) + m(j)·t + q·t² + qc·t³, which reaches x(j+1) with tangent
            ' m(j+1) at t = h(j+1).
            q = (3 * (x(j + 1) - x(j)) / h(j + 1) - 2 * mx(j) - mx(j + 1)) / h(j + 1)
            qc = (2 * (x(j) - x(j + 1)) / h(j + 1) + mx(j) + mx(j + 1)) / h(j + 1) / h(j + 1)
            v = (3 * (y(j + 1) - y(j)) / h(j + 1) - 2 * my(j) - my(j + 1)) / h(j + 1)
            vc = (2 * (y(j) - y(j + 1)) / h(j + 1) + my(j) + my(j + 1)) / h(j + 1) / h(j + 1)
            i = 0

            ' Samples every 10 units of chord length. Example: a chord of 25 gives samples at 0,
            ' 10 and 20, then the exact endpoint, for 4 entries.
            Do While (i <= h(j + 1))

                xx = x(j) + ((mx(j) + (q + qc * i) * i) * i)
                yy = y(j) + ((my(j) + (v + vc * i) * i) * i)
                u1(num) = xx
                v1(num) = yy

                num = num + 1
                i = i + 10
            Loop
            ' Appending the exact knot closes each segment even when h is not a multiple of 10, so
            ' each interior knot appears twice: as this endpoint and as the next segment's i = 0
            ' sample.
            u1(num) = x(j + 1)
            v1(num) = y(j + 1)
            num = num + 1

        Next j

    End Sub

End Module
