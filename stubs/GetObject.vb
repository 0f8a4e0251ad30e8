' Stand-in for GetObject off Windows: Mono's GetObject cannot attach to a running program when no
' path is given, while GetObject("", class) makes the class as CreateObject does. A missing path is
' passed on as "", so 连接CAD's unchanged call binds here.
Public Module GetObjectStandIn
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        Return Interaction.GetObject(If(PathName, ""), [Class])
    End Function
End Module
