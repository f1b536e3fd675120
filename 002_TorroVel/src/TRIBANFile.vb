' Reads a fixed-width TRIBAN text file into a tree of records and writes it back either as TRIBAN
' text or as a camt.055 cancellation file. ProcessFile reads rows in order and picks the record
' type from the first three characters. The 100 header and 900 trailer are held singly, and each
' 200 record opens a group. Each 300 record attaches to the latest 200, each 400 and 700 to the
' latest 300, and each 800 to the latest 200, so parents must come before their children. SaveFile
' picks the output from TargetFileType; GetTRIBAN walks the tree in the same nesting order, and
' GetCamt055 groups 400 records into cancellation blocks keyed on values from their parent 300.
Imports TorroVel.Utils.File
Imports TorroVel.Utils
Imports TorroVel.Utils.Misc
Imports TorroVel.Utils.Pain
Imports Aspose.Cells

Partial Public Class TRIBANFile
    Inherits File

    ''' <summary>
    ''' Header record; ProcessFile fills this instance in place through Deserialize instead of
    ''' replacing it.
    ''' </summary>
    Private mTRIBAN_100 As New TRIBAN_100
    Public Property TRIBAN_100() As TRIBAN_100
        Get
            Return mTRIBAN_100
        End Get
        Set(ByVal value As TRIBAN_100)
            mTRIBAN_100 = value
        End Set
    End Property


    ''' <summary>
    ''' The 200 groups in file order; each one carries its own 300 records and its 800 record, which
    ''' GetTRIBAN and GetCamt055 both walk.
    ''' </summary>
    Private mTRIBAN_200 As New List(Of TRIBAN_200)
    Public Property TRIBAN_200() As List(Of TRIBAN_200)
        Get
            Return mTRIBAN_200
        End Get
        Set(ByVal value As List(Of TRIBAN_200))
            mTRIBAN_200 = value
        End Set
    End Property


    ''' <summary>
    ''' Trailer record, filled in place the same way as the header.
    ''' </summary>
    Private mTRIBAN_900 As New TRIBAN_900
    Public Property TRIBAN_900() As TRIBAN_900
        Get
            Return mTRIBAN_900
        End Get
        Set(ByVal value As TRIBAN_900)
            mTRIBAN_900 = value
        End Set
    End Property


    Public Overrides Sub ProcessFile()
        Try
            ' The counter starts at 1 and grows for every row, blank ones included, so it follows
            ' the row's 1-based position in the file.
            mCurrentRow = 1
            mFileRows = LoadTextFile(FileStream, ByPass737)
            For Each row As String In mFileRows
                ' Blank rows are skipped but still counted at the end of the loop.
                If Not row = String.Empty Then
                    ' A non-blank row shorter than three characters makes Substring throw, which
                    ' ends processing in the Catch block with code 999.
                    Dim recordType As String = row.Substring(0, 3)

                    Select Case recordType
                        Case "100"
                            ' A second 100 row overwrites the header's fields, and an invalid
                            ' header is still kept.
                            TRIBAN_100.Deserialize(row)
                            If Not TRIBAN_100.Validate(row) Then
                                ' A result above zero from HandleRecordError stops reading; zero
                                ' lets the loop go on with the next row.
                                If HandleRecordError(TRIBAN_100) > 0 Then Exit For
                            End If

                        Case "200"
                            Dim au As New TRIBAN_200
                            au.Deserialize(row)
                            ' An invalid 200 is not added, so the 300 rows after it attach to the
                            ' previous valid 200.
                            If au.Validate(row) Then
                                TRIBAN_200.Add(au)
                            Else
                                If HandleRecordError(au) > 0 Then Exit For
                            End If

                        Case "300"
                            Dim au As New TRIBAN_300
                            au.Deserialize(row)
                            If au.Validate(row) Then
                                ' Last throws on an empty list, so a 300 row before any valid 200
                                ' ends up in the Catch block as a critical error.
                                TRIBAN_200.Last.TRIBAN_300.Add(au)
                            Else
                                If HandleRecordError(au) > 0 Then Exit For
                            End If

                        Case "400"
                            Dim au As New TRIBAN_400
                            au.Deserialize(row)
                            If au.Validate(row) Then
                                TRIBAN_200.Last.TRIBAN_300.Last.TRIBAN_400.Add(au)
                            Else
                                If HandleRecordError(au) > 0 Then Exit For
                            End If

                        Case "700"
                            Dim au As New TRIBAN_700
                            au.Deserialize(row)
                            If au.Validate(row) Then
                                ' One 700 per 300 record: a second 700 replaces the first.
                                TRIBAN_200.Last.TRIBAN_300.Last.TRIBAN_700 = au
                            Else
                                If HandleRecordError(au) > 0 Then Exit For
                            End If

                        Case "800"
                            Dim au As New TRIBAN_800
                            au.Deserialize(row)
                            If au.Validate(row) Then
                                ' One 800 per 200 record: a later 800 replaces an earlier one.
                                TRIBAN_200.Last.TRIBAN_800 = au
                            Else
                                If HandleRecordError(au) > 0 Then Exit For
                            End If

                        Case "900"
                            Dim au As New TRIBAN_900
                            ' Like the header, the trailer is deserialized into the held instance,
                            ' and an invalid one is kept.
                            TRIBAN_900.Deserialize(row)
                            If Not TRIBAN_900.Validate(row) Then
                                If HandleRecordError(TRIBAN_900) > 0 Then Exit For
                            End If

                        ' An unknown type sets the error fields but does not leave the loop, so
                        ' later rows are still read.
                        Case Else
                            mErrorCode = 1
                            mErrorSeverity = TorroVel.ErrorSeverity.RecordError
                            mErrorMessage = "TRIBANFile: Invalid record type '" & recordType & "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                    End Select
                End If

                mCurrentRow += 1
            Next
        Catch ex As Exception
            ' Any exception, including a short row or a child record with no parent, ends
            ' processing; records already read stay in the tree.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when TargetFileType matches none of the three cases.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        Dim fileBytes As Byte() = Nothing

        Select Case TargetFileType
            Case FileType.TRIBAN
                fileBytes = GetTRIBAN()
            Case FileType.Pain001
                fileBytes = GetPain001()
            Case FileType.Camt055
                fileBytes = GetCamt055()
        End Select

        Return fileBytes
    End Function

    Private Function GetTRIBAN() As Byte()
        Dim lines As New List(Of String)

        ' Lines come out as 100, then each 200 followed by its 300 records, each 300 followed by
        ' its 400 records and its 700, then the 200's 800, and finally the 900; ProcessFile can
        ' read that order back.
        lines.Add(TRIBAN_100.Serialize() & vbNewLine)

        For Each triban_200ent As TRIBAN_200 In TRIBAN_200
            lines.Add(triban_200ent.Serialize() & vbNewLine)

            For Each triban_300ent As TRIBAN_300 In triban_200ent.TRIBAN_300
                lines.Add(triban_300ent.Serialize() & vbNewLine)

                For Each triban_400ent As TRIBAN_400 In triban_300ent.TRIBAN_400
                    lines.Add(triban_400ent.Serialize() & vbNewLine)
                Next

                lines.Add(triban_300ent.TRIBAN_700.Serialize() & vbNewLine)
            Next

            lines.Add(triban_200ent.TRIBAN_800.Serialize() & vbNewLine)
        Next

        lines.Add(TRIBAN_900.Serialize() & vbNewLine)

        Return SaveTextFile(lines, False)
    End Function

    Private Function GetCamt055() As Byte()
        Dim camtFile As New Camt055File

        camtFile.SourceFileType = SourceFileType : camtFile.TargetFileType = TargetFileType

        camtFile.Assignment = New Assignment
        With camtFile.Assignment
            ' Five fixed-width parts, 5+8+2+2+15 = 32 characters, e.g. company code 123 gives
            ' "00123"; PadLeft never cuts longer values. TRIBAN_200(0) throws when the file held
            ' no 200 record.
            .AssignmentId = TRIBAN_100.CompanyCode.ToString.PadLeft(5, "0") _
                                                                                     & TRIBAN_100.SystemDate.ToString.PadLeft(8, "0") _
                                                                                     & TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0") _
                                                                                     & TRIBAN_100.FileTypeIndicator.ToString.PadLeft(2, "0") _
                                                                                     & TRIBAN_200(0).CustomerCode.ToString.PadLeft(15, "0")
            .AssignorId = "AMP" & CPayID.ToString.PadLeft(6, "0")
            .AssigneeBIC = "CRBAGRAAXXX"
            ' Local time with milliseconds and no offset.
            .CreationDateTime = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
        End With

        ' The header count comes from the 700 totals, not from the number of 400 records converted
        ' below.
        camtFile.ControlData = New ControlData
        ' Summed over the 700 trailers of every 200 record.
        camtFile.ControlData.NumberOfTxons = CType(TRIBAN_200.SelectMany(Function(c) c.TRIBAN_300).Select(Function(r) r.TRIBAN_700.TotalRecords).Sum(), Integer)

        ' numOfInstances numbers the cancellation groups from 1; numOfInstructions numbers every
        ' 400 record from 1 across the whole file.
        Dim numOfInstances As Integer = 0
        Dim numOfInstructions As Integer = 1

        Dim currPaymentCancellation As OriginalPaymentInfoAndCancellation = Nothing

        For Each tribanEnt As TRIBAN_200 In TRIBAN_200
            For Each triban_300Ent As TRIBAN_300 In tribanEnt.TRIBAN_300

                ' These 300 values, together with each 400's expenses indicator, form the key that
                ' decides which group a 400 record joins.
                Dim dbAccntNumber As String = triban_300Ent.AlphaBankDebitAccount
                Dim paymentDate As Long = triban_300Ent.TransactionDate
                Dim productCode As Integer = triban_300Ent.ProductCode
                Dim cumulativeChargeInd As Byte = triban_300Ent.CumulativeChargeIndicator
                Dim totalChargeInd As Byte = triban_300Ent.TotalChargeIndicator
                Dim reasonInd As Byte = triban_300Ent.ReasonIndicator

                For Each triban_400Ent As TRIBAN_400 In triban_300Ent.TRIBAN_400

                    Dim expensesInd As String = triban_400Ent.ExpensesIndicator.Trim.PadLeft(3, "0")

                    ' Reads the key back out of PaymentCancellationId at fixed offsets. After
                    ' "AMP"(0-2), KXP(3-7), file type(8-9) and increment(10-11) come
                    ' category(12-14), product(15-17), date(18-25), expenses(26-28) and the three
                    ' indicators at 29, 30 and 31. Product code 7 is stored as "007" and read back
                    ' by CInt as 7. The offsets hold only while each part fits its padding, and
                    ' the debtor account is compared through the group's first transaction.
                    currPaymentCancellation = (From c In camtFile.OriginalPaymentInfoAndCancellation
                                               Where CInt(c.PaymentCancellationId.Substring(18, 8)) = paymentDate And
                                                     CInt(c.PaymentCancellationId.Substring(15, 3)) = productCode And
                                                     c.PaymentCancellationId.Substring(26, 3) = expensesInd And
                                                     CByte(c.PaymentCancellationId.Substring(29, 1)) = cumulativeChargeInd And
                                                     CByte("0" & c.PaymentCancellationId.Substring(30, 1)) = totalChargeInd And
                                                     CByte("0" & c.PaymentCancellationId.Substring(31, 1)) = reasonInd And
                                                     c.TransactionInformation(0).OriginalTxRefDebtorAccount = dbAccntNumber).FirstOrDefault

                    If currPaymentCancellation Is Nothing Then
                        currPaymentCancellation = New OriginalPaymentInfoAndCancellation
                        ' Incremented before the id is built, so the first group's id ends in
                        ' "001".
                        numOfInstances += 1

                        With currPaymentCancellation
                            Dim tmpId As String = String.Empty
                            tmpId += "AMP" & KXP.ToString.PadLeft(5, "0") _
                                                                        & TRIBAN_100.FileTypeIndicator.ToString.PadLeft(2, "0") _
                                                                        & TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0") _
                                                                        & triban_300Ent.PaymentCategory.ToString.PadLeft(3, "0") _
                                                                        & triban_300Ent.ProductCode.ToString.PadLeft(3, "0") _
                                                                        & triban_300Ent.TransactionDate.ToString.PadLeft(8, "0") _
                                                                        & triban_400Ent.ExpensesIndicator.ToString.Trim.PadLeft(3, "0") _
                                                                        & triban_300Ent.CumulativeChargeIndicator.ToString.PadLeft(1, "0") _
                                                                        & triban_300Ent.TotalChargeIndicator.ToString.PadLeft(1, "0") _
                                                                        & triban_300Ent.ReasonIndicator.ToString.PadLeft(1, "0") _
                                                                        & numOfInstances.ToString.PadLeft(3, "0")
                            .PaymentCancellationId = tmpId

                            ' Differs from PaymentCancellationId: a fixed "01" in place of the
                            ' file type, SystemDate in place of TransactionDate, expenses padded
                            ' with spaces and not trimmed, and the indicators unpadded.
                            tmpId = "AMP" & KXP.ToString.PadLeft(5, "0") _
                                                & "01" _
                                                & TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0") _
                                                & triban_300Ent.PaymentCategory.ToString.PadLeft(3, "0") _
                                                & triban_300Ent.ProductCode.ToString.PadLeft(3, "0") _
                                      & TRIBAN_100.SystemDate.ToString.PadLeft(8, "0") _
                                      & triban_400Ent.ExpensesIndicator.PadLeft(3, " ") _
                                      & triban_300Ent.CumulativeChargeIndicator.ToString _
                                      & triban_300Ent.TotalChargeIndicator.ToString _
                                      & triban_300Ent.ReasonIndicator.ToString _
                                      & numOfInstances.ToString.PadLeft(3, "0")
                            .OriginalPaymentInfoId = tmpId

                            ' Same layout as AssignmentId except for a fixed "01" in place of the
                            ' file type indicator; it always uses the first 200's customer code.
                            .OriginalGroupInfoMsgId = TRIBAN_100.CompanyCode.ToString.PadLeft(5, "0")
                            .OriginalGroupInfoMsgId += TRIBAN_100.SystemDate.ToString.PadLeft(8, "0")
                            .OriginalGroupInfoMsgId += TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0")
                            .OriginalGroupInfoMsgId += "01"
                            .OriginalGroupInfoMsgId += TRIBAN_200(0).CustomerCode.ToString.PadLeft(15, "0")

                            .OriginalGroupInfoMsgNmId = "pain.001"
                            .PaymentInfoCancellation = "false"
                        End With
                        ' Added at once, so later 400 rows with the same key find this group
                        ' through the lookup above.
                        camtFile.OriginalPaymentInfoAndCancellation.Add(currPaymentCancellation)
                    End If

                    Dim underlyingTransInfo As New UnderlyingTransactionInformation

                    With underlyingTransInfo
                        ' 5+8+2+2+18 = 35 characters; the first instruction ends in seventeen
                        ' zeros followed by "1".
                        .CancellationId = TRIBAN_100.CompanyCode.ToString.PadLeft(5, "0")
                        .CancellationId += TRIBAN_100.SystemDate.ToString.PadLeft(8, "0")
                        .CancellationId += TRIBAN_100.FileIncNumber.ToString.PadLeft(2, "0")
                        .CancellationId += TRIBAN_100.FileTypeIndicator.ToString.PadLeft(2, "0")
                        .CancellationId += numOfInstructions.ToString.PadLeft(18, "0")

                        ' Incremented after use, so cancellation ids run 1, 2, 3 over all groups
                        ' rather than restarting in each one.
                        numOfInstructions += 1

                        .OriginalInstructionId = triban_400Ent.CompanyRegNum.PadRight(30, " "c)
                        ' A blank reference becomes "NOTPROVIDED"; otherwise the untrimmed value
                        ' is right-aligned in 20 characters.
                        If triban_400Ent.CompanyRefCode.Trim = String.Empty Then .OriginalEndToEndId = "NOTPROVIDED" Else .OriginalEndToEndId = triban_400Ent.CompanyRefCode.PadLeft(20, " "c)
                        .OriginalInstructedAmount = triban_400Ent.CreditAmount

                        .OriginalRequestedExecutionDate = FormatDateLongToString(triban_300Ent.TransactionDate)

                        .CancellationReasonInfoOriginator = "NOTPROVIDED"

                        ' An explicit BIC on the 400 record wins; only a blank one falls back to a
                        ' lookup from the reception bank code.
                        If triban_400Ent.BICReceptionBank.Trim = String.Empty Then
                            .OriginalTxRefCreditorAgentBIC = GetBICCode(triban_400Ent.ReceptionBank)
                        Else
                            .OriginalTxRefCreditorAgentBIC = triban_400Ent.BICReceptionBank.Trim
                        End If

                        ' If the BIC is Nothing, remittance info stays unset. Otherwise a creditor
                        ' agent equal to the fixed debtor-agent BIC uses the 400's own text. Other
                        ' agents use the reason indicator: 1 or 3 takes the 300's fixed reason, 2
                        ' or 4 the 400's detailed reason, and any other value leaves it unset.
                        If Not .OriginalTxRefCreditorAgentBIC Is Nothing Then
                            If .OriginalTxRefCreditorAgentBIC.Trim = "CRBAGRAAXXX" Then
                                .OriginalTxRefRemittanceInfo = triban_400Ent.RemittanceInfo.Trim
                            ElseIf triban_300Ent.ReasonIndicator = 1 OrElse triban_300Ent.ReasonIndicator = 3 Then
                                .OriginalTxRefRemittanceInfo = triban_300Ent.FixedReasonCredit.Trim
                            ElseIf triban_300Ent.ReasonIndicator = 2 OrElse triban_300Ent.ReasonIndicator = 4 Then
                                .OriginalTxRefRemittanceInfo = triban_400Ent.DetailedCreditReason.Trim
                            End If
                        End If

                        .OriginalTxRefDebtorName = "NOTPROVIDED"
                        ' Uses this 400's own 200 record, unlike the group ids, which always use
                        ' the first 200.
                        .OriginalTxRefDebtorId = tribanEnt.CustomerCode.ToString.PadLeft(15, "0")

                        ' The two branches agree for reasons 1 and 2 and differ only for 3 and 4:
                        ' twenty spaces when the indicator is 1, "REMITT20FRST" otherwise. Any
                        ' other reason leaves the issuer unset.
                        Dim amntIsDebit As String = IIf(triban_300Ent.CumulativeChargeIndicator = 1, "true", "false").ToString
                        If amntIsDebit.ToLower = "true" Then
                            Select Case triban_300Ent.ReasonIndicator
                                Case 1, 2
                                    If Not triban_300Ent.FixedReasonDebit Is Nothing AndAlso Not triban_300Ent.FixedReasonDebit.Trim = String.Empty Then
                                        .OriginalTxRefDebtorIssr = triban_300Ent.FixedReasonDebit.Trim
                                    Else
                                        ' Fallback built from the file name: "TCI001.TXT" becomes
                                        ' "TPI001TXT", padded with spaces and cut to exactly 20
                                        ' characters.
                                        .OriginalTxRefDebtorIssr = FileName.Replace("TCI", "TPI").Replace(".", "").PadRight(20, " "c).Substring(0, 20)
                                    End If
                                Case 3, 4
                                    .OriginalTxRefDebtorIssr = New String(" "c, 20)
                            End Select
                        Else
                            Select Case triban_300Ent.ReasonIndicator
                                Case 1, 2
                                    If Not triban_300Ent.FixedReasonDebit Is Nothing AndAlso Not triban_300Ent.FixedReasonDebit.Trim = String.Empty Then
                                        .OriginalTxRefDebtorIssr = triban_300Ent.FixedReasonDebit.Trim
                                    Else
                                        .OriginalTxRefDebtorIssr = FileName.Replace("TCI", "TPI").Replace(".", "").PadRight(20, " "c).Substring(0, 20)
                                    End If
                                Case 3, 4 : .OriginalTxRefDebtorIssr = "REMITT20FRST"
                            End Select
                        End If

                        ' This is the value the group lookup compares through
                        ' TransactionInformation(0) for later rows.
                        .OriginalTxRefDebtorAccount = dbAccntNumber
                        .OriginalTxRefDebtorAgentBIC = "CRBAGRAAXXX"

                        .CancellationReasonInfoReasonCode = "DUPL"

                        .OriginalTxRefCreditorAccount = triban_400Ent.CreditAccount.Trim
                    End With

                    currPaymentCancellation.TransactionInformation.Add(underlyingTransInfo)
                    ' The group counts the transactions placed in it, from whichever 300 record.
                    currPaymentCancellation.NumberOfTxons = currPaymentCancellation.TransactionInformation.Count
                Next
            Next
        Next
        ' Renamed only after the loop, because the issuer fallback above reads the source
        ' FileName.
        FileName = GetFileName("camt055")
        ' The camt file carries the source and target types copied at its creation.
        Return camtFile.SaveFile()
    End Function

End Class
