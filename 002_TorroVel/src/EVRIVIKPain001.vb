''' <summary>
''' Fills Pain001File's model for the EVRIVIK family (EVRIVIK, MFAIBAN, EVRIVIKOutputIBAN): one
''' payment group per debit group ("1" record), one transaction per credit line ("2" record), the
''' way ExcelCreditFile.GetPain001 and ExcelCreditIBANFile.GetPain001 fill it.
''' </summary>
Friend Module EVRIVIKPain001

    ''' <summary>A pain.001 with its group header; the totals are set by Totals once the groups are in.</summary>
    Function NewPain001(ByVal source As File) As Pain001File
        Dim pain As New Pain001File
        pain.SourceFileType = source.SourceFileType
        pain.TargetFileType = FileType.Pain001
        With pain.GroupHeader
            .MsgId = Utils.EVRIVIK.CreateMessageId(source.CPayID, source.KXP, source.AA)
            .CreationDateTime = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            .GrpHdrOrgId = "AMP" & source.CPayID.ToString().PadLeft(6, "0"c)
        End With
        Return pain
    End Function

    ''' <summary>
    ''' One payment group. debitDate8 is the DDMMYYYY debit date of the "1" record; reason is the
    ''' header's reason, the payer's reason in the other writers.
    ''' </summary>
    Function NewPaymentGroup(ByVal paymentInfoId As String, ByVal debitDate8 As Long, ByVal reason As String, ByVal debitIban As String) As PaymentInformation
        Dim day As String = debitDate8.ToString().PadLeft(8, "0"c)
        Dim group As New PaymentInformation
        group.PaymentInfoId = paymentInfoId
        group.BatchBooking = "true"
        group.RequestedExecutionDate = day.Substring(4, 4) & "-" & day.Substring(2, 2) & "-" & day.Substring(0, 2)
        group.DebtorOtherId = "NOTPROVIDED"
        group.DebtorName = "NOTPROVIDED"
        group.DebtorIssuer = If(If(reason, "").Trim() = String.Empty, "NOTPROVIDED", reason.Trim())
        group.DebtorAccount = debitIban.Trim()
        Return group
    End Function

    ''' <summary>One transfer to an account of the bank (bank 014, BIC CRBAGRAAXXX).</summary>
    Function NewTransaction(ByVal amount As Double, ByVal creditIban As String, ByVal purposeCode As String, ByVal remittanceInfo As String) As CreditTransferTransInfo
        Dim transaction As New CreditTransferTransInfo
        transaction.EndToEndId = "NOTPROVIDED"
        transaction.Amount = amount
        transaction.CreditorAgentBICCode = "CRBAGRAAXXX"
        transaction.CreditorName = "NOTPROVIDED"
        transaction.OrgIdOther = "NOTPROVIDED"
        transaction.CreditAccount = creditIban.Trim()
        transaction.PurposeCode = purposeCode
        transaction.RemittanceInfo = remittanceInfo
        Return transaction
    End Function

    ''' <summary>
    ''' The remittance text of an internal transfer: the reason in 20 characters, then the first 120
    ''' of the message to the beneficiary when there is one.
    ''' </summary>
    Function Remittance(ByVal reason As String, ByVal remittanceInfo As String) As String
        Dim result As String = If(reason, "").Trim().PadRight(20, " "c).Substring(0, 20)
        If If(remittanceInfo, "").Trim() <> String.Empty Then result &= remittanceInfo.Trim().PadRight(140, " "c).Substring(0, 120)
        Return result
    End Function

    ''' <summary>Counts and sums every group and the whole message.</summary>
    Function Totals(ByVal pain As Pain001File) As Pain001File
        For Each group In pain.PaymentInformation
            group.NumberOfTxons = group.CreditTransferTransInfo.Count
            group.ControlSum = Math.Round(group.CreditTransferTransInfo.Sum(Function(t) t.Amount), 2)
        Next
        pain.GroupHeader.NumberOfTxons = pain.PaymentInformation.Sum(Function(g) g.NumberOfTxons.Value)
        pain.GroupHeader.SumAmount = Math.Round(pain.PaymentInformation.Sum(Function(g) g.ControlSum.Value), 2)
        Return pain
    End Function
End Module
