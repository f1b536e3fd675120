''' <summary>
''' Header line of the web-banking transfer file: payer account (15 digits), file type ("02"
''' payroll, "03" suppliers, "00" other) and record count, separated by tabs. A dated other-transfers
''' file holds its transfer date (dd/MM/yyyy) in place of the type.
''' </summary>
Public Class AWB_00 : Inherits Record

    Public Property DebitAccount As String = String.Empty
    Public Property FileType As String = String.Empty
    Public Property TotalRecords As Integer
    Public Property TransferDate As String = String.Empty

    Protected Overridable Function IsAccount(ByVal account As String) As Boolean
        Return account.Length = 15 AndAlso Utils.Validation.ValidateLocalAccount(account)
    End Function

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        Dim parts() As String = strRecord.Split(CChar(vbTab))
        If parts.Length < 3 OrElse Not IsAccount(DebitAccount) OrElse Not IsNumeric(parts(2).Trim()) Then
            MyBase.mErrorSeverity = ErrorSeverity.Critical
            MyBase.mErrorCode = Me.GetType().Name
            MyBase.mErrorDescription = "Η επικεφαλίδα του αρχείου δεν είναι σωστή (λογαριασμός χρέωσης, τύπος, πλήθος εγγραφών)."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        ' A dated file writes its date, as dd/MM/yyyy, in place of the type.
        Dim typeOrDate As String = If(TransferDate = String.Empty, FileType, Date.ParseExact(TransferDate, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
        Return DebitAccount & vbTab & typeOrDate & vbTab & TotalRecords.ToString.PadLeft(4, "0"c) & vbCrLf
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim parts() As String = (strRecord & vbTab & vbTab).Split(CChar(vbTab))
        DebitAccount = parts(0).Trim()
        FileType = parts(1).Trim()
        TotalRecords = CInt(Val(parts(2).Trim()))
        If Date.TryParseExact(FileType, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Nothing) Then
            TransferDate = FileType
            FileType = "00"
        End If
    End Sub

    ''' <summary>The transfer date as yyyy-MM-dd, or Nothing when the file is not dated.</summary>
    Public Function RequestedExecutionDate() As String
        If TransferDate = String.Empty Then Return Nothing
        Return Date.ParseExact(TransferDate, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd")
    End Function

    ''' <summary>The pain.001 group header; debitIban is the payer as an IBAN.</summary>
    Public Function ToPain001Header(ByVal debitIban As String, ByVal totalTxons As Integer, ByVal totalAmount As Double) As String
        Return CreatePain001Header(debitIban, totalTxons, totalAmount)
    End Function
End Class
