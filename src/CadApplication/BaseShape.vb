Imports System.Drawing.Drawing2D

Namespace Global.CadApplication.CADDraw

    ''' <summary>
    ''' How a shape is shown.
    ''' </summary>
    Public Enum DisplayMode
        显示 = 0 '正常绘制
        隐藏 = 1 '不绘制，仍可选取
        选中 = 2 '选中，黑色虚线压在线上
        修改 = 3 '文字编辑中
        ''' <summary>
        ''' Line tests expect a J_Line in this mode or Hide_Lower to draw between 4 and 12 white
        ''' pixels and none in its pen colour.
        ''' </summary>
        Hide_Upper = 4
        Hide_Lower = 5
        不显示 = 6 '既不绘制也不选取
    End Enum

    ''' <summary>
    ''' Base of every shape drawn on a CAD_Draw canvas.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BaseShape
        Public Property PenColor As Color = Color.White '画布为黑色
        Public Property Weight As Single = 1
        ''' <summary>
        ''' Defaults to DashStyle.Solid, the enum's zero value.
        ''' </summary>
        Public Property PenStyle As DashStyle
        Public Property Layer As String
        ''' <summary>
        ''' Defaults to 显示 (0), so a new shape draws and picks normally.
        ''' </summary>
        Public Property Show As DisplayMode
        ''' <summary>
        ''' Nothing unless a subclass fills it; J_LineS2 holds its C_PointF vertices here.
        ''' </summary>
        Public Property Controls As List(Of BaseShape)
        ''' <summary>
        ''' Nothing until set.
        ''' </summary>
        Public Property AreaPath As GraphicsPath

        ''' <summary>
        ''' A new Region is built from AreaPath on every read, so each caller owns and should
        ''' dispose the one it gets.
        ''' </summary>
        Public ReadOnly Property AreaRegion As Region
            Get
                Return New Region(AreaPath)
            End Get
        End Property

        ''' <summary>
        ''' Implementations multiply coordinates by zoom; C_PointF, for instance, places its mark at
        ''' X * zoom.
        ''' </summary>
        Public MustOverride Sub Draw(g As Graphics, zoom As Single, Optional Black As Boolean = False)
        Public MustOverride Sub Move(x As Single, y As Single)
        ''' <summary>
        ''' True when the shape touches rect; SurroundedBy asks whether it lies wholly inside, so a
        ''' line from (0,0) to (10,0) touches the box (4,-1,2,2) but is not surrounded by it.
        ''' </summary>
        Public MustOverride Function IntersectsWith(rect As RectangleF) As Boolean
        Public MustOverride Function SurroundedBy(rect As RectangleF) As Boolean

        ''' <summary>
        ''' Returns Object because a J_Line answers with a PointF while a J_LineS2 answers with its
        ''' own C_PointF vertex.
        ''' </summary>
        Public Overridable Function FindPoint(box As RectangleF) As Object
            Return Nothing
        End Function
        Public Overridable Function FindMiddlePt(pot As PointF) As PointF?
            Return Nothing
        End Function
        Public Overridable Function FindVertexPt(pot As PointF) As PointF?
            Return Nothing
        End Function
        ''' <summary>
        ''' Does nothing by default; Program hands the text shape its edit box through this.
        ''' </summary>
        Public Overridable Sub SetControl(control As Control, cad As CAD_Draw)
        End Sub
    End Class

End Namespace
