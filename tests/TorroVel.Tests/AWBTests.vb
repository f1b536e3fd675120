Imports System.Text

''' <summary>The program's transfer file (AWB) through GenericFile.Convert.</summary>
Public Class AWBTests
    ''' <summary>
    ''' Windows code page 1253 (Greek) is the encoding of every fixed-width side; only the pain.001
    ''' side is UTF-8.
    ''' </summary>
    Private Shared ReadOnly Cp1253 As Encoding = Encoding.GetEncoding(1253)

    ''' <summary>
    ''' Each call builds a new GenericFile, so no state carries over between conversions. Because
    ''' gFile is ByRef, a caller that passes a local variable can read ErrorCode and the messages
    ''' afterwards, including when the result is Nothing.
    ''' </summary>
    Public Shared Function Convert(ByVal text As String, ByVal source As FileType, ByVal target As FileType, Optional ByRef gFile As GenericFile = Nothing) As String
        gFile = New GenericFile With {.FileName = "pay.txt", .ByPass737 = True}
        ' The input is encoded by its source type: UTF-8 only for Pain001, Cp1253 for the
        ' tab-separated AWB files.
        Dim bytes() As Byte = gFile.Convert(New IO.MemoryStream(If(source = FileType.Pain001, Encoding.UTF8, Cp1253).GetBytes(text)), source, target)
        If bytes Is Nothing Then Return Nothing
        ' Unlike ConversionTests.Convert, this does not strip a leading U+FEFF from pain.001
        ' output, so callers trim it before feeding the XML back in.
        Return If(target = FileType.Pain001, Encoding.UTF8, Cp1253).GetString(bytes)
    End Function

    ''' <summary>
    ''' There is a header row (payer IBAN and two coded fields), then two payment rows: IBAN, amount
    ''' with a decimal comma, two texts and a fifth field. The last row's fifth field is empty but
    ''' still follows a tab. The amounts 150,25 + 75,50 give the 225.75 control sum checked below.
    ''' </summary>
    Private Const Iban As String = "GR4101401000100002101000001" & vbTab & "02" & vbTab & "0002" & vbCrLf &
        "GR9001401000100002000000003" & vbTab & "150,25" & vbTab & "ΜΙΣΘΟΣ" & vbTab & "ΙΑΝΟΥΑΡΙΟΣ" & vbTab & "Α & Β" & vbCrLf &
        "GR6301401000100002000000004" & vbTab & "75,50" & vbTab & "MISTHOS" & vbTab & "FEB" & vbTab & vbCrLf

    <Fact>
    Public Sub IbanFileToPain001AndBackKeepsEveryField()
        Dim pain As String = Convert(Iban, FileType.AWBPayrollIBAN, FileType.Pain001)
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>225.75</CtrlSum>", pain)
        Assert.Contains("<InstdAmt Ccy=""EUR"">150.25</InstdAmt>", pain)
        Assert.Contains("<Purp><Cd>SALA</Cd></Purp>", pain)
        ' The ampersand in the fifth field has to come out escaped in the XML.
        Assert.Contains("Α &amp; Β", pain)

        ' The round trip must reproduce every byte, including the empty fifth field and its tab on
        ' the last row.
        Dim back As String = Convert(pain.TrimStart(ChrW(&HFEFF)), FileType.Pain001, FileType.AWBPayrollIBAN)
        Assert.Equal(Iban, back)
    End Sub

    <Fact>
    Public Sub FifteenDigitFileIsReadAsTheOldLayoutAndTurnedIntoIbans()
        ' The 15-digit layout keeps the last 15 characters of each IBAN, for example
        ' GR4101401000100002101000001 becomes 100002101000001. It drops the fifth field, so "Α &
        ' Β" is lost and the last row loses its trailing tab.
        Dim local As String = Convert(Iban, FileType.AWBPayrollIBAN, FileType.AWBPayroll)
        Assert.Equal("100002101000001" & vbTab & "02" & vbTab & "0002" & vbCrLf &
                     "100002000000003" & vbTab & "150,25" & vbTab & "ΜΙΣΘΟΣ" & vbTab & "ΙΑΝΟΥΑΡΙΟΣ" & vbCrLf &
                     "100002000000004" & vbTab & "75,50" & vbTab & "MISTHOS" & vbTab & "FEB" & vbCrLf, local)
        ' An IBAN source type holding 15-digit accounts falls back to AWBFile.
        Dim twin As String = Convert(local, FileType.AWBPayrollIBAN, FileType.AWBPayrollIBAN)
        ' Read back as IBAN, the accounts regain their IBANs and every row again ends with a tab
        ' before the fifth field, but that field stays empty.
        Assert.Equal(Iban.Replace("Α & Β", ""), twin)
    End Sub

    ''' <summary>
    ''' The date is taken relative to today, so the file's date is still 20 days ahead whenever the
    ''' test runs.
    ''' </summary>
    Private Shared ReadOnly Day As Date = Date.Today.AddDays(20)
    Private Shared ReadOnly Dated As String = "GR4201401000100001001000001" & vbTab & Day.ToString("dd/MM/yyyy") & vbTab & "0002" & vbCrLf &
        "GR9001401000100002000000003" & vbTab & "10,00" & vbTab & "REASON04" & vbTab & "Remittance text here" & vbCrLf &
        "GR6301401000100002000000004" & vbTab & "20,00" & vbTab & "REASON2" & vbTab & "Second message" & vbCrLf

    <Fact>
    Public Sub DatedFileGivesItsDateAndMessagesToPain001AndBack()
        ' The IBAN payer goes through AWBIBANFile, the 15-digit one through AWBFile.
        Dim local As String = Convert(Dated, FileType.AWBOtherIBAN, FileType.AWBOther)
        Assert.Equal(Dated.Replace("GR4201401000100001001000001", "100001001000001").Replace("GR9001401000100002000000003", "100002000000003").Replace("GR6301401000100002000000004", "100002000000004"), local)
        For Each pain In {Convert(Dated, FileType.AWBOtherIBAN, FileType.Pain001), Convert(local, FileType.AWBOther, FileType.Pain001)}
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(pain, "<ReqdExctnDt>" & Day.ToString("yyyy-MM-dd") & "</ReqdExctnDt>").Count)
            Assert.Contains("<IBAN>GR9001401000100002000000003</IBAN>", pain)
            Assert.Contains("<Issr>REASON04</Issr>", pain)
            Assert.Contains("<Ustrd>" & Space(20) & "Remittance text here ", pain)
            Assert.Contains("<Ustrd>" & Space(20) & "Second message ", pain)
            Assert.Equal(Dated, Convert(pain.TrimStart(ChrW(&HFEFF)), FileType.Pain001, FileType.AWBOtherIBAN))
        Next
        ' A pain.001 due today is an undated other-transfers file's.
        Dim undated As String = Convert(Convert(Dated, FileType.AWBOtherIBAN, FileType.Pain001).Replace(Day.ToString("yyyy-MM-dd"), Date.Today.ToString("yyyy-MM-dd")).TrimStart(ChrW(&HFEFF)), FileType.Pain001, FileType.AWBOtherIBAN)
        ' An execution date equal to today is written back as "00" in the header's date field
        ' instead of a date.
        Assert.StartsWith("GR4201401000100001001000001" & vbTab & "00" & vbTab & "0002" & vbCrLf, undated)
        Dim gFile As GenericFile = Nothing
        ' A dated file offered as the payroll type is refused with the same message as the
        ' wrong-type case in WrongTypeOrBadHeaderIsCritical.
        Assert.Null(Convert(Dated, FileType.AWBPayrollIBAN, FileType.Pain001, gFile))
        Assert.Equal("Το αρχείο δεν είναι του τύπου που επιλέξατε.", gFile.ErrorMessageFriendly)
    End Sub

    ''' <summary>
    ''' The cases are three decimals, a point instead of the comma, and a reason over 20 characters.
    ''' In the third case the tab inside the value moves "X" into the next field.
    ''' </summary>
    <Theory>
    <InlineData("1,234", "Το ποσό δεν είναι σωστό.")>
    <InlineData("1.50", "Το ποσό δεν είναι σωστό.")>
    <InlineData("10,00" & vbTab & "ΑΙΤΙΟΛΟΓΙΑ ΠΟΛΥ ΜΕΓΑΛΗ 21", "Η αιτιολογία ξεπερνά τους 20 χαρακτήρες.")>
    Public Sub BadRecordGivesErrorOneWithItsLineAndNoOutput(ByVal amount As String, ByVal message As String)
        Dim gFile As GenericFile = Nothing
        Dim text As String = Iban & "GR6301401000100002000000004" & vbTab & amount & vbTab & "X" & vbCrLf
        Assert.Null(Convert(text, FileType.AWBPayrollIBAN, FileType.Pain001, gFile))
        ' A bad row gives ErrorCode 1 and is the only entry in the log list. A wrong type or bad
        ' header gives 999.
        Assert.Equal(1, gFile.ErrorCode)
        Assert.Equal("Λάθος εγγραφή: Γραμμή 4. AWBIBAN_01 - " & message, gFile.ErrorMessageFriendly)
        Assert.Equal({gFile.ErrorMessageFriendly}, gFile.ErrorListLogMessage)
    End Sub

    <Fact>
    Public Sub BadAccountInARowIsARecordError()
        Dim gFile As GenericFile = Nothing
        Assert.Null(Convert(Iban.Replace("GR6301401000100002000000004", "GR6401401000100002000000004"), FileType.AWBPayrollIBAN, FileType.Pain001, gFile))
        Assert.Equal("Λάθος εγγραφή: Γραμμή 3. AWBIBAN_01 - Ο λογαριασμός πίστωσης δεν είναι σωστός.", gFile.ErrorMessageFriendly)
    End Sub

    <Fact>
    Public Sub WrongTypeOrBadHeaderIsCritical()
        Dim gFile As GenericFile = Nothing
        Assert.Null(Convert(Iban, FileType.AWBSuppliersIBAN, FileType.Pain001, gFile))
        Assert.Equal(999, gFile.ErrorCode)
        Assert.Equal("Το αρχείο δεν είναι του τύπου που επιλέξατε.", gFile.ErrorMessageFriendly)

        ' A header IBAN with altered check digits is critical (999), unlike the row errors above.
        Assert.Null(Convert(Iban.Replace("GR41014", "GR42014"), FileType.AWBPayrollIBAN, FileType.Pain001, gFile))
        Assert.Equal(999, gFile.ErrorCode)
        Assert.StartsWith("AWBIBAN_00: ", gFile.ErrorMessage)
    End Sub
End Class
