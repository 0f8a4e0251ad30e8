Namespace Global.CadApplication.CADDraw

    ''' <summary>
    ''' A vertex shape, as J_LineS2 keeps them in Controls.
    ''' </summary>
    <Serializable()>
    Public Class C_PointF
        Inherits BaseShape
        ''' <summary>
        ''' Public fields, so Move and any caller change the vertex in place.
        ''' </summary>
        Public X As Single
        Public Y As Single

        Public Sub New(ByVal nx As Single, ByVal ny As Single)
            X = nx
            Y = ny
        End Sub

        ''' <summary>
        ''' A fresh PointF on each read, so changing it does not move the vertex.
        ''' </summary>
        Public ReadOnly Property Point As PointF
            Get
                Return New PointF(X, Y)
            End Get
        End Property

        Public Overrides Sub Draw(g As Graphics, zoom As Single, Optional Black As Boolean = False)
            ' 选中, Hide_Upper and Hide_Lower all draw the same mark.
            If Show = DisplayMode.隐藏 Or Show = DisplayMode.不显示 Then Exit Sub
            Using pen As New Pen(PenColor)
                ' Only the position scales: at zoom 2 the point (10,5) gives a square from (18,8),
                ' still 4 units wide.
                g.DrawRectangle(pen, X * zoom - 2, Y * zoom - 2, 4, 4)
            End Using
        End Sub

        Public Overrides Sub Move(x As Single, y As Single)
            ' VB names ignore case, so the parameter x hides the field X, and the field can only
            ' be reached through Me.
            Me.X += x
            Me.Y += y
        End Sub

        Public Overrides Function IntersectsWith(rect As RectangleF) As Boolean
            ' RectangleF.Contains counts the left and top edges but not the right and bottom ones;
            ' Show is not consulted, so a 不显示 vertex still answers true.
            Return rect.Contains(Point)
        End Function

        Public Overrides Function SurroundedBy(rect As RectangleF) As Boolean
            Return rect.Contains(Point)
        End Function
    End Class

End Namespace
