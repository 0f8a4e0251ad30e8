''' <summary>
''' The host program's part: a window with a canvas of shapes and the two drop-downs. A double-click
''' on the canvas edits the text in place.
''' </summary>
Module Program
    ''' <summary>
    ''' The canvas flips its Y axis when painting, so every point given to the shapes below counts
    ''' upward from the canvas's bottom edge; for example, the text at Y 250 sits near the top.
    ''' </summary>
    Sub Main()
        Dim form As New Form With {.Text = "Cyroren example", .ClientSize = New Size(420, 330)}
        Dim canvas As New CAD_Draw With {.Dock = DockStyle.Fill}
        Dim text As New CAD_Text("Double-click to edit", 16, 0, "DejaVu Sans") With {.InsertionPoint = New PointF(20, 250)}
        canvas.Shapes.Add(New J_Line(New PointF(20, 20), New PointF(380, 20)))
        ' The array is read as flat x,y pairs, giving five vertices here; the fifth repeats the
        ' first, (40,60).
        canvas.Shapes.Add(New J_LineS(New Single() {40, 60, 160, 60, 160, 180, 40, 180, 40, 60}) With {.PenColor = Color.Yellow, .Weight = 2})
        canvas.Shapes.Add(New J_LineS2(New Single() {220, 60, 370, 100, 300, 190}) With {.PenColor = Color.Cyan, .Weight = 2, .Show = DisplayMode.Hide_Upper})
        canvas.Shapes.Add(text)
        ' Only this handler repaints the canvas after the text shape reports new text.
        AddHandler text.onSetText, Sub(o) canvas.Invalidate()
        AddHandler canvas.DoubleClick,
            Sub(o, e)
                ' A box is fetched on every double-click and joins the canvas's child controls
                ' before SetControl receives it along with the canvas.
                Dim box = text.GetTextBox()
                canvas.Controls.Add(box)
                text.SetControl(box, canvas)
                box.Focus()
                canvas.Invalidate()
            End Sub

        Dim combo As New ComboBoxEx With {.Dock = DockStyle.Top}
        combo.Items.AddRange({"C20", "C25", "C30"})
        ' Index 0 is selected at start, so the box shows C20 rather than opening empty.
        combo.SelectedIndex = 0
        Dim images As New ImageList
        ' Each colour becomes a 16x16 solid bitmap, so image index 0, 1, 2 lines up with the items
        ' Red, Green, Blue added below.
        For Each c In {Color.Red, Color.Green, Color.Blue}
            Dim bmp As New Bitmap(16, 16)
            Using g = Graphics.FromImage(bmp)
                g.Clear(c)
            End Using
            images.Images.Add(bmp)
        Next
        Dim list As New CommBoxList With {.Dock = DockStyle.Top, .ImageList = images}
        list.Items.AddRange({"Red", "Green", "Blue"})
        list.SelectedIndex = 0

        ' WinForms docks the last-added control first, so the combo ends up topmost, the list sits
        ' beneath it, and the canvas's Fill takes only the space left over.
        form.Controls.Add(canvas)
        form.Controls.Add(list)
        form.Controls.Add(combo)
        ' Blocks until the form closes.
        Application.Run(form)
    End Sub
End Module
