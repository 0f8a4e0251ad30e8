' Defines a two-point line segment value type, a two-corner box value type, and J_Line, a drawable
' CAD line shape built on BaseShape. X_Line stores four Single coordinates and computes length,
' slope, angle, midpoint, offsets, rotation and merging, handing intersection and nearest-point
' work to the Geometry module. J_Line keeps one X_Line in its Line field and forwards its
' coordinate properties and geometry calls to it. J_Line is loaded from XML attributes, drawn with
' GDI+ according to its Show mode, hit-tested against rectangles, and exported as XML text, as an
' AutoCAD COM entity or as AutoLISP source.
Imports System.Xml

<Serializable()> _
Public Structure X_Line
    Sub New(pt1 As PointF, pt2 As PointF)
        Initialize(pt1.X, pt1.Y, pt2.X, pt2.Y)
    End Sub
    Sub New(nX1 As Single, nY1 As Single, nX2 As Single, nY2 As Single)
        Initialize(nX1, nY1, nX2, nY2)
    End Sub
    ''' <summary>
    ''' Each argument is indexed late-bound, so it must accept (0) and (1), such as a two-element
    ''' array, where element 0 is X and element 1 is Y.
    ''' </summary>
    Sub New(pt1 As Object, pt2 As Object)
        Initialize(pt1(0), pt1(1), pt2(0), pt2(1))
    End Sub
    Public X1 As Single
    Public Y1 As Single
    Public X2 As Single
    Public Y2 As Single
    ''' <summary>
    ''' Shared by all three constructors, so every construction path sets the four coordinates in
    ''' the same way.
    ''' </summary>
    Private Sub Initialize(nX1 As Single, nY1 As Single, nX2 As Single, nY2 As Single)
        X1 = nX1
        Y1 = nY1
        X2 = nX2
        Y2 = nY2
    End Sub
    Public Property SPoint() As PointF
        Get
            Return New PointF(X1, Y1)
        End Get
        Set(value As PointF)
            X1 = value.X
            Y1 = value.Y
        End Set
    End Property
    Public Property EPoint() As PointF
        Get
            Return New PointF(X2, Y2)
        End Get
        Set(value As PointF)
            X2 = value.X
            Y2 = value.Y
        End Set
    End Property
    ''' <summary>
    ''' Moves both endpoints by the same vector, which keeps the segment's length and direction
    ''' unchanged.
    ''' </summary>
    Sub Offset(x As Single, y As Single)
        X1 = X1 + x
        Y1 = Y1 + y
        X2 = X2 + x
        Y2 = Y2 + y
    End Sub
    Public ReadOnly Property Length() As Single
        Get
            Return Geometry.GetLength(X1, Y1, X2, Y2)
        End Get
    End Property
    ''' <summary>
    ''' A vertical line matches only another vertical line, and a horizontal line matches only
    ''' another horizontal one. Every other case compares the slopes K with exact equality, so a
    ''' sloped line never matches a vertical or horizontal one.
    ''' </summary>
    Function isParallel(L As X_Line) As Boolean
        If X1 = X2 Then
            If L.X1 = L.X2 Then Return True
        ElseIf Y1 = Y2 Then
            If L.Y1 = L.Y2 Then Return True
        Else
            If K = L.K Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns 1 when the X extent is larger (mostly horizontal), -1 when the Y extent is larger,
    ''' and 0 when they are equal. For example, (0,0)-(4,3) gives 1.
    ''' </summary>
    Public ReadOnly Property isXY() As Integer
        Get
            Dim lx As Single = Math.Abs(X1 - X2)
            Dim ly As Single = Math.Abs(Y1 - Y2)
            If lx > ly Then
                Return 1
            ElseIf lx < ly Then
                Return -1
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property Middle() As PointF
        Get
            ' Half of each delta is added to the start point, so (0,0)-(4,2) gives (2,1).
            Return New PointF(X1 + (X2 - X1) / 2, Y1 + (Y2 - Y1) / 2)
        End Get
    End Property
    ''' <summary>
    ''' Takes the larger X and larger Y separately, so the result may not be an endpoint:
    ''' (0,5)-(4,1) gives (4,5).
    ''' </summary>
    Public ReadOnly Property MaxPoint() As PointF
        Get
            Dim x As Single = Math.Max(X1, X2)
            Dim y As Single = Math.Max(Y1, Y2)
            Return New PointF(x, y)
        End Get
    End Property
    Public ReadOnly Property MinPoint() As PointF
        Get
            Dim x As Single = Math.Min(X1, X2)
            Dim y As Single = Math.Min(Y1, Y2)
            Return New PointF(x, y)
        End Get
    End Property

    ''' <summary>
    ''' Slope is dy/dx. For a vertical line the Single division does not throw and gives infinity or
    ''' NaN instead.
    ''' </summary>
    Public ReadOnly Property K() As Single
        Get
            Return (Y2 - Y1) / (X2 - X1)
        End Get
    End Property

    Public Function IntersectPt(line As X_Line) As PointF
        Return Geometry.IntersectPt(Me, line)
    End Function
    Public Function isIntersect(line As X_Line) As Integer
        Return Geometry.isIntersect(Me, line)
    End Function
    Public Function RecentlyPt(pt As PointF) As PointF
        Return Geometry.RecentlyPt(Me, pt)
    End Function
    Public Function isAbove(Pt As PointF) As Boolean
        Return Geometry.isAbove(Me, Pt)
    End Function
    ''' <summary>
    ''' When Geometry.isAbove rejects pt, the nearest point from RecentlyPt is tested instead. It is
    ''' accepted if it passes isAbove and lies within distance p of pt, which gives the test a
    ''' tolerance of p.
    ''' </summary>
    Public Function isAbove(pt As PointF, p As Integer) As Boolean
        Dim R = isAbove(pt)
        If R = False Then
            Dim pt2 = RecentlyPt(pt)
            If isAbove(pt2) Then
                If Geometry.GetLength(pt2, pt) <= p Then
                    Return (True)
                End If
            End If
        End If
        Return R
    End Function

    ''' <summary>
    ''' Rotates the end point 90 degrees about the start point by mapping the vector (dx,dy) to
    ''' (-dy,dx), which keeps the length. For example, (0,0)-(2,0) becomes (0,0)-(0,2).
    ''' </summary>
    Function Rotation90() As X_Line
        Dim Y0 As Single = X2 - X1 + Y1
        Dim X0 As Single = Y1 - Y2 + X1
        Return New X_Line(X1, Y1, X0, Y0)
    End Function

    ''' <summary>
    ''' When isIntersect returns 2, the lines are mergeable at once. When it returns 0, each of the
    ''' four endpoints is projected onto the other segment, and one is counted when its projection
    ''' passes isAbove and lies within p of it. Two or more counts mean mergeable, and any other
    ''' isIntersect result gives False.
    ''' </summary>
    Function isMerge(Lx As X_Line, p As Single) As Boolean
        Dim R As Boolean = False
        Dim i As Integer = Me.isIntersect(Lx)
        If 2 = i Then
            R = True
        ElseIf 0 = i Then
            Dim x As Integer = 0

            Dim pt1 As PointF = Me.RecentlyPt(Lx.SPoint)
            Dim pt2 As PointF = Me.RecentlyPt(Lx.EPoint)

            Dim pt3 As PointF = Lx.RecentlyPt(Me.SPoint)
            Dim pt4 As PointF = Lx.RecentlyPt(Me.EPoint)

            If Geometry.GetLength(pt1, Lx.SPoint) <= p And Me.isAbove(pt1) Then x = x + 1
            If Geometry.GetLength(pt2, Lx.EPoint) <= p And Me.isAbove(pt2) Then x = x + 1
            If Geometry.GetLength(pt3, Me.SPoint) <= p And Lx.isAbove(pt3) Then x = x + 1
            If Geometry.GetLength(pt4, Me.EPoint) <= p And Lx.isAbove(pt4) Then x = x + 1
            If x > 1 Then R = True
        End If
        Return R
    End Function

    ''' <summary>
    ''' Swaps the start and end points, which reverses the direction without moving the segment.
    ''' </summary>
    Public Sub Pour()
        Dim lx As Single = X1
        Dim ly As Single = Y1
        X1 = X2
        Y1 = Y2
        X2 = lx
        Y2 = ly
    End Sub

    ''' <summary>
    ''' Works on a copy, so Me is unchanged. The copy is reversed when X1&gt;X2 or Y1&gt;Y2, and
    ''' then both points move by (-d·sinθ, d·cosθ), perpendicular to the direction. For example,
    ''' (0,0)-(10,0) has angle 0, so it becomes (0,d)-(10,d).
    ''' </summary>
    Function Offset(distance As Single) As X_Line
        Dim L As New X_Line(X1, Y1, X2, Y2)
        If L.X1 > L.X2 Or L.Y1 > L.Y2 Then
            L.Pour()
        End If
        Dim rad As Double = L.Angle
        Dim x As Single = distance * Math.Sin(rad)
        Dim y As Single = distance * Math.Cos(rad)
        L.X1 = L.X1 - x
        L.Y1 = L.Y1 + y
        L.X2 = L.X2 - x
        L.Y2 = L.Y2 + y
        Return L
    End Function

    ''' <summary>
    ''' Returns the diagonal of the bounding box of all four endpoints, from the minimum corner to
    ''' the maximum corner. For example, (0,0)-(5,0) merged with (3,0)-(8,0) gives (0,0)-(8,0), and
    ''' the result always rises in both X and Y.
    ''' </summary>
    Function Merge(L As X_Line) As X_Line
        Dim MinX As Single = {X1, L.X1, X2, L.X2}.Min
        Dim MaxX As Single = {X1, L.X1, X2, L.X2}.Max
        Dim MinY As Single = {Y1, L.Y1, Y2, L.Y2}.Min
        Dim MaxY As Single = {Y1, L.Y1, Y2, L.Y2}.Max
        Dim Lx As New X_Line(MinX, MinY, MaxX, MaxY)
        Return Lx
    End Function

    ''' <summary>
    ''' Gives the direction from start to end in radians, in the range 0 to 2π. The atan of
    ''' |dy|/|dx| is placed in its quadrant by the signs of the deltas, so (0,0)-(-1,1) gives π-π/4
    ''' = 3π/4. The value is stored in a Single, so the result has Single precision.
    ''' </summary>
    Public ReadOnly Property Angle() As Double
        Get
            Dim Xn As Single
            Dim X0 As Double = Math.Abs(X2 - X1)
            If X2 = X1 Then
                ' A zero X delta is replaced by a tiny value so the division cannot fail, and a
                ' vertical line then comes out close to π/2 or 3π/2.
                X0 = 0.00000001
            End If
            Dim Y0 As Double = Math.Abs(Y2 - Y1) / X0
            Dim nf As Double = Math.Atan(Y0)
            Xn = nf
            If X2 >= X1 And Y2 >= Y1 Then
                Xn = nf
            ElseIf X2 <= X1 And Y2 >= Y1 Then
                Xn = Math.PI - nf
            ElseIf X2 <= X1 And Y2 <= Y1 Then
                Xn = Math.PI + nf
            ElseIf X2 >= X1 And Y2 <= Y1 Then
                Xn = 2 * Math.PI - nf
            End If
            Return Xn
        End Get
    End Property

