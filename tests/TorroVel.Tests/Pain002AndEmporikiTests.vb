Imports System.Text
Imports Aspose.Cells

''' <summary>The pain.002 status reply and the Emporiki files.</summary>
Public Class Pain002AndEmporikiTests
    ''' <summary>
    ''' The fixed-width text files are handed to the converter as bytes in the Windows Greek code
    ''' page 1253.
    ''' </summary>
    Private Shared ReadOnly Cp1253 As Encoding = Encoding.GetEncoding(1253)

    <Fact>
    Public Sub StatusReplyFillsTheDiasSheetStatusAndReason()
        ' Both status source types must fill the same DIAS sheet from one reply. Transactions
        ' start on row 12, with the status in J and the reason in K.
        For Each source In {FileType.Pain002, FileType.Pain002REJ}
            Dim bytes() As Byte = New GenericFile().Convert(New IO.MemoryStream(ConversionTests.Data("94_Pain002.xml")), source, FileType.ExcelDIASIBAN)
            Dim ws As Worksheet = New Workbook(New IO.MemoryStream(bytes)).Worksheets(0)
            Assert.Equal("GR3101401010101002002000123", ws.Cells("D5").StringValue)
            Assert.Equal("05/03/2024", ws.Cells("D3").StringValue)
            Assert.Equal("GR1701401230123456789012345", ws.Cells("B12").StringValue)
            Assert.Equal("1500,25", ws.Cells("C12").StringValue)
            Assert.Equal("E2E1", ws.Cells("D12").StringValue)
            Assert.Equal("ΠΑΠΑΔΟΠΟΥΛΟΣ", ws.Cells("I12").StringValue)
            Assert.Equal("ACCP", ws.Cells("J12").StringValue)
            ' An accepted row leaves the reason cell empty. Rejected rows get a Greek text, the
            ' reason code in parentheses and its English description.
            Assert.Equal("", ws.Cells("K12").StringValue)
            Assert.Equal("RJCT", ws.Cells("J13").StringValue)
            Assert.Equal("Κλειστός Λογαριασμός (AC04) - Account number specified has been closed on the bank of account's books", ws.Cells("K13").StringValue)
            Assert.Equal("RJCT", ws.Cells("J14").StringValue)
            Assert.StartsWith("Ανύπαρκτος ή κλειστός λογαριασμός (AC01)", ws.Cells("K14").StringValue)
            ' D10 holds the total of the listed amounts, 1609,75 here, of which row 12 contributes
            ' 1500,25.
            Assert.Equal("1609,75", ws.Cells("D10").StringValue)
        Next
        Dim gFile As GenericFile = Nothing
        ' A truncated document makes the conversion return Nothing with error code 999.
        Assert.Null(ConversionTests.Convert(Encoding.UTF8.GetBytes("<Document"), FileType.Pain002, FileType.ExcelDIASIBAN, gFile))
        Assert.Equal(999, gFile.ErrorCode)
    End Sub

    ''' <summary>
    ''' The text holds two CRLF-ended records, a 10001 header and a 20002 detail. Each has a
    ''' 15-digit account right after its five-character prefix, which conversion replaces with the
    ''' 27-character IBAN.
    ''' </summary>
    Private Const Credit As String = "10001101002002000123ΕΠΙΚΕΦΑΛΙΔΑ" & vbCrLf & "20002123456789012345000000010025ΠΑΠΑΔΟΠΟΥΛΟΣ" & vbCrLf

    <Fact>
    Public Sub EmporikiFilesTurnTheirAccountsIntoIbansAndBack()
        ' The credit and debit pairs share the same text. Each pair is the local type followed by
        ' the IBAN type.
        For Each pair In {({FileType.EmporikiCredit, FileType.EmporikiCreditIBAN}), ({FileType.EmporikiDebit, FileType.EmporikiDebitIBAN})}
            Dim iban As String = ConversionTests.Convert(Cp1253.GetBytes(Credit), pair(0), pair(1))
            Assert.Equal("10001GR3101401010101002002000123ΕΠΙΚΕΦΑΛΙΔΑ" & vbCrLf & "20002GR1701401230123456789012345000000010025ΠΑΠΑΔΟΠΟΥΛΟΣ" & vbCrLf, iban)
            Assert.Equal(iban, ConversionTests.Convert(Cp1253.GetBytes(iban), pair(1), pair(1)))
            ' Going back from IBAN must restore the original text exactly, byte for byte in code
            ' page 1253.
            Assert.Equal(Credit, ConversionTests.Convert(Cp1253.GetBytes(iban), pair(1), pair(0)))
            ' A 15-digit file handed over as IBAN is read as the 15-digit layout.
            Assert.Equal(iban, ConversionTests.Convert(Cp1253.GetBytes(Credit), pair(1), pair(1)))

            Dim gFile As GenericFile = Nothing
            Assert.Null(ConversionTests.Convert(Cp1253.GetBytes("10001ABC" & Credit), pair(0), pair(1), gFile))
            Assert.Equal(1, gFile.ErrorCode)
            Assert.Equal("Λάθος εγγραφή: Γραμμή 1. Ο λογαριασμός της εγγραφής δεν είναι σωστός.", gFile.ErrorMessageFriendly)
            ' Changing the header IBAN's check digits from 31 to 32 makes the IBAN-to-local
            ' conversion fail with code 1.
            Assert.Null(ConversionTests.Convert(Cp1253.GetBytes(iban.Replace("GR31", "GR32")), pair(1), pair(0), gFile))
            Assert.Equal(1, gFile.ErrorCode)
        Next
    End Sub
End Class
