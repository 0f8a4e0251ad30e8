''' <summary>
''' Works through the static Geometry functions and the X_Line and X_Box members on small
''' coordinates whose answers can be checked by hand. Each assertion is a worked example, covering
''' the sign conventions, the return codes of isIntersect, the vertical-line cases where slope is
''' infinite, the normalised ends of Offset and Merge, and the tolerance rules of isMerge and
''' isAbove. Points are PointF and lines are X_Line from the first pair of numbers to the second.
''' </summary>
Public Class GeometryTests
    <Fact>
    Public Sub SegmentRelations()
        Dim L As New X_Line(0, 0, 10, 0)
        ' A point above a left-to-right line gives -1 and a point below gives 1; a collinear point
        ' gives 0, even one past the end, such as (20,0).
        Assert.Equal(-1, Geometry.CrossProduct(L, New PointF(5, 1)))
        Assert.Equal(1, Geometry.CrossProduct(L, New PointF(5, -1)))
        Assert.Equal(0, Geometry.CrossProduct(L, New PointF(20, 0)))
        Assert.Equal(-1, Geometry.CrossProduct2(L, New PointF(5, 1)))
        Dim D As New X_Line(0, 0, 10, 10)
        ' Expected true even though (8,2) is off the diagonal.
        Assert.True(Geometry.Contains(D, New PointF(8, 2)))
        Assert.False(Geometry.isAbove(D, New PointF(8, 2)))
        ' A point on the line counts as above, but the collinear point (11,11) past the end does
        ' not.
        Assert.True(Geometry.isAbove(D, New PointF(5, 5)))
        Assert.False(Geometry.isAbove(D, New PointF(11, 11)))
    End Sub

    <Fact>
    Public Sub IsIntersectTellsCrossingTouchingAndCollinear()
        Dim L As New X_Line(0, 0, 10, 0)
        ' Return codes: 1 for a crossing or an endpoint touch (the T at (5,0)), 2 for a collinear
        ' overlap, and 0 for parallel lines or collinear lines that do not meet.
        Assert.Equal(1, Geometry.isIntersect(New X_Line(0, 0, 10, 10), New X_Line(0, 10, 10, 0)))
        Assert.Equal(1, Geometry.isIntersect(L, New X_Line(5, 0, 5, 5)))
        Assert.Equal(2, Geometry.isIntersect(L, New X_Line(5, 0, 15, 0)))
        Assert.Equal(0, Geometry.isIntersect(L, New X_Line(0, 1, 10, 1)))
        Assert.Equal(0, Geometry.isIntersect(L, New X_Line(20, 0, 30, 0)))
        ' isIntersect2 is true only for a proper crossing; both the touch and the overlap give
        ' false.
        Assert.True(Geometry.isIntersect2(New X_Line(0, 0, 10, 10), New X_Line(0, 10, 10, 0)))
        Assert.False(Geometry.isIntersect2(L, New X_Line(5, 0, 5, 5)))
        Assert.False(Geometry.isIntersect2(L, New X_Line(5, 0, 15, 0)))
    End Sub

    <Fact>
    Public Sub IntersectPtHandlesVerticalLines()
        Assert.Equal(New PointF(5, 5), Geometry.IntersectPt(New X_Line(0, 0, 10, 10), New X_Line(0, 10, 10, 0)))
        ' A vertical line has no slope, yet the point is still found: x = 3 meets y = x at (3,3),
        ' and x = 4 meets a line of slope 0.5 at (4,2).
        Assert.Equal(New PointF(3, 3), Geometry.IntersectPt(New X_Line(3, 0, 3, 10), New X_Line(0, 0, 10, 10)))
        Assert.Equal(New PointF(4, 2), New X_Line(0, 0, 10, 5).IntersectPt(New X_Line(4, -1, 4, 9)))
    End Sub

    <Fact>
    Public Sub LengthAndFootOfPerpendicular()
        Assert.Equal(5.0F, Geometry.GetLength(New PointF(0, 0), New PointF(3, 4)))
        Assert.Equal(5.0F, Geometry.GetLength(1, 1, 4, 5))
        ' The foot of the perpendicular: (2,0) drops onto y = x at (1,1), (7,5) onto x = 3 at
        ' (3,5), and (4,9) onto y = 2 at (4,2).
        Assert.Equal(New PointF(1, 1), Geometry.RecentlyPt(New X_Line(0, 0, 4, 4), New PointF(2, 0)))
        Assert.Equal(New PointF(3, 5), Geometry.RecentlyPt(New X_Line(3, 0, 3, 10), New PointF(7, 5)))
        Assert.Equal(New PointF(4, 2), New X_Line(0, 2, 10, 2).RecentlyPt(New PointF(4, 9)))
    End Sub

    <Fact>
    Public Sub CircleThroughThreePointsAndArcLength()
        ' The circle through these three points has its centre at the origin and radius 10, so the
        ' arc from the first point through the second to the third is a half circle, 10π; it is
        ' 10π in either turning direction.
        Dim c = Geometry.GetCenter(New PointF(10, 0), New PointF(0, 10), New PointF(-10, 0))
        Assert.Equal(0, c.Value.X, 3)
        Assert.Equal(0, c.Value.Y, 3)
        Assert.Equal(10 * Math.PI, Geometry.GetArclength(New PointF(10, 0), New PointF(0, 10), New PointF(-10, 0)), 3)
        Assert.Equal(10 * Math.PI, Geometry.GetArclength(New PointF(0, 10), New PointF(10, 0), New PointF(0, -10)), 3)
        ' Collinear points have no centre, so the arc length is 0.
        Assert.Null(Geometry.GetCenter(New PointF(0, 0), New PointF(1, 1), New PointF(2, 2)))
        Assert.Equal(0.0F, Geometry.GetArclength(New PointF(0, 0), New PointF(1, 1), New PointF(2, 2)))
    End Sub

    <Fact>
    Public Sub SegmentAgainstRectangle()
        Dim r As New RectangleF(0, 0, 10, 10)
        ' One endpoint inside, or a line passing through with both ends outside, counts; lines
        ' that stay above or to the right do not.
        Assert.True(Geometry.isIntersect(New X_Line(5, 5, 20, 20), r))
        Assert.True(Geometry.isIntersect(New X_Line(-5, 5, 15, 5), r))
        Assert.False(Geometry.isIntersect(New X_Line(-5, 20, 15, 20), r))
        Assert.False(Geometry.isIntersect(New X_Line(11, -5, 25, 8), r))
    End Sub

    <Fact>
    Public Sub LineMeasures()
        Dim L As New X_Line(0, 4, 4, 0)
        Assert.Equal(CSng(Math.Sqrt(32)), L.Length)
        Assert.Equal(New PointF(2, 2), L.Middle)
        ' MaxPoint takes the largest X and the largest Y from different ends, giving (4,4), which
        ' is not an endpoint; MinPoint likewise gives (0,0).
        Assert.Equal(New PointF(4, 4), L.MaxPoint)
        Assert.Equal(New PointF(0, 0), L.MinPoint)
        Assert.Equal(-1.0F, L.K)
        ' A vertical line's slope K is infinite rather than an error.
        Assert.True(Single.IsInfinity(New X_Line(0, 0, 0, 5).K))
        ' The angle is the direction from the first point to the second, measured anticlockwise:
        ' (4,-4) gives 7π/4, (-1,-1) gives 5π/4, (-1,1) gives 3π/4 and (0,5) gives π/2.
        Assert.Equal(7 * Math.PI / 4, L.Angle, 5)
        Assert.Equal(5 * Math.PI / 4, New X_Line(0, 0, -1, -1).Angle, 5)
        Assert.Equal(3 * Math.PI / 4, New X_Line(0, 0, -1, 1).Angle, 5)
        Assert.Equal(Math.PI / 2, New X_Line(0, 0, 0, 5).Angle, 5)
        ' At exactly 45° isXY gives 0; flatter lines give 1 and steeper ones -1.
        Assert.Equal(0, L.isXY)
        Assert.Equal(1, New X_Line(0, 0, 10, 2).isXY)
        Assert.Equal(-1, New X_Line(0, 0, 1, 5).isXY)
        ' Parallel lines share a slope (1/2 here), two vertical lines also count as parallel, and
        ' a vertical line against a horizontal one does not.
        Assert.True(New X_Line(0, 0, 2, 1).isParallel(New X_Line(5, 5, 9, 7)))
        Assert.True(New X_Line(0, 0, 0, 1).isParallel(New X_Line(5, 5, 5, 7)))
        Assert.False(New X_Line(0, 0, 0, 1).isParallel(New X_Line(5, 5, 7, 5)))
        Dim B As New X_Box(1, 5, 4, 1)
        ' Width and height come out positive whatever order the corners are given in.
        Assert.Equal(3.0F, B.Width)
        Assert.Equal(4.0F, B.Height)
    End Sub

    <Fact>
    Public Sub LineEdits()
        Dim L As New X_Line(0, 0, 1, 1)
        ' The two-number Offset moves the line in place.
        L.Offset(2, 3)
        Assert.Equal(New X_Line(2, 3, 3, 4), L)
        Dim H As New X_Line(10, 0, 0, 0)
        ' The one-number Offset returns a new line shifted perpendicular by 5 with its ends
        ' ordered left to right, and leaves H as it was; a negative distance shifts the other way.
        Assert.Equal(New X_Line(0, 5, 10, 5), H.Offset(5))
        Assert.Equal(New X_Line(10, 0, 0, 0), H)
        Assert.Equal(New X_Line(0, -5, 10, -5), New X_Line(0, 0, 10, 0).Offset(-5))
        Assert.Equal(New X_Line(0, 0, 0, 2), New X_Line(0, 0, 2, 0).Rotation90)
        ' Pour swaps the ends in place.
        H.Pour()
        Assert.Equal(New X_Line(0, 0, 10, 0), H)
        ' The merged line runs from the lowest corner of both lines, (0,0), to the highest, (5,3).
        Assert.Equal(New X_Line(0, 0, 5, 3), New X_Line(0, 2, 2, 0).Merge(New X_Line(1, 1, 5, 3)))
    End Sub

    <Fact>
    Public Sub MergeAndNearnessRules()
        Dim L As New X_Line(0, 0, 10, 0)
        Assert.True(L.isMerge(New X_Line(5, 0, 15, 0), 0))
        Assert.True(L.isMerge(New X_Line(0, 0.5, 10, 0.5), 1))
        Assert.False(L.isMerge(New X_Line(0, 0.5, 10, 0.5), 0.1))
        Assert.False(L.isMerge(New X_Line(5, -1, 5, 1), 100))
        ' A point 1 above needs a tolerance of at least that much, and (12,1), past the end, is
        ' refused even at tolerance 5.
        Assert.True(L.isAbove(New PointF(5, 1), 2))
        Assert.False(L.isAbove(New PointF(5, 1), 0))
        Assert.False(L.isAbove(New PointF(12, 1), 5))
    End Sub
End Class
