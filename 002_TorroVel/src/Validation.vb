Partial Public Class Utils
    Public Class Validation
        ''' <summary>
        ''' The whole string must be 15 digits.
        ''' </summary>
        Public Shared Function ValidateLocalAccount(ByVal strAccount As String) As Boolean
            Dim rx = New Text.RegularExpressions.Regex("^[0-9]{15}$")
            Return rx.IsMatch(strAccount)
        End Function
    End Class
End Class
