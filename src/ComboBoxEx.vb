''' <summary>
''' Owner-drawn text drop-down with fixed 22-pixel items and no free typing.
''' </summary>
Public Class ComboBoxEx

    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        ItemHeight = 22
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        '绘制条目的背景
        ' The frame is inset 3 pixels from the left and shrunk by 5 and 2 pixels, so its border
        ' stays inside the item bounds.
        Dim itemBounds As Rectangle = New Rectangle(3, e.Bounds.Y, e.Bounds.Width - 5, e.Bounds.Height - 2)
        'create  buffer  
        Dim bufferedGraphicsContext As BufferedGraphicsContext = BufferedGraphicsManager.Current
        ' Drawing goes to a buffer of the item's size and is copied once, which avoids flicker.
        Dim graphicsBuffer As BufferedGraphics = bufferedGraphicsContext.Allocate(e.Graphics, e.Bounds)
        Dim g As Graphics = graphicsBuffer.Graphics
        ' Mono's buffer Graphics starts at the buffer's own corner, so shift it by the item bounds as .NET does.
        g.ResetTransform()
        g.TranslateTransform(-e.Bounds.X, -e.Bounds.Y)

        '清空背景色
        g.FillRectangle(New SolidBrush(Color.FromArgb(&HFF, &HFF, &HFF)), e.Bounds)
        ' This counts the comma-separated state flags, and more than three get the lime frame.
        Dim states As String() = Split(e.State.ToString, ",")
        If states.Length > 3 Then  '获取焦点状态
            g.DrawRectangle(New Pen(Color.Lime, 1), itemBounds)
        Else
            g.DrawRectangle(New Pen(Color.FromArgb(&HE5, &HC3, &H65)), itemBounds)
        End If
        '  --  draw  item  
        If e.Index > -1 AndAlso Not Me.Items.Item(e.Index) Is Nothing Then
            g.DrawString(Items.Item(e.Index).ToString, e.Font, New SolidBrush(e.ForeColor), e.Bounds.X + 1, e.Bounds.Y + 3)
        End If
        graphicsBuffer.Render(e.Graphics)
        graphicsBuffer.Dispose()
    End Sub
End Class
