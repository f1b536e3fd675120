''' <summary>
''' Detail line of the IBAN transfer file: the AWB detail with the beneficiary as a 27-character
''' IBAN and a fifth field, the message to the beneficiary (140 characters).
''' </summary>
Public Class AWBIBAN_01 : Inherits AWB_01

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

    Public Overrides Function Serialize() As String
        Return MyBase.Serialize().Replace(vbCrLf, vbTab & If(RemittanceInfo, "").Trim() & vbCrLf)
    End Function

    Public Overrides Sub Deserialize(ByVal strRecord As String)
        MyBase.Deserialize(strRecord)
        RemittanceInfo = (strRecord & vbTab & vbTab & vbTab & vbTab).Split(CChar(vbTab))(4).Trim()
    End Sub
End Class
