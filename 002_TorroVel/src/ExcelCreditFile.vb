' Converts a single-sheet credit workbook into an in-memory header record plus a list of detail
' rows, then writes those records back out in one of three target formats. ProcessFile must run
' first: it reads fixed header cells D1 to E8, then detail rows from row 10 onward, into
' ExcelCredit_00 and the ExcelCredit_01 list. SaveFile then picks a writer by TargetFileType.
' GetExcelCredit rebuilds the same workbook layout, GetExcelCreditIBAN does the same with accounts
' turned into IBANs, and GetPain001 maps the records onto a Pain001File. Errors are reported
' through the inherited error fields instead of being thrown.
Imports System.IO
Imports System.Linq
Imports Aspose.Cells
Imports System.Drawing
Imports System.Resources

''' <summary>
''' Holds the parsed contents of one credit workbook between ProcessFile and SaveFile, using the
''' inherited stream, file type, error fields and row cursor.
''' </summary>
Public Class ExcelCreditFile
 Inherits File

#Region " Properties "
 Private mExcelCredit_00 As ExcelCredit_00
 Public Property ExcelCredit_00() As ExcelCredit_00
  Get
   Return Me.mExcelCredit_00
  End Get
  Set(ByVal value As ExcelCredit_00)
   Me.mExcelCredit_00 = value
  End Set
 End Property

 Private mExcelCredit_01 As List(Of ExcelCredit_01)
 Public Property ExcelCredit_01() As List(Of ExcelCredit_01)
  Get
   Return Me.mExcelCredit_01
  End Get
  Set(ByVal value As List(Of ExcelCredit_01))
   Me.mExcelCredit_01 = value
  End Set
 End Property
#End Region

#Region " Constructors "
 ''' <summary>
 ''' Both collections are created up front, so ProcessFile can call Add directly and the writers can
 ''' loop over an empty list if nothing was parsed.
 ''' </summary>
 Public Sub New()
  Me.mExcelCredit_00 = New ExcelCredit_00
  Me.mExcelCredit_01 = New List(Of ExcelCredit_01)
 End Sub
#End Region

