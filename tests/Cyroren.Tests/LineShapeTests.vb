Imports System.Xml

Public Class LineShapeTests
    ''' <summary>
    ''' Returns the root element, which the shape constructors read.
    ''' </summary>
    Private Shared Function Node(ByVal xml As String) As XmlNode
        Dim doc As New XmlDocument
        doc.LoadXml(xml)
        Return doc.DocumentElement
    End Function

    <Fact>
    Public Sub LineReadsFromXml()
        ' Numbers come from the x1, y1, x2 and y2 attributes, and Color is an HTML colour.
        Dim L As New J_Line(Node("<L x1=""1.5"" y1=""2"" x2=""11"" y2=""-3"" Layer=""WALL"" Color=""#FF0000""/>"))
        Assert.Equal(New X_Line(1.5, 2, 11, -3), L.Line)
        Assert.Equal("WALL", L.Layer)
        Assert.True(Same(Color.Red, L.PenColor))
        ' Missing coordinates are expected to read as 0 and a missing colour as white.
        Dim D As New J_Line(Node("<L x2=""4""/>"))
        Assert.Equal(New X_Line(0, 0, 4, 0), D.Line)
        Assert.True(Same(Color.White, D.PenColor))
    End Sub

    <Fact>
    Public Sub LineDrawsInEachDisplayMode()
        Dim L As New J_Line(New PointF(2, 10), New PointF(18, 10)) With {.PenColor = Color.Red}
        Assert.True(Same(Color.Red, Render(L).GetPixel(10, 10)))
        ' With 2 passed to Render, the pixel is expected at twice the line's coordinates.
        Assert.True(Same(Color.Red, Render(L, 2).GetPixel(20, 20)))
        L.Show = DisplayMode.选中
        Dim bmp = Render(L)
        ' When selected, the line is expected to show red on row 11 as well, while some pixels of
        ' row 10 are black.
        Assert.True(Count(bmp, Color.Red) > 16 And Same(Color.Red, bmp.GetPixel(10, 11)))
        Assert.Contains(Enumerable.Range(2, 16), Function(x) Same(Color.Black, bmp.GetPixel(x, 10)))
        For Each m In {DisplayMode.Hide_Upper, DisplayMode.Hide_Lower}
            L.Show = m
            bmp = Render(L)
            Assert.InRange(Count(bmp, Color.White), 4, 12)
            Assert.Equal(0, Count(bmp, Color.Red))
        Next
        For Each m In {DisplayMode.隐藏, DisplayMode.不显示}
            L.Show = m
            ' Hidden modes leave every one of the 1600 pixels black.
            Assert.Equal(40 * 40, Count(Render(L), Color.Black))
        Next
    End Sub

    <Fact>
    Public Sub LinePickingAndMoving()
        Dim L As New J_Line(New PointF(0, 0), New PointF(10, 0))
        Assert.True(L.IntersectsWith(New RectangleF(4, -1, 2, 2)))
        Assert.False(L.IntersectsWith(New RectangleF(4, 1, 2, 2)))
        Assert.True(L.SurroundedBy(New RectangleF(-1, -1, 12, 2)))
        ' With width 11 the box's right edge falls exactly on x = 10, and the expected false shows
        ' that this edge does not count as inside.
        Assert.False(L.SurroundedBy(New RectangleF(-1, -1, 11, 2)))
        ' When a box holds both ends, the start point is returned; a box holding only the middle
        ' returns Nothing.
        Assert.Equal(New PointF(0, 0), L.FindPoint(New RectangleF(-20, -1, 40, 2)))
        Assert.Equal(New PointF(10, 0), L.FindPoint(New RectangleF(9, -1, 2, 2)))
        Assert.Null(L.FindPoint(New RectangleF(4, -1, 2, 2)))
        ' The middle point is returned however far away the given point is.
        Assert.Equal(New PointF(5, 0), L.FindMiddlePt(New PointF(100, 100)))
        L.Move(1, 2)
        L.Offset(1, 1)
        ' Move and Offset add up: (0,0) plus (2,3) gives (2,3), and (10,0) gives (12,3).
        Assert.Equal(New X_Line(2, 3, 12, 3), L.Line)
        L.Show = DisplayMode.不显示
        ' The box now lies on the moved line, yet 不显示 makes it unpickable.
        Assert.False(L.IntersectsWith(New RectangleF(4, 2, 2, 2)))
    End Sub

    <Fact>
    Public Sub LineLisp()
        Dim L As New J_Line(New PointF(1, 2), New PointF(3, 4)) With {.PenColor = Color.Red}
        ' The offsets are added to each end, LispColor sets the colour, the layer is set on the
        ' last entity, and the line ends with CRLF.
        Assert.Equal("(vla-addline *ms* (vlax-3d-point (list 11 22)) (vlax-3d-point (list 13 24)) ) (setvar ""CECOLOR"" ""RGB:255,0,0"") " &
                     "(vlax-put (car(vlax-safearray->list(vlax-variant-value *last-ent*))) 'layer ""L1"" )" & vbCrLf, L.Lisp(10, 20, "L1"))
        Assert.EndsWith(""") " & vbCrLf, L.Lisp(0, 0))
        ' Under de-DE the numbers still use a decimal point, so the output does not depend on
        ' culture.
        Assert.StartsWith("(vla-addline *ms* (vlax-3d-point (list 1.5 2.5))", InCulture("de-DE", Function() L.Lisp(0.5, 0.5)))
    End Sub

    <Fact>
    Public Sub PolylineBuildsAndClosesFromAFlatArray()
        ' Here five pairs whose last is (3,-2) give a closed shape of four points; with the last
        ' pair at (5,0) below, all five are kept and the shape stays open.
        Dim S As New J_LineS(New Single() {0, 0, 10, 0, 10, 10, 0, 10, 3, -2})
        Assert.True(S.Closed)
        Assert.Equal({New PointF(0, 0), New PointF(10, 0), New PointF(10, 10), New PointF(0, 10)}, S.PointS)
        Dim O As New J_LineS(New Single() {0, 0, 10, 0, 10, 10, 0, 10, 5, 0})
        Assert.False(O.Closed)
        Assert.Equal(5, O.PointS.Count)
        Assert.False(New J_LineS(New Single() {0, 0, 1, 1}).Closed)
        ' The string constructor is expected to leave no points.
        Assert.Empty(New J_LineS("0,0,1,1").PointS)
        Dim A As New J_LineS()
        A.Add(1, 2)
        A.Add(New PointF(3, 4))
        Assert.Equal({New PointF(1, 2), New PointF(3, 4)}, A.PointS)
    End Sub

    <Fact>
    Public Sub PolylineXmlRoundTrip()
        Dim S As New J_LineS(New Single() {0, 0, 10.5, 0, 10, 10, 0, 0}) With {.Layer = "WALL", .PenColor = Color.FromArgb(1, 2, 3), .Weight = 1.5}
        ' The XML is written under de-DE and read back, and Closed, the points, Weight, Layer and
        ' colour all survive the trip.
        Dim B As New J_LineS(Node(InCulture("de-DE", Function() S.XMLstring)))
        Assert.True(B.Closed)
        Assert.Equal(S.PointS, B.PointS)
        Assert.Equal(1.5F, B.Weight)
        Assert.Equal("WALL", B.Layer)
        Assert.True(Same(S.PenColor, B.PenColor))
        ' Closed="0" keeps the shape open.
        Assert.False(New J_LineS(Node("<Shape Closed=""0""><Point X=""1""/></Shape>")).Closed)
    End Sub

    <Fact>
    Public Sub PolylineGeometry()
        Dim S As New J_LineS(New Single() {0, 2, 40, 2, 40, 60})
        ' Three open points make two segments; closing adds a third, from the last point back to
        ' the first.
        Assert.Equal(2, S.LineS.Count)
        S.Closed = True
        Assert.Equal(New X_Line(40, 60, 0, 2), S.LineS(2))
        ' PointArray(2) holds the points at twice their coordinates, so the third becomes
        ' (80,120).
        Assert.Equal(New PointF(80, 120), S.PointArray(2)(2))
        Assert.Equal(New PointF(40, 60), S.PointS(2))
        Assert.Equal(New PointF(40, 60), S.MaxPoint)
        Assert.Equal(New PointF(0, 2), S.MinPoint)
        ' Mirroring across the x axis sends (0,2) to (0,-2).
        Assert.Equal(New PointF(0, -2), S.Mirror(New J_Line(New PointF(-1, 0), New PointF(1, 0)))(0))
        S.Offset(1, 1)
        S.Move(1, 0)
        ' (0,2) plus (1,1) plus (1,0) gives (2,3).
        Assert.Equal(New PointF(2, 3), S.PointS(0))
        ' A single point gives no segments.
        Assert.Empty(New J_LineS(New Single() {0, 0}).LineS)
    End Sub

    <Fact>
    Public Sub PolylineDrawsOpenAndClosed()
        Dim S As New J_LineS(New Single() {2, 2, 17, 2, 17, 17, 2, 17}) With {.PenColor = Color.Red}
        ' The left edge is the missing closing edge, so it stays black until Closed is set.
        Assert.True(Same(Color.Black, Render(S).GetPixel(2, 10)))
        S.Closed = True
        Assert.True(Same(Color.Red, Render(S).GetPixel(2, 10)))
        Assert.True(Same(Color.Red, Render(S, 2).GetPixel(4, 20)))
        For Each m In {DisplayMode.选中, DisplayMode.Hide_Upper, DisplayMode.Hide_Lower}
            S.Show = m
            S.Weight = 3
            Dim bmp = Render(S)
            Assert.True(Count(bmp, Color.Red) > 0)
            ' At weight 3 these modes still draw red, but some pixels along the top edge on row 2
            ' are expected to be black.
            Assert.Contains(Enumerable.Range(3, 13), Function(x) Same(Color.Black, bmp.GetPixel(x, 2)))
        Next
        For Each m In {DisplayMode.隐藏, DisplayMode.不显示}
            S.Show = m
            Assert.Equal(0, Count(Render(S), Color.Red))
        Next
    End Sub

    ''' <summary>Picking on the open square (0,0) (50,0) (50,50) (0,50), closed by close, then hidden.</summary>
    Private Shared Sub AssertSquarePicking(ByVal S As BaseShape, ByVal close As Action)
        ' This box sits across the edge x = 0 that only closing adds.
        Dim nearClosingEdge As New RectangleF(-1, 20, 2, 2)
        Assert.False(S.IntersectsWith(nearClosingEdge))
        close()
        Assert.True(S.IntersectsWith(nearClosingEdge))
        Assert.True(S.SurroundedBy(New RectangleF(-1, -1, 52, 52)))
        Assert.False(S.SurroundedBy(New RectangleF(-1, -1, 20, 52)))
        Assert.Equal(New PointF(0, 0), S.FindVertexPt(New PointF(49, 1)))
        ' A far point finds no vertex.
        Assert.Null(S.FindVertexPt(New PointF(500, 500)))
        ' (-3,20) snaps to the middle of the closing edge.
        Assert.Equal(New PointF(0, 25), S.FindMiddlePt(New PointF(-3, 20)))
        ' A box inside the square holds no vertex.
        Assert.Null(S.FindPoint(New RectangleF(20, 20, 10, 10)))
        S.Show = DisplayMode.不显示
        Assert.False(S.IntersectsWith(nearClosingEdge))
    End Sub

    <Fact>
    Public Sub PolylinePicking()
        Dim S As New J_LineS(New Single() {0, 0, 50, 0, 50, 50, 0, 50})
        AssertSquarePicking(S, Sub() S.Closed = True)
        ' J_LineS answers with a PointF; J_LineS2, below, answers with its vertex object.
        Assert.Equal(New PointF(50, 50), S.FindPoint(New RectangleF(45, 45, 10, 10)))
    End Sub

    <Fact>
    Public Sub PolygonQueries()
        Dim Sq As New J_LineS(New Single() {0, 0, 10, 0, 10, 10, 0, 10, 0, 0})
        Assert.True(Sq.isIntersect(New J_LineS(New Single() {5, 5, 15, 5})))
        Assert.False(Sq.isIntersect(New J_LineS(New Single() {20, 5, 30, 5})))
        Assert.False(Sq.isIntersect(CType(Nothing, J_LineS)))
        ' Points are tested against the area inside; in the U shape below, (5,20) lies in an arm,
        ' while (15,20) lies in the notch and counts as outside.
        Assert.True(Sq.isIntersect(New PointF(5, 5)))
        Assert.False(Sq.isIntersect(New PointF(15, 5)))
        Dim U As New J_LineS(New Single() {0, 0, 30, 0, 30, 30, 20, 30, 20, 10, 10, 10, 10, 30, 0, 30, 0, 0})
        Assert.True(U.isIntersect(New PointF(5, 20)))
        Assert.False(U.isIntersect(New PointF(15, 20)))
        ' The vertical line from (5,-5) to (5,5) meets the bottom edge at (5,0).
        Assert.Equal(New PointF(5, 0), Sq.LineIntersect(New X_Line(5, -5, 5, 5)))
        Assert.Null(Sq.LineIntersect(New X_Line(20, -5, 20, 5)))
        ' The short line from (-5,5) to (-4,5) never reaches the square, yet a hit of (10,5) is
        ' expected.
        Assert.Equal(New PointF(10, 5), Sq.LineIntersect2(New X_Line(-5, 5, -4, 5)))
    End Sub

    <Fact>
    Public Sub PolylineLisp()
        Dim Sq As New J_LineS(New Single() {0, 0, 10, 0, 10, 10, 0, 10, 0, 0})
        ' The offsets 1.5 and 2 are added to every point, and the layer goes in after "_laytrans";
        ' de-DE still writes decimal points.
        Assert.Equal("(command ""_pline"" (setvar ""CECOLOR"" ""RGB:255,255,255"") ""_c"" 5 1.5,2 11.5,2 11.5,12 1.5,12 1.5,2  ""_c"" 0 ""_laytrans"" ""A"" """")",
                     InCulture("de-DE", Function() Sq.Lisp(1.5, 2, "A")))
        ' Without a layer the command ends after "_c".
        Assert.EndsWith("""_c"" )", Sq.Lisp(1, 2))
        ' Hatch_Lisp wraps the polyline in progn and keeps the new entity in Hat_Pts.
        Assert.Equal("(progn (command ""_pline"" 1.5,2 11.5,2 11.5,12 1.5,12  ""_c"") (setq Hat_Pts (entlast)))", InCulture("de-DE", Function() Sq.Hatch_Lisp(1.5, 2)))
        ' A single point gives an empty string.
        Assert.Equal("", New J_LineS(New Single() {0, 0}).Lisp(0, 0))
    End Sub

    <Fact>
    Public Sub VertexPolylineBuildsAndMeasures()
        ' As with J_LineS, these four pairs give a closed shape of three vertices, held in
        ' Controls as C_PointF objects.
        Dim S As New J_LineS2(New Single() {0, 2, 4, 2, 4, 6, 1, 4})
        Assert.True(S.Closed)
        Assert.Equal(3, S.Count)
        Assert.IsType(Of C_PointF)(S.Controls(0))
        Assert.Equal(New X_Line(4, 6, 0, 2), S.LineS(2))
        Assert.Equal(New PointF(8, 12), S.PointArray(2)(2))
        Assert.Equal(New PointF(4, 6), S.MaxPoint)
        Assert.Equal(New PointF(0, 2), S.MinPoint)
        ' Mirroring across the x axis sends the third vertex, (4,6), to (4,-6).
        Assert.Equal(New PointF(4, -6), S.Mirror(New J_Line(New PointF(-1, 0), New PointF(1, 0)))(2))
        S.Offset(1, 1)
        S.Move(1, 0)
        ' The indexer returns the vertex object; (0,2) plus (1,1) plus (1,0) gives (2,3).
        Assert.Equal(New PointF(2, 3), S(0).Point)
        Dim O As New J_LineS2(New Single() {0, 0, 10, 0, 10, 10, 6, 0})
        O.Add(New PointF(1, 1))
        Assert.False(O.Closed)
        Assert.Equal(5, O.Count)
        ' The integer constructor leaves no vertices.
        Assert.Equal(0, New J_LineS2(3).Count)
    End Sub

    <Fact>
    Public Sub VertexPolylineDrawsAndMarksVertices()
        Dim S As New J_LineS2(New Single() {2, 10, 10, 10, 10, 2}) With {.PenColor = Color.Red}
        Assert.True(Same(Color.Red, Render(S).GetPixel(6, 10)))
        ' (8,8) lies inside the open L and stays black.
        Assert.True(Same(Color.Black, Render(S).GetPixel(8, 8)))
        Assert.True(Same(Color.Red, Render(S, 2).GetPixel(12, 20)))
        S.Show = DisplayMode.Hide_Upper
        Dim bmp = Render(S)
        ' In Hide_Upper, even pixels off the line, at (8,8) and (0,8), come out white.
        Assert.True(Same(Color.White, bmp.GetPixel(8, 8)))
        Assert.True(Same(Color.White, bmp.GetPixel(0, 8)))
        S.Closed = True
        S.Show = DisplayMode.显示
        ' Closing adds the diagonal from (10,2) to (2,10), which passes through (6,6).
        Assert.True(Same(Color.Red, Render(S).GetPixel(6, 6)))
        For Each m In {DisplayMode.选中, DisplayMode.Hide_Lower}
            S.Show = m
            Assert.True(Count(Render(S), Color.Red) > 0)
            Assert.Equal(0, Count(Render(S), Color.White))
        Next
        For Each m In {DisplayMode.隐藏, DisplayMode.不显示}
            S.Show = m
            Assert.Equal(0, Count(Render(S), Color.Red))
        Next
    End Sub

    <Fact>
    Public Sub VertexPolylinePickingAndQueries()
        Dim S As New J_LineS2(New Single() {0, 0, 50, 0, 50, 50, 0, 50})
        ' Assert.Same: the very C_PointF held by the shape is returned, not a copy.
        Assert.Same(S(2), S.FindPoint(New RectangleF(45, 45, 10, 10)))
        Assert.True(S.isIntersect(New J_LineS(New Single() {25, 25, 75, 25})))
        Assert.False(S.isIntersect(New J_LineS(New Single() {60, 5, 70, 5})))
        Assert.Equal(New PointF(25, 0), S.LineIntersect(New X_Line(25, -5, 25, 5)))
        Assert.Null(S.LineIntersect(New X_Line(60, -5, 60, 5)))
        ' As with J_LineS, a short line that never reaches the square is still expected to give a
        ' hit, here (50,5).
        Assert.Equal(New PointF(50, 5), S.LineIntersect2(New X_Line(-5, 5, -4, 5)))
        AssertSquarePicking(S, Sub() S.Closed = True)
    End Sub

    <Fact>
    Public Sub VertexPolylineHatchLisp()
        Dim S As New J_LineS2(New Single() {0, 0, 10, 0, 10, 10})
        ' The offsets are added, and de-DE still writes decimal points.
        Assert.Equal("(COMMAND_S 1  1.5,2 11.5,2 11.5,12 0 3 1)", InCulture("de-DE", Function() S.Hatch_Lisp(1.5, 2)))
        S.Closed = True
        ' Closed, the three vertices give four Pline calls, because the first point is repeated at
        ' the end.
        Assert.Equal("(Setvar_4 (setvar ""CECOLOR"" ""RGB:255,255,255"") 4 (setq Layer_Name ""L1"") [#Sung] [#Weig] [#Memo])" &
                     "(Pline 2 1.5,2 0.0 0.0 0.0 1 j1)(Pline 2 11.5,2 0.0 0.0 0.0 1 j1)(Pline 2 11.5,12 0.0 0.0 0.0 1 j1)(Pline 2 1.5,2 0.0 0.0 0.0 1 j1)",
                     InCulture("de-DE", Function() S.Lisp(1.5, 2, "L1")))
        Assert.Equal("", New J_LineS2(New Single() {0, 0}).Lisp(0, 0))
    End Sub
End Class
