' Keeps a polyline as an ordered list of C_PointF vertices held in the inherited Controls list,
' with Closed adding a segment from the last vertex back to the first. Geometry queries (bounds,
' segments, hit tests, snapping, intersections) read the vertices through the PointS indexer or
' through LineS, so Closed must be set before they are used. Draw picks pens by the Show mode and
' passes the actual stroke to Draw2. Lisp and Hatch_Lisp turn the same vertices, shifted by an
' offset, into command text.
Imports CadApplication
Imports CadApplication.CADDraw
<Serializable()> _
Public Class J_LineS2
    Inherits BaseShape

    ''' <summary>
    ''' Read both as this property and, in LineS, IntersectsWith and Lisp, through its backing field
    ''' _Closed.
    ''' </summary>
    Public Property Closed As Boolean
    ''' <summary>
    ''' Returns element i of Controls as a C_PointF, so every item placed in Controls must be a
    ''' C_PointF or this conversion fails.
    ''' </summary>
    Default Public ReadOnly Property PointS(i As Integer) As C_PointF
        Get
            Return Controls(i)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Controls.Count
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        Controls = New List(Of BaseShape)()
    End Sub
    ''' <summary>
    ''' Builds the polyline from a flat late-bound array of alternating X and Y values; a non-array,
    ''' or an array of three or fewer elements, leaves it empty.
    ''' </summary>
    Public Sub New(ByVal p As Object)
        MyBase.New()
        Controls = New List(Of BaseShape)()
        If IsArray(p) Then
            If p.length > 3 Then
                ' Reads the pairs (p(0),p(1)), (p(2),p(3)), and so on. For six elements UBound is
                ' 5, so i runs 0 to 2 and gives three points; for seven, (6-1)/2 is 2.5, so p(6)
                ' is never read.
                For i = 0 To (UBound(p) - 1) / 2 '点数组的角标范围
                    Add(p(i * 2), p(i * 2 + 1))
                Next
                If p.length > 5 Then '如果关键点大于三个，进行闭合检查
                    ' With three or more points, a last point within 5 units of the first on both
                    ' axes counts as a repeat of it: the shape becomes Closed and that point is
                    ' dropped. For example, (0,0),(10,0),(10,10),(2,3) yields a closed triangle.
                    If Math.Abs(PointS(0).X - PointS(Controls.Count - 1).X) < 5.0 And Math.Abs(PointS(0).Y - PointS(Controls.Count - 1).Y) < 5.0 Then
                        Closed = True
                        Controls.RemoveAt(Controls.Count - 1)
                    End If
                End If

            End If
        End If

    End Sub
    Public Sub Add(ByVal X As Single, ByVal Y As Single)
        Controls.Add(New C_PointF(X, Y))
    End Sub
    Public Sub Add(ByVal Pt As PointF)
        Add(Pt.X, Pt.Y)
    End Sub
    ''' <summary>
    ''' Returns new points and leaves the shape unchanged. Each vertex v is sent to 2p − v, where p
    ''' is what L.Line.RecentlyPt gives for v; for example, v (1,4) with p (1,0) becomes (1,-4).
    ''' </summary>
    Public Function Mirror(ByVal L As J_Line) As List(Of PointF)
        Dim ret As New List(Of PointF)
        For i = 0 To Controls.Count - 1
            Dim lin = L.Line
            Dim p = lin.RecentlyPt(PointS(i).Point)
            Dim tx = p.X - PointS(i).X
            Dim ty = p.Y - PointS(i).Y
            tx += p.X
            ty += p.Y
            ret.Add(New PointF(tx, ty))
        Next

        Return ret
    End Function
    Public ReadOnly Property MaxPoint As System.Drawing.PointF
        Get
            ' Takes the maximum of each axis separately, so the result need not be a vertex; with
            ' no points, Max throws.
            Dim mx = Controls.Max(Function(pt) CType(pt, C_PointF).X)
            Dim my = Controls.Max(Function(pt) CType(pt, C_PointF).Y)
            Return New System.Drawing.PointF(mx, my)
        End Get
    End Property
    Public ReadOnly Property MinPoint As System.Drawing.PointF
        Get
            Dim mx = Controls.Min(Function(pt) CType(pt, C_PointF).X)
            Dim my = Controls.Min(Function(pt) CType(pt, C_PointF).Y)
            Return New System.Drawing.PointF(mx, my)
        End Get
    End Property
    Public ReadOnly Property LineS As List(Of X_Line)
        Get
            Dim R As New List(Of X_Line)
            ' Segments join consecutive vertices, and a closed shape adds one from last to first.
            ' Three points give two segments when open and three when closed; fewer than two
            ' points give an empty list.
            If Controls.Count > 1 Then
                For i = 0 To Controls.Count - 2
                    R.Add(New X_Line(PointS(i).Point, PointS(i + 1).Point))
                Next
                If Me._Closed = True Then
                    R.Add(New X_Line(PointS(Controls.Count - 1).Point, PointS(0).Point))
                End If
            End If

            Return R
        End Get
    End Property
    Public ReadOnly Property PointArray(Optional ByVal Z As Single = 1.0F) As PointF()
        Get
            ' Z scales every coordinate, e.g. vertex (10,5) with Z 2 becomes (20,10); the result
            ' is a new array each call.
            Dim Arr(Controls.Count - 1) As PointF
            For I As Integer = 0 To Controls.Count - 1
                Arr(I) = New PointF(PointS(I).X * Z, PointS(I).Y * Z)
            Next
            Return Arr
        End Get
    End Property
    ''' <summary>
    ''' Replaces each vertex with a new C_PointF instead of changing it, so a vertex object obtained
    ''' earlier, e.g. from FindPoint, keeps its old position; Move does the same.
    ''' </summary>
    Public Sub Offset(ByVal x As Single, ByVal y As Single)
        For i = 0 To Controls.Count - 1
            Dim nx = PointS(i).X + x
            Dim ny = PointS(i).Y + y
            Controls(i) = New C_PointF(nx, ny)
        Next
    End Sub
    Public Overrides Sub Move(ByVal x As Single, ByVal y As Single)
        For i = 0 To Controls.Count - 1
            Dim nx = PointS(i).X + x
            Dim ny = PointS(i).Y + y
            Controls(i) = New C_PointF(nx, ny)
        Next
    End Sub

    Public Sub Draw2(ByVal g As System.Drawing.Graphics, ByVal zoom As Single, ByVal newPen As System.Drawing.Pen)
        ' A single vertex draws nothing; two or more are stroked as a polygon when closed,
        ' otherwise as an open line.
        If Controls.Count > 1 Then
            If Closed Then
                g.DrawPolygon(newPen, PointArray(zoom))
            Else
                g.DrawLines(newPen, PointArray(zoom))
            End If

        End If
    End Sub

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        ' 隐藏 and 不显示 draw nothing.
        Select Case Show
            Case CADDraw.DisplayMode.显示
                Using newPen As New Pen(PenColor, Weight * zoom)
                    Draw2(g, zoom, newPen)
                End Using
            Case CADDraw.DisplayMode.隐藏
            ' Selected: the normal stroke is overlaid with a one-pixel black dash, 3 on and 3 off,
            ' whatever the zoom.
            Case CADDraw.DisplayMode.选中
                Dim newPen As System.Drawing.Pen, BlackPen As System.Drawing.Pen
                newPen = New System.Drawing.Pen(PenColor, Weight * zoom)
                newPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                Draw2(g, zoom, newPen)

                BlackPen = New System.Drawing.Pen(System.Drawing.Color.Black, 1)
                BlackPen.DashStyle = Drawing2D.DashStyle.Custom
                BlackPen.DashPattern = New Single() {3, 3}
                Draw2(g, zoom, BlackPen)
                newPen.Dispose()
                BlackPen.Dispose()
            ' Same overlay, but the dash is half the line weight wide. Each vertex is also drawn
            ' after being given this shape's Show mode, which stays set on the vertices
            ' afterwards.
            Case CADDraw.DisplayMode.Hide_Upper
                Dim newPen As System.Drawing.Pen, BlackPen As System.Drawing.Pen
                newPen = New System.Drawing.Pen(PenColor, Weight * zoom)
                newPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                Draw2(g, zoom, newPen)

                BlackPen = New System.Drawing.Pen(System.Drawing.Color.Black, Weight / 2 * zoom)
                BlackPen.DashStyle = Drawing2D.DashStyle.Custom
                BlackPen.DashPattern = New Single() {3, 3}
                Draw2(g, zoom, BlackPen)
                newPen.Dispose()
                BlackPen.Dispose()
                For Each pt As C_PointF In Controls
                    pt.Show = Show
                    pt.Draw(g, zoom)
                Next
            ' Same as Hide_Upper, without drawing the vertices.
            Case CADDraw.DisplayMode.Hide_Lower
                Dim newPen As System.Drawing.Pen, BlackPen As System.Drawing.Pen
                newPen = New System.Drawing.Pen(PenColor, Weight * zoom)
                newPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                Draw2(g, zoom, newPen)

                BlackPen = New System.Drawing.Pen(System.Drawing.Color.Black, Weight / 2 * zoom)
                BlackPen.DashStyle = Drawing2D.DashStyle.Custom
                BlackPen.DashPattern = New Single() {3, 3}
                Draw2(g, zoom, BlackPen)
                newPen.Dispose()
                BlackPen.Dispose()
            Case CADDraw.DisplayMode.不显示

        End Select

    End Sub
    Public Overrides Function IntersectsWith(ByVal rect As RectangleF) As Boolean
        Dim R As Boolean = False
        ' A shape in 不显示 mode never reports a hit. Otherwise segments are tested in order, the
        ' first hit ends the search, and the closing segment is tested last.
        If Show <> CADDraw.DisplayMode.不显示 Then
            If Count > 1 Then
                For i = 0 To Count - 2
                    Dim L As New J_Line(PointS(i).Point, PointS(i + 1).Point)
                    R = L.isIntersect(rect)
                    If R Then Exit For
                Next
                If R = False And _Closed Then
                    Dim L As New J_Line(PointS(Controls.Count - 1).Point, PointS(0).Point)
                    R = L.isIntersect(rect)
                End If
            End If
        End If
        Return R
    End Function

    ''' <summary>
    ''' Every vertex must lie in rect, whose Contains excludes the right and bottom edges; with no
    ''' vertices the loop is skipped and the result is True.
    ''' </summary>
    Public Overrides Function SurroundedBy(ByVal rect As RectangleF) As Boolean
        For i = 0 To Count - 1
            If rect.Contains(PointS(i).Point) = False Then
                Return False
            End If
        Next
        Return True
    End Function
    Public Overrides Function FindVertexPt(pot As PointF) As Nullable(Of PointF)
        Dim R As Object = Nothing
        For i = 0 To Controls.Count - 1
            ' Returns the first vertex in list order within 100 by GetLength, not necessarily the
            ' closest. A boxed Object is used so that no match returns Nothing.
            If Geometry.GetLength(pot, PointS(i).Point) <= 100 Then
                R = PointS(i).Point
                Exit For
            End If
        Next
        If R Is Nothing Then Return Nothing
        Return DirectCast(R, System.Drawing.PointF)
    End Function
    ''' <summary>
    ''' Picks the segment midpoint nearest pot, and the strict &gt; keeps the earlier midpoint on
    ''' ties. At least two vertices are needed, since with no segments a_Pt(0) throws.
    ''' </summary>
    Public Overrides Function FindMiddlePt(pot As PointF) As Nullable(Of PointF)
        Dim a_Line = Me.LineS
        Dim a_Pt As New List(Of PointF)
        For i = 0 To a_Line.Count - 1
            a_Pt.Add(a_Line(i).Middle)
        Next
        Dim R As PointF = a_Pt(0)
        For i = 1 To a_Pt.Count - 1
            If Geometry.GetLength(pot, R) > Geometry.GetLength(pot, a_Pt(i)) Then
                R = a_Pt(i)
            End If
        Next
        Return R
    End Function
    ''' <summary>
    ''' Returns the first vertex in list order that box contains, as the C_PointF object itself
    ''' rather than a PointF, or Nothing when none is inside.
    ''' </summary>
    Public Overrides Function FindPoint(ByVal box As RectangleF) As Object
        Dim R As Object = Nothing
        For i = 0 To Controls.Count - 1
            If box.Contains(PointS(i).Point) Then
                R = PointS(i)
                Exit For
            End If

        Next
        Return R
    End Function
    ''' <summary>
    ''' True when any segment of this shape and any segment of ls give a positive X_Line.isIntersect
    ''' result; a Nothing ls gives False.
    ''' </summary>
    Public Function isIntersect(ByVal ls As J_LineS) As Boolean
        Dim R As Boolean = False
        If Not ls Is Nothing Then
            Dim myLS = Me.LineS
            Dim qLS = ls.LineS
            For Each lin1 In myLS
                For Each lin2 In qLS
                    If lin1.isIntersect(lin2) > 0 Then
                        R = True
                        Exit For
                    End If
                Next
                ' The inner Exit For leaves only the inner loop, so this line stops the outer one.
                If R = True Then Exit For
            Next
        End If
        Return R
    End Function
    ''' <summary>
    ''' Returns the Geometry.IntersectPt result for the first segment, in LineS order, that
    ''' Geometry.isIntersect accepts, or Nothing when none does.
    ''' </summary>
    Public Function LineIntersect(ByVal lin As X_Line) As Object
        Dim ret As Object = Nothing
        Dim a_Line = Me.LineS
        For Each Lin2 In a_Line
            If Geometry.isIntersect(Lin2, lin) Then
                ret = Geometry.IntersectPt(Lin2, lin)
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Skips segments whose K equals lin's, then accepts the intersection point only if
    ''' Geometry.Contains places it on the segment. Whether the point also lies within lin is not
    ''' tested here.
    ''' </summary>
    Public Function LineIntersect2(ByVal lin As X_Line) As Object
        Dim ret As Object = Nothing
        Dim a_Line = Me.LineS
        For Each Lin2 In a_Line
            If Lin2.K = lin.K Then Continue For
            Dim pt = Geometry.IntersectPt(Lin2, lin)
            If Geometry.Contains(Lin2, pt) Then
                ret = pt
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Returns an empty string for fewer than two points; a given layer is wrapped in a setq form.
    ''' Slots {0} colour, {1} point count and {3} layer form go inside Setvar_4, and {2}, the Pline
    ''' forms, follows it; the [#...] markers are left as they are.
    ''' </summary>
    Public Function Lisp(ByVal nx As Single, ByVal ny As Single, Optional ByVal Lay As String = "") As String
        If Controls.Count <= 1 Then Return ""
        If Lay <> "" Then Lay = "(setq Layer_Name " + Chr(34) + Lay + Chr(34)+")"
        Dim A As String = "(Setvar_4 {0} {1} {3} [#Sung] [#Weig] [#Memo]){2}"
        Dim B As String = "(Pline 2 {0},{1} 0.0 0.0 0.0 {2} j1)"
        Dim color = Sharedsub.LispColor(Me.PenColor)
        ' A closed shape repeats its first point at the end, so a closed triangle gives linN 4 and
        ' four Pline forms.
        Dim linN = Controls.Count + If(_Closed, 1, 0)
        Dim Plines As String = ""
        For Each pt As C_PointF In Controls
            ' InvariantCulture keeps '.' as the decimal separator whatever the system locale.
            Plines += String.Format(CultureInfo.InvariantCulture, B, pt.X + nx, pt.Y + ny, Me.Weight)
        Next
        If _Closed Then Plines += String.Format(CultureInfo.InvariantCulture, B, (Me.PointS(0).X + nx), (Me.PointS(0).Y + ny), Me.Weight)
        A = String.Format(A, color, linN, Plines, Lay)
        Return A
    End Function
    '普通线段类型创建填充lisp
    Public Function Hatch_Lisp(ByVal nx As Single, ByVal ny As Single) As String
        ' Fills the template with the offset vertices and their count. For points
        ' (1,2),(3,4),(5,6) with no offset, the result is "(COMMAND_S 1  1,2 3,4 5,6 0 3 1)".
        Dim ret As String = "(COMMAND_S 1 [#hatch] 0 [#Wid] 1)"
        Dim T_loop As String = ""
        For Each pt As C_PointF In Me.Controls
            T_loop &= String.Format(CultureInfo.InvariantCulture, " {0},{1}", pt.X + nx, pt.Y + ny)
        Next
        ret = ret.Replace("[#hatch]", T_loop)
        ret = ret.Replace("[#Wid]", Controls.Count)
        '继续
        ret = ret.Replace("1 0 [#Wid] 1", "0" & " " & CStr(Me.PointS(0).X + nx) & "," & CStr(Me.PointS(0).Y + ny) & " " & "1))")
        Return ret
    End Function
End Class