End Structure

''' <summary>
''' An axis-aligned box given by two opposite corners in any order. Width and Height are absolute
''' differences, narrowed from Double to Single.
''' </summary>
<Serializable()> _
Public Structure X_Box
    Public X1 As Double
    Public Y1 As Double
    Public X2 As Double
    Public Y2 As Double
    Sub New(ByVal nX1 As Double, ByVal nY1 As Double, ByVal nX2 As Double, ByVal nY2 As Double)
        X1 = nX1
        Y1 = nY1
        X2 = nX2
        Y2 = nY2
    End Sub
    Sub New(ByVal Pt1() As Double, ByVal pt2() As Double)
        X1 = Pt1(0)
        Y1 = Pt1(1)
        X2 = pt2(0)
        Y2 = pt2(1)
    End Sub
    ReadOnly Property Width() As Single
        Get
            Return Math.Abs(X1 - X2)
        End Get
    End Property
    ReadOnly Property Height() As Single
        Get
            Return Math.Abs(Y1 - Y2)
        End Get
    End Property
End Structure

''' <summary>
''' Tag1 and Tag2 are untyped slots that are not read anywhere in this class.
''' </summary>
<Serializable()> _
Public Class J_Line
    Inherits CadApplication.CADDraw.BaseShape
    Public Line As X_Line
    Public Tag1 As Object
    Public Tag2 As Object

    Public ReadOnly Property XMLstring() As String
        Get
            ' Only {0} to {5} are filled in; the <%Basic.n%> tokens are written out literally. No
            ' culture is passed, so the numbers use the current culture's decimal separator.
            Dim sh As String = "<%Basic.2%><%Basic.4%>{0}<%Basic.3%>{1}<%Basic.3%>{2}<%Basic.3%>{3}<%Basic.5%><Layer>{4}</Layer><Color>{5}</Color><%Basic.4%>/<%Basic.5%>"
            Return String.Format(sh, Line.X1, Line.Y1, Line.X2, Line.Y2, Layer, Sharedsub.ToHtml(PenColor))
        End Get
    End Property

    ''' <summary>
    ''' Attributes that are missing leave their defaults, which are zero coordinates and the base
    ''' class's layer and color. Val reads only the leading numeric text and always uses a period as
    ''' the decimal point, so text that is not a number becomes 0.
    ''' </summary>
    Sub New(xml As System.Xml.XmlNode)
        MyBase.New()
        Line = New X_Line
        Dim name As XmlAttribute = xml.Attributes("x1")
        If Not name Is Nothing Then Line.X1 = CSng(Val(name.Value))
        name = xml.Attributes("y1")
        If Not name Is Nothing Then Line.Y1 = CSng(Val(name.Value))
        name = xml.Attributes("x2")
        If Not name Is Nothing Then Line.X2 = CSng(Val(name.Value))
        name = xml.Attributes("y2")
        If Not name Is Nothing Then Line.Y2 = CSng(Val(name.Value))
        name = xml.Attributes("Layer")
        If Not name Is Nothing Then Layer = name.Value
        name = xml.Attributes("Color")
        If Not name Is Nothing Then PenColor = Sharedsub.FromHtml(name.Value)
    End Sub

    Sub New()
        MyBase.New()
    End Sub

    Sub New(L As X_Line)
        MyBase.New()
        Me.Line = L
    End Sub

    Sub New(pt1 As PointF, pt2 As PointF)
        MyBase.New()
        Me.Line = New X_Line(pt1, pt2)
    End Sub

    ''' <summary>
    ''' Line is a field, not a property, so these setters change the stored structure in place
    ''' rather than a copy.
    ''' </summary>
    Public Property X1() As Single
        Get
            Return Line.X1
        End Get
        Set(value As Single)
            Line.X1 = value
        End Set
    End Property
    Public Property X2() As Single
        Get
            Return Line.X2
        End Get
        Set(value As Single)
            Line.X2 = value
        End Set
    End Property
    Public Property Y1() As Single
        Get
            Return Line.Y1
        End Get
        Set(value As Single)
            Line.Y1 = value
        End Set
    End Property
    Public Property Y2() As Single
        Get
            Return Line.Y2
        End Get
        Set(value As Single)
            Line.Y2 = value
        End Set
    End Property
    Public Property SPoint() As PointF
        Get
            Return Line.SPoint
        End Get
        Set(value As PointF)
            Line.SPoint = value
        End Set
    End Property
    Public Property EPoint() As PointF
        Get
            Return Line.EPoint
        End Get
        Set(value As PointF)
            Line.EPoint = value
        End Set
    End Property
    Sub Offset(x As Single, y As Single)
        Line.Offset(x, y)
    End Sub

    ''' <summary>
    ''' Does the same thing as Offset, but through the base-class contract used for moving shapes
    ''' generically.
    ''' </summary>
    Public Overrides Sub Move(x As Single, y As Single)
        Me.Line.Offset(x, y)
    End Sub

    Public ReadOnly Property Length() As Single
        Get
            Return Line.Length
        End Get
    End Property
    Public ReadOnly Property Middle() As PointF
        Get
            Return Line.Middle
        End Get
    End Property
    Public ReadOnly Property MaxPoint() As PointF
        Get
            Return Line.MaxPoint
        End Get
    End Property
    Public ReadOnly Property MinPoint() As PointF
        Get
            Return Line.MinPoint
        End Get
    End Property
    Function isIntersect(line2 As J_Line) As Integer
        Return Geometry.isIntersect(Me.Line, line2.Line)
    End Function
    Function isIntersect(line2 As X_Line) As Integer
        Return Geometry.isIntersect(Me.Line, line2)
    End Function
    Function IntersectPt(line2 As J_Line) As PointF
        Return Geometry.IntersectPt(Me.Line, line2.Line)
    End Function
    Function IntersectPt(line2 As X_Line) As PointF
        Return Geometry.IntersectPt(Me.Line, line2)
    End Function

    Function isIntersect(ByVal rect As RectangleF) As Boolean
        Return Geometry.isIntersect(Me.Line, rect)
    End Function

    Public Overrides Sub Draw(g As Graphics, zoom As Single, Optional Black As Boolean = False)
        ' 隐藏, and any DisplayMode not listed here such as 不显示, draws nothing.
        Select Case Show
            Case CadApplication.CADDraw.DisplayMode.显示
                ' A pen of width 0 draws the thinnest possible line whatever the Graphics
                ' transform is; only the coordinates are scaled by zoom.
                Dim pen = New Pen(PenColor, 0.0)
                g.DrawLine(pen, X1 * zoom, Y1 * zoom, X2 * zoom, Y2 * zoom)
                pen.Dispose()
            Case CadApplication.CADDraw.DisplayMode.隐藏
            Case CadApplication.CADDraw.DisplayMode.选中
                ' A selected line is drawn thick in its own color, with a black 3-on-3 dashed line
                ' on top so it stands out against any pen color.
                Dim pen = New Pen(PenColor, 3.0)
                pen.DashStyle = Drawing2D.DashStyle.Solid
                g.DrawLine(pen, X1 * zoom, Y1 * zoom, X2 * zoom, Y2 * zoom)
                Dim pen2 = New Pen(Color.Black, 1.0)
                pen2.DashStyle = Drawing2D.DashStyle.Custom
                pen2.DashPattern = {3.0, 3.0}
                g.DrawLine(pen2, X1 * zoom, Y1 * zoom, X2 * zoom, Y2 * zoom)
                pen.Dispose()
                pen2.Dispose()
            ' Hide_Upper and Hide_Lower draw the same white dashed line.
            Case CadApplication.CADDraw.DisplayMode.Hide_Upper
                Dim pen = New Pen(Color.White, 1.0)
                pen.DashStyle = Drawing2D.DashStyle.Custom
                pen.DashPattern = {3.0, 3.0}
                g.DrawLine(pen, X1 * zoom, Y1 * zoom, X2 * zoom, Y2 * zoom)
                pen.Dispose()
            Case CadApplication.CADDraw.DisplayMode.Hide_Lower
                Dim pen = New Pen(Color.White, 1.0)
                pen.DashStyle = Drawing2D.DashStyle.Custom
                pen.DashPattern = {3.0, 3.0}
                g.DrawLine(pen, X1 * zoom, Y1 * zoom, X2 * zoom, Y2 * zoom)
                pen.Dispose()
        End Select
    End Sub

    Public Overrides Function IntersectsWith(rect As RectangleF) As Boolean
        ' Only 不显示 is excluded here, so a line in the 隐藏 mode, which draws nothing, can still be
        ' picked by rectangle.
        If Show = CadApplication.CADDraw.DisplayMode.不显示 Then Return False
        Return Geometry.isIntersect(Me.Line, rect)
    End Function
    Public Overrides Function SurroundedBy(rect As RectangleF) As Boolean
        ' A rectangle is convex, so having both endpoints inside means the whole segment is
        ' inside. RectangleF.Contains excludes the right and bottom edges, so an endpoint lying
        ' exactly on those edges fails the test.
        If Not rect.Contains(Line.SPoint) Then Return False
        If Not rect.Contains(Line.EPoint) Then Return False
        Return True
    End Function
    Public Overrides Function FindPoint(box As RectangleF) As Object
        ' The start point wins when the box holds both endpoints. The result is a boxed PointF, or
        ' Nothing when the box holds neither endpoint.
        If box.Contains(SPoint) Then Return SPoint
        If box.Contains(EPoint) Then Return EPoint
        Return Nothing
    End Function
    Public Overrides Function FindMiddlePt(pot As PointF) As System.Nullable(Of PointF)
        ' pot is ignored, so the midpoint is always returned.
        Return Me.Middle
    End Function

    ''' <summary>
    ''' Shifts both endpoints by (Xf,Yf) and sets Z to 0. The result is passed to late-bound COM
    ''' calls on ModelSpace and on the object it returns.
    ''' </summary>
    Sub AutoCAD_Draw(ModelSpace As Object, Xf As Single, Yf As Single)
        Dim P1(2) As Double
        Dim P2(2) As Double
        P1(2) = 0
        P2(2) = 0
        P1(0) = Xf + X1
        P1(1) = Yf + Y1
        P2(0) = Xf + X2
        P2(1) = Yf + Y2
        Dim A As Object = ModelSpace.AddLightWeightPolyline(P1, P2)
        A.SetBulge = 2
    End Sub

    ''' <summary>
    ''' Emits one AutoLISP vla-addline call for the line shifted by (nx,ny), followed on the same
    ''' line by the color expression and an optional layer expression. InvariantCulture keeps the
    ''' decimal separator a period, so the Lisp numbers parse the same way in any locale.
    ''' </summary>
    Function Lisp(ByVal nx As Single, ByVal ny As Single, Optional ByVal Lay As String = "") As String
        Dim sx As String = "(vla-addline *ms* (vlax-3d-point (list {0} {1})) " & _
                               "(vlax-3d-point (list {2} {3})) ) {4} {5}" & vbCrLf
        ' With a layer name given, this expression sets the 'layer property of the entity taken
        ' from *last-ent*; with none, {5} stays empty.
        If Lay <> "" Then Lay = "(vlax-put (car(vlax-safearray->list(vlax-variant-value *last-ent*))) 'layer " & Chr(34) & Lay & Chr(34) & " )"
        Dim Color = Sharedsub.LispColor(PenColor)
        sx = String.Format(CultureInfo.InvariantCulture, sx, X1 + nx, Y1 + ny, X2 + nx, Y2 + ny, Color, Lay)
        Return (sx)
    End Function

End Class
