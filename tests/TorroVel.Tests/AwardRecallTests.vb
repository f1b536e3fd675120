Imports System.Text

''' <summary>Alpha002 mandates and the award/recall files, 15-digit and IBAN.</summary>
Public Class AwardRecallTests
    Private Shared ReadOnly Cp1253 As Encoding = Encoding.GetEncoding(1253)

    ''' <summary>
    ''' There are four lines, each 100 wide: a header, two detail rows and a trailer. The header's
    ''' 15-digit account 101002002000123 is the one checked as an IBAN below.
    ''' </summary>
    Private Const Local As String =
        "000000012024030514ALPHA BANK          101002002000123                                               " & vbCrLf &
        "1101123456789012345MANDATE0001           PAPADOPOULOS        GIORGOS             202403011          " & vbCrLf &
        "1102234567890123456MANDATE0002           NIKOLAOU            MARIA               202403022          " & vbCrLf &
        "200002                                                                                              " & vbCrLf

    Private Shared Function Lines(ByVal text As String) As String()
        ' RemoveEmptyEntries drops the empty piece after the final CrLf, so the count equals the
        ' number of records.
        Return text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub Alpha002MandatesBecomeBothAwardRecallFiles()
        Dim xml() As Byte = ConversionTests.Data("90_Alpha002.xml")
        Dim local() As String = Lines(ConversionTests.Convert(xml, FileType.Alpha002, FileType.AwardRecall))
        Assert.Equal(4, local.Length)
        Assert.All(local, Sub(l) Assert.Equal(100, l.Length))
        ' From the XML, the two names end up in one stretch of the line, "PAPADOPOULOS GIORGOS",
        ' padded together. They are not in the separate 20-wide fields that Local uses.
        Assert.StartsWith("1000123456789012345MANDATE0001           PAPADOPOULOS GIORGOS                    202403011", local(1))

        Dim iban() As String = Lines(ConversionTests.Convert(xml, FileType.Alpha002, FileType.AwardRecallIBAN))
        Assert.Equal(4, iban.Length)
        Assert.All(iban, Sub(l) Assert.Equal(200, l.Length))
        Assert.StartsWith("1000GR3501402340234567890123456MANDATE0002", iban(2))
        Assert.StartsWith("200002 ", iban(3))

        ' Two blocks of mandates give each mandate once.
        Dim text As String = Encoding.UTF8.GetString(xml)
        ' This takes everything from the first <MndtInfrm> up to </Document>. The copy, with
        ' MANDATE0002 renamed, is appended as a second block.
        Dim block As String = text.Substring(text.IndexOf("<MndtInfrm>"), text.IndexOf("</Document>") - text.IndexOf("<MndtInfrm>"))
        Dim two() As Byte = Encoding.UTF8.GetBytes(text.Replace("</Document>", block.Replace("MANDATE0002", "MANDATE0003") & "</Document>"))
        Dim both() As String = Lines(ConversionTests.Convert(two, FileType.Alpha002, FileType.AwardRecall))
        ' Characters 19 to 29 hold the mandate reference. The expected list shows each block's
        ' mandates in order, with MANDATE0001 kept twice rather than merged.
        Assert.Equal({"MANDATE0001", "MANDATE0002", "MANDATE0001", "MANDATE0003"}, both.Where(Function(l) l.StartsWith("1")).Select(Function(l) l.Substring(19, 11)))
    End Sub

    <Fact>
    Public Sub AwardRecallToIbanAndBackKeepsTheRecords()
        Dim iban As String = ConversionTests.Convert(Cp1253.GetBytes(Local), FileType.AwardRecall, FileType.AwardRecallIBAN)
        Dim rows() As String = Lines(iban)
        Assert.All(rows, Sub(l) Assert.Equal(200, l.Length))
        ' In the IBAN layout the header account sits at offset 38 and each detail account at
        ' offset 4, both 27 wide.
        Assert.Equal("GR3101401010101002002000123", rows(0).Substring(38, 27))
        Assert.Equal("GR1701401230123456789012345", rows(1).Substring(4, 27))
        Assert.Equal(Local, ConversionTests.Convert(Cp1253.GetBytes(iban), FileType.AwardRecallIBAN, FileType.AwardRecall))
        Assert.Equal(iban, ConversionTests.Convert(Cp1253.GetBytes(iban), FileType.AwardRecallIBAN, FileType.AwardRecallIBAN))
    End Sub

    <Fact>
    Public Sub LongRecordsAreRefused()
        Dim gFile As GenericFile = Nothing
        ' An over-long detail line is left out with a warning; the rest converts.
        Dim longDetail As String = Local.Replace("202403022          ", "202403022           ")
        ' The over-long row is dropped, leaving three lines, and its warning is the single log
        ' entry.
        Assert.Equal(3, Lines(ConversionTests.Convert(Cp1253.GetBytes(longDetail), FileType.AwardRecall, FileType.AwardRecall, gFile)).Length)
        Assert.StartsWith("Προειδοποίηση: Γραμμή 3. AwardRecall_01", gFile.ErrorListLogMessage.Single())
        ' An over-long header stops the conversion.
        Dim iban As String = ConversionTests.Convert(Cp1253.GetBytes(Local), FileType.AwardRecall, FileType.AwardRecallIBAN)
        Assert.Null(ConversionTests.Convert(Cp1253.GetBytes(iban.Insert(150, " ")), FileType.AwardRecallIBAN, FileType.AwardRecall, gFile))
        Assert.Equal(1, gFile.ErrorCode)
        Assert.StartsWith("Λάθος εγγραφή: Γραμμή 1. AwardRecallIBAN_00", gFile.ErrorMessageFriendly)
    End Sub
End Class
