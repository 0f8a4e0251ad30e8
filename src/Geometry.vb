''' <summary>
''' Static 2D helpers on X_Line segments and points, used for hit testing and arc measurement.
''' CrossProduct's sign tells which side of a segment's line a point lies on, and Contains adds an
''' inclusive bounding-box check. Together they classify segment crossings in isIntersect, which the
''' rectangle overload reuses on the four edges. IntersectPt and RecentlyPt work on the lines
''' through segments, treating vertical and horizontal lines as special cases. GetCenter uses
''' IntersectPt to find the centre that GetArclength needs for a three-point arc.
''' </summary>
Public Class Geometry
    Public Shared Function CrossProduct(ByVal L As X_Line, ByVal Pt As PointF) As Integer '返回差积值
        ' Sign of the cross product of (Pt - start) and the segment direction, in Single
        ' precision: for a segment from (0,0) to (10,0), Pt (5,3) gives 5*0 - 10*3 = -30 and
        ' returns -1, Pt (5,-3) returns 1, and a collinear point returns 0.
        Dim rng As Single = (Pt.X - L.X1) * (L.Y2 - L.Y1) - (L.X2 - L.X1) * (Pt.Y - L.Y1)
        If rng > 0 Then
            Return 1
        ElseIf rng < 0 Then
            Return -1
        Else
            Return 0
        End If
    End Function
    Public Shared Function CrossProduct2(ByVal L As X_Line, ByVal Pt As PointF) As Integer '返回差积值2
        ' CrossProduct already yields -1, 0 or 1, so this returns the same value.
        Dim rng As Single = CrossProduct(L, Pt)
        Dim n As Integer
        If rng < 0 Then
            n = -1
        ElseIf rng > 0 Then
            n = 1
        Else
            n = 0
        End If
        Return n
    End Function
    Public Shared Function Contains(ByVal L As X_Line, ByVal Pt As PointF) As Boolean '点是否在直线范围内
        ' An inclusive bounding-box test only; it does not check that Pt lies on the line, which
        ' is why callers pair it with a zero cross product.
        If (Pt.X >= Math.Min(L.X1, L.X2) And Pt.X <= Math.Max(L.X1, L.X2) And Pt.Y >= Math.Min(L.Y1, L.Y2) And Pt.Y <= Math.Max(L.Y1, L.Y2)) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function isAbove(ByVal L As X_Line, ByVal Pt As PointF) As Boolean '点是否在线上边
        ' True only when Pt is collinear with L and inside its box, that is, on the segment
        ' itself.
        If CrossProduct(L, Pt) = 0 And Contains(L, Pt) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function isIntersect(ByVal line1 As X_Line, ByVal line2 As X_Line) As Integer ' 直线是否相交
        Dim d1 As Integer = CrossProduct(line1, line2.SPoint)
        Dim d2 As Integer = CrossProduct(line1, line2.EPoint)
        Dim d3 As Integer = CrossProduct(line2, line1.SPoint)
        Dim d4 As Integer = CrossProduct(line2, line1.EPoint)
        ' Returns 1 when each segment's ends lie strictly on opposite sides of the other, or when
        ' one end lies on the other segment while its other end is off that line. Returns 2 when a
        ' segment is collinear with the other and the tested end falls inside it. Returns 0
        ' otherwise, including parallel lines and collinear segments that do not overlap.
        If ((d1 > 0 And d2 < 0) Or (d1 < 0 And d2 > 0)) And ((d3 > 0 And d4 < 0) Or (d3 < 0 And d4 > 0)) Then
            Return 1 '相交
        ElseIf d1 = 0 And Contains(line1, line2.SPoint) Then
            If d2 = 0 Then '端点相交
                Return 2
            Else
                Return 1
            End If
        ElseIf d2 = 0 And Contains(line1, line2.EPoint) Then
            If d1 = 0 Then '端点相交
                Return 2
            Else
                Return 1
            End If
        ElseIf d3 = 0 And Contains(line2, line1.SPoint) Then
            If d4 = 0 Then '端点相交
                Return 2
            Else
                Return 1
            End If
        ElseIf d4 = 0 And Contains(line2, line1.EPoint) Then
            If d3 = 0 Then  '端点相交
                Return 2
            Else
                Return 1
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' True when either end lies in the rectangle or the segment meets one of its four edges.
    ''' </summary>
    Public Shared Function isIntersect(ByVal line As X_Line, ByVal rect As RectangleF) As Boolean ' 直线与矩形是否相交
        ' RectangleF.Contains excludes the right and bottom edges, so an end lying exactly there
        ' is found by the edge tests below instead; a segment wholly inside returns here.
        If rect.Contains(line.SPoint) Or rect.Contains(line.EPoint) Then Return True
        Dim edges() As X_Line = {New X_Line(rect.Left, rect.Top, rect.Right, rect.Top), New X_Line(rect.Right, rect.Top, rect.Right, rect.Bottom),
                                 New X_Line(rect.Right, rect.Bottom, rect.Left, rect.Bottom), New X_Line(rect.Left, rect.Bottom, rect.Left, rect.Top)}
        For Each edge As X_Line In edges
            If isIntersect(line, edge) <> 0 Then Return True
        Next
        Return False
    End Function
    Public Shared Function isIntersect2(ByVal line1 As X_Line, ByVal line2 As X_Line) As Boolean ' 直线是否相交
        Dim d1 As Integer = CrossProduct(line1, line2.SPoint)
        Dim d2 As Integer = CrossProduct(line1, line2.EPoint)
        Dim d3 As Integer = CrossProduct(line2, line1.SPoint)
        Dim d4 As Integer = CrossProduct(line2, line1.EPoint)
        ' Only strict crossings count; a touching end or a collinear overlap, which isIntersect
        ' reports as 1 or 2, returns False here.
        If ((d1 > 0 And d2 < 0) Or (d1 < 0 And d2 > 0)) And ((d3 > 0 And d4 < 0) Or (d3 < 0 And d4 > 0)) Then
            Return True '相交
        End If
        Return False
    End Function

    Public Shared Function IntersectPt(ByVal line1 As X_Line, ByVal line2 As X_Line) As PointF '求交点
        Dim i As New PointF()
        '求交点坐标(i.X,i.Y)
        '-----------------------------------求对角线交点------------------------------
        '当line1,X1=X2时,line1是垂直线,则i.X=line1.X1
        '当line2,X1=X2时,line2是垂直线,则i.X=line2.X1
        If line1.X1 = line1.X2 Then '如果直线1是垂直线 点i的横坐标与line1的横坐标一样
            ' Works on the infinite lines through the segments, so the point may lie outside both;
            ' a vertical line fixes i.X, and the other line's expression K * (x - X1) + Y1 gives
            ' i.Y.
            i.X = line1.X1
            i.Y = line2.K * (i.X - line2.X1) + line2.Y1
        ElseIf line2.X1 = line2.X2 Then '如果直线2是垂直线 点i的横坐标与line2的横坐标一样
            i.X = line2.X1
            i.Y = line1.K * (i.X - line1.X1) + line1.Y1
        ElseIf line2.X1 <> line2.X2 And line1.X1 <> line1.X2 Then
            '如果两直线都不是垂直线
            i.X = (line2.Y1 - line1.Y1 + line1.K * line1.X1 - line2.K * line2.X1) / (line1.K - line2.K)
            ' i.X comes from setting line1.K * (x - line1.X1) + line1.Y1 equal to the same
            ' expression for line2 and solving for x; i.Y then uses line1.
            i.Y = line1.K * (i.X - line1.X1) + line1.Y1
        End If

        Return i
    End Function

    Public Shared Function GetLength(ByVal pt1 As PointF, ByVal pt2 As PointF) As Single
        ' Euclidean distance: (0,0) to (3,4) gives sqrt(9 + 16) = 5.
        Return Math.Sqrt(Math.Pow(Math.Abs(pt1.X - pt2.X), 2) + Math.Pow(Math.Abs(pt1.Y - pt2.Y), 2))
    End Function
    Public Shared Function GetLength(ByVal nX1 As Single, ByVal nY1 As Single, ByVal nX2 As Single, ByVal nY2 As Single) As Single
        Return Math.Sqrt(Math.Pow(Math.Abs(nX1 - nX2), 2) + Math.Pow(Math.Abs(nY1 - nY2), 2))
    End Function

    Public Shared Function RecentlyPt(ByVal line As X_Line, ByVal pt As PointF) As PointF '获取直线外一点到直线上的点
        Dim X, Y As Single

        ' Vertical and horizontal lines copy the fixed coordinate, so a horizontal line at y = 2
        ' and pt (5, 7) give (5, 2); other lines use line.K in a closed form and place Y on the
        ' line through (X1, Y1).
        If line.X1 = line.X2 Then
            X = line.X1
            Y = pt.Y
        ElseIf line.Y1 = line.Y2 Then
            X = pt.X
            Y = line.Y1
        Else
            X = (line.K ^ 2 * line.X1 + line.K * (pt.Y - line.Y1) + pt.X) / (line.K ^ 2 + 1)
            Y = line.K * (X - line.X1) + line.Y1
        End If

        Dim p As New PointF(X, Y)
        Return p
    End Function

    ''' <summary>
    ''' Takes the midpoints of chords p1-p2 and p2-p3, turns the lines through them with Rotation90
    ''' and returns where they meet. Nothing is returned for collinear points, where isIntersect
    ''' reports 2.
    ''' </summary>
    Public Shared Function GetCenter(ByVal p1 As PointF, ByVal p2 As PointF, ByVal p3 As PointF) As PointF?
        Dim m1, m2 As PointF
        Dim L1, L2 As X_Line
        ' p2 ends the first chord and starts the second, so d1 is 0 and the call returns 1 exactly
        ' when p3 has a non-zero cross product against p1-p2, which also rules out p1 equal to p2.
        If isIntersect(New X_Line(p1, p2), New X_Line(p2, p3)) = 1 Then
            m1 = New PointF((p1.X + p2.X) / 2, (p1.Y + p2.Y) / 2)
            m2 = New PointF((p2.X + p3.X) / 2, (p2.Y + p3.Y) / 2)
            L1 = (New X_Line(m1, p2)).Rotation90
            L2 = (New X_Line(m2, p2)).Rotation90
            Return IntersectPt(L1, L2)
        End If
        ' Nothing is the null Nullable(Of PointF), which GetArclength checks before using .Value.
        Return Nothing
    End Function

    Public Shared Function GetArclength(ByVal p1 As PointF, ByVal p2 As PointF, ByVal p3 As PointF) As Single
        Dim c As PointF? = GetCenter(p1, p2, p3)
        If c IsNot Nothing Then
            Dim aa As Double = (New X_Line(c.Value, p1)).Angle
            Dim cc As Double = (New X_Line(c.Value, p2)).Angle
            Dim bb As Double = (New X_Line(c.Value, p3)).Angle
            ' The span is the sweep from p1 to p3 that passes p2: counter-clockwise, or the rest of
            ' the circle when p2 lies beyond p3 that way.
            Dim arcangle As Double = (bb - aa + 2 * Math.PI) Mod (2 * Math.PI)
            ' Worked case: aa = 0, bb = pi/2 and cc = pi give arcangle pi/2; since p2's offset pi
            ' exceeds it, the arc runs the other way round, 3*pi/2, and the length is that angle
            ' times the centre-to-p1 distance.
            If (cc - aa + 2 * Math.PI) Mod (2 * Math.PI) > arcangle Then arcangle = 2 * Math.PI - arcangle
            Return (New X_Line(c.Value, p1)).Length * arcangle
        Else
            ' Collinear or coincident points give no centre and a length of 0.
            Return 0
        End If
    End Function

End Class
