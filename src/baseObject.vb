''' <summary>
''' Two shared helpers: a structure whose shared constructor sets each string field to its own name
''' on first use, and a serializable text/value pair that raises ValueChanged when Value is assigned
''' but not when SetValue is.
''' </summary>
Public Structure 简图编号
    ''' <summary>
    ''' A Visual Basic structure needs at least one instance field.
    ''' </summary>
    Private placeholder As Byte
    Public Shared 直条B, 左钩B, 右钩B, 拉钩X, 拉钩Y, 吊筋, 箍筋 As String
    Shared Sub New()
        直条B = "直条B"
        左钩B = "左钩B"
        右钩B = "右钩B"
        拉钩X = "拉钩X"
        拉钩Y = "拉钩Y"
        吊筋 = "吊筋"
        箍筋 = "箍筋"
    End Sub
End Structure
<Serializable()> _
Public Class S_Value
    Public Property Text As String
    Public Event ValueChanged(ByVal value As Object)
    Public Property Value As Object
        Get
            Return _Value
        End Get
        Set(ByVal value As Object)
            _Value = value
            ' The handler receives the S_Value itself, not the new value.
            RaiseEvent ValueChanged(Me)
        End Set
    End Property
    Private _Value As Object
    Public WriteOnly Property SetValue As Object
        Set(ByVal value As Object)
            _Value = value
        End Set
    End Property
    Public Sub New(ByVal t As String, ByVal v As Object)
        Text = t
        ' This raises ValueChanged, but no handler can be attached yet during construction.
        Value = v
    End Sub
End Class
