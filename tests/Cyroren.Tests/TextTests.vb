Imports CadApplication

Public Class TextTests
    <Fact>
    Public Sub TextRulesApplyInOrderOnEverySet()
        Dim T As New CAD_Text("  raw  ", 10)
        Assert.Equal("  raw  ", T.Text)
        Dim seen As New List(Of String)
        ' Records the stored text after each set, so the test can check which sets raise
        ' onSetText.
        AddHandler T.onSetText, Sub(o) seen.Add(CType(o, CAD_Text).Text)
        ' The case rule runs before trimming: "  ab  " becomes "  AB   " and then "AB". If
        ' trimming ran first, the result would be "AB " with the space still on the end.
        T.FUCase = Function(s) s.ToUpper & " "
        T.Text = "  ab  "
        T.Text = "AB"
        Assert.Equal({"AB", "AB"}, seen)
        ' With trimming off and no case rule, the text is stored exactly as given.
        T.Trim = False
        T.FUCase = Nothing
        T.Text = " cd "
        Assert.Equal(" cd ", T.Text)
        T.Trim = True
        T.Text = Nothing
        Assert.Null(T.Text)
        ' All four sets raise the event, including " cd " and Nothing.
        Assert.Equal(4, seen.Count)
        T.Text = "a<&""b"
        ' The XML output escapes <, & and the quote character inside the TEXT attribute.
        Assert.StartsWith("<TEXT TEXT=""a&lt;&amp;&quot;b"" INSX=""0"" INSY=""0"" HEIGHT=""10""", T.XMLstring)
    End Sub

    <Fact>
    Public Sub Placement()
        Dim T As New CAD_Text("HELLO", 5, 0, "DejaVu Sans", 1, "", 2) With {.InsertionPoint = New PointF(10, 20)}
        ' With these arguments, the CAD insertion point sits one height below the insertion point:
        ' 20 - 5 = 15.
        Assert.Equal({10.0, 15.0}, T.CAD_InPoint)
        Dim f = T.FocusPoint
        Assert.True(f.X > 10 And f.Y < 20)
        Assert.Equal(StringAlignment.Center, T.StringFormat.Alignment)
        Assert.Equal(StringAlignment.Far, T.StringFormat.LineAlignment)
        T.ObliqueAngle = 90
        ' At 90 degrees the same 5-unit offset moves to the x axis: 10 - 5 = 5, with y staying at
        ' 20.
        Assert.Equal(5.0, T.CAD_InPoint(0), 5)
        Assert.Equal(20.0, T.CAD_InPoint(1), 5)
        T.ObliqueAngle = 180
        f = T.FocusPoint
        Assert.True(f.X < 10 And f.Y > 20)
        T.Move(1, 2)
        T.Offset(1, 1)
        ' Move and Offset both add to the insertion point: 10+1+1 = 12 and 20+2+1 = 23.
        Assert.Equal(New PointF(12, 23), T.InsertionPoint)
    End Sub

    <Fact>
    Public Sub PickingFollowsAlignmentAndAngle()
        Dim T As New CAD_Text("HELLO", 10, 0, "DejaVu Sans") With {.InsertionPoint = New PointF(100, 100)}
        ' The text's pick area lies to the right of (100,100) and below it in y-up coordinates. A
        ' rectangle at y 94 to 96 hits the text, while one to the left or above does not.
        Dim below As New RectangleF(102, 94, 2, 2)
        Dim left As New RectangleF(92, 94, 2, 2)
        Assert.True(T.IntersectsWith(below))
        Assert.False(T.IntersectsWith(left))
        Assert.False(T.IntersectsWith(New RectangleF(102, 104, 2, 2)))
        Assert.True(T.SurroundedBy(below))
        ' Format {1,0} shifts the pick area so that it covers the rectangle on the left.
        T.Format = {1, 0}
        Assert.True(T.IntersectsWith(left))
        T.Format = {0, 0}
        ' A 180-degree angle mirrors the pick area to the left of the insertion point and above
        ' it.
        T.ObliqueAngle = 180
        Assert.True(T.IntersectsWith(New RectangleF(92, 104, 2, 2)))
        Assert.False(T.IntersectsWith(below))
        ' Empty text can still be picked near the insertion point.
        T.Text = ""
        T.ObliqueAngle = 0
        Assert.True(T.IntersectsWith(below))
    End Sub

    <Fact>
    Public Sub DrawsInEachDisplayMode()
        Dim T As New CAD_Text("W", 20, 0, "DejaVu Sans", 0, "tip") With {.InsertionPoint = New PointF(5, 35), .PenColor = Color.Lime}
        Dim order As New List(Of String)
        ' The handler runs once per draw, before any transform is applied, so it sees the identity
        ' matrix.
        AddHandler T.FistDrawText, Sub(o, g, z) order.Add(If(g.Transform.IsIdentity, "first", "late"))
        Assert.True(Count(Render(T), Color.Lime) > 10)
        Assert.Equal({"first"}, order)
        T.Show = DisplayMode.选中
        Assert.True(Count(Render(T), Color.Red) > 10)
        T.Show = DisplayMode.修改
        Assert.True(Count(Render(T), Color.Lime) > 10)
        T.Text = ""
        ' In 修改 mode, empty text is drawn as a HotPink marker.
        Assert.True(Count(Render(T), Color.HotPink) > 10)
        ' With empty text, none of these modes draws anything.
        For Each m In {DisplayMode.显示, DisplayMode.选中, DisplayMode.隐藏, DisplayMode.不显示}
            T.Show = m
            Assert.Equal(40 * 40, Count(Render(T), Color.Black))
        Next
    End Sub

    <Fact>
    Public Sub DrawIsFlippedAndLeavesTheGraphicsAsItWas()
        Dim T As New CAD_Text("W", 10, 0, "DejaVu Sans") With {.InsertionPoint = New PointF(10, 20), .PenColor = Color.Lime}
        Dim bmp As New Bitmap(40, 40)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.Black)
            T.Draw(g, 1)
            ' Draw has to leave the Graphics transform as the identity.
            Assert.True(g.Transform.Elements.Zip({1.0F, 0, 0, 1, 0, 0}, Function(a, b) Math.Abs(a - b) < 0.001).All(Function(x) x))
        End Using
        Dim ys = From x In Enumerable.Range(0, 40) From y In Enumerable.Range(0, 40) Where Same(Color.Lime, bmp.GetPixel(x, y)) Select y
        ' Text is drawn flipped for y-up coordinates, so it appears above row 20 in the bitmap.
        Assert.True(ys.Max < 20)
        Using g = Graphics.FromImage(bmp)
            T.Draw(g, 1, True)
        End Using
        ' With the extra True argument, no lime pixels may remain.
        Assert.Equal(0, Count(bmp, Color.Lime))
    End Sub

    <Fact>
    Public Sub EditsInPlaceOnACanvas()
        Dim cad As New CADDraw.CAD_Draw With {.Width = 300, .Height = 100}
        Dim T As New CAD_Text("ab", 12, 0, "DejaVu Sans") With {.InsertionPoint = New PointF(20, 30), .FUCase = Function(s) s.ToUpper}
        cad.Shapes.Add(T)
        Dim box = T.GetTextBox()
        Assert.Equal("ab", box.Text)
        Assert.Equal(DisplayMode.不显示, T.Show)
        cad.Controls.Add(box)
        T.SetControl(box, cad)
        Assert.Equal(20, box.Left)
        ' The box top is the canvas height minus y: 100 - 30 = 70.
        Assert.Equal(70, box.Top)
        Dim w = box.Width
        box.Text = "ab and more"
        Assert.True(box.Width > w)
        Dim form As New Form
        Dim other As New Button
        form.Controls.Add(cad)
        form.Controls.Add(other)
        form.Show()
        box.Focus()
        ' DoEvents lets the focus messages be processed. Moving focus off the box commits the text
        ' through FUCase, shows the text again and disposes the box.
        Application.DoEvents()
        other.Focus()
        Application.DoEvents()
        Assert.Equal("AB AND MORE", T.Text)
        Assert.Equal(DisplayMode.显示, T.Show)
        Assert.True(box.IsDisposed)
        form.Dispose()
    End Sub

    <Fact>
    Public Sub Lisp()
        Dim T As New CAD_Text("HI", 10) With {.PenColor = Color.Red, .InsertionPoint = New PointF(1, 2)}
        Dim s = T.Lisp(0, 0, "", "L1")
        Assert.StartsWith("(command ""LAYER""""S""""L1"" """")(setvar ""CECOLOR"" ""RGB:255,0,0"")(command ""style"" ""标注"" """" 10 1 0", s)
        ' The insertion y is moved down by one height: 2 - 10 = -8.
        Assert.Contains(",-8) 10 ""HI"" ""0"") ", s)
        Assert.Contains("(cons 72 0) (assoc 72 Txt_Ent) (subst (cons 73 0)", s)
        T.ObliqueAngle = 90
        T.Format = {2, 1}
        T.Height = 2.5
        ' The output runs under de-DE, so the expected "-1.5" checks that the decimal point stays
        ' a dot. The x value is 1 - 2.5, and an angle of 90 is written as "270".
        s = InCulture("de-DE", Function() T.Lisp(0, 0, "T1", "L1"))
        Assert.StartsWith("(command ""LAYER""""T""""T1"" """")(command ""LAYER""""S""""L1""", s)
        Assert.Contains("(list -1.5,2) 2.5 ""HI"" ""270"")", s)
        Assert.Contains("(cons 72 2) (assoc 72 Txt_Ent) (subst (cons 73 2)", s)
    End Sub

    <Fact>
    Public Sub CanvasPaintsWithYUp()
        Dim cad As New CADDraw.CAD_Draw With {.Width = 200, .Height = 100, .ZoomNum = 2}
        cad.Shapes.Add(New J_Line(New PointF(0, 10), New PointF(50, 10)) With {.PenColor = Color.Red})
        Dim bmp As New Bitmap(200, 100)
        cad.DrawToBitmap(bmp, New Rectangle(0, 0, 200, 100))
        Assert.True(Same(Color.Red, bmp.GetPixel(50, 79)) Or Same(Color.Red, bmp.GetPixel(50, 80)))
        Assert.True(Same(Color.Black, bmp.GetPixel(50, 20)))
        ' Canvas coordinates are scaled by the zoom and flipped: x is 25*2 = 50 and y is 100 -
        ' 10*2 = 80.
        Assert.Equal(New PointF(50, 80), cad.GetFromPoint(25, 10))
    End Sub
End Class
