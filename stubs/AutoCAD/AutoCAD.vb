' Stand-in for AutoCAD's automation object, which cannot be had here. It holds only what
' CADopen and J_Line.AutoCAD_Draw call: one drawing shared by every instance, a model space that
' keeps the entities added to it, and the user's picks as queues that a caller fills beforehand.
Imports System.Runtime.InteropServices

<ProgId("AutoCAD.Application")>
Public Class AcadApplication
    ''' <summary>2 minimised, 3 maximised.</summary>
    Public Property WindowState As Integer
    ''' <summary>There is no window here.</summary>
    Public ReadOnly Property HWND As Integer = 0
    Public ReadOnly Property ActiveDocument As AcadDocument = AcadDocument.Drawing
End Class

Public Class AcadDocument
    ''' <summary>The one drawing that every instance sees.</summary>
    Public Shared ReadOnly Drawing As New AcadDocument
    Public ReadOnly Property ModelSpace As New AcadModelSpace
    Public ReadOnly Property Utility As New AcadUtility
    Public ReadOnly Property Layers As New AcadLayers
    ''' <summary>Each command sent, in order.</summary>
    Public ReadOnly Property Commands As New List(Of String)
    ''' <summary>The entities the user will pick, in order.</summary>
    Public ReadOnly Property Picks As New Queue(Of AcadEntity)

    Public Sub SendCommand(ByVal command As String)
        Commands.Add(command)
    End Sub

    ''' <summary>(car (entsel)): the handle of the next picked entity, or "" when none is queued.</summary>
    Public Function EvaluateExpression(ByVal expression As String) As String
        If Picks.Count = 0 Then Return ""
        Return Picks.Dequeue().Handle
    End Function

    Public Function HandleToObject(ByVal handle As String) As AcadEntity
        Return ModelSpace.Entities.Find(Function(e) e.Handle = handle)
    End Function
End Class

Public Class AcadModelSpace
    Public ReadOnly Property Entities As New List(Of AcadEntity)

    Private Function Keep(ByVal e As AcadEntity) As AcadEntity
        e.Handle = Hex(Entities.Count + 1)
        Entities.Add(e)
        Return e
    End Function

    Public Function AddText(ByVal text As String, ByVal point As Double(), ByVal height As Double) As AcadText
        Return Keep(New AcadText With {.TextString = text, .InsertionPoint = point, .Height = height})
    End Function

    Public Function AddLightWeightPolyline(ByVal p1 As Double(), ByVal p2 As Double()) As AcadLWPolyline
        Return Keep(New AcadLWPolyline With {.Coordinates = {p1(0), p1(1), p2(0), p2(1)}})
    End Function
End Class

Public Class AcadColor
    Public Property Red As Integer
    Public Property Green As Integer
    Public Property Blue As Integer
End Class

Public Class AcadEntity
    Public Property Handle As String
    Public Property Layer As String = "0"
    ''' <summary>An AcadColor, 0, 0, 0 while it follows its layer, or the colour number a caller set.</summary>
    Public Property Color As Object = New AcadColor
End Class

Public Class AcadText
    Inherits AcadEntity
    Public Property TextString As String
    Public Property InsertionPoint As Double()
    Public Property Height As Double
    Public Property ScaleFactor As Double = 1
    Public Property ObliqueAngle As Double
End Class

Public Class AcadLWPolyline
    Inherits AcadEntity
    Public Property Coordinates As Double()
    Public Property SetBulge As Double
End Class

Public Class AcadUtility
    ''' <summary>The points the user will pick, in order.</summary>
    Public ReadOnly Property Picks As New Queue(Of Double())

    ''' <summary>The next queued pick; with none queued, the pick is cancelled.</summary>
    Public Function GetPoint(Optional ByVal basePoint As Object = Nothing, Optional ByVal prompt As String = "") As Double()
        If Picks.Count = 0 Then Throw New COMException("The pick was cancelled.")
        Return Picks.Dequeue()
    End Function
End Class

Public Class AcadLayer
    Public Property TrueColor As New AcadColor With {.Red = 255, .Green = 255, .Blue = 255}
End Class

Public Class AcadLayers
    Private ReadOnly _Layers As New Dictionary(Of String, AcadLayer)

    ''' <summary>The layer of that name, made on first use.</summary>
    Public Function Item(ByVal name As String) As AcadLayer
        If Not _Layers.ContainsKey(name) Then _Layers(name) = New AcadLayer
        Return _Layers(name)
    End Function
End Class
