Imports Aspose.Cells

''' <summary>
''' Reads the DIAS IBAN transfer sheet that ExcelDIASIBANCreateHeader and
''' ExcelDIASIBANCreateDetailsHeader lay out (header block C1:D10, captions on row 11, rows from 12)
''' and writes it back as the same sheet or as a pain.001 file.
''' </summary>
Public Class ExcelDIASIBANFile
    Inherits File

    ''' <summary>
    ''' ProcessFile fills these and both writers read them. ExcelDIASIBAN_00 holds the header block,
    ''' and each ExcelDIASIBAN_01 entry is one detail row.
    ''' </summary>
    Public Property ExcelDIASIBAN_00 As New ExcelDIASIBAN_00
    Public Property ExcelDIASIBAN_01 As New List(Of ExcelDIASIBAN_01)

    Public Overrides Sub ProcessFile()
        Try
            mCurrentRow = 1
            Dim lWorksheet As Worksheet = Utils.File.LoadExcelFile(FileStream).Worksheets(0)
            ' Every cell is read as trimmed text. The numeric and date fields get their values
            ' from that text by VB's implicit conversion.
            Dim cell = Function(name As String) lWorksheet.Cells(name).StringValue.Trim()

            ' The debit IBAN in D5 is checked first. If it fails, the sub leaves before any cell
            ' is copied, so the header keeps its defaults and no rows are read.
            If Not IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, cell("D5")) Then
                mErrorSeverity = TorroVel.ErrorSeverity.RecordError
                mErrorCode = 1
                mErrorMessage = "Cell D5 has an invalid account type."
                mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                Exit Sub
            End If
            With ExcelDIASIBAN_00
                .CustomerCode = cell("D1")
                .CustomerName = cell("D2")
                .PaymentDate = cell("D3")
                ' An empty D4 gives the current time. Any other text must parse as a date, or the
                ' catch below marks the file Critical.
                .FileCreationDate = If(cell("D4") = String.Empty, Date.Now, CDate(cell("D4")))
                .DebitAccount = cell("D5")
                .DebtorReason = cell("D6")
                .ChargeType = cell("D7")
                .Currency = cell("D8")
                .FileNumber = cell("D9")
                ' Prefixing "0" lets an empty cell convert to 0: "" gives "0", and "125.50" gives
                ' "0125.50", which is still 125.5.
                .TotalAmount = "0" & cell("D10")
            End With

            ' mCurrentRow is the loop's row counter, so after an exception it holds the row that
            ' failed. Reading stops at the first empty column B, so rows below a gap are not read.
            mCurrentRow = 12
            Do While cell("B" & mCurrentRow) <> String.Empty
                Dim row As New ExcelDIASIBAN_01
                ' This makes one trimmed value per column A to K, index 0 to 10 in that order.
                Dim values() As String = "ABCDEFGHIJK".Select(Function(c) cell(c & mCurrentRow)).ToArray()
                row.AA = "0" & values(0)
                row.CreditAccount = values(1)
                row.Amount = "0" & values(2)
                row.Reference = values(3)
                row.RemittanceInfo = values(4)
                row.Reason = values(5)
                row.FeeIndicator = values(6)
                row.TaskIndicator = values(7)
                row.BeneficiaryName = values(8)
                row.PaymentStatus = values(9)
                row.RejectionReason = values(10)
                ExcelDIASIBAN_01.Add(row)
                mCurrentRow += 1
            Loop
        Catch ex As Exception
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = TorroVel.ErrorSeverity.Critical
        End Try
    End Sub

    Public Overrides Function SaveFile() As Byte()
        Dim lFileByteArray() As Byte = Nothing
        ' Any other target type returns Nothing.
        Select Case TargetFileType
            Case FileType.ExcelDIASIBAN
                lFileByteArray = GetExcelDIASIBAN()
            Case FileType.Pain001
                lFileByteArray = GetPain001()
        End Select
        Return lFileByteArray
    End Function

    ''' <summary>The sheet again, laid out by the DIAS header builders, with D10 summing column C.</summary>
    Friend Function GetExcelDIASIBAN() As Byte()
        ' The license is loaded from the file named Aspose.Cells.lic before the workbook is built.
        Dim license As New License()
        license.SetLicense("Aspose.Cells.lic")

        Dim mWb As New Workbook()
        Dim mWs As Worksheet = mWb.Worksheets(0)
        ' The captions are laid out first, and the header values and rows are put in afterwards.
        Utils.Excel.ExcelDIASIBANCreateHeader(mWs)
        Utils.Excel.ExcelDIASIBANCreateDetailsHeader(mWs)
        With ExcelDIASIBAN_00
            mWs.Cells("D1").PutValue(.CustomerCode)
            mWs.Cells("D2").PutValue(.CustomerName)
            mWs.Cells("D3").PutValue(.PaymentDate)
            mWs.Cells("D4").PutValue(.FileCreationDate)
            mWs.Cells("D5").PutValue(.DebitAccount)
            mWs.Cells("D6").PutValue(.DebtorReason)
            mWs.Cells("D7").PutValue(.ChargeType)
            mWs.Cells("D8").PutValue(.Currency)
            mWs.Cells("D9").PutValue(.FileNumber)
        End With
        ' The total is a formula over the rows written, not the stored TotalAmount. With 3 rows
        ' filling C12 to C14, D10 holds =SUM(C12:C14).
        mWs.Cells("D10").Formula = "=SUM(C12:C" & ExcelDIASIBAN_01.Count() + 11 & ")"

        mCurrentRow = 12
        For Each row In ExcelDIASIBAN_01
            Dim values() As Object = {row.AA, row.CreditAccount, row.Amount, row.Reference, row.RemittanceInfo, row.Reason,
                                      row.FeeIndicator, row.TaskIndicator, row.BeneficiaryName, row.PaymentStatus, row.RejectionReason}
            For column As Integer = 0 To 10
                ' Column index 0 gives A and 10 gives K, matching the order of values.
                mWs.Cells(ChrW(AscW("A"c) + column) & mCurrentRow).PutValue(values(column))
            Next
            Dim mRange As String = String.Format("A{0}:K{0}", mCurrentRow)
            Utils.Excel.SetRangeBorder(mWs, mRange, CellBorderType.Thin, "#000000")
            Utils.Excel.SetRangeFont(mWs, mRange, "Courier New", 10, "#800000")
            mCurrentRow += 1
        Next
        ' Widths are fitted once all rows are in, so they follow the longest value.
        mWs.AutoFitColumns()

        Return mWb.SaveToStream().ToArray()
    End Function

    ''' <summary>
    ''' One payment group per interbank fee indicator (column G, the group's charge bearer); D7
    ''' gives the batch booking and column H the purpose, through the Utils.Pain indicator helpers.
    ''' The creditor agent's BIC follows the bank code inside each credit IBAN.
    ''' </summary>
    Private Function GetPain001() As Byte()
        Dim lPain001 As New Pain001File
        lPain001.SourceFileType = SourceFileType
        lPain001.TargetFileType = TargetFileType
        With lPain001.GroupHeader
            ' The message id and organisation id are built from CPayID, KXP and AA, as
            ' EVRIVIKPain001.NewPain001 builds them. TargetFileType is this file's own, which is
            ' Pain001 on this path.
            .MsgId = Utils.EVRIVIK.CreateMessageId(CPayID, KXP, AA)
            .CreationDateTime = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            .NumberOfTxons = ExcelDIASIBAN_01.Count
            ' The group total comes from cell D10 as read, as the credit sheets take D8.
            .SumAmount = ExcelDIASIBAN_00.TotalAmount
            .GrpHdrOrgId = "AMP" & CPayID.ToString().PadLeft(6, "0"c)
        End With

        ' D7 is a header value, so the batch booking is worked out once and shared by every group.
        ' An empty result falls back to "true" below.
        Dim batchBooking As String = Utils.Pain.GetPain002ChargeTypeFromCharacter(ExcelDIASIBAN_00.ChargeType).ToLower()
        For Each row In ExcelDIASIBAN_01
            Dim chargeBearer As String = Utils.Pain.GetPain002FeesFromIndicatorCharacter(row.FeeIndicator)
            ' Rows are grouped by the charge bearer that column G maps to, in order of first
            ' appearance. Indicators x, y, x give two groups, the first holding rows 1 and 3. A
            ' group without a bearer keeps ChargeBearer Nothing, which the lookup reads as "", so
            ' rows with no bearer still share one group.
            Dim group As PaymentInformation = lPain001.PaymentInformation.FirstOrDefault(Function(p) If(p.ChargeBearer, "") = chargeBearer)
            If group Is Nothing Then
                group = New PaymentInformation
                ' The id joins "AMP", KXP in 5 digits, D5 from its 13th character on (the last 15
                ' of a 27-character IBAN), the file number in 3 digits and the group index in 2.
                ' The count is taken before the Add, so the first group gets 00.
                group.PaymentInfoId = "AMP" & KXP.ToString().PadLeft(5, "0"c) & ExcelDIASIBAN_00.DebitAccount.Substring(12) &
                                      ExcelDIASIBAN_00.FileNumber.PadLeft(3, "0"c) & lPain001.PaymentInformation.Count.ToString.PadLeft(2, "0"c)
                group.BatchBooking = If(batchBooking = String.Empty, "true", batchBooking)
                ' Every group takes the payment date from D3 and the debtor details from the
                ' header, so groups differ only in id and charge bearer.
                group.RequestedExecutionDate = ExcelDIASIBAN_00.PaymentDate.ToString("yyyy-MM-dd")
                group.DebtorOtherId = "NOTPROVIDED"
                group.DebtorName = If(ExcelDIASIBAN_00.CustomerName = String.Empty, "NOTPROVIDED", ExcelDIASIBAN_00.CustomerName)
                group.DebtorIssuer = If(ExcelDIASIBAN_00.DebtorReason = String.Empty, "NOTPROVIDED", ExcelDIASIBAN_00.DebtorReason)
                group.DebtorAccount = ExcelDIASIBAN_00.DebitAccount
                If chargeBearer <> String.Empty Then group.ChargeBearer = chargeBearer
                lPain001.PaymentInformation.Add(group)
            End If

            Dim transaction As New CreditTransferTransInfo
            transaction.EndToEndId = If(row.Reference = String.Empty, "NOTPROVIDED", row.Reference)
            transaction.Amount = row.Amount
            ' Characters 5 to 7 of the credit IBAN, the bank code, are parsed as an integer for
            ' the BIC lookup, so "GR16011..." gives 11. A shorter or non-numeric account throws
            ' here, and this function catches nothing.
            transaction.CreditorAgentBICCode = Utils.Pain.GetBICCode(CInt(row.CreditAccount.Substring(4, 3)))
            transaction.CreditorName = If(row.BeneficiaryName = String.Empty, "NOTPROVIDED", row.BeneficiaryName)
            transaction.OrgIdOther = "NOTPROVIDED"
            transaction.CreditAccount = row.CreditAccount
            ' The purpose code comes from column H through the task-indicator helper.
            transaction.PurposeCode = Utils.Pain.GetPain002TaskIndicatorFromCharacter(row.TaskIndicator)
            ' The reason is padded or cut to 20 characters. A non-blank message adds its first 120
            ' characters, padded with spaces when shorter, the same text EVRIVIKPain001.Remittance
            ' builds.
            transaction.RemittanceInfo = row.Reason.PadRight(20, " "c).Substring(0, 20)
            If row.RemittanceInfo <> String.Empty Then transaction.RemittanceInfo &= row.RemittanceInfo.PadRight(140, " "c).Substring(0, 120)
            group.CreditTransferTransInfo.Add(transaction)
        Next

        FileName = GetFileName("pain001")
        ' The group header keeps the totals set above. This function sets no per-group count or
        ' sum before saving.
        Return lPain001.SaveFile()
    End Function
End Class

''' <summary>The header block: D1 to D10.</summary>
Public Class ExcelDIASIBAN_00
    Property CustomerCode As String = String.Empty
    Property CustomerName As String = String.Empty
    ''' <summary>
    ''' This is set from D3's text by implicit conversion and written to pain.001 as yyyy-MM-dd.
    ''' </summary>
    Property PaymentDate As Date
    Property FileCreationDate As Date
    Property DebitAccount As String = String.Empty
    Property DebtorReason As String = String.Empty
    ''' <summary>D7, the charging mode of intra-bank transfers: 1 batch booking, 2 one by one.</summary>
    Property ChargeType As String = String.Empty
    Property Currency As String = String.Empty
    Property FileNumber As String = String.Empty
    ''' <summary>
    ''' This is D10 as read, and the pain.001 group header takes its total from here.
    ''' </summary>
    Property TotalAmount As Double
End Class

''' <summary>A row from 12: columns A to K.</summary>
Public Class ExcelDIASIBAN_01
    ''' <summary>
    ''' This comes from column A through "0" &amp; text, so an empty cell gives 0.
    ''' </summary>
    Property AA As Integer
    Property CreditAccount As String = String.Empty
    Property Amount As Double
    Property Reference As String = String.Empty
    Property RemittanceInfo As String = String.Empty
    Property Reason As String = String.Empty
    Property FeeIndicator As String = String.Empty
    Property TaskIndicator As String = String.Empty
    Property BeneficiaryName As String = String.Empty
    Property PaymentStatus As String = String.Empty
    Property RejectionReason As String = String.Empty
End Class