#Region " Methods "
 ''' <summary>
 ''' Reads sheet 0 of the loaded workbook; any exception, including an empty or unparsable D5 date,
 ''' is caught below and reported as critical.
 ''' </summary>
 Public Overrides Sub ProcessFile()
  Try

   Me.mCurrentRow = 1
   Dim mWb As Workbook = Utils.File.LoadExcelFile(Me.FileStream)
   Dim mws As Worksheet
   mws = mWb.Worksheets(0)

   ' Incorrect keymap account
   If Not Utils.Validation.ValidateLocalAccount(mws.Cells("D7").StringValue.Trim()) Then
    Me.mErrorSeverity = ErrorSeverity.RecordError
    Me.mErrorCode = 1
    Me.mErrorMessage = "Cell D7 has an invalid account type."
    Me.mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
    Exit Sub
   End If

   Me.ExcelCredit_00.CustomerCode = mws.Cells("D1").StringValue
   Me.ExcelCredit_00.CustomerName = mws.Cells("D2").StringValue
   Me.ExcelCredit_00.ReportName = mws.Cells("D3").StringValue
   Me.ExcelCredit_00.Branch = mws.Cells("D4").StringValue
   Me.ExcelCredit_00.PaymentDate = CDate(mws.Cells("D5").StringValue)
   If Not mws.Cells("D6").StringValue.Trim() = String.Empty Then
    Me.ExcelCredit_00.FileCreationDate = CDate(mws.Cells("D6").StringValue)
   Else
    Me.ExcelCredit_00.FileCreationDate = Date.Now
   End If
   Me.ExcelCredit_00.DebitAccount = mws.Cells("D7").StringValue.Trim()
   ' Prefixing "0" lets an empty cell parse as zero: "" becomes "0" giving 0, and "12.5" becomes
   ' "012.5" giving 12.5.
   Me.ExcelCredit_00.TotalAmount = CDbl("0" & mws.Cells("D8").StringValue)
   Me.ExcelCredit_00.TotalExecAmount = CDbl("0" & mws.Cells("E8").StringValue)

   ' Detail rows start at row 10, below the header block and the details header on rows 8 and 9.
   Me.mCurrentRow = 10
   Dim mExcelCredit_01 As ExcelCredit_01

   ' Column B drives the loop, so the first row with a blank B ends the list even if rows after it
   ' hold data.
   While Not mws.Cells("B" & mCurrentRow).StringValue.Trim() = String.Empty
    mExcelCredit_01 = New ExcelCredit_01

    mExcelCredit_01.AA = CInt("0" & mws.Cells("A" & mCurrentRow).StringValue.Trim())
    mExcelCredit_01.CreditAccount = mws.Cells("B" & mCurrentRow).StringValue.Trim()
    mExcelCredit_01.Reason = mws.Cells("C" & mCurrentRow).StringValue.Trim()
    mExcelCredit_01.Amount = CDbl("0" & mws.Cells("D" & mCurrentRow).StringValue.Trim())
    mExcelCredit_01.ExecAmount = CDbl("0" & mws.Cells("E" & mCurrentRow).StringValue.Trim())
    mExcelCredit_01.Reference = mws.Cells("F" & mCurrentRow).StringValue.Trim()

    Me.ExcelCredit_01.Add(mExcelCredit_01)

    mCurrentRow = mCurrentRow + 1
   End While

  Catch ex As Exception
   Me.mErrorCode = 999
   Me.mErrorMessage = ex.Message
   Me.mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
   Me.mErrorSeverity = ErrorSeverity.Critical
  End Try
 End Sub

 ''' <summary>
 ''' Returns Nothing for any target type other than the three handled here.
 ''' </summary>
 Public Overrides Function SaveFile() As Byte()

  Dim mBytes() As Byte = Nothing
  Select Case Me.TargetFileType
  Case FileType.ExcelCredit
   mBytes = Me.GetExcelCredit()
  Case FileType.ExcelCreditIBAN
   mBytes = Me.GetExcelCreditIBAN()
  Case FileType.Pain001
   mBytes = Me.GetPain001()
  End Select

  Return mBytes
 End Function

 ''' <summary>
 ''' Sets the Aspose.Cells license from the named file before building a new workbook, then lays out
 ''' header and detail cells at the same addresses ProcessFile reads.
 ''' </summary>
 Private Function GetExcelCredit() As Byte()
  Dim license As New License()
  license.SetLicense("Aspose.Cells.lic")

  Dim mWb As New Workbook()
  Dim mWs As Worksheet
  mWs = mWb.Worksheets(0)

  Utils.Excel.ExcelCreditCreateHeader(mWs)

  mWs.Cells("D1").PutValue(Me.ExcelCredit_00.CustomerCode)
  mWs.Cells("D2").PutValue(Me.ExcelCredit_00.CustomerName)
  mWs.Cells("D3").PutValue(Me.ExcelCredit_00.ReportName)
  mWs.Cells("D4").PutValue(Me.ExcelCredit_00.Branch)
  mWs.Cells("D5").PutValue(Me.ExcelCredit_00.PaymentDate)
  mWs.Cells("D6").PutValue(Me.ExcelCredit_00.FileCreationDate)
  mWs.Cells("D7").PutValue(Me.ExcelCredit_00.DebitAccount)

  ' Totals are rebuilt as formulas over the written rows, not copied from TotalAmount. Because +
  ' binds tighter than &, the row arithmetic runs first: with 3 records the formula is
  ' "=SUM(D10:D12)".
  mWs.Cells("D8").Formula = "=SUM(D10:D" & Me.ExcelCredit_01.Count() + 9 & ")"
  mWs.Cells("E8").Formula = "=SUM(E10:E" & Me.ExcelCredit_01.Count() + 9 & ")"

  Utils.Excel.ExcelCreditCreateDetailsHeader(mWs)

  ' The inherited row cursor is reused as the output row, starting at the same row 10 the parser
  ' reads from.
  Me.mCurrentRow = 10
  For Each mExcelCredit_01 As ExcelCredit_01 In Me.ExcelCredit_01
   mWs.Cells("A" & mCurrentRow).PutValue(mExcelCredit_01.AA)
   mWs.Cells("B" & mCurrentRow).PutValue(mExcelCredit_01.CreditAccount)
   mWs.Cells("C" & mCurrentRow).PutValue(mExcelCredit_01.Reason)
   mWs.Cells("D" & mCurrentRow).PutValue(mExcelCredit_01.Amount)
   mWs.Cells("E" & mCurrentRow).PutValue(mExcelCredit_01.ExecAmount)
   mWs.Cells("F" & mCurrentRow).PutValue(mExcelCredit_01.Reference)

   ' Each data row gets a thin black border, a pale fill and a dark red Courier New font across
   ' columns A to F.
   Dim mRange As String = String.Format("A{0}:F{0}", mCurrentRow.ToString)
   Utils.Excel.SetRangeBorder(mWs, mRange, CellBorderType.Thin, "#000000")
   Utils.Excel.SetRangeBackgroundColor(mWs, mRange, "#ffffcc")

   Utils.Excel.SetRangeFont(mWs, mRange, "Courier New", 10, "#800000")

   mCurrentRow = mCurrentRow + 1
  Next
  ' Column widths are fitted only after every row is written, so they account for all values.
  mWs.AutoFitColumns()

  Dim mMsWb As IO.MemoryStream = mWb.SaveToStream()
  Dim mBytes() As Byte = mMsWb.ToArray()

  Return mBytes
 End Function

 ''' <summary>
 ''' Same layout as GetExcelCredit, but the debit and credit accounts are passed through IbanUtils
 ''' with the GR country mode before they are written.
 ''' </summary>
 Private Function GetExcelCreditIBAN() As Byte()
  Dim license As New License()
  license.SetLicense("Aspose.Cells.lic")

  Dim mWb As New Workbook()
  Dim mWs As Worksheet
  mWs = mWb.Worksheets(0)

  Utils.Excel.ExcelCreditIBANCreateHeader(mWs)

  mWs.Cells("D1").PutValue(Me.ExcelCredit_00.CustomerCode)
  mWs.Cells("D2").PutValue(Me.ExcelCredit_00.CustomerName)
  mWs.Cells("D3").PutValue(Me.ExcelCredit_00.ReportName)
  mWs.Cells("D4").PutValue(Me.ExcelCredit_00.Branch)
  mWs.Cells("D5").PutValue(Me.ExcelCredit_00.PaymentDate)
  mWs.Cells("D6").PutValue(Me.ExcelCredit_00.FileCreationDate)
  mWs.Cells("D7").PutValue(IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, Me.ExcelCredit_00.DebitAccount))

  mWs.Cells("D8").Formula = "=SUM(D10:D" & Me.ExcelCredit_01.Count() + 9 & ")"
  mWs.Cells("E8").Formula = "=SUM(E10:E" & Me.ExcelCredit_01.Count() + 9 & ")"

  Utils.Excel.ExcelCreditIBANCreateDetailsHeader(mWs)

  Me.mCurrentRow = 10
  For Each mExcelCredit_01 As ExcelCredit_01 In Me.ExcelCredit_01
   mWs.Cells("A" & mCurrentRow).PutValue(mExcelCredit_01.AA)
   mWs.Cells("B" & mCurrentRow).PutValue(IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, mExcelCredit_01.CreditAccount))
   mWs.Cells("C" & mCurrentRow).PutValue(mExcelCredit_01.Reason)
   mWs.Cells("D" & mCurrentRow).PutValue(mExcelCredit_01.Amount)
   mWs.Cells("E" & mCurrentRow).PutValue(mExcelCredit_01.ExecAmount)
   mWs.Cells("F" & mCurrentRow).PutValue(mExcelCredit_01.Reference)
   ' An empty column G is written so each row's formatting range runs from A to G.
   mWs.Cells("G" & mCurrentRow).PutValue(String.Empty)

   Dim mRange As String = String.Format("A{0}:G{0}", mCurrentRow.ToString)
   Utils.Excel.SetRangeBorder(mWs, mRange, CellBorderType.Thin, "#000000")
   Utils.Excel.SetRangeBackgroundColor(mWs, mRange, "#ffffcc")

   Utils.Excel.SetRangeFont(mWs, mRange, "Courier New", 10, "#800000")

   mCurrentRow = mCurrentRow + 1
  Next
  mWs.AutoFitColumns()

  Dim mMsWb As IO.MemoryStream = mWb.SaveToStream()
  Dim mBytes() As Byte = mMsWb.ToArray()

  Return mBytes
 End Function

 ''' <summary>
 ''' Builds a Pain001File with one group header and one payment information block holding one credit
 ''' transfer per detail row. It returns that file's own serialized bytes.
 ''' </summary>
 Private Function GetPain001() As Byte()
  Dim mPain001File As New Pain001File()
  mPain001File.SourceFileType = Me.SourceFileType
  mPain001File.TargetFileType = Me.TargetFileType

  mPain001File.GroupHeader = New GroupHeader001
  With mPain001File.GroupHeader
   ' The message id concatenates "AMP", CPayID padded to 6 digits, KXP padded to 5, today's
   ' yyyyMMdd, AA padded to 3 and "C". For example, CPayID 42, KXP 7 and AA 1 give "AMP000042" +
   ' "00007" + date + "001" + "C". PadLeft never shortens longer values.
   .MsgId = "AMP" & Me.CPayID.ToString.PadLeft(6, "0"c) & KXP.ToString().PadLeft(5, "0"c) & Date.Now.ToString("yyyyMMdd") & AA.ToString().PadLeft(3, "0"c) & "C"
   ' The T is not a date format specifier, so it is copied literally between the date and time
   ' parts. Date.Now is read separately here, in the message id and in the payment info id, so the
   ' three stamps can differ by a tick.
   .CreationDateTime = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
   .NumberOfTxons = Me.ExcelCredit_01.Count()
   ' The summed amount is the D8 value read by ProcessFile, while each transaction below takes its
   ' own row Amount.
   .SumAmount = mExcelCredit_00.TotalAmount
   .GrpHdrOrgId = "AMP" & Me.CPayID.ToString.PadLeft(6, "0"c)
  End With

  Dim mPaymentInformation As New PaymentInformation
  ' The payment info id joins "AMP", KXP padded to 5 digits, the raw debit account and a
  ' yyMMddHHmmss timestamp.
  mPaymentInformation.PaymentInfoId = "AMP" & KXP.ToString().PadLeft(5, "0"c) & Me.ExcelCredit_00.DebitAccount & Date.Now.ToString("yyMMddHHmmss")
  mPaymentInformation.BatchBooking = "true"
  mPaymentInformation.RequestedExecutionDate = Me.ExcelCredit_00.PaymentDate.ToString("yyyy-MM-dd")
  mPaymentInformation.DebtorOtherId = "NOTPROVIDED"
  ' Nothing and empty names both fall back to the literal "NOTPROVIDED". The issuer below follows
  ' the same rule, but trims the report name it uses.
  If Not Me.ExcelCredit_00.CustomerName Is Nothing AndAlso Not Me.ExcelCredit_00.CustomerName = String.Empty Then
   mPaymentInformation.DebtorName = Me.ExcelCredit_00.CustomerName
  Else
   mPaymentInformation.DebtorName = "NOTPROVIDED"
  End If
  If Not Me.ExcelCredit_00.ReportName Is Nothing AndAlso Not Me.ExcelCredit_00.ReportName = String.Empty Then
   mPaymentInformation.DebtorIssuer = Me.ExcelCredit_00.ReportName.Trim()
  Else
   mPaymentInformation.DebtorIssuer = "NOTPROVIDED"
  End If
  mPaymentInformation.DebtorAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, Me.ExcelCredit_00.DebitAccount)

  For Each mExcelCredit_01 As ExcelCredit_01 In Me.ExcelCredit_01
   Dim mCreditTransferTransInfo As New CreditTransferTransInfo()
   mCreditTransferTransInfo.EndToEndId = "NOTPROVIDED"
   mCreditTransferTransInfo.Amount = mExcelCredit_01.Amount
   mCreditTransferTransInfo.CreditorAgentBICCode = "CRBAGRAAXXX"
   mCreditTransferTransInfo.CreditorName = "NOTPROVIDED"
   mCreditTransferTransInfo.OrgIdOther = "NOTPROVIDED"
   mCreditTransferTransInfo.CreditAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, mExcelCredit_01.CreditAccount)
   ' The purpose code comes from the inherited ExcelPaymentType, so every transaction in the file
   ' gets the same code.
   mCreditTransferTransInfo.PurposeCode = Utils.Excel.GetExcelPaymentType(Me.ExcelPaymentType)
   ' The reason is right-padded with spaces to 140 characters, and a missing reason becomes 140
   ' spaces. PadRight does not cut a longer reason.
   If Not mExcelCredit_01.Reason Is Nothing AndAlso Not mExcelCredit_01.Reason = String.Empty Then
    mCreditTransferTransInfo.RemittanceInfo = mExcelCredit_01.Reason.PadRight(140, " "c)
   Else
    mCreditTransferTransInfo.RemittanceInfo = New String(" "c, 140)
   End If
   mPaymentInformation.CreditTransferTransInfo.Add(mCreditTransferTransInfo)
  Next
  mPain001File.PaymentInformation.Add(mPaymentInformation)
  ' The file name is set before serialization, using "pain001" as its argument to GetFileName.
  Me.FileName = Me.GetFileName("pain001")
  Dim mBytes() As Byte = mPain001File.SaveFile()

  Return mBytes
 End Function
#End Region
End Class

''' <summary>
''' Header values of one credit workbook, filled from cells D1 to D8 and E8 by ProcessFile and
''' written back to the same cells by the Excel writers.
''' </summary>
Public Class ExcelCredit_00
#Region " Properties "
 Private mCustomerCode As String
 Public Property CustomerCode() As String
  Get
   Return Me.mCustomerCode
  End Get
  Set(ByVal value As String)
   Me.mCustomerCode = value
  End Set
 End Property

 Private mCustomerName As String
 Public Property CustomerName() As String
  Get
   Return Me.mCustomerName
  End Get
  Set(ByVal value As String)
   Me.mCustomerName = value
  End Set
 End Property

 Private mReportName As String
 Public Property ReportName() As String
  Get
   Return Me.mReportName
  End Get
  Set(ByVal value As String)
   Me.mReportName = value
  End Set
 End Property

 Private mBranch As String
 Public Property Branch() As String
  Get
   Return Me.mBranch
  End Get
  Set(ByVal value As String)
   Me.mBranch = value
  End Set
 End Property

 ''' <summary>
 ''' Taken from D5 with CDate and written into pain001 as RequestedExecutionDate in yyyy-MM-dd form.
 ''' </summary>
 Private mPaymentDate As Date
 Public Property PaymentDate() As Date
  Get
   Return Me.mPaymentDate
  End Get
  Set(ByVal value As Date)
   Me.mPaymentDate = value
  End Set
 End Property

 ''' <summary>
 ''' Taken from D6 when that cell is not blank after trimming, otherwise set to the moment of
 ''' parsing.
 ''' </summary>
 Private mFileCreationDate As Date
 Public Property FileCreationDate() As Date
  Get
   Return Me.mFileCreationDate
  End Get
  Set(ByVal value As Date)
   Me.mFileCreationDate = value
  End Set
 End Property

 ''' <summary>
 ''' Stored trimmed, and the only header value checked by ValidateLocalAccount before parsing goes
 ''' on.
 ''' </summary>
 Private mDebitAccount As String
 Public Property DebitAccount() As String
  Get
   Return Me.mDebitAccount
  End Get
  Set(ByVal value As String)
   Me.mDebitAccount = value
  End Set
 End Property

 ''' <summary>
 ''' Read from D8 and used as the pain001 SumAmount. The Excel writers replace it with a SUM
 ''' formula.
 ''' </summary>
 Private mTotalAmount As Double
 Public Property TotalAmount() As Double
  Get
   Return Me.mTotalAmount
  End Get
  Set(ByVal value As Double)
   Me.mTotalAmount = value
  End Set
 End Property

 Private mTotalExecAmount As Double
 Public Property TotalExecAmount() As Double
  Get
   Return Me.mTotalExecAmount
  End Get
  Set(ByVal value As Double)
   Me.mTotalExecAmount = value
  End Set
 End Property
