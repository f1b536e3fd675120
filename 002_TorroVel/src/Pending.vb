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

Public Class ExcelDebitFile : Inherits PendingFile
    Protected Overrides ReadOnly Property IssueTitle As String = "Excel sheets: the Aspose.Cells stand-in does real work, and the Excel credit, debit and DIAS files"
End Class
Public Class ExcelDebitIBANFile : Inherits ExcelDebitFile
End Class
Public Class ExcelDIASIBANFile : Inherits ExcelDebitFile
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

Public Class AwardRecallIBANFile : Inherits PendingFile
    Protected Overrides ReadOnly Property IssueTitle As String = "TorroVel: AwardRecall IBAN files and Alpha002 mandates"
    Public Property Alpha002Collection As List(Of Alpha002)
    Public Property AwardRecallIBAN_00 As New AwardRecallIBAN_00
    Public Property AwardRecallIBAN_01 As New List(Of AwardRecallIBAN_01)
    Public Property AwardRecallIBAN_02 As New AwardRecallIBAN_02
End Class
Public Class AwardRecallIBAN_00
    Public Property RecType As Byte
    Public Property TapeNum As Long
    Public Property CreationDate As Long
    Public Property BankCode As Byte
    Public Property BankName As String
    Public Property CompanyAccount As String
    Public Property CompanyName As String
    Public Property Filler As String
End Class
Public Class AwardRecallIBAN_01
    Public Property RecType As Byte
    Public Property BranchCode As Integer
    Public Property CompanyAccount As String
    Public Property ContractID As String
    Public Property CustName As String
    Public Property CustSurnameCompanyName As String
    Public Property AwardRecallDate As Long
    Public Property AwardRecallFlag As Byte
    Public Property ProductType As String
    Public Property SepaCode As String
    Public Property Filler As String
End Class
Public Class AwardRecallIBAN_02
    Public Property RecType As Byte
    Public Property TotalRecords As Long
    Public Property Filler As String
End Class
