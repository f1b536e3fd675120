' Reads a credit-transfer spreadsheet into one header record and a list of detail rows, then
' writes those records out in one of three target formats. ProcessFile must run first. It loads
' the first worksheet from FileStream, checks the debit account in D7, fills ExcelCreditIBAN_00
' from column D and E8, and appends one ExcelCreditIBAN_01 per row from row 10 down. SaveFile then
' uses TargetFileType to pick a spreadsheet with local account numbers, a spreadsheet that keeps
' the IBANs, or a pain.001 XML file. ProcessFile reports errors through the inherited error fields
' instead of throwing, and reading and writing both reuse mCurrentRow as their row cursor.
Imports Aspose.Cells

Public Class ExcelCreditIBANFile
    Inherits File

    ''' <summary>
    ''' Header values from cells D1 to D8 and E8; it starts as an empty instance, so ProcessFile can
    ''' set its properties directly.
    ''' </summary>
    Private mExcelCreditIBAN_00 As New ExcelCreditIBAN_00
    Public Property ExcelCreditIBAN_00 As ExcelCreditIBAN_00
        Get
            Return mExcelCreditIBAN_00
        End Get
        Set(value As ExcelCreditIBAN_00)
            mExcelCreditIBAN_00 = value
        End Set
    End Property

    ''' <summary>
    ''' Detail rows in sheet order; ProcessFile only appends, so rows read by an earlier call stay
    ''' in the list.
    ''' </summary>
    Private mExcelCreditIBAN_01 As New List(Of ExcelCreditIBAN_01)
    Public Property ExcelCreditIBAN_01 As List(Of ExcelCreditIBAN_01)
        Get
            Return mExcelCreditIBAN_01
        End Get
        Set(value As List(Of ExcelCreditIBAN_01))
            mExcelCreditIBAN_01 = value
        End Set
    End Property

    Public Overrides Sub ProcessFile()
        Try
            ' The cursor stays at 1 if loading or the D7 check fails, and stays on the failing row
            ' if a detail row throws.
            mCurrentRow = 1

            Dim lWorkbook = Utils.File.LoadExcelFile(FileStream)
            Dim lWorksheet As Worksheet = lWorkbook.Worksheets(0)

            ' The debit account must pass the Greek IBAN check before anything else is read; on
            ' failure the method returns with a record-level error and the header stays unfilled.
            If Not IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, lWorksheet.Cells("D7").StringValue.Trim()) Then
                mErrorSeverity = TorroVel.ErrorSeverity.RecordError
                mErrorCode = 1
                mErrorMessage = "Cell D7 has an invalid account type."
                mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                Exit Sub
            End If

            ExcelCreditIBAN_00.CustomerCode = lWorksheet.Cells("D1").StringValue
            ExcelCreditIBAN_00.CustomerName = lWorksheet.Cells("D2").StringValue
            ExcelCreditIBAN_00.ReportName = lWorksheet.Cells("D3").StringValue
            ExcelCreditIBAN_00.Branch = lWorksheet.Cells("D4").StringValue
            ' PaymentDate is a Date, so the cell text is converted implicitly; text that is not a
            ' date throws and ends in the Critical branch below.
            ExcelCreditIBAN_00.PaymentDate = lWorksheet.Cells("D5").StringValue

            ' An empty creation date falls back to the current time; a non-empty one is converted
            ' like the payment date.
            If lWorksheet.Cells("D6").StringValue.Trim() <> String.Empty Then
                ExcelCreditIBAN_00.FileCreationDate = lWorksheet.Cells("D6").StringValue
            Else
                ExcelCreditIBAN_00.FileCreationDate = Date.Now
            End If

            ExcelCreditIBAN_00.DebitAccount = lWorksheet.Cells("D7").StringValue
            ' The "0" prefix turns an empty cell into "0", so a blank total becomes 0 instead of
            ' failing; a cell holding "125" becomes "0125", which converts to 125.
            ExcelCreditIBAN_00.TotalAmount = "0" & lWorksheet.Cells("D8").StringValue
            ExcelCreditIBAN_00.TotalExecAmount = "0" & lWorksheet.Cells("E8").StringValue

            ' Detail rows start at row 10 and stop at the first row whose column B is blank, so
            ' rows after a gap in column B are never read.
            mCurrentRow = 10
            Do While lWorksheet.Cells("B" & mCurrentRow).StringValue.Trim() <> String.Empty
                Dim lExcelCreditIBAN_01 = New ExcelCreditIBAN_01
                ' The same "0" prefix makes blank A, D and E cells read as 0 in the numeric
                ' fields.
                lExcelCreditIBAN_01.AA = "0" & lWorksheet.Cells("A" & mCurrentRow).StringValue.Trim()
                lExcelCreditIBAN_01.CreditAccount = lWorksheet.Cells("B" & mCurrentRow).StringValue.Trim()
                lExcelCreditIBAN_01.Reason = lWorksheet.Cells("C" & mCurrentRow).StringValue.Trim()
                lExcelCreditIBAN_01.Amount = "0" & lWorksheet.Cells("D" & mCurrentRow).StringValue.Trim()
                lExcelCreditIBAN_01.ExecAmount = "0" & lWorksheet.Cells("E" & mCurrentRow).StringValue.Trim()
                lExcelCreditIBAN_01.Reference = lWorksheet.Cells("F" & mCurrentRow).StringValue.Trim()
                lExcelCreditIBAN_01.RemittanceInfo = lWorksheet.Cells("G" & mCurrentRow).StringValue.Trim()

                ExcelCreditIBAN_01.Add(lExcelCreditIBAN_01)
                mCurrentRow += 1
            Loop

        Catch ex As Exception
            ' Any exception, including a failed cell conversion, is recorded as Critical with code
            ' 999; rows appended before the failure remain in the list.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = TorroVel.ErrorSeverity.Critical
        End Try
    End Sub

    Public Overrides Function SaveFile() As Byte()
        Dim lFileByteArray() As Byte = Nothing

        ' Target types other than these three match no case, and the method returns Nothing.
        Select Case TargetFileType
            Case FileType.ExcelCredit
                lFileByteArray = GetExcelCredit()
            Case FileType.ExcelCreditIBAN
                lFileByteArray = GetExcelCreditIBAN()
            Case FileType.Pain001
                lFileByteArray = GetPain001()
        End Select

        Return lFileByteArray
    End Function

    Private Function GetExcelCredit() As Byte()
        Dim lFileByteArray() As Byte

        ' The license file is applied on every call, before the new workbook is created.
        Dim lLicense As New Aspose.Cells.License()
        lLicense.SetLicense("Aspose.Cells.lic")

        Dim lNewWorkbook As New Aspose.Cells.Workbook
        Dim ms As System.IO.MemoryStream

        Dim lNewWorksheet As Aspose.Cells.Worksheet = lNewWorkbook.Worksheets(0)

        Utils.Excel.ExcelCreditCreateHeader(lNewWorksheet)
        lNewWorksheet.Cells("D1").PutValue(ExcelCreditIBAN_00.CustomerCode)
        lNewWorksheet.Cells("D2").PutValue(ExcelCreditIBAN_00.CustomerName)
        lNewWorksheet.Cells("D3").PutValue(ExcelCreditIBAN_00.ReportName)
        lNewWorksheet.Cells("D4").PutValue(ExcelCreditIBAN_00.Branch)
        lNewWorksheet.Cells("D5").PutValue(ExcelCreditIBAN_00.PaymentDate)
        lNewWorksheet.Cells("D6").PutValue(ExcelCreditIBAN_00.FileCreationDate)
        ' This layout converts the debit account and every credit account to local account numbers
        ' with GetLocalAccount, and it has no column G.
        lNewWorksheet.Cells("D7").PutValue(IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, ExcelCreditIBAN_00.DebitAccount))
        ' Totals are written as formulas over the detail rows, not copied from the input; with 3
        ' rows the end row is 3 + 9 = 12, giving =SUM(D10:D12).
        lNewWorksheet.Cells("D8").Formula = "=SUM(D10:D" & (ExcelCreditIBAN_01.Count + 9).ToString() & ")"
        lNewWorksheet.Cells("E8").Formula = "=SUM(E10:E" & (ExcelCreditIBAN_01.Count + 9).ToString() & ")"

        Utils.Excel.ExcelCreditCreateDetailsHeader(lNewWorksheet)
        ' Reuses the shared row cursor; after the loop it points one row past the last detail row.
        mCurrentRow = 10
        For Each exl In ExcelCreditIBAN_01
            lNewWorksheet.Cells("A" & mCurrentRow).PutValue(exl.AA)
            lNewWorksheet.Cells("B" & mCurrentRow).PutValue(IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, exl.CreditAccount))
            lNewWorksheet.Cells("C" & mCurrentRow).PutValue(exl.Reason)
            lNewWorksheet.Cells("D" & mCurrentRow).PutValue(exl.Amount)
            lNewWorksheet.Cells("E" & mCurrentRow).PutValue(exl.ExecAmount)
            lNewWorksheet.Cells("F" & mCurrentRow).PutValue(exl.Reference)

            ' Each detail row gets its own border, fill and font across A to F, for example
            ' A10:F10 for the first row.
            Dim lRange = String.Format("A{0}:F{0}", mCurrentRow.ToString())
            Utils.Excel.SetRangeBorder(lNewWorksheet, lRange, CellBorderType.Thin, "#000000")
            Utils.Excel.SetRangeBackgroundColor(lNewWorksheet, lRange, "#ffffcc")
            Utils.Excel.SetRangeFont(lNewWorksheet, lRange, "Courier New", 10, "#800000")

            mCurrentRow += 1
        Next
        lNewWorksheet.AutoFitColumns()

        ' SaveToStream returns the workbook as a MemoryStream, whose contents become the returned
        ' bytes.
        ms = lNewWorkbook.SaveToStream()

        lFileByteArray = ms.ToArray()

        Return lFileByteArray
    End Function

    ''' <summary>
    ''' Follows the same steps as GetExcelCredit, but keeps the accounts as read and puts the
    ''' remittance text in column G, so the styled range runs to G.
    ''' </summary>
    Private Function GetExcelCreditIBAN() As Byte()
        Dim lFileByteArray() As Byte

        Dim lLicense As New Aspose.Cells.License()
        lLicense.SetLicense("Aspose.Cells.lic")

        Dim lNewWorkbook As New Aspose.Cells.Workbook
        Dim ms As System.IO.MemoryStream

        Dim lNewWorksheet As Aspose.Cells.Worksheet = lNewWorkbook.Worksheets(0)

        Utils.Excel.ExcelCreditIBANCreateHeader(lNewWorksheet)
        lNewWorksheet.Cells("D1").PutValue(ExcelCreditIBAN_00.CustomerCode)
        lNewWorksheet.Cells("D2").PutValue(ExcelCreditIBAN_00.CustomerName)
        lNewWorksheet.Cells("D3").PutValue(ExcelCreditIBAN_00.ReportName)
        lNewWorksheet.Cells("D4").PutValue(ExcelCreditIBAN_00.Branch)
        lNewWorksheet.Cells("D5").PutValue(ExcelCreditIBAN_00.PaymentDate)
        lNewWorksheet.Cells("D6").PutValue(ExcelCreditIBAN_00.FileCreationDate)
        lNewWorksheet.Cells("D7").PutValue(ExcelCreditIBAN_00.DebitAccount)
        lNewWorksheet.Cells("D8").Formula = "=SUM(D10:D" & (ExcelCreditIBAN_01.Count + 9).ToString() & ")"
        lNewWorksheet.Cells("E8").Formula = "=SUM(E10:E" & (ExcelCreditIBAN_01.Count + 9).ToString() & ")"

        Utils.Excel.ExcelCreditIBANCreateDetailsHeader(lNewWorksheet)
        mCurrentRow = 10
        For Each exl In ExcelCreditIBAN_01
            lNewWorksheet.Cells("A" & mCurrentRow).PutValue(exl.AA)
            lNewWorksheet.Cells("B" & mCurrentRow).PutValue(exl.CreditAccount)
            lNewWorksheet.Cells("C" & mCurrentRow).PutValue(exl.Reason)
            lNewWorksheet.Cells("D" & mCurrentRow).PutValue(exl.Amount)
            lNewWorksheet.Cells("E" & mCurrentRow).PutValue(exl.ExecAmount)
            lNewWorksheet.Cells("F" & mCurrentRow).PutValue(exl.Reference)
            lNewWorksheet.Cells("G" & mCurrentRow).PutValue(exl.RemittanceInfo)

            Dim lRange = String.Format("A{0}:G{0}", mCurrentRow.ToString())
            Utils.Excel.SetRangeBorder(lNewWorksheet, lRange, CellBorderType.Thin, "#000000")
            Utils.Excel.SetRangeBackgroundColor(lNewWorksheet, lRange, "#ffffcc")
            Utils.Excel.SetRangeFont(lNewWorksheet, lRange, "Courier New", 10, "#800000")

            mCurrentRow += 1
        Next
        lNewWorksheet.AutoFitColumns()

        ms = lNewWorkbook.SaveToStream()

        lFileByteArray = ms.ToArray()

        Return lFileByteArray
    End Function

    ''' <summary>
    ''' Maps the records onto a pain.001 model: one group header, one payment information block for
    ''' the debit account, and one credit transfer per detail row. Pain001File then serializes it.
    ''' </summary>
    Private Function GetPain001() As Byte()
        Dim lPain001 As New Pain001File
        lPain001.SourceFileType = SourceFileType
        lPain001.TargetFileType = TargetFileType

        lPain001.GroupHeader = New GroupHeader001

        With lPain001.GroupHeader
            ' The message id joins fixed-width parts: for CPayID 42, KXP 7 and AA 1 it is "AMP" +
            ' "000042" + "00007" + the date as yyyyMMdd + "001". The file name below is built the
            ' same way.
            .MsgId = "AMP" & CPayID.ToString().PadLeft(6, "0"c) & KXP.ToString().PadLeft(5, "0"c) & Date.Now.ToString("yyyyMMdd") & AA.ToString().PadLeft(3, "0"c)
            .CreationDateTime = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            .NumberOfTxons = ExcelCreditIBAN_01.Count
            ' The control sum is the total read from cell D8, not the sum of the row amounts, so a
            ' sheet whose total disagrees with its rows carries that total through.
            .SumAmount = ExcelCreditIBAN_00.TotalAmount
            .GrpHdrOrgId = "AMP" & CPayID.ToString().PadLeft(6, "0"c)

        End With


        Dim lPaymentInformation As New PaymentInformation
        With lPaymentInformation
            .PaymentInfoId = "AMP" & KXP.ToString().PadLeft(5, "0"c) & ExcelCreditIBAN_00.DebitAccount
            ' The id keeps the trimmed debit account from index 12 onward and adds a yyMMddHHmmss
            ' timestamp; an account shorter than 12 characters makes Substring throw, and this
            ' method does not catch it.
            .PaymentInfoId = "AMP" & KXP.ToString().PadLeft(5, "0"c) & ExcelCreditIBAN_00.DebitAccount.Trim().Substring(12) & Date.Now.ToString("yyMMddHHmmss")
            .BatchBooking = "true"
            .RequestedExecutionDate = ExcelCreditIBAN_00.PaymentDate.ToString("yyyy-MM-dd")
            .DebtorOtherId = "NOTPROVIDED"
            ' A null or empty name falls back to "NOTPROVIDED"; a name of only spaces is kept as
            ' it is.
            If ExcelCreditIBAN_00.CustomerName Is Nothing OrElse ExcelCreditIBAN_00.CustomerName = String.Empty Then
                .DebtorName = "NOTPROVIDED"
            Else
                .DebtorName = ExcelCreditIBAN_00.CustomerName
            End If
            ' Unlike the name, the issuer is trimmed, so a value of only spaces passes the check
            ' and becomes an empty string.
            If ExcelCreditIBAN_00.ReportName Is Nothing OrElse ExcelCreditIBAN_00.ReportName = String.Empty Then
                .DebtorIssuer = "NOTPROVIDED"
            Else
                .DebtorIssuer = ExcelCreditIBAN_00.ReportName.Trim()
            End If
            .DebtorAccount = ExcelCreditIBAN_00.DebitAccount.Trim()
            For Each exl In ExcelCreditIBAN_01
                Dim lCreditTransferTransInfo As New CreditTransferTransInfo
                lCreditTransferTransInfo.EndToEndId = "NOTPROVIDED"
                lCreditTransferTransInfo.Amount = exl.Amount
                ' Every transfer gets the same fixed creditor agent code and placeholder values;
                ' only the amount, account, purpose and remittance text vary per row.
                lCreditTransferTransInfo.CreditorAgentBICCode = "CRBAGRAAXXX"
                lCreditTransferTransInfo.CreditorName = "NOTPROVIDED"
                lCreditTransferTransInfo.OrgIdOther = "NOTPROVIDED"
                lCreditTransferTransInfo.CreditAccount = exl.CreditAccount
                lCreditTransferTransInfo.PurposeCode = Utils.Excel.GetExcelPaymentType(ExcelPaymentType)
                If exl.RemittanceInfo Is Nothing OrElse exl.RemittanceInfo = String.Empty Then
                    ' The reason is forced to exactly 20 characters, padded with spaces or cut.
                    lCreditTransferTransInfo.RemittanceInfo = exl.Reason.PadRight(20, " "c).Substring(0, 20)
                Else
                    lCreditTransferTransInfo.RemittanceInfo = exl.Reason.PadRight(20, " "c).Substring(0, 20)
                    ' The extra text is padded to 140 and cut to 120, so the combined field is 140
                    ' characters: reason "Rent" with text "Inv 5" gives "Rent" plus 16 spaces,
                    ' then "Inv 5" plus 115 spaces.
                    lCreditTransferTransInfo.RemittanceInfo += exl.RemittanceInfo.PadRight(140, " "c).Substring(0, 120)
                End If


                .CreditTransferTransInfo.Add(lCreditTransferTransInfo)
            Next
        End With
        lPain001.PaymentInformation.Add(lPaymentInformation)


        Dim lFileName As String = String.Empty
        lFileName += "AMP"
        lFileName += CPayID.ToString().PadLeft(6, "0"c)
        lFileName += KXP.ToString().PadLeft(5, "0"c)
        lFileName += Date.Now.ToString("yyyyMMdd")
        lFileName += AA.ToString().PadLeft(3, "0"c)
        lFileName += "_pain001.xml"
        ' FileName is set on this object, not on lPain001, so the caller reads the output name
        ' from here.
        FileName = lFileName

        Dim lFileByteArray() As Byte = lPain001.SaveFile()

        Return lFileByteArray
    End Function

End Class

''' <summary>
''' Header record read from cells D1 to D8 and E8; dates and amounts are typed, so cell text is
''' converted when it is assigned.
''' </summary>
Public Class ExcelCreditIBAN_00
    Property CustomerCode As String
    Property CustomerName As String
    Property ReportName As String
    Property Branch As String
    Property PaymentDate As Date
    Property FileCreationDate As Date
    Property DebitAccount As String
    Property TotalAmount As Double
    Property TotalExecAmount As Double
End Class

''' <summary>
''' One detail row, read from columns A to G of a sheet row from row 10 down.
''' </summary>
Public Class ExcelCreditIBAN_01
    Property AA As Integer
    Property CreditAccount As String
    Property Reason As String
    Property Amount As Double
    Property ExecAmount As Double
    Property Reference As String
    Property RemittanceInfo As String
End Class
