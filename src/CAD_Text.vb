' Represents one CAD text entity that draws itself through GDI+, builds a rotated hit-test
' outline, opens a TextBox for in-place editing and exports itself as XML or an AutoLISP command
' string. InsertionPoint, Height, ObliqueAngle and the two-element Format array feed each of these
' paths. Draw and SetAreaPath apply the same translate, Y-flip and rotate, so the hit outline
' matches the drawn text at zoom 1. CAD_InPoint and Lisp derive the same point one Height from the
' insertion point. Editing runs GetTextBox, with SetControl placing the box, TextChanged resizing
' it and LostFocus writing the text back through the Text setter before showing the shape again.
Imports CadApplication


<Serializable()>
Public Class CAD_Text : Inherits CADDraw.BaseShape


    Public InsertionPoint As PointF  '文本插入点
    Public _Text As String ' 文本字符串
    Public Height As Single = 12 '文字高度
    Public ObliqueAngle As Single = 0 '倾斜角度
    Public FontStyle As FontStyle = FontStyle.Regular '文字效果样式

    Public FontName As String = "宋体"  '字体名称 
    ''' <summary>
    ''' Index 0 is the horizontal and index 1 the vertical alignment, each 0, 1 or 2; StringFormat
    ''' passes them straight into StringAlignment, so they mean near, center and far, and
    ''' SetAreaPath, SetControl, GetTextBox and Lisp read the same codes.
    ''' </summary>
    Public Format() As Integer = {0, 0}  '对齐方式
    ''' <summary>
    ''' Drawn in hot pink instead of the text in 修改 mode while Text is empty.
    ''' </summary>
    Public TipText As String ' 文本提示
    ''' <summary>
    ''' When True, the Text setter trims whitespace from the value after FUCase has run.
    ''' </summary>
    Public Trim As Boolean = True
    Public Multiline As Boolean = False ' 是否为多行文本
    ''' <summary>
    ''' Optional transform applied to each value assigned through Text before trimming; the
    ''' constructor and direct writes to _Text bypass it.
    ''' </summary>
    Public FUCase As Func(Of String, String)
    Public Tag1 As Object
    Public Tag2 As Object

    '-------------------------------------------------------------------------------
    Public ReadOnly Property XMLstring As String
        Get
            Dim s As String
            s = "<TEXT TEXT=""{0}"" INSX=""{1}"" INSY=""{2}"" HEIGHT=""{3}"" ANGLE=""{4}"" STYLE=""{5}"" FONTNAME=""{6}"" SA=""{7}"" SB=""{8}"" MULTILINE=""{9}"" TRIM=""{10}"" PENCORLOR=""{11}""/>"
            ' Attributes are filled in placeholder order; the text goes through Sharedsub.XmlRep
            ' and PenColor through Sharedsub.ToHtml, while the numbers use String.Format's
            ' current-culture formatting.
            Return String.Format(s, Sharedsub.XmlRep(Text), InsertionPoint.X, InsertionPoint.Y, Height, ObliqueAngle, FontStyle, FontName, Format(0), Format(1), Val(Multiline), Val(Trim), Sharedsub.ToHtml(PenColor))
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Overrides Sub Move(ByVal nx As Single, ny As Single)
        InsertionPoint.X = InsertionPoint.X + nx
        InsertionPoint.Y = InsertionPoint.Y + ny
    End Sub


    Public ReadOnly Property StringFormat As StringFormat
        Get
            Dim sf As New StringFormat
            ' Codes 0, 1, 2 map to StringAlignment Near, Center, Far, so Draw anchors the string
            ' at its origin according to these codes.
            sf.Alignment = Format(0)
            sf.LineAlignment = Format(1)
            Return sf
        End Get
    End Property

    Public Event onSetText(ByVal sender As Object)


    Public Property Text As String
        Set(ByVal value As String)
            ' Order matters: FUCase sees the raw value, trimming applies to its result, and
            ' onSetText listeners run only after _Text holds the final string.
            If FUCase IsNot Nothing Then '自动大写
                _Text = FUCase(value)
            Else
                _Text = value
            End If
            ' A Nothing result from FUCase or the caller is stored untrimmed.
            If _Text IsNot Nothing And Trim Then
                _Text = _Text.Trim
            End If
            RaiseEvent onSetText(Me)
        End Set
        Get
            Return _Text
        End Get
    End Property

    ''' <summary>
    ''' Same shift as Move, available without going through the override.
    ''' </summary>
    Sub Offset(ByVal x As Single, ByVal y As Single)
        InsertionPoint.X = InsertionPoint.X + x
        InsertionPoint.Y = InsertionPoint.Y + y
    End Sub

    '锚点位置 
    Public ReadOnly Property CAD_InPoint As Double()
        Get
            ' Gives the point one Height below the insertion point in the text's rotated frame: at
            ' angle 0 it is (X, Y - Height); at 90 degrees sin(-pi/2) = -1 and cos = 0, so it is
            ' (X - Height, Y). Lisp computes the same offset.
            Dim da As Double = Math.PI * -ObliqueAngle / 180
            Dim x As Double = InsertionPoint.X + Height * Math.Sin(da)
            Dim y As Double = InsertionPoint.Y - Height * Math.Cos(da)
            Return {x, y}
        End Get
    End Property

    '聚焦点
    Public ReadOnly Property FocusPoint As PointF
        Get
            Dim da As Double = -Math.PI * ObliqueAngle / 180
            Dim X, Y As Single
            Dim f As Size
            Dim p As PointF
            ' Measures at Height as the font size and takes the centre of the text box, half the
            ' width right and half the height down (Y decreasing) from the insertion point. It
            ' then rotates that offset by -ObliqueAngle about the insertion point; at angle 0 a 60
            ' by 20 measurement gives (X + 30, Y - 10).
            f = TextRenderer.MeasureText(Text, New Font(FontName, Height, FontStyle))
            p = New PointF(InsertionPoint.X + f.Width / 2, InsertionPoint.Y - f.Height / 2)
            Dim x1, y1 As Single
            x1 = p.X - InsertionPoint.X
            y1 = p.Y - InsertionPoint.Y
            X = x1 * Math.Cos(da) + y1 * -Math.Sin(da) + InsertionPoint.X
            Y = x1 * Math.Sin(da) + y1 * Math.Cos(da) + InsertionPoint.Y
            Dim pp As New PointF(X, Y)
            Return pp
        End Get
    End Property

    '------------------------------------------------------------------------------
    Public Sub New(ByVal txt As String, Optional h As Single = 100, Optional ByVal a As Single = 0, Optional fn As String = "宋体", Optional ByVal sa As Integer = 0, Optional ByVal tx As String = "", Optional ByVal sb As Integer = 0)
        ' Assigns _Text directly, so FUCase, Trim and onSetText do not apply to the initial text;
        ' the default height here is 100, unlike the field default of 12.
        _Text = txt '文本字符串
        Height = h '文字高度
        ObliqueAngle = a '倾斜角度
        FontName = fn  '字体名称 
        Format = {sa, sb} '对齐方式
        TipText = tx ' 文本提示
    End Sub

    '------------------------------------------------------------------------------
    Public Sub SetAreaPath()  '设置范围
        '矩形的常规(未变形)坐标
        Dim str As String
        ' An empty or Nothing Text is measured as a placeholder word, so an empty entity still has
        ' a selectable outline.
        If Text = "" Then
            str = "文字"
        Else
            str = Text
        End If

        Dim data As New Rectangle
        '获取文字的长、宽
        Dim s As SizeF
        s = TextRenderer.MeasureText(str, New Font(FontName, Height, FontStyle))
        Dim xx As Single = 0
        Dim yy As Single = 0
        ' Shifts the unrotated rectangle so the insertion point sits at the chosen anchor: with a
        ' measured 80 by 20 and Format {1, 2}, xx = -40 and yy = -20, giving Rectangle(-40, -20,
        ' 80, 20).
        If Format(0) = 1 Then xx -= s.Width / 2 '----------水平的-----------左端，中央，右端
        If Format(0) = 2 Then xx -= s.Width
        If Format(1) = 1 Then yy -= s.Height / 2 '----------垂直的-----------上端，中线，下端
        If Format(1) = 2 Then yy -= s.Height

        ' Rectangle takes integers, so offsets and size become whole units; the path is then
        ' rotated first and afterwards Y-flipped and moved to InsertionPoint, because
        ' Matrix.Rotate prepends by default, matching the order Draw applies.
        data = New Rectangle(xx, yy, s.Width, s.Height)
        '初始化路径区域
        AreaPath = New System.Drawing.Drawing2D.GraphicsPath()
        '添加矩形路径
        AreaPath.AddRectangle(data)
        '获得一个矩阵用于记录变形后的坐标，注意CAD以Y轴向上为正,y要取反为正数
        Dim matr As New System.Drawing.Drawing2D.Matrix(1, 0, 0, -1, InsertionPoint.X, InsertionPoint.Y)
        '旋转
        matr.Rotate(ObliqueAngle)
        '设置矩形为变形后的坐标
        AreaPath.Transform(matr)

    End Sub
    ''' <summary>
    ''' Raised at the start of Draw with the untransformed Graphics and the zoom, before any text is
    ''' drawn.
    ''' </summary>
    Public Event FistDrawText As EndDrawText

    '------------------------------------------------------------------------------
    '绘制文本
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        RaiseEvent FistDrawText(Me, g, zoom)
        Dim x, y As Single '文本定位
        ' The insertion point is scaled by zoom before translating, and the font size is Height *
        ' zoom, so the text scales with the view while the rotation stays in degrees.
        x = InsertionPoint.X * zoom
        y = InsertionPoint.Y * zoom
        '转换坐标
        g.TranslateTransform(x, y)
        g.ScaleTransform(1, -1)
        g.RotateTransform(ObliqueAngle) '平面文字旋转角度
        ' 隐藏 and 不显示 draw nothing; 修改 shows TipText in hot pink when Text is empty, 选中 draws
        ' non-empty text in red, and 显示 uses PenColor, or black when Black is set.
        Select Case Show '显示状态
            Case CADDraw.DisplayMode.显示
                Dim color As Color
                If Black Then
                    color = Color.Black
                Else
                    color = PenColor
                End If
                '打印文本内容 
                g.DrawString(_Text, New Font(FontName, Height * zoom, FontStyle), New SolidBrush(color), 0, 0, StringFormat)
            Case CADDraw.DisplayMode.隐藏

            Case CADDraw.DisplayMode.修改
                If TipText <> "" And Text = "" Then
                    g.DrawString(TipText, New Font(FontName, Height * zoom, FontStyle), New SolidBrush(Color.HotPink), 0, 0, StringFormat)
                Else
                    g.DrawString(_Text, New Font(FontName, Height * zoom, FontStyle), New SolidBrush(PenColor), 0, 0, StringFormat)
                End If
            Case CADDraw.DisplayMode.选中
                If Text <> "" Then
                    '选中状态，红色显示
                    g.DrawString(_Text, New Font(FontName, Height * zoom, FontStyle), New SolidBrush(Color.Red), 0, 0, StringFormat)
                End If
            Case CADDraw.DisplayMode.不显示
        End Select

        '反转坐标
        g.RotateTransform(-ObliqueAngle)
        ' Undoes the rotate, flip and translate in reverse order so the caller's Graphics
        ' transform is restored for the next shape; ScaleTransform(1, -1) is its own inverse.
        g.ScaleTransform(1, -1)
        g.TranslateTransform(-x, -y)

    End Sub
    '------------------------------------------------------------------------------
    Public Overrides Function IntersectsWith(ByVal rect As RectangleF) As Boolean
        ' Rebuilds AreaPath on each call so the test reflects the current text, font and position
        ' rather than an older outline.
        SetAreaPath()
        If AreaPath Is Nothing Then Return False
        Return AreaRegion.IsVisible(rect)
    End Function
    '-------------------------------------------------------------------------------------
    Public Overrides Function SurroundedBy(ByVal rect As RectangleF) As Boolean
        ' Returns the IntersectsWith result, so any overlap with rect counts as surrounded.
        Return IntersectsWith(rect)
    End Function
    '-------------------------------------------------------------------------------------
    '设置控件信息
    Public Overrides Sub SetControl(ByVal control As Windows.Forms.Control, ByVal cad As CADDraw.CAD_Draw)
        '文本计算获取矩形大小----------------------------------------------------------
        control.Font = New Font(FontName, Height * cad.ZoomNum)
        ' Sized in screen units with Height * cad.ZoomNum and with one trailing space appended, so
        ' the control is one space wider than its text.
        Dim g As Graphics = control.CreateGraphics
        Dim s As SizeF = g.MeasureString(control.Text + " ", control.Font)
        g.Dispose()
        ' *****************************
        Dim p As PointF = cad.GetFromPoint(InsertionPoint.X, InsertionPoint.Y)
        Dim c As Single = 0
        ' Left moves by the full width for right alignment and by half for centre; only vertical
        ' code 1 moves Top, by half the height, and any other code keeps Top at the screen point
        ' p.Y.
        If Format(0) = 2 Then c = s.Width '靠右
        If Format(0) = 1 Then c = s.Width / 2
        control.Left = CInt(p.X - c)
        control.Top = CInt(If(Format(1) = 1, p.Y - s.Height / 2, p.Y))
        control.Width = CInt(s.Width + 5)
        control.Height = CInt(s.Height)
    End Sub
    '---------------------------------------------------------------------------------         
    Function GetTextBox() As TextBox
        ' Tag links the box back to this shape for TextBox_LostFocus; the font uses the unzoomed
        ' Height, and SetControl is where a zoom-scaled font is applied.
        Dim t As New TextBox
        t.Tag = Me
        t.Text = Text  '控件内容
        t.Font = New Font(FontName, Height, FontStyle) '高度
        t.BackColor = Color.Black '控件背景
        t.ForeColor = Color.Red '文字颜色
        t.BorderStyle = BorderStyle.None '边框类型
        t.TextAlign =
            If(Format(0) = 2, HorizontalAlignment.Right,
             If(Format(0) = 1, HorizontalAlignment.Center,
             HorizontalAlignment.Left))                '文本对齐方式 
        t.Multiline = Multiline
        AddHandler t.TextChanged, AddressOf TextBox_TextChanged '添加事件 文本内容改变事件
        AddHandler t.LostFocus, AddressOf TextBox_LostFocus '添加事件 控件失去焦点
        ' Hides the shape in Draw while the box edits it, so the text is not shown twice;
        ' TextBox_LostFocus sets it back to 显示.
        Show = CADDraw.DisplayMode.不显示
        Return t
    End Function
    '---------------------------------------------------------------------------------       
    Private Sub TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim t As TextBox
        t = sender
        '文本计算获取矩形大小
        Dim g As Graphics = t.CreateGraphics
        ' Uses the same measurement as SetControl, the text plus one space and 5 extra pixels of
        ' width, so the box grows or shrinks as the user types.
        Dim s As SizeF = g.MeasureString(t.Text + " ", t.Font)
        g.Dispose()
        ' *****************************
        t.Width = CInt(s.Width + 5)
        t.Height = CInt(s.Height)
    End Sub
    '---------------------------------------------------------------------------------       

    Private Sub TextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim t As TextBox
        t = sender
        ' Tag is read late-bound, so this assigns through the Text property and FUCase, Trim and
        ' onSetText all apply; the box is disposed only after its text has been copied.
        t.Tag.Text = t.Text
        t.Tag.Show = CADDraw.DisplayMode.显示
        t.Dispose()
    End Sub
    '-------------------------------------------------------------------------------------
    '转化成lisp的文本标注语句
    Function Lisp(ByVal nx As Single, ByVal ny As Single, Optional ByVal TTY As String = "", Optional ByVal Lay As String = "") As String
        ' (360 - ObliqueAngle) degrees in radians has the same sine and cosine as -ObliqueAngle,
        ' so x and y equal CAD_InPoint shifted by nx and ny.
        Dim da As Double = (360 - ObliqueAngle) * Math.PI / 180 '平面文字旋转角度
        '------------------------------------------------------------------------------
        Dim x, y As Single
        '------------------------------------------------------------------------------
        Dim s, color, s2, s3 As String
        Dim A As Integer
        x = InsertionPoint.X + nx + Height * Math.Sin(da)
        y = InsertionPoint.Y + ny - Height * Math.Cos(da)

        ' Vertical code 0 stays 0, while 1 becomes 2 and 2 becomes 3; the horizontal code
        ' Format(0) is passed unchanged.
        A = If(Format(1) > 0, Format(1) + 1, 0) '对齐方式
        ' Each LAYER command is emitted only when its name is given; otherwise its placeholder is
        ' an empty string.
        s2 = If(TTY = "", "", "(command ""LAYER""""T""""" + TTY + """ """")")
        s3 = If(Lay = "", "", "(command ""LAYER""""S""""" + Lay + """ """")")
        '------------------------------------------------------------------------------
        color = Sharedsub.LispColor(PenColor)
        ' Placeholders are positional: {3} is Height, {4} the text, {5} the angle in degrees, {6}
        ' and {7} the horizontal and vertical justification codes (DXF 72 and 73, anchored at the
        ' text's point) and {8},{9} the point, so reordering the arguments shifts every one of them.
        s = "{0}{1}{2}(command ""style"" ""标注"" """" {3} 1 0 ""n"" ""n"" ""n"")" +
            "(setvar ""TEXTSTYLE"" ""标注"") (setvar ""TEXTEVAL"" 1)(setvar ""TEXTSIZE"" {3})" +
            "(command ""style"" ""标注"" ""CS"" {3} 1 0 """" ""n"" ""n"")" +
            "(command ""text"" ""S"" ""标注"" (list {8},{9}) {3} ""{4}"" ""{5}"") " +
            "(setq Txt_Ent (entget (entlast)))(entmod (subst (cons 72 {6}) (assoc 72 Txt_Ent) (subst (cons 73 {7}) (assoc 73 Txt_Ent) (subst (cons 11 (cdr (assoc 10 Txt_Ent))) (assoc 11 Txt_Ent) Txt_Ent))))"

        ' InvariantCulture keeps '.' as the decimal separator; the angle is written as (360 -
        ' ObliqueAngle) Mod 360, so 30 becomes 330 and 0 stays 0.
        Return String.Format(CultureInfo.InvariantCulture, s, s2, s3, color, Height, Text, (360 - ObliqueAngle) Mod 360, Format(0), A, x, y)
    End Function

    ''' <summary>
    ''' Signature of FistDrawText: the shape, plus the Graphics and zoom passed to Draw.
    ''' </summary>
    Public Delegate Sub EndDrawText(ByVal sender As Object, ByVal g As Graphics, ByVal zoom As Single)
End Class
