''' <summary>
''' Exercises the IBAN helpers in GR country mode: a 15-digit local account becomes a 27-character
''' IBAN that passes the check and converts back unchanged.
''' </summary>
Public Class IbanUtilsTests
    <Fact>
    Public Sub LocalAccountAndIbanTurnIntoEachOther()
        Dim iban = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, "100002101000001")
        Assert.Equal("GR4101401000100002101000001", iban)
        Assert.True(IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, iban))
        Assert.Equal("100002101000001", IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, iban))
    End Sub

    <Fact>
    Public Sub WrongCheckDigitsAreRefused()
        ' This is the round-trip IBAN with check digits 42 instead of 41, so only the checksum can
        ' cause the refusal.
        Assert.False(IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, "GR4201401000100002101000001"))
    End Sub
End Class
