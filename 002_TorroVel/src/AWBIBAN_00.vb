''' <summary>
''' Header line of the IBAN transfer file: the AWB header with the payer as a 27-character IBAN.
''' </summary>
Public Class AWBIBAN_00 : Inherits AWB_00

    Protected Overrides Function IsAccount(ByVal account As String) As Boolean
        Return account.Length = 27 AndAlso IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, account)
    End Function
End Class
