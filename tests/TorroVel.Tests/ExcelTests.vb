Imports Aspose.Cells

''' <summary>The Excel sheets: credit, debit and DIAS, made by the library and by a spreadsheet program.</summary>
Public Class ExcelTests
    ''' <summary>
    ''' Turns a workbook into the byte array that GenericFile.Convert and ConversionTests.Convert
    ''' take as file content.
    ''' </summary>
    Private Shared Function Save(ByVal book As Workbook) As Byte()
        Return book.SaveToStream().ToArray()
    End Function

    ''' <summary>A credit or debit sheet as the header builders lay it out, with two rows.</summary>
    Public Shared Function Sheet(ByVal iban As Boolean, Optional ByVal debitAccount As String = "101002002000123") As Byte()
        ' The header builders lay out the labels. The values below fill column D of header rows 1
        ' to 7 and detail rows 10 and 11, the cells the assertions read back.
        Dim book As New Workbook()
        Dim ws As Worksheet = book.Worksheets(0)
        Utils.Excel.ExcelCreditCreateHeader(ws)
        Utils.Excel.ExcelCreditCreateDetailsHeader(ws)
        ws.Cells("D1").PutValue("1234567")
        ws.Cells("D2").PutValue("ΕΤΑΙΡΕΙΑ ΑΕ")
        ws.Cells("D3").PutValue("ΜΙΣΘΟΔΟΣΙΑ")
        ws.Cells("D4").PutValue("101")
        ' D5 holds 5 March 2024, which every conversion below must show as 05/03/2024 in a sheet
        ' and as 2024-03-05 in the XML.
        ws.Cells("D5").PutValue(New Date(2024, 3, 5))
        ws.Cells("D6").PutValue(New Date(2024, 3, 1))
        ' D7 is the account the error cases vary. With iban True it goes through GetIbanAccount,
        ' so the default 101002002000123 becomes GR3101401010101002002000123.
        ws.Cells("D7").PutValue(If(iban, IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, debitAccount), debitAccount))
        ' The formulas sum the two detail rows: 100.25 + 200.5 = 300.75, the control sum expected
        ' in every XML built from this sheet.
        ws.Cells("D8").Formula = "=SUM(D10:D11)"
        ws.Cells("E8").Formula = "=SUM(E10:E11)"
        Dim accounts() As String = {"123456789012345", "234567890123456"}
        For i As Integer = 0 To 1
            Dim row As String = (10 + i).ToString
            ws.Cells("A" & row).PutValue(i + 1)
            ws.Cells("B" & row).PutValue(If(iban, IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, accounts(i)), accounts(i)))
            ws.Cells("C" & row).PutValue("ΑΙΤΙΟΛΟΓΙΑ " & (i + 1))
            ws.Cells("D" & row).PutValue(100.25 * (i + 1))
            ws.Cells("E" & row).PutValue(100.25 * (i + 1))
            ws.Cells("F" & row).PutValue("REF" & (i + 1))
        Next
        Return Save(book)
    End Function

    ''' <summary>
    ''' Reopens converted bytes and returns the first worksheet, the only one the assertions read.
    ''' </summary>
    Private Shared Function Read(ByVal bytes() As Byte) As Worksheet
        Return New Workbook(New IO.MemoryStream(bytes)).Worksheets(0)
    End Function

    <Fact>
    Public Sub CreditSheetsToTwinAndPain001()
        ' It is left Nothing here. The failing conversions below are expected to fill it, since
        ' its ErrorMessage is read after each of them.
        Dim gFile As GenericFile = Nothing
        Dim twin As Worksheet = Read(New GenericFile().Convert(New IO.MemoryStream(Sheet(False)), FileType.ExcelCredit, FileType.ExcelCreditIBAN))
        Assert.Equal("GR1701401230123456789012345", twin.Cells("B10").StringValue)
        ' The twin sheet writes numbers with a comma decimal and dates day first, while the XML
        ' uses a point and ISO dates.
        Assert.Equal("300,75", twin.Cells("D8").StringValue)
        Assert.Equal("05/03/2024", twin.Cells("D5").StringValue)

        Dim back As Worksheet = Read(New GenericFile().Convert(New IO.MemoryStream(Sheet(True)), FileType.ExcelCreditIBAN, FileType.ExcelCredit))
        Assert.Equal("234567890123456", back.Cells("B11").StringValue)
        Assert.Equal("200,5", back.Cells("D11").StringValue)

        ' The local and IBAN versions of the same sheet must give the same pain.001, with row 11's
        ' account 234567890123456 as its IBAN.
        For Each iban In {False, True}
            Dim pain As String = ConversionTests.Convert(Sheet(iban), If(iban, FileType.ExcelCreditIBAN, FileType.ExcelCredit), FileType.Pain001, gFile)
            Assert.Contains("<CtrlSum>300.75</CtrlSum>", pain)
            Assert.Contains("<ReqdExctnDt>2024-03-05</ReqdExctnDt>", pain)
            Assert.Contains("<InstdAmt Ccy=""EUR"">200.5</InstdAmt>", pain)
            Assert.Contains("<IBAN>GR3501402340234567890123456</IBAN>", pain)
        Next
        ' A 15-digit account in an IBAN sheet falls back to the 15-digit class.
        Assert.Contains("<IBAN>GR3101401010101002002000123</IBAN>", ConversionTests.Convert(Sheet(False), FileType.ExcelCreditIBAN, FileType.Pain001))
        ' "12345" is too short and "1010020020001234" has 16 digits. Each conversion yields
        ' Nothing with a message naming cell D7.
        For Each account In {"12345", "1010020020001234"}
            Assert.Null(ConversionTests.Convert(Sheet(False, account), FileType.ExcelCredit, FileType.Pain001, gFile))
            Assert.Equal("Cell D7 has an invalid account type.", gFile.ErrorMessage)
        Next
    End Sub
    <Fact>
    Public Sub SheetsFromASpreadsheetProgramRead()
        For Each name In {"91_ExcelCreditIBAN.xls", "92_ExcelCreditIBAN.xlsx"}
            Dim pain As String = ConversionTests.Convert(ConversionTests.Data(name), FileType.ExcelCreditIBAN, FileType.Pain001)
            Assert.Contains("<CtrlSum>300.75</CtrlSum>", pain)
            Assert.Contains("<ReqdExctnDt>2024-03-05</ReqdExctnDt>", pain)
            ' The remittance text is the reason padded to 20 characters ("ΑΙΤΙΟΛΟΓΙΑ 1" is 12,
            ' plus 8 spaces), followed by the message.
            Assert.Contains("<Ustrd>ΑΙΤΙΟΛΟΓΙΑ 1        Μήνυμα ένα", pain)
            Assert.Equal("GR1701401230123456789012345", Read(New GenericFile().Convert(New IO.MemoryStream(ConversionTests.Data(name)), FileType.ExcelCreditIBAN, FileType.ExcelCreditIBAN)).Cells("B10").StringValue)

            ' A date typed into a spreadsheet program has the built-in short-date format (14).
            Dim book As New Workbook(New IO.MemoryStream(ConversionTests.Data(name)))
            Dim d5 As Cell = book.Worksheets(0).Cells("D5")
            Dim style As Style = d5.GetStyle()
            ' With m/d/yy the cell displays 4/9/24, which read day first would be 4 September. The
            ' expected 2024-04-09 needs April 9 whatever the display order.
            style.Custom = "m/d/yy"
            d5.SetStyle(style)
            d5.PutValue(New Date(2024, 4, 9))
            Assert.Contains("<ReqdExctnDt>2024-04-09</ReqdExctnDt>", ConversionTests.Convert(book.SaveToStream().ToArray(), FileType.ExcelCreditIBAN, FileType.Pain001))
        Next
    End Sub

    <Fact>
    Public Sub DebitSheetsToTwinAndPain008()
        ' A credit-layout sheet is read as a debit sheet here. The debit twin writes its own
        ' heading text in L9 and keeps row 11's amount of 200.5.
        Dim twin As Worksheet = Read(New GenericFile().Convert(New IO.MemoryStream(Sheet(False)), FileType.ExcelDebit, FileType.ExcelDebitIBAN))
        Assert.Equal("GR3101401010101002002000123", twin.Cells("D7").StringValue)
        Assert.Equal("Μοναδικό στοιχείο αναφοράς της εντολής", twin.Cells("L9").StringValue)
        Assert.Equal("200,5", twin.Cells("D11").StringValue)

        Dim book As New Workbook(New IO.MemoryStream(Sheet(True)))
        Dim ws As Worksheet = book.Worksheets(0)
        ' Each entry is "cell:value" split on the colon, so a value must not contain one itself.
        ' Row 10 gets the debit fields, and row 11 gets only I11, leaving its K cell empty.
        For Each column In {"H10:ΠΑΠΑΔΟΠΟΥΛΟΣ", "K10:FRST", "L10:MANDATE0001", "M10:01/02/2024", "I11:INSU"}
            ws.Cells(column.Split(":"c)(0)).PutValue(column.Split(":"c)(1))
        Next
        Dim iban() As Byte = book.SaveToStream().ToArray()
        Assert.Equal("234567890123456", Read(New GenericFile().Convert(New IO.MemoryStream(iban), FileType.ExcelDebitIBAN, FileType.ExcelDebit)).Cells("B11").StringValue)

        Dim pain008 As String = ConversionTests.Convert(iban, FileType.ExcelDebitIBAN, FileType.Pain008)
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>300.75</CtrlSum>", pain008)
        Assert.Contains("<SeqTp>FRST</SeqTp>", pain008)
        ' There are two transactions and only row 10 is set to FRST, so the RCUR can only come
        ' from row 11, whose sequence type is empty.
        Assert.Contains("<SeqTp>RCUR</SeqTp>", pain008)
        Assert.Contains("<ReqdColltnDt>2024-03-05</ReqdColltnDt>", pain008)
        ' M10's 01/02/2024 is read day first, giving 1 February as the signature date.
        Assert.Contains("<MndtId>MANDATE0001</MndtId><DtOfSgntr>2024-02-01</DtOfSgntr>", pain008)
        Assert.Contains("<Dbtr><Nm>ΠΑΠΑΔΟΠΟΥΛΟΣ</Nm></Dbtr><DbtrAcct><Id><IBAN>GR1701401230123456789012345</IBAN>", pain008)
        Assert.Contains("<Purp><Cd>INSU</Cd></Purp>", pain008)
        Assert.Contains("<CdtrAcct><Id><IBAN>GR3101401010101002002000123</IBAN>", pain008)
        Assert.Contains("<InstdAmt Ccy=""EUR"">100.25</InstdAmt>", ConversionTests.Convert(Sheet(False), FileType.ExcelDebit, FileType.Pain008))

        Dim gFile As GenericFile = Nothing
        ' The short account 1234, passed through GetIbanAccount, makes the conversion fail with
        ' error code 1.
        Assert.Null(ConversionTests.Convert(Sheet(True, "1234"), FileType.ExcelDebitIBAN, FileType.Pain008, gFile))
        Assert.Equal(1, gFile.ErrorCode)
    End Sub

    <Fact>
    Public Sub DiasSheetToItselfAndPain001()
        Dim dias() As Byte = ConversionTests.Data("93_ExcelDIASIBAN.xlsx")
        Dim pain As String = ConversionTests.Convert(dias, FileType.ExcelDIASIBAN, FileType.Pain001)
        ' The two rows total 1599.75, and both charge bearers, SHA and OUR, must appear in the
        ' same file.
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>1599.75</CtrlSum>", pain)
        Assert.Contains("<ChrgBr>SHA</ChrgBr>", pain)
        Assert.Contains("<ChrgBr>OUR</ChrgBr>", pain)
        Assert.Contains("<BIC>ETHNGRAAXXX</BIC></FinInstnId></CdtrAgt><Cdtr><Nm>ΝΙΚΟΛΑΟΥ</Nm>", pain)
        Assert.Contains("<Purp><Cd>SUPP</Cd></Purp>", pain)
        ' The same 20-character padding applies: "ΤΙΜΟΛΟΓΙΟ" is 9 characters plus 11 spaces before
        ' the message.
        Assert.Contains("<Ustrd>ΤΙΜΟΛΟΓΙΟ           Τιμολόγιο 15", pain)
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>1599.75</CtrlSum>", ConversionTests.Convert(dias, FileType.ExcelDIAS, FileType.Pain001))

        ' Converting the DIAS sheet to its own type rewrites it, with the total in D10 and the
        ' date in D3 in the sheet's comma and day-first forms.
        Dim again As Worksheet = Read(New GenericFile().Convert(New IO.MemoryStream(dias), FileType.ExcelDIASIBAN, FileType.ExcelDIASIBAN))
        Assert.Equal("1599,75", again.Cells("D10").StringValue)
        Assert.Equal("GR1601101250000000012300695", again.Cells("B13").StringValue)
        Assert.Equal("05/03/2024", again.Cells("D3").StringValue)
    End Sub
End Class
