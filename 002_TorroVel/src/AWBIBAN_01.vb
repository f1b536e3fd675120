''' <summary>
''' Detail line of the IBAN transfer file: the AWB detail with the beneficiary as a 27-character
''' IBAN and a fifth field, the message to the beneficiary (140 characters).
''' </summary>
Public Class AWBIBAN_01 : Inherits AWB_01

    Public Property RemittanceInfo As String = String.Empty

    Protected Overrides Function IsAccount(ByVal account As String) As Boolean
        Return account.Length = 27 AndAlso IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, account)
    End Function

    ''' <summary>A 15-digit account is turned into its IBAN.</summary>
    Protected Overrides Function NormaliseAccount(ByVal account As String) As String
        If account.Length = 15 AndAlso Utils.Validation.ValidateLocalAccount(account) Then
            Return IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, account)
        End If
        Return account
    End Function

    Public Overrides Function Validate(ByVal strRecord As String) As Boolean
        If Not MyBase.Validate(strRecord) Then Return False
        If RemittanceInfo.Length > 140 Then
            MyBase.mErrorSeverity = ErrorSeverity.RecordError
            MyBase.mErrorCode = "AWBIBAN_01"
            MyBase.mErrorDescription = "Το μήνυμα προς τον δικαιούχο ξεπερνά τους 140 χαρακτήρες."
            Return False
        End If
        Return True
    End Function

    Public Overrides Function Serialize() As String
        Return MyBase.Serialize().Replace(vbCrLf, vbTab & If(RemittanceInfo, "").Trim() & vbCrLf)
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        MyBase.Deserialize(strRecord)
        RemittanceInfo = (strRecord & vbTab & vbTab & vbTab & vbTab).Split(CChar(vbTab))(4).Trim()
    End Sub
End Class
