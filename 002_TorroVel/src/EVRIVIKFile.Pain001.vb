Partial Public Class EVRIVIKFile
    ''' <summary>
    ''' pain.001 of the file: one payment group per debit group, accounts turned into IBANs.
    ''' </summary>
    Private Function GetPain001() As Byte()
        ' The group header comes from this file's CPayID, KXP and AA. Its counts and sums stay
        ' unset until Totals runs at the end.
        Dim pain As Pain001File = EVRIVIKPain001.NewPain001(Me)
        For Each group As EVRIVIK_01 In Me.EVRIVIK_01
            ' Each "1" record becomes its own group. Its local debit account is turned into an
            ' IBAN in GalroTor mode, and every group carries the header's reason.
            Dim payment As PaymentInformation = EVRIVIKPain001.NewPaymentGroup(Utils.EVRIVIK.CreatePaymentInfoId(KXP, group.GroupIncNum, Me.EVRIVIK_00), group.DebitDate8,
                                                                              Me.EVRIVIK_00.Reason, IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, group.DebitAccount))
            For Each line As EVRIVIK_02 In group.EVRIVIK_02
                ' Credit accounts are converted the same way. With Nothing as message, the
                ' remittance is only the reason, padded or cut to 20 characters.
                payment.CreditTransferTransInfo.Add(EVRIVIKPain001.NewTransaction(line.CreditAmount, IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, line.CreditAccount),
                                                                                  GetEVRIVIKToPainFileType(), EVRIVIKPain001.Remittance(line.Reason, Nothing)))
            Next
            pain.PaymentInformation.Add(payment)
        Next

        FileName = GetFileName("pain001")
        ' Totals must follow the loop, since it counts and sums the groups already added.
        Return EVRIVIKPain001.Totals(pain).SaveFile()
    End Function
End Class
