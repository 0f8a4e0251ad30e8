Imports System.Drawing.Drawing2D

Namespace Global.CadApplication.CADDraw

    ''' <summary>
    ''' How a shape is shown. The shape files name the same states under four sets of names, so each
    ''' state is declared once and the other names stand as aliases of it.
    ''' </summary>
    Public Enum DisplayMode
        显示 = 0 '正常绘制
        eShow = 显示
        Solid = 显示
        RealMode = 显示
        隐藏 = 1 '不绘制，仍可选取
        hFocusOn = 隐藏
        None = 隐藏
        StraightFrame = 隐藏
        选中 = 2 '选中，黑色虚线压在线上
        kShowInFocus = 选中
        Dashed = 选中
        Cross_sectional = 选中
        修改 = 3 '文字编辑中
        jHide_Upper = 4
        Dashed2 = jHide_Upper
        Three_dimensional = jHide_Upper
        iHide_Lower = 5
        Ruled = iHide_Lower
        Wireframe = iHide_Lower
        不显示 = 6 '既不绘制也不选取
        lHide_Both = 不显示
        Hidden = 不显示
    End Enum

    ''' <summary>
    ''' Base of every shape drawn on a CAD_Draw canvas.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BaseShape
        Public Property PenColor As Color = Color.White '画布为黑色
        Public Property Weight As Single = 1
        Public Property PenStyle As DashStyle
        Public Property Layer As String
        Public Property Show As DisplayMode
        Public Property Controls As List(Of BaseShape)
        Public Property AreaPath As GraphicsPath

        Public ReadOnly Property AreaRegion As Region
            Get
                Return New Region(AreaPath)
            End Get
        End Property

        Public MustOverride Sub Draw(g As Graphics, zoom As Single, Optional Black As Boolean = False)
        Public MustOverride Sub Move(x As Single, y As Single)
        Public MustOverride Function IntersectsWith(rect As RectangleF) As Boolean
        Public MustOverride Function SurroundedBy(rect As RectangleF) As Boolean

        Public Overridable Function FindPoint(box As RectangleF) As Object
            Return Nothing
        End Function
        Public Overridable Function FindMiddlePt(pot As PointF) As PointF?
            Return Nothing
        End Function
        Public Overridable Function FindVertexPt(pot As PointF) As PointF?
            Return Nothing
        End Function
        Public Overridable Sub SetControl(control As Control, cad As CAD_Draw)
        End Sub
    End Class

End Namespace
