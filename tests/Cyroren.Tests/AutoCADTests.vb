Imports AutoCAD

''' <summary>Runs CADopen against the AutoCAD stand-in; every test attaches to the one shared drawing.</summary>
Public Class AutoCADTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each one reconnects, but all of them see
    ''' AcadDocument.Drawing; entities and commands pile up across tests, which is why later checks
    ''' read Last or count from the end.
    ''' </summary>
    Private ReadOnly Doc As AcadDocument

    Public Sub New()
        Assert.True(CADopen.连接CAD())
        Doc = CADopen.AcadDet
    End Sub

    <Fact>
    Public Sub TextCodes()
        Assert.Equal("a&b<c{}", CADopen.转符("a&b<c{}"))
        ' The expected result shows ° becoming %%d, ≤ and ÷ becoming \U+ codes in braces, and a
        ' space where & stood.
        Assert.Equal("30%%d {\U+2264}5{\U+00F7}", CADopen.转符2("30°&≤5÷"))
    End Sub

    <Fact>
    Public Sub ConnectsMaximisedAndMinimises()
        ' Connecting is expected to leave the window maximised (3); MinCAD sets minimised (2).
        Assert.Equal(3, CADopen.AcadApp.WindowState)
        CADopen.MinCAD()
        Assert.Equal(2, CADopen.AcadApp.WindowState)
    End Sub

    <Fact>
    Public Sub DrawsText()
        ' The arguments are text, x, y, height, colour 1 and scale 2; the insertion point gains a
        ' z of 0.
        Dim t As AcadText = CADopen.AcadDrawText("B1", 10, 20, 3.5, 1, 2)
        Assert.Contains(t, Doc.ModelSpace.Entities)
        Assert.Equal({10.0, 20.0, 0.0}, t.InsertionPoint)
        Assert.Equal("B1", t.TextString)
        Assert.Equal(3.5, t.Height)
        Assert.Equal(1, t.Color)
        Assert.Equal(2.0, t.ScaleFactor)
        Assert.Equal(0.0, CADopen.AcadDrawText("B2", 0, 0, 1).ObliqueAngle)
        ' A scale of 0 is expected to leave ScaleFactor at its default of 1 rather than being
        ' applied.
        Assert.Equal(1.0, CADopen.AcadDrawText("B2", 0, 0, 1, 3, 0).ScaleFactor)
    End Sub

    <Fact>
    Public Sub PicksPointsAndEntities()
        Doc.Utility.Picks.Enqueue({1.0, 2.0, 0.0})
        Doc.Utility.Picks.Enqueue({3.0, 4.0, 0.0})
        Assert.Equal({1.0, 2.0, 0.0}, CADopen.GetPoint("first"))
        Assert.Equal({3.0, 4.0, 0.0}, CADopen.GetPoint({1.0, 2.0, 0.0}, "next"))
        ' With the queue empty, AcadUtility.GetPoint throws a COMException, and CADopen.GetPoint
        ' is expected to turn that into Nothing.
        Assert.Null(CADopen.GetPoint("cancelled"))
        Dim e = Doc.ModelSpace.AddText("E", {0.0, 0.0, 0.0}, 1)
        Doc.Picks.Enqueue(e)
        ' EvaluateExpression dequeues e's handle, which Keep set from the model space count in
        ' hex, and HandleToObject finds e by that handle.
        Assert.Same(e, CADopen.GetEntity("pick"))
        ' No pick is queued, so EvaluateExpression gives "" and no entity comes back.
        Assert.Null(CADopen.GetEntity())
        ' The first call's command, with its prompt and two carriage returns, is expected second
        ' from the end of the shared list.
        Assert.Equal("_SELECTSIMILAR" & vbCr & "pick" & vbCr & vbCr, Doc.Commands(Doc.Commands.Count - 2))
    End Sub

    <Fact>
    Public Sub SendsCommandsAsGiven()
        CADopen.Command("_LINE 0,0 1,1 ")
        Assert.Equal("_LINE 0,0 1,1 ", Doc.Commands.Last)
    End Sub

    <Fact>
    Public Sub FindsColourFromEntityOrLayer()
        Dim e = Doc.ModelSpace.AddText("C", {0.0, 0.0, 0.0}, 1)
        e.Layer = "AXIS"
        ' While the entity's Color is still the default 0,0,0 AcadColor, its layer's TrueColor
        ' supplies the pen colour.
        Doc.Layers.Item("AXIS").TrueColor = New AcadColor With {.Red = 10, .Green = 20, .Blue = 30}
        Dim pen As New Pen(Color.Black)
        CADopen.找颜色(e, pen)
        Assert.Equal(Color.FromArgb(10, 20, 30), pen.Color)
        ' A non-zero entity colour then wins over the layer's colour.
        e.Color = New AcadColor With {.Red = 1, .Green = 2, .Blue = 3}
        CADopen.找颜色(e, pen)
        Assert.Equal(Color.FromArgb(1, 2, 3), pen.Color)
    End Sub

    <Fact>
    Public Sub LineDrawsIntoModelSpace()
        Dim L As New J_Line(New PointF(1, 2), New PointF(3, 4))
        L.AutoCAD_Draw(Doc.ModelSpace, 10, 20)
        Dim p As AcadLWPolyline = Doc.ModelSpace.Entities.Last
        ' The offsets 10 and 20 are added: (1,2) becomes (11,22) and (3,4) becomes (13,24).
        Assert.Equal({11.0, 22.0, 13.0, 24.0}, p.Coordinates)
        Assert.Equal(2.0, p.SetBulge)
    End Sub
End Class
