''' <summary>
''' Header record of the IBAN award/recall file, the 200-character twin of AwardRecall_00: the
''' company account is a 27-character IBAN and a company name follows it.
''' </summary>
Public Class AwardRecallIBAN_00
    Inherits Record

    ''' <summary>
    ''' The eight fields are fixed-width: 1, 7, 8, 2, 20, 27, 20 and 115 characters, 200 in all.
    ''' Serialize pads to these same widths and Deserialize slices by them.
    ''' </summary>
    Public Property RecType As Byte
    Public Property TapeNum As Long
    Public Property CreationDate As Long
    Public Property BankCode As Byte
    Public Property BankName As String = String.Empty
    Public Property CompanyAccount As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property Filler As String = String.Empty

    ''' <summary>Lines over 200 characters fail as a RecordError, as for AwardRecall_00.</summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        ' Only the upper bound is checked. A shorter line passes, and Deserialize has already
        ' padded it out to 200 through Slice.
        If strRecord.Length > 200 Then
            mErrorSeverity = ErrorSeverity.RecordError
            mErrorCode = "AwardRecallIBAN_00"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        Return RecType.ToString.PadLeft(1, "0"c) & TapeNum.ToString.PadLeft(7, "0"c) & CreationDate.ToString.PadLeft(8, "0"c) &
               BankCode.ToString.PadLeft(2, "0"c) & BankName.PadRight(20, " "c) & CompanyAccount.PadRight(27, " "c) &
               CompanyName.PadRight(20, " "c) & Filler.PadRight(115, " "c) & vbCrLf
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        ' These widths must stay in step with Serialize; changing one field's width shifts every
        ' field after it.
        Dim fields As List(Of String) = AwardRecallIBANFile.Slice(strRecord, {1, 7, 8, 2, 20, 27, 20, 115})
        ' The "0" prefix gives the field a leading digit before VB converts the text to the
        ' numeric property; "0" & "0000123" becomes 123.
        RecType = "0" & fields(0)
        TapeNum = "0" & fields(1)
        CreationDate = "0" & fields(2)
        BankCode = "0" & fields(3)
        BankName = fields(4)
        ' Text fields keep their padding spaces; GetAwardRecall trims CompanyAccount before
        ' turning it into a local account.
        CompanyAccount = fields(5)
        CompanyName = fields(6)
        Filler = fields(7)
    End Sub
End Class

''' <summary>
''' Detail record of the IBAN award/recall file, the 200-character twin of AwardRecall_01: the
''' company account is a 27-character IBAN, and product type and SEPA code follow the flag.
''' </summary>
Public Class AwardRecallIBAN_01
    Inherits Record

    ''' <summary>
    ''' Widths 1, 3, 27, 22, 20, 20, 8, 1, 35, 12 and 51 add up to 200; the account takes characters
    ''' 5 to 31 and the flag is character 102.
    ''' </summary>
    Public Property RecType As Byte
    Public Property BranchCode As Integer
    Public Property CompanyAccount As String = String.Empty
    Public Property ContractID As String = String.Empty
    Public Property CustName As String = String.Empty
    Public Property CustSurnameCompanyName As String = String.Empty
    Public Property AwardRecallDate As Long
    Public Property AwardRecallFlag As Byte
    Public Property ProductType As String = String.Empty
    Public Property SepaCode As String = String.Empty
    Public Property Filler As String = String.Empty

    ''' <summary>A line over 200 characters is a Warning and the record is left out.</summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        If strRecord.Length > 200 Then
            ' Unlike the header, an overlong detail is reported as a Warning; ProcessFile adds the
            ' record only when this returns True.
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "AwardRecallIBAN_01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        ' BranchCode pads to 3 digits and AwardRecallDate to 8, so a branch of 7 is written "007";
        ' longer text fields overflow their columns as in the header.
        Return RecType.ToString.PadLeft(1, "0"c) & BranchCode.ToString.PadLeft(3, "0"c) & CompanyAccount.PadRight(27, " "c) &
               ContractID.PadRight(22, " "c) & CustName.PadRight(20, " "c) & CustSurnameCompanyName.PadRight(20, " "c) &
               AwardRecallDate.ToString.PadLeft(8, "0"c) & AwardRecallFlag.ToString.PadLeft(1, "0"c) &
               ProductType.PadRight(35, " "c) & SepaCode.PadRight(12, " "c) & Filler.PadRight(51, " "c) & vbCrLf
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim fields As List(Of String) = AwardRecallIBANFile.Slice(strRecord, {1, 3, 27, 22, 20, 20, 8, 1, 35, 12, 51})
        RecType = "0" & fields(0)
        BranchCode = "0" & fields(1)
        CompanyAccount = fields(2)
        ContractID = fields(3)
        CustName = fields(4)
        CustSurnameCompanyName = fields(5)
        ' AwardRecallDate reads back as the yyyyMMdd number the Alpha002 path writes, and an
        ' all-zero field gives 0.
        AwardRecallDate = "0" & fields(6)
        AwardRecallFlag = "0" & fields(7)
        ProductType = fields(8)
        SepaCode = fields(9)
        Filler = fields(10)
    End Sub
End Class

''' <summary>Trailer record of the IBAN award/recall file: record type, count and filler, 200 characters.</summary>
Public Class AwardRecallIBAN_02
    Inherits Record

    ''' <summary>
    ''' RecType, a 5-digit count and 194 characters of filler make 200; TotalRecords is taken from
    ''' the line, not recounted from the details.
    ''' </summary>
    Public Property RecType As Byte
    Public Property TotalRecords As Long
    Public Property Filler As String = String.Empty

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        If strRecord.Length > 200 Then
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "AwardRecallIBAN_02"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        Return RecType.ToString.PadLeft(1, "0"c) & TotalRecords.ToString.PadLeft(5, "0"c) & Filler.PadRight(194, " "c) & vbCrLf
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        ' Slice pads a short trailer, so a line of just "2" still yields three fields instead of
        ' failing in Substring.
        Dim fields As List(Of String) = AwardRecallIBANFile.Slice(strRecord, {1, 5, 194})
        RecType = "0" & fields(0)
        TotalRecords = "0" & fields(1)
        Filler = fields(2)
    End Sub
End Class
