''' <summary>Runs an export as on a machine whose culture writes decimal commas.</summary>
Module Culture
    Function InCulture(Of T)(ByVal name As String, ByVal f As Func(Of T)) As T
        Dim was = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
        Try
            Return f()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = was
        End Try
    End Function
End Module
