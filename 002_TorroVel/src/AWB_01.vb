''' <summary>
''' Detail line of the web-banking transfer file: beneficiary account (15 digits), amount with a
''' decimal comma, reason of the payer and reason of the beneficiary (20 characters each),
''' separated by tabs. In a dated file the fourth field is the message to the beneficiary
''' (RemittanceInfo, 140 characters).
''' </summary>
Public Class AWB_01 : Inherits Record

    Public Property CreditAccount As String = String.Empty
    Public Property Amount As Double
    Public Property ReasonDepositor As String = String.Empty
    Public Property ReasonBeneficiary As String = String.Empty
    Public Property RemittanceInfo As String = String.Empty

    Protected Overridable Function IsAccount(ByVal account As String) As Boolean
        Return account.Length = 15 AndAlso Utils.Validation.ValidateLocalAccount(account)
    End Function

    ''' <summary>A 27-character IBAN is turned into the 15-digit account this layout holds.</summary>
    Protected Overridable Function NormaliseAccount(ByVal account As String) As String
        If account.Length = 27 AndAlso IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, account) Then
            Return IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, account)
        End If
        Return account
    End Function

    Private Function Fail(ByVal description As String) As Boolean
        MyBase.mErrorSeverity = ErrorSeverity.RecordError
        MyBase.mErrorCode = Me.GetType().Name
        MyBase.mErrorDescription = description
        Return False
    End Function

    ''' <summary>
    ''' The amount must have a decimal comma, at most 2 decimals and at most 11 characters; the
    ''' reasons at most 20 characters, the message at most 140.
    ''' </summary>
    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        Dim parts() As String = strRecord.Split(CChar(vbTab))
        If parts.Length < 3 Then Return Fail("Η εγγραφή δεν έχει όλα τα πεδία.")
        If Not IsAccount(CreditAccount) Then Return Fail("Ο λογαριασμός πίστωσης δεν είναι σωστός.")
        If Not Text.RegularExpressions.Regex.IsMatch(parts(1).Trim(), "^[0-9]{1,8}(,[0-9]{1,2})?$") Then Return Fail("Το ποσό δεν είναι σωστό.")
        If ReasonDepositor.Length > 20 OrElse ReasonBeneficiary.Length > 20 Then Return Fail("Η αιτιολογία ξεπερνά τους 20 χαρακτήρες.")
        If RemittanceInfo.Length > 140 Then Return Fail("Το μήνυμα προς τον δικαιούχο ξεπερνά τους 140 χαρακτήρες.")
        Return True
    End Function

    Protected Function AmountText() As String
        Return Amount.ToString("0.00", Globalization.CultureInfo.InvariantCulture).Replace(".", ",")
    End Function

    Public Overrides Function Serialize() As String
        Return CreditAccount & vbTab & AmountText() & vbTab & If(ReasonDepositor, "").Trim() & vbTab & If(ReasonBeneficiary, "").Trim() & vbCrLf
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        Dim parts() As String = (strRecord & vbTab & vbTab & vbTab & vbTab).Split(CChar(vbTab))
        CreditAccount = NormaliseAccount(parts(0).Trim())
        Double.TryParse(parts(1).Trim(), Globalization.NumberStyles.AllowDecimalPoint, New Globalization.CultureInfo("el-GR"), Amount)
        ReasonDepositor = parts(2).Trim()
        ReasonBeneficiary = parts(3).Trim()
    End Sub

    ''' <summary>
    ''' One pain.001 payment group for this line; both accounts must be IBANs. executionDate
    ''' (yyyy-MM-dd) is the dated file's date, Nothing for today.
    ''' </summary>
    Public Function ToPain001PaymentInformation(ByVal purposeCode As String, ByVal debitIban As String, ByVal creditIban As String, ByVal remittanceInfo As String, ByVal executionDate As String) As String
        Return CreatePain001PaymentInformation(purposeCode, debitIban, creditIban, If(ReasonDepositor, "").XMLSanitize(),
                                               If(ReasonBeneficiary, "").XMLSanitize(), If(remittanceInfo, "").XMLSanitize(), Amount, executionDate)
    End Function
End Class
