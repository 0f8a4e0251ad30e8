Namespace Global.CadApplication.CADDraw

    ''' <summary>
    ''' The drawing canvas: draws its shapes at ZoomNum in drawing coordinates with Y up.
    ''' </summary>
    Public Class CAD_Draw
        Inherits Control
        Public Property ZoomNum As Single = 1
        Public Property Shapes As New List(Of BaseShape)

        Public Sub New()
            BackColor = Color.Black
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.TranslateTransform(0, Height)
            e.Graphics.ScaleTransform(1, -1)
            For Each s As BaseShape In Shapes
                s.Draw(e.Graphics, ZoomNum)
            Next
        End Sub

        '图纸坐标转控件像素
        Public Function GetFromPoint(ByVal x As Single, ByVal y As Single) As PointF
            Return New PointF(x * ZoomNum, Height - y * ZoomNum)
        End Function
    End Class

End Namespace
