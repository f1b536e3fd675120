' Shells that keep the build green until their issues write them. Each throws, naming the issue.

Public MustInherit Class PendingFile : Inherits File
    Protected MustOverride ReadOnly Property IssueTitle As String
    Public Overrides Sub ProcessFile()
        Throw New NotImplementedException(Me.GetType().Name & ": " & IssueTitle)
    End Sub
    Public Overrides Function SaveFile() As Byte()
        Throw New NotImplementedException(Me.GetType().Name & ": " & IssueTitle)
    End Function
End Class

Public Class Pain002File : Inherits PendingFile
    Protected Overrides ReadOnly Property IssueTitle As String = "TorroVel: Pain002File and the four Emporiki classes, in their plainest working form"
End Class
Public Class EmporikiCreditFile : Inherits Pain002File
End Class
Public Class EmporikiCreditIBANFile : Inherits Pain002File
End Class
Public Class EmporikiDebitFile : Inherits Pain002File
End Class
Public Class EmporikiDebitIBANFile : Inherits Pain002File
End Class
