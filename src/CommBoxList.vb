''' <summary>
''' Shows a non-editable owner-drawn drop-down whose rows are pictures. Each row is painted into an
''' off-screen buffer: first a white fill, then a frame whose colour depends on the row's state,
''' then the ImageList image at the same index stretched over the frame. The buffer is then copied
''' to the screen in one step. Rows without a matching image show only the frame.
''' </summary>
Public Class CommBoxList

    Private _ImageList As ImageList
    Public Property ImageList() As ImageList
        Get
            Return Me._ImageList

        End Get
        Set(v As ImageList)
            Me._ImageList = v

        End Set
    End Property

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        '绘制条目的背景
        Dim leftPadding As Integer = 3
        Dim itemTop As Integer = e.Bounds.Y
        Dim len As Integer
        len = e.Bounds.Width - 5
        Dim itemBounds As Rectangle = New Rectangle(leftPadding, itemTop, len, e.Bounds.Height - 2)
        'create  buffer  
        Dim bufferedGraphicsContext As BufferedGraphicsContext = BufferedGraphicsManager.Current
        Dim graphicsBuffer As BufferedGraphics = bufferedGraphicsContext.Allocate(e.Graphics, e.Bounds)
        Dim g As Graphics = graphicsBuffer.Graphics
        ' Mono's buffer Graphics starts at the buffer's own corner, so shift it by the item bounds as .NET does.
        g.ResetTransform()
        g.TranslateTransform(-e.Bounds.X, -e.Bounds.Y)

        '清空背景色
        g.FillRectangle(New SolidBrush(Color.FromArgb(&HFF, &HFF, &HFF)), e.Bounds)
        Dim states As String() = Split(e.State.ToString, ",")
        ' State.ToString lists the set flags separated by commas, so the lime frame appears only
        ' when four or more flags are set at once.
        If states.Length > 3 Then  '获取焦点状态
            g.DrawRectangle(New Pen(Color.Lime, 1), itemBounds)
        Else
            g.DrawRectangle(New Pen(Color.FromArgb(&HE5, &HC3, &H65)), itemBounds)
        End If
        '  --  draw  item    
        If Me.ImageList IsNot Nothing Then
            ' Image i belongs to item i; an index of -1, or one beyond the image count, skips
            ' drawing the picture.
            If Me.ImageList.Images.Count > e.Index And e.Index > -1 Then
                Dim img As Image = Me.ImageList.Images(e.Index)
                g.DrawImage(img, itemBounds)
            End If
        End If
        graphicsBuffer.Render(e.Graphics)
        graphicsBuffer.Dispose()
    End Sub

    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        ItemHeight = 20
    End Sub
End Class
