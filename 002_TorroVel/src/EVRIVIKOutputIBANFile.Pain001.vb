Partial Public Class EVRIVIKOutputIBANFile
    ''' <summary>
    ''' pain.001 of the file: one payment group per debit group; the IBANs are used as read.
    ''' </summary>
    Private Function GetPain001() As Byte()
        Dim pain As Pain001File = EVRIVIKPain001.NewPain001(Me)
        For Each group As EVRIVIKOutputIBAN_01 In Me.EVRIVIKOutputIBAN_01
            ' The debit account already holds an IBAN and is passed as read. NewPaymentGroup only
            ' trims it.
            Dim payment As PaymentInformation = EVRIVIKPain001.NewPaymentGroup(Utils.EVRIVIK.CreatePaymentInfoId(KXP, group.GroupIncNum, Me.EVRIVIKOutputIBAN_00), group.DebitDate8,
                                                                              Me.EVRIVIKOutputIBAN_00.Reason, group.DebitAccount)
            For Each line As EVRIVIKOutputIBAN_02 In group.EVRIVIKOutputIBAN_02
                ' The line's message is kept here: the remittance is the reason in 20 characters,
                ' then the first 120 of the message when it is not blank.
                payment.CreditTransferTransInfo.Add(EVRIVIKPain001.NewTransaction(line.CreditAmount, line.CreditAccount, GetEVRIVIKToPainFileType(),
                                                                                  EVRIVIKPain001.Remittance(line.Reason, line.RemittanceInfo)))
            Next
            pain.PaymentInformation.Add(payment)
        Next

        FileName = GetFileName("pain001")
        ' Counts and control sums are filled only here, after every group is in.
        Return EVRIVIKPain001.Totals(pain).SaveFile()
    End Function
End Class
