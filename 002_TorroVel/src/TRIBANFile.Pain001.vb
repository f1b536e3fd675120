Partial Public Class TRIBANFile
    ''' <summary>
    ''' The pain.001 that GetCamt055 cancels: the same message id, payment groups (by date,
    ''' product, expenses, the three indicators and debit account) and transaction ids.
    ''' </summary>
    Private Function GetPain001() As Byte()
        Dim pain As New Pain001File
        pain.SourceFileType = SourceFileType
        pain.TargetFileType = TargetFileType
        With pain.GroupHeader
            ' PadLeft never truncates, so the id is 32 characters only when each value fits its
            ' width (5, 8, 2, 15). For example, CompanyCode 42 gives "00042" and FileIncNumber 3
            ' gives "03". TRIBAN_200(0) needs at least one customer record.
            .MsgId = TRIBAN_100.CompanyCode.ToString.PadLeft(5, "0"c) & TRIBAN_100.SystemDate.ToString.PadLeft(8, "0"c) &
                     TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0"c) & "01" & TRIBAN_200(0).CustomerCode.ToString.PadLeft(15, "0"c)
            .CreationDateTime = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            .GrpHdrOrgId = "AMP" & CPayID.ToString.PadLeft(6, "0"c)
        End With

        ' The dictionary finds a group by its key, while pain.PaymentInformation keeps the groups
        ' in the order they are first met.
        Dim groups As New Dictionary(Of String, PaymentInformation)
        For Each triban_200Ent As TRIBAN_200 In TRIBAN_200
            For Each triban_300Ent As TRIBAN_300 In triban_200Ent.TRIBAN_300
                For Each triban_400Ent As TRIBAN_400 In triban_300Ent.TRIBAN_400
                    ' The expenses indicator is trimmed and zero-padded here, so "1", " 1" and
                    ' "001" all give "001" and share one group. The three indicators are joined
                    ' with no separator between them.
                    Dim key As String = triban_300Ent.TransactionDate & "|" & triban_300Ent.ProductCode & "|" & triban_400Ent.ExpensesIndicator.Trim.PadLeft(3, "0"c) & "|" &
                                        triban_300Ent.CumulativeChargeIndicator & triban_300Ent.TotalChargeIndicator & triban_300Ent.ReasonIndicator & "|" & triban_300Ent.AlphaBankDebitAccount
                    Dim group As PaymentInformation = Nothing
                    If Not groups.TryGetValue(key, group) Then
                        group = New PaymentInformation
                        ' PaymentCategory is in the id but not in the key, so records differing
                        ' only in category share a group whose id carries the first one's
                        ' category. The last three digits are groups.Count + 1 taken before the
                        ' Add: 001, 002 and so on. Here the expenses indicator is space-padded and
                        ' untrimmed.
                        group.PaymentInfoId = "AMP" & KXP.ToString.PadLeft(5, "0"c) & "01" & TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0"c) &
                                              triban_300Ent.PaymentCategory.ToString.PadLeft(3, "0"c) & triban_300Ent.ProductCode.ToString.PadLeft(3, "0"c) &
                                              TRIBAN_100.SystemDate.ToString.PadLeft(8, "0"c) & triban_400Ent.ExpensesIndicator.PadLeft(3, " "c) &
                                              triban_300Ent.CumulativeChargeIndicator.ToString & triban_300Ent.TotalChargeIndicator.ToString &
                                              triban_300Ent.ReasonIndicator.ToString & (groups.Count + 1).ToString.PadLeft(3, "0"c)
                        ' Only a cumulative charge indicator of 1 gives batch booking.
                        group.BatchBooking = If(triban_300Ent.CumulativeChargeIndicator = 1, "true", "false")
                        group.RequestedExecutionDate = Utils.Misc.FormatDateLongToString(triban_300Ent.TransactionDate)
                        group.DebtorName = "NOTPROVIDED"
                        ' The customer code is not in the key, so a later TRIBAN_200 with the same
                        ' key joins this group under the first customer's id.
                        group.DebtorOtherId = triban_200Ent.CustomerCode.ToString.PadLeft(15, "0"c)
                        group.DebtorIssuer = DebtorIssuer(triban_300Ent)
                        group.DebtorAccount = triban_300Ent.AlphaBankDebitAccount.Trim
                        groups.Add(key, group)
                        ' The group is added to the message once, when created; later transactions
                        ' reach the same object through the dictionary.
                        pain.PaymentInformation.Add(group)
                    End If

                    Dim transaction As New CreditTransferTransInfo
                    transaction.InstructionId = triban_400Ent.CompanyRegNum.PadRight(30, " "c)
                    ' A blank reference becomes NOTPROVIDED; any other is left-padded with spaces
                    ' to 20 and keeps its own spacing.
                    transaction.EndToEndId = If(triban_400Ent.CompanyRefCode.Trim = String.Empty, "NOTPROVIDED", triban_400Ent.CompanyRefCode.PadLeft(20, " "c))
                    transaction.Amount = triban_400Ent.CreditAmount
                    ' A blank BIC in the record is replaced by a lookup on the reception bank
                    ' code.
                    transaction.CreditorAgentBICCode = If(triban_400Ent.BICReceptionBank.Trim = String.Empty, Utils.Pain.GetBICCode(triban_400Ent.ReceptionBank), triban_400Ent.BICReceptionBank.Trim)
                    transaction.CreditorName = If(triban_400Ent.BeneficiaryName.Trim = String.Empty, "NOTPROVIDED", triban_400Ent.BeneficiaryName.Trim)
                    transaction.OrgIdOther = "NOTPROVIDED"
                    transaction.CreditAccount = triban_400Ent.CreditAccount.Trim
                    transaction.PurposeCode = Utils.Pain.GetPurposeCodeFromProductCode(triban_300Ent.ProductCode)
                    ' The test uses the resolved BIC, so a looked-up code counts too. For that
                    ' bank the record's own remittance wins over the indicator, and an indicator
                    ' outside 1 to 4 leaves RemittanceInfo unset.
                    If transaction.CreditorAgentBICCode = "CRBAGRAAXXX" Then
                        transaction.RemittanceInfo = triban_400Ent.RemittanceInfo.Trim
                    ElseIf triban_300Ent.ReasonIndicator = 1 OrElse triban_300Ent.ReasonIndicator = 3 Then
                        transaction.RemittanceInfo = triban_300Ent.FixedReasonCredit.Trim
                    ElseIf triban_300Ent.ReasonIndicator = 2 OrElse triban_300Ent.ReasonIndicator = 4 Then
                        transaction.RemittanceInfo = triban_400Ent.DetailedCreditReason.Trim
                    End If
                    group.CreditTransferTransInfo.Add(transaction)
                Next
            Next
        Next

        ' The file name is replaced only now: DebtorIssuer falls back to the source file name.
        FileName = GetFileName("pain001")
        Return EVRIVIKPain001.Totals(pain).SaveFile()
    End Function

    ''' <summary>
    ''' The payer's reason, as GetCamt055 gives it: the fixed debit reason (or the file name) for
    ''' reason indicators 1 and 2; for 3 and 4 twenty spaces on a cumulative charge, else
    ''' REMITT20FRST.
    ''' </summary>
    Private Function DebtorIssuer(ByVal triban_300Ent As TRIBAN_300) As String
        Select Case triban_300Ent.ReasonIndicator
            Case 1, 2
                If triban_300Ent.FixedReasonDebit IsNot Nothing AndAlso triban_300Ent.FixedReasonDebit.Trim <> String.Empty Then Return triban_300Ent.FixedReasonDebit.Trim
                ' For example, FileName "TCIABC.TXT" becomes "TPIABCTXT", then is padded with
                ' spaces to 20. Every "TCI" and every dot are replaced, and a result longer than
                ' 20 is cut.
                Return FileName.Replace("TCI", "TPI").Replace(".", "").PadRight(20, " "c).Substring(0, 20)
            Case 3, 4
                Return If(triban_300Ent.CumulativeChargeIndicator = 1, New String(" "c, 20), "REMITT20FRST")
        End Select
        ' Indicators other than 1 to 4 give Nothing.
        Return Nothing
    End Function
End Class
