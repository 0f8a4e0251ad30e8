''' <summary>
''' Checks how ComboBoxEx and CommBoxList paint single rows by calling their protected OnDrawItem
''' through probe subclasses, drawing each row into a bitmap and reading back chosen pixels. Item
''' makes the bitmap and the DrawItemEventArgs, passing Blue as the fore colour and White as the
''' back colour, so the text and empty-row checks can look for those colours. Two smaller tests
''' check that S_Value raises ValueChanged only through Value, and that the 简图编号 names read as their
''' own text.
''' </summary>
Public Class ControlTests
    ''' <summary>
    ''' Exists only because OnDrawItem is protected.
    ''' </summary>
    Private Class ComboProbe
        Inherits ComboBoxEx
        Public Sub DrawTo(e As DrawItemEventArgs)
            OnDrawItem(e)
        End Sub
    End Class

    Private Class ListProbe
        Inherits CommBoxList
        Public Sub DrawTo(e As DrawItemEventArgs)
            OnDrawItem(e)
        End Sub
    End Class

    ''' <summary>
    ''' The state of the highlighted row in an open list.
    ''' </summary>
    Private Const Focused As DrawItemState = DrawItemState.Selected Or DrawItemState.Focus Or DrawItemState.NoAccelerator Or DrawItemState.NoFocusRect

    ' Drawn at the second row's bounds, as an opened list draws every row below the first; the
    ' bitmap returned is that row alone.
    Private Shared Function Item(ByVal draw As Action(Of DrawItemEventArgs), ByVal index As Integer, ByVal state As DrawItemState) As Bitmap
        Dim bmp As New Bitmap(100, 44)
        Using g = Graphics.FromImage(bmp)
            draw(New DrawItemEventArgs(g, New Font("DejaVu Sans", 9), New Rectangle(0, 22, 100, 22), index, state, Color.Blue, Color.White))
        End Using
        ' Only rows 22 to 43 are kept, so pixel (50,0) of the result is the row's top line and
        ' anything drawn outside e.Bounds is dropped.
        Return bmp.Clone(New Rectangle(0, 22, 100, 22), bmp.PixelFormat)
    End Function

    <Fact>
    Public Sub ComboBoxExDrawsTextItems()
        Dim c As New ComboProbe
        c.Items.AddRange({"C25", "C30"})
        ' The constructor is expected to set a 22-pixel owner-drawn row, matching the bounds used
        ' by Item.
        Assert.Equal(22, c.ItemHeight)
        Assert.Equal(DrawMode.OwnerDrawFixed, c.DrawMode)
        Dim bmp = Item(AddressOf c.DrawTo, 0, Focused)
        ' A focused row is expected to have a lime top line and blue text.
        Assert.True(Same(Color.Lime, bmp.GetPixel(50, 0)))
        Assert.True(Count(bmp, Color.Blue) > 0)
        bmp = Item(AddressOf c.DrawTo, 1, DrawItemState.Selected)
        ' A row that is selected but not focused gets the colour E5C365 on its top line instead.
        Assert.True(Same(Color.FromArgb(&HE5, &HC3, &H65), bmp.GetPixel(50, 0)))
        ' Index -1 is expected to draw no text.
        Assert.Equal(0, Count(Item(AddressOf c.DrawTo, -1, DrawItemState.None), Color.Blue))
    End Sub

    <Fact>
    Public Sub CommBoxListDrawsImageItems()
        Dim c As New ListProbe With {.ImageList = New ImageList}
        Dim red As New Bitmap(16, 16)
        Using g = Graphics.FromImage(red)
            g.Clear(Color.Red)
        End Using
        c.ImageList.Images.Add(red)
        c.Items.AddRange({"a", "b"})
        ' Row 0 shows the red image at (50,10).
        Assert.True(Same(Color.Red, Item(AddressOf c.DrawTo, 0, DrawItemState.None).GetPixel(50, 10)))
        Dim bmp = Item(AddressOf c.DrawTo, 1, Focused)
        ' Row 1 has no image in the list, so that pixel keeps the white back colour.
        Assert.True(Same(Color.White, bmp.GetPixel(50, 10)))
        Assert.True(Same(Color.Lime, bmp.GetPixel(50, 0)))
    End Sub

    <Fact>
    Public Sub ValueRaisesWithTheHolder()
        Dim v As New S_Value("t", 1)
        Dim seen As New List(Of Object)
        AddHandler v.ValueChanged, Sub(o) seen.Add(o)
        ' Setting Value raises once, with v as the sender; SetValue changes the value without
        ' raising.
        v.Value = 2
        v.SetValue = 3
        Assert.Equal({v}, seen)
        Assert.Equal(3, v.Value)
    End Sub

    <Fact>
    Public Sub ShapeNames()
        ' Each name is expected to equal its own text.
        Assert.Equal({"直条B", "左钩B", "右钩B", "拉钩X", "拉钩Y", "吊筋", "箍筋"},
                     {简图编号.直条B, 简图编号.左钩B, 简图编号.右钩B, 简图编号.拉钩X, 简图编号.拉钩Y, 简图编号.吊筋, 简图编号.箍筋})
    End Sub
End Class
