''' <summary>
''' Where the program reads its hidden strings: BiaoZhuSB's patterns, group names and separators.
''' They are not part of this source, so every call raises an error naming the string asked for.
''' </summary>
Public Class Key
    Public Shared Function 键(ByVal n As Integer) As String
        Throw New NotSupportedException("Key.键(" & n & ") is a hidden string and is not held here.")
    End Function
End Class