#End Region
End Class

''' <summary>
''' One detail row, read from columns A to F starting at row 10, with every cell trimmed before
''' conversion.
''' </summary>
Public Class ExcelCredit_01
#Region " Properties "
 Private mAA As Integer
 Public Property AA() As Integer
  Get
   Return Me.mAA
  End Get
  Set(ByVal value As Integer)
   Me.mAA = value
  End Set
 End Property

 ''' <summary>
 ''' Kept in its local form. The IBAN and pain001 writers convert it through IbanUtils only at
 ''' output time.
 ''' </summary>
 Private mCreditAccount As String
 Public Property CreditAccount() As String
  Get
   Return Me.mCreditAccount
  End Get
  Set(ByVal value As String)
   Me.mCreditAccount = value
  End Set
 End Property

 Private mReason As String
 Public Property Reason() As String
  Get
   Return Me.mReason
  End Get
  Set(ByVal value As String)
   Me.mReason = value
  End Set
 End Property

 ''' <summary>
 ''' Empty cells become 0 because of the "0" prefix used in parsing. This value, not ExecAmount,
 ''' becomes the pain001 transaction amount.
 ''' </summary>
 Private mAmount As Double
 Public Property Amount() As Double
  Get
   Return Me.mAmount
  End Get
  Set(ByVal value As Double)
   Me.mAmount = value
  End Set
 End Property

 Private mExecAmount As Double
 Public Property ExecAmount() As Double
  Get
   Return Me.mExecAmount
  End Get
  Set(ByVal value As Double)
   Me.mExecAmount = value
  End Set
 End Property

 Private mReference As String
 Public Property Reference() As String
  Get
   Return Me.mReference
  End Get
  Set(ByVal value As String)
   Me.mReference = value
  End Set
 End Property
#End Region
End Class
