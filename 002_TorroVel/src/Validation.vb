Partial Public Class Utils
    Public Class Validation
        ''' <summary>
        ''' The pattern is unanchored, so any string containing 15 consecutive digits passes, even
        ''' with more digits or text around them.
        ''' </summary>
        Public Shared Function ValidateLocalAccount(ByVal strAccount As String) As Boolean
            Dim Result As String = String.Empty
            Dim rx = New Text.RegularExpressions.Regex("[0-9]{15}")
            Return rx.IsMatch(strAccount)
        End Function
    End Class
End Class
