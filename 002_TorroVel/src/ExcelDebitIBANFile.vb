Imports Aspose.Cells

''' <summary>
''' Reads the IBAN direct-debit sheet (the credit sheet's header block, rows from 10 with the
''' mandate columns G to P that ExcelDebitIBANCreateDetailsHeader captions) and writes it as the
''' 15-digit debit sheet, the IBAN debit sheet or a pain.008 file.
''' </summary>
Public Class ExcelDebitIBANFile
    Inherits File

    ''' <summary>The header block is the credit sheet's: D7 is the collecting company's account.</summary>
    Public Property ExcelDebitIBAN_00 As New ExcelCreditIBAN_00
    ''' <summary>
    ''' There is one entry per detail row from row 10. ProcessFile or ExcelDebitFile.SaveFile fills
    ''' the list, and every writer reads it.
    ''' </summary>
    Public Property ExcelDebitIBAN_01 As New List(Of ExcelDebitIBAN_01)

    Public Overrides Sub ProcessFile()
        Try
            mCurrentRow = 1
            Dim lWorksheet As Worksheet = Utils.File.LoadExcelFile(FileStream).Worksheets(0)

            ' D7, the company account, must pass the AlphaBank IBAN check before anything is read.
            ' On failure the sub leaves with a record error, and the header and rows stay empty.
            If Not IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, lWorksheet.Cells("D7").StringValue.Trim()) Then
                mErrorSeverity = TorroVel.ErrorSeverity.RecordError
                mErrorCode = 1
                mErrorMessage = "Cell D7 has an invalid account type."
                mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                Exit Sub
            End If
            ' Header values are read untrimmed except D7. The numeric and date fields get their
            ' values by implicit conversion.
            ReadHeader(lWorksheet, ExcelDebitIBAN_00)

            ' mCurrentRow counts the rows, so after an exception it holds the failing row. Reading
            ' stops at the first empty column B, so rows below a gap are not read.
            mCurrentRow = 10
            Do While lWorksheet.Cells("B" & mCurrentRow).StringValue.Trim() <> String.Empty
                Dim row As New ExcelDebitIBAN_01
                ' The lambda reads mCurrentRow when it is called, so each cell comes from the row
                ' being read. Values are trimmed, so empty cells give "".
                Dim cell = Function(column As String) lWorksheet.Cells(column & mCurrentRow).StringValue.Trim()
                ' Prefixing "0" lets an empty cell convert to 0 and leaves a number's value
                ' unchanged: "12.50" becomes "012.50", that is 12.5.
                row.AA = "0" & cell("A")
                row.CreditAccount = cell("B")
                row.Reason = cell("C")
                row.Amount = "0" & cell("D")
                row.ExecAmount = "0" & cell("E")
                row.Reference = cell("F")
                ' Columns G to P hold the remittance and mandate data that GetPain008 uses and the
                ' IBAN sheet writes back.
                row.RemittanceInfo = cell("G")
                row.DebtorName = cell("H")
                row.Purpose = cell("I")
                row.PurposeCategory = cell("J")
                row.DirectDebitType = cell("K")
                row.MandateId = cell("L")
                row.MandateSignatureDate = cell("M")
                row.CreditorId = cell("N")
                row.OriginalMandateId = cell("O")
                row.OriginalCreditorId = cell("P")
                ExcelDebitIBAN_01.Add(row)
                mCurrentRow += 1
            Loop
        Catch ex As Exception
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = TorroVel.ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>The header cells D1 to E8, read as ExcelCreditIBANFile reads them.</summary>
    Private Shared Sub ReadHeader(ByVal lWorksheet As Worksheet, ByVal header As ExcelCreditIBAN_00)
        header.CustomerCode = lWorksheet.Cells("D1").StringValue
        header.CustomerName = lWorksheet.Cells("D2").StringValue
        header.ReportName = lWorksheet.Cells("D3").StringValue
        header.Branch = lWorksheet.Cells("D4").StringValue
        ' D5's text is converted to a Date implicitly. Text that does not parse throws, and
        ' ProcessFile's catch marks the file Critical.
        header.PaymentDate = lWorksheet.Cells("D5").StringValue
        If lWorksheet.Cells("D6").StringValue.Trim() <> String.Empty Then
            ' D6 is converted only when it has text; an empty cell gives the current time.
            header.FileCreationDate = lWorksheet.Cells("D6").StringValue
        Else
            header.FileCreationDate = Date.Now
        End If
        header.DebitAccount = lWorksheet.Cells("D7").StringValue.Trim()
        ' TotalAmount and TotalExecAmount are kept, but the writers here do not read them. The
        ' sheets write SUM formulas, and pain.008 sums the rows.
        header.TotalAmount = "0" & lWorksheet.Cells("D8").StringValue
        header.TotalExecAmount = "0" & lWorksheet.Cells("E8").StringValue
    End Sub

    Public Overrides Function SaveFile() As Byte()
        Dim lFileByteArray() As Byte = Nothing
        ' Any other target type returns Nothing.
        Select Case TargetFileType
            Case FileType.ExcelDebit
                lFileByteArray = GetExcelDebit(False)
            Case FileType.ExcelDebitIBAN
                lFileByteArray = GetExcelDebit(True)
            Case FileType.Pain008
                lFileByteArray = GetPain008()
        End Select
        Return lFileByteArray
    End Function

    ''' <summary>
    ''' The debit sheet: with iban False the 15-digit layout (columns A to F, accounts through
    ''' IbanUtils), with iban True the IBAN layout with the mandate columns G to P.
    ''' </summary>
    Private Function GetExcelDebit(ByVal iban As Boolean) As Byte()
        Dim license As New License()
        license.SetLicense("Aspose.Cells.lic")

        Dim mWb As New Workbook()
        Dim mWs As Worksheet = mWb.Worksheets(0)
        ' With iban True, accounts pass unchanged. With False, each is turned back into its
        ' 15-digit AlphaBank account.
        Dim account = Function(a As String) If(iban, a, IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, a))

        ' Either way, the values go into the same cells, D1 to D8, with rows from 10.
        If iban Then
            Utils.Excel.ExcelDebitIBANCreateHeader(mWs)
            Utils.Excel.ExcelDebitIBANCreateDetailsHeader(mWs)
        Else
            Utils.Excel.ExcelDebitCreateHeader(mWs)
            Utils.Excel.ExcelDebitCreateDetailsHeader(mWs)
        End If
        mWs.Cells("D1").PutValue(ExcelDebitIBAN_00.CustomerCode)
        mWs.Cells("D2").PutValue(ExcelDebitIBAN_00.CustomerName)
        mWs.Cells("D3").PutValue(ExcelDebitIBAN_00.ReportName)
        mWs.Cells("D4").PutValue(ExcelDebitIBAN_00.Branch)
        mWs.Cells("D5").PutValue(ExcelDebitIBAN_00.PaymentDate)
        mWs.Cells("D6").PutValue(ExcelDebitIBAN_00.FileCreationDate)
        mWs.Cells("D7").PutValue(account(ExcelDebitIBAN_00.DebitAccount))
        ' The totals are formulas over the rows written. With 4 rows filling D10 to D13, D8 holds
        ' =SUM(D10:D13) and E8 holds =SUM(E10:E13).
        mWs.Cells("D8").Formula = "=SUM(D10:D" & ExcelDebitIBAN_01.Count() + 9 & ")"
        mWs.Cells("E8").Formula = "=SUM(E10:E" & ExcelDebitIBAN_01.Count() + 9 & ")"

        mCurrentRow = 10
        For Each row In ExcelDebitIBAN_01
            ' All sixteen values are gathered for both layouts. The 15-digit layout writes only
            ' the first six, A to F, so the mandate columns are dropped from it.
            Dim values() As Object = {row.AA, account(row.CreditAccount), row.Reason, row.Amount, row.ExecAmount, row.Reference,
                                      row.RemittanceInfo, row.DebtorName, row.Purpose, row.PurposeCategory, row.DirectDebitType,
                                      row.MandateId, row.MandateSignatureDate, row.CreditorId, row.OriginalMandateId, row.OriginalCreditorId}
            Dim lastColumn As Integer = If(iban, 15, 5)
            For column As Integer = 0 To lastColumn
                mWs.Cells(ChrW(AscW("A"c) + column) & mCurrentRow).PutValue(values(column))
            Next
            ' The styled range ends at the last written column: A10:F10 for the 15-digit layout
            ' and A10:P10 for the IBAN one.
            Dim mRange As String = String.Format("A{0}:{1}{0}", mCurrentRow, ChrW(AscW("A"c) + lastColumn))
            Utils.Excel.SetRangeBorder(mWs, mRange, CellBorderType.Thin, "#000000")
            Utils.Excel.SetRangeBackgroundColor(mWs, mRange, "#ffffcc")
            Utils.Excel.SetRangeFont(mWs, mRange, "Courier New", 10, "#800000")
            mCurrentRow += 1
        Next
        mWs.AutoFitColumns()

        Return mWb.SaveToStream().ToArray()
    End Function

    ''' <summary>
    ''' pain.008 as DirectDebitIBANFile.GetPain008 builds it: one payment group per collection date
    ''' and sequence type, the company account of D7 as creditor, each row's account as debtor.
    ''' </summary>
    Private Function GetPain008() As Byte()
        Dim objPain008File As New Pain008File
        objPain008File.SourceFileType = SourceFileType
        objPain008File.TargetFileType = TargetFileType
        objPain008File.GroupHeader = New GroupHeader008
        With objPain008File.GroupHeader
            .MsgId = Utils.EVRIVIK.CreateMessageId(CPayID, KXP, AA)
            .CreationDateTime = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            ' The count and control sum come from the rows, not from D8, and the sum is rounded to
            ' 2 decimal places.
            .NumberOfTxons = ExcelDebitIBAN_01.Count
            .ControlSum = Math.Round(ExcelDebitIBAN_01.Sum(Function(r) r.Amount), 2)
            ' This is CPayID in 6 digits, then KXP in 5: CPayID 42 and KXP 7 give "00004200007".
            .initiatingPartyOtherId = CPayID.ToString.PadLeft(6, "0"c) & KXP.ToString.PadLeft(5, "0"c)
            .SchemeNameProprietary = "SEPA"
        End With

        ' The collection date comes from D5 and is shared by every group, so groups are told apart
        ' only by sequence type.
        Dim collectionDate As String = ExcelDebitIBAN_00.PaymentDate.ToString("yyyy-MM-dd")
        For Each row In ExcelDebitIBAN_01
            ' An empty column K counts as RCUR. Rows are then grouped by sequence type in order of
            ' first appearance.
            Dim sequenceType As String = If(row.DirectDebitType = String.Empty, "RCUR", row.DirectDebitType)
            Dim paymentInformation As PaymentInformation008 = objPain008File.PaymentInfo.FirstOrDefault(Function(p) p.PaymentTypeInfoSequenceType = sequenceType)
            If paymentInformation Is Nothing Then
                paymentInformation = New PaymentInformation008
                ' The count is taken before the Add, so the first group's index is "000". CPayID
                ' 42, KXP 7 and RCUR give "00004200007000", then the date as yyyyMMdd, then
                ' "RCUR".
                paymentInformation.PaymentInfoId = CPayID.ToString.PadLeft(6, "0"c) & KXP.ToString.PadLeft(5, "0"c) &
                                                   objPain008File.PaymentInfo.Count.ToString.PadLeft(3, "0"c) &
                                                   ExcelDebitIBAN_00.PaymentDate.ToString("yyyyMMdd") & sequenceType
                paymentInformation.PaymentMethod = "DD"
                paymentInformation.BatchBooking = "true"
                paymentInformation.PaymentTypeInfoServiceLevelCode = "SEPA"
                paymentInformation.PaymentTypeInfoLocalInstrumentCode = "CORE"
                paymentInformation.PaymentTypeInfoSequenceType = sequenceType
                paymentInformation.RequestedCollectionDate = collectionDate
                paymentInformation.CreditorName = If(ExcelDebitIBAN_00.CustomerName.Trim() = String.Empty, "NOTPROVIDED", ExcelDebitIBAN_00.CustomerName.Trim())
                ' D7 is the collecting company's account, so it is the creditor account, while
                ' each row's account is a debtor's.
                paymentInformation.CreditorAccount = ExcelDebitIBAN_00.DebitAccount
                paymentInformation.CreditorAgentBIC = "CRBAGRAAXXX"
                ' The scheme id comes from the row that opens the group, and column N of later
                ' rows in that group is not read. An empty N gives the initiating-party id.
                paymentInformation.CreditorSchemeId = If(row.CreditorId = String.Empty, CPayID.ToString.PadLeft(6, "0"c) & KXP.ToString.PadLeft(5, "0"c), row.CreditorId)
                paymentInformation.CreditorSchemeName = "SEPA"
                paymentInformation.ChargeBearer = "SLEV"
                objPain008File.PaymentInfo.Add(paymentInformation)
            End If

            Dim transaction As New DirectDebitTransactionInformation
            ' An empty reference stays "" in the instruction id, while the end-to-end id falls
            ' back to NOTPROVIDED.
            transaction.PaymentInstructionId = row.Reference
            transaction.PaymentEndToEndId = If(row.Reference = String.Empty, "NOTPROVIDED", row.Reference)
            transaction.InstructedAmount = row.Amount
            ' An empty mandate reference falls back to the row's reference, which may itself be
            ' empty.
            transaction.MandateId = If(row.MandateId = String.Empty, row.Reference, row.MandateId)
            ' A missing signature date becomes 1 January of the current year, as in DirectDebitIBANFile.
            transaction.DateOfSignature = If(row.MandateSignatureDate = String.Empty, Date.Now.Year.ToString() & "-01-01", CDate(row.MandateSignatureDate).ToString("yyyy-MM-dd"))
            transaction.AmendmentIndicator = "false"
            transaction.DebtorAgentBIC = "CRBAGRAAXXX"
            transaction.DebtorName = If(row.DebtorName = String.Empty, "NOTPROVIDED", row.DebtorName)
            ' Column B holds the account to be debited, so it becomes the debtor account whatever
            ' the property is named.
            transaction.DebtorAccount = row.CreditAccount
            transaction.PurposeCode = row.Purpose
            ' An empty column G gives the reason from column C as the remittance text.
            transaction.RemittanceInfo = If(row.RemittanceInfo = String.Empty, row.Reason, row.RemittanceInfo)
            paymentInformation.DirectDebitTxonInfo.Add(transaction)
        Next

        ' The name is set before saving, and ExcelDebitFile reads it after SaveFile returns.
        FileName = GetFileName("pain008")
        Return objPain008File.SaveFile()
    End Function
End Class

''' <summary>
''' A row of the IBAN debit sheet: the credit row's columns A to G, then H debtor name, I purpose,
''' J purpose category, K direct-debit type, L mandate reference, M mandate signature date, N
''' creditor identifier, O original mandate reference and P original creditor identifier.
''' </summary>
Public Class ExcelDebitIBAN_01
    Inherits ExcelCreditIBAN_01
    ''' <summary>
    ''' These have no default, so they are Nothing until set. VB's = treats Nothing as equal to "",
    ''' so the String.Empty tests in GetPain008 handle them like blank cells.
    ''' </summary>
    Property DebtorName As String
    Property Purpose As String
    Property PurposeCategory As String
    Property DirectDebitType As String
    Property MandateId As String
    Property MandateSignatureDate As String
    Property CreditorId As String
    Property OriginalMandateId As String
    Property OriginalCreditorId As String
End Class
