Imports System.Text

''' <summary>The fixed-width families and the ISO 20022 messages through GenericFile.Convert.</summary>
Public Class ConversionTests
    Private Shared ReadOnly Cp1253 As Encoding = Encoding.GetEncoding(1253)

    ''' <summary>
    ''' Fixture files are read from the "data" folder beside the test assembly.
    ''' </summary>
    Public Shared Function Data(ByVal name As String) As Byte()
        Return IO.File.ReadAllBytes(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name))
    End Function

    Public Shared Function Convert(ByVal input() As Byte, ByVal source As FileType, ByVal target As FileType, Optional ByRef gFile As GenericFile = Nothing) As String
        ' The CPayID, KXP and AA values are fixed, so identifiers derived from them in the outputs
        ' stay stable for the assertions.
        gFile = New GenericFile With {.FileName = "INPUTTCI.txt", .CPayID = 42, .KXP = 7, .AA = 1}
        Dim bytes() As Byte = gFile.Convert(New IO.MemoryStream(input), source, target)
        If bytes Is Nothing Then Return Nothing
        ' The UTF-8 choice relies on every ISO 20022 FileType lying between Pain001 and Camt055 in
        ' the enum's order. The BOM is stripped here, so XML output can be passed straight back
        ' in.
        Return If(target >= FileType.Pain001 AndAlso target <= FileType.Camt055, Encoding.UTF8, Cp1253).GetString(bytes).TrimStart(ChrW(&HFEFF))
    End Function

    Private Shared Function Lines(ByVal text As String) As String()
        Return text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub EvrivikToItselfMfaibanAndPain001()
        Dim source() As Byte = Data("10_EVRIVIK_EVRIVIK.txt")
        ' A same-type conversion must return the source unchanged.
        Assert.Equal(Cp1253.GetString(source), Convert(source, FileType.EVRIVIK, FileType.EVRIVIK))
        Dim mfaiban() As String = Lines(Convert(source, FileType.EVRIVIK, FileType.MFAIBAN))
        ' Every MFAIBAN line is 247 wide, with the payer IBAN at offset 80 of the second line.
        Assert.All(mfaiban, Sub(l) Assert.Equal(247, l.Length))
        Assert.Equal("GR3101401010101002002000123", mfaiban(1).Substring(80, 27))

        Dim pain As String = Convert(source, FileType.EVRIVIK, FileType.Pain001)
        ' Two transactions total 300.5. One is 200.25, so the other is 100.25.
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>300.5</CtrlSum>", pain)
        Assert.Contains("<PmtInfId>AMP00007000000011234567244180825199</PmtInfId>", pain)
        Assert.Contains("<ReqdExctnDt>2024-03-05</ReqdExctnDt>", pain)
        Assert.Contains("<Issr>ΜΙΣΘΟΔΟΣΙΑ ΜΑΡΤΙΟΥ</Issr>", pain)
        Assert.Contains("<DbtrAcct><Id><IBAN>GR3101401010101002002000123</IBAN>", pain)
        Assert.Contains("<InstdAmt Ccy=""EUR"">200.25</InstdAmt>", pain)
        Assert.Contains("<IBAN>GR3501402340234567890123456</IBAN>", pain)
        Assert.Contains("<Purp><Cd>SALA</Cd></Purp>", pain)
    End Sub

    <Fact>
    Public Sub EvrivikErrorsStopTheConversion()
        Dim gFile As GenericFile = Nothing
        Assert.Null(Convert(Data("13_EVRIVIK_EVRIVIK_badheader.txt"), FileType.EVRIVIK, FileType.Pain001, gFile))
        Assert.Equal(1, gFile.ErrorCode)
        Assert.StartsWith("Λάθος εγγραφή: Γραμμή 1. EVRIVIK00", gFile.ErrorMessageFriendly)
        ' A payment row before any group row is named by its line.
        Assert.Null(Convert(Data("15_EVRIVIK_EVRIVIK_orphan02.txt"), FileType.EVRIVIK, FileType.Pain001, gFile))
        Assert.Equal(1, gFile.ErrorCode)
        Assert.StartsWith("Λάθος εγγραφή: Γραμμή 2.", gFile.ErrorMessageFriendly)
    End Sub

    <Fact>
    Public Sub MfaibanToPain001KeepsTheMessageAndOldLayoutIsDetected()
        Dim pain As String = Convert(Data("21_MFAIBAN_MFAIBAN.txt"), FileType.MFAIBAN, FileType.Pain001)
        ' The name and the message are joined with no separator in the remittance text.
        Assert.Contains("<Ustrd>ΠΑΠΑΔΟΠΟΥΛΟΣ ΓΙΩΡΓΟΣΜΙΣΘΟΣ 03/2024", pain)
        Dim old() As String = Lines(Convert(Data("22_MFAIBAN_MFAIBAN_oldlayout.txt"), FileType.MFAIBAN, FileType.MFAIBAN))
        ' A file in the old layout is recognised and written back in the current 247-wide layout.
        Assert.Equal(247, old(1).Length)
        ' Filler fields go to the filler of the same place: every line stays 80 wide.
        Assert.All(Lines(Convert(Data("24_MFAIBAN_EVRIVIK_filler.txt"), FileType.MFAIBAN, FileType.EVRIVIK)), Sub(l) Assert.Equal(80, l.Length))
    End Sub

    <Fact>
    Public Sub EvrivikOutputFilesConvert()
        Dim evrivik() As String = Lines(Convert(Data("30_EVRIVIKOutputIBAN_EVRIVIK.txt"), FileType.EVRIVIKOutputIBAN, FileType.EVRIVIK))
        Assert.All(evrivik, Sub(l) Assert.Equal(80, l.Length))
        Assert.Contains("<IBAN>GR1701401230123456789012345</IBAN>", Convert(Data("31_EVRIVIKOutputIBAN_EVRIVIKOutputIBAN.txt"), FileType.EVRIVIKOutputIBAN, FileType.Pain001))
        Dim output() As Byte = Data("40_EVRIVIKOutput_EVRIVIKOutput.txt")
        Assert.Equal(Cp1253.GetString(output), Convert(output, FileType.EVRIVIKOutput, FileType.EVRIVIKOutput))
        ' A header cut short before its year reads the year as 0.
        Dim text As String = Cp1253.GetString(output)
        ' This keeps the header's first 76 characters and drops the rest of that line, up to its
        ' CrLf. The output then carries "0000" where the year was.
        Dim cut As String = text.Substring(0, 76) & text.Substring(text.IndexOf(vbCrLf))
        Assert.StartsWith(text.Substring(0, 76) & "0000", Convert(Cp1253.GetBytes(cut), FileType.EVRIVIKOutput, FileType.EVRIVIKOutput))
    End Sub

    <Fact>
    Public Sub TribanToPain001AndTheCamt055ThatCancelsIt()
        Dim source() As Byte = Data("50_TRIBAN_TRIBAN.txt")
        Assert.Equal(Cp1253.GetString(source), Convert(source, FileType.TRIBAN, FileType.TRIBAN))
        Dim pain As String = Convert(source, FileType.TRIBAN, FileType.Pain001)
        Dim camt As String = Convert(source, FileType.TRIBAN, FileType.Camt055)
        ' The camt.055 names the pain.001 it cancels by the same message and payment-information
        ' identifiers.
        Assert.Contains("<MsgId>12345202403050101000000001234567</MsgId>", pain)
        Assert.Contains("<OrgnlMsgId>12345202403050101000000001234567</OrgnlMsgId>", camt)
        Assert.Contains("<PmtInfId>AMP00007010100100120240305SHA101001</PmtInfId>", pain)
        Assert.Contains("<OrgnlPmtInfId>AMP00007010100100120240305SHA101001</OrgnlPmtInfId>", camt)
        Assert.Contains("<BIC>ETHNGRAAXXX</BIC>", pain)
        Assert.Contains("<RmtInf><Ustrd>ΜΙΣΘΟΔΟΣΙΑ ΜΑΡΤΙΟΥ 2024</Ustrd></RmtInf>", pain)
        Assert.Contains("<RmtInf><Ustrd>ΜΙΣΘΟΔΟΣΙΑ ΜΑΡΤΙΟΥ 2024</Ustrd></RmtInf>", camt)
        ' A camt.055 reads back into the same message.
        Assert.Equal(Strip(camt), Strip(Convert(Encoding.UTF8.GetBytes(camt), FileType.Camt055, FileType.Camt055)))

        Dim gFile As GenericFile = Nothing
        Assert.Null(Convert(Data("52_TRIBAN_TRIBAN_badtype.txt"), FileType.TRIBAN, FileType.Pain001, gFile))
        Assert.StartsWith("Λάθος εγγραφή: Γραμμή 1. TRIBAN100", gFile.ErrorMessageFriendly)
    End Sub

    <Fact>
    Public Sub TribanWithTwoCustomersCountsAndNamesEach()
        Dim rows() As String = Lines(Cp1253.GetString(Data("50_TRIBAN_TRIBAN.txt")))
        ' This copies the body rows, everything except the first and last lines, as a second
        ' customer. Each row starting with 200 gets the 18-character prefix "200" plus
        ' 000000007654321.
        Dim second As IEnumerable(Of String) = rows.Skip(1).Take(rows.Length - 2).Select(Function(r) If(r.StartsWith("200"), "200000000007654321" & r.Substring(18), r))
        ' The layout is header, original body, copied body, then the final row. That gives 2 + 2 =
        ' 4 transactions in the control data.
        Dim text As String = String.Join(vbCrLf, {rows(0)}.Concat(rows.Skip(1).Take(rows.Length - 2)).Concat(second).Concat({rows.Last()})) & vbCrLf
        Dim camt As String = Convert(Cp1253.GetBytes(text), FileType.TRIBAN, FileType.Camt055)
        Assert.Contains("<CtrlData><NbOfTxs>4</NbOfTxs></CtrlData>", camt)
        Assert.Contains("<Id>000000007654321</Id>", camt)

        ' Two 400s of one 300 with different expenses go to two groups of one transaction each.
        Dim split As String = Cp1253.GetString(Data("50_TRIBAN_TRIBAN.txt"))
        ' The +1 skips the line feed, so last is where the final 400 row begins.
        Dim last As Integer = split.LastIndexOf(vbLf & "400") + 1
        ' Three characters at offset 334 of that row are overwritten with "OUR". This gives the
        ' two 400 rows different expenses, which puts them in separate groups.
        split = split.Remove(last + 334, 3).Insert(last + 334, "OUR")
        Dim groups As String = Convert(Cp1253.GetBytes(split), FileType.TRIBAN, FileType.Camt055)
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(groups, "<NbOfTxs>1</NbOfTxs>").Count)

        ' Trailers filled through their properties write their whole width.
        Assert.Equal(500, New TRIBAN_800 With {.RecType = "800"}.Serialize().Length)
        Assert.Equal(500, New TRIBAN_900 With {.RecType = "900"}.Serialize().Length)
    End Sub

    Private Shared Function Strip(ByVal xml As String) As String
        Return Text.RegularExpressions.Regex.Replace(xml, "<CreDtTm>[^<]*</CreDtTm>", "")
    End Function

    <Fact>
    Public Sub DirectDebitToTwinAndPain008AndBack()
        Dim source() As Byte = Data("80_DirectDebit.txt")
        Assert.Equal(Cp1253.GetString(source), Convert(source, FileType.DirectDebit, FileType.DirectDebit))
        Dim iban As String = Convert(source, FileType.DirectDebit, FileType.DirectDebitIBAN)
        ' Every DirectDebitIBAN line is 400 wide, and converting back gives the source exactly.
        Assert.All(Lines(iban), Sub(l) Assert.Equal(400, l.Length))
        Assert.Equal(Cp1253.GetString(source), Convert(Cp1253.GetBytes(iban), FileType.DirectDebitIBAN, FileType.DirectDebit))

        Dim pain008 As String = Convert(Cp1253.GetBytes(iban), FileType.DirectDebitIBAN, FileType.Pain008)
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>300.5</CtrlSum>", pain008)
        Assert.Contains("<InstdAmt Ccy=""EUR"">100.25</InstdAmt>", pain008)
        Assert.Equal(Strip(pain008), Strip(Convert(Encoding.UTF8.GetBytes(pain008), FileType.Pain008, FileType.Pain008)))

        ' A blank debit date is written as zeros and reads back.
        Dim undated() As Byte = Cp1253.GetBytes(Cp1253.GetString(source).Replace("202403101 ", "        1 "))
        For Each target In {FileType.DirectDebit, FileType.DirectDebitIBAN}
            Dim written As String = Convert(undated, FileType.DirectDebit, target)
            Assert.Contains("00000000" & "1 ", written)
            Assert.Equal(written, Convert(Cp1253.GetBytes(written), target, target))
        Next
    End Sub

    <Fact>
    Public Sub SBatchFilesConvertBothWays()
        Dim source() As Byte = Data("60_SBatch_SBatch.txt")
        Assert.Equal(Cp1253.GetString(source), Convert(source, FileType.SBatch, FileType.SBatch))
        Dim iban As String = Convert(source, FileType.SBatch, FileType.SBatchIBAN)
        ' Every SBatchIBAN line is 580 wide, and the reverse conversion restores the source byte
        ' for byte.
        Assert.All(Lines(iban), Sub(l) Assert.Equal(580, l.Length))
        Assert.Equal(Cp1253.GetString(source), Convert(Cp1253.GetBytes(iban), FileType.SBatchIBAN, FileType.SBatch))
    End Sub

    <Fact>
    Public Sub Pain001ReadsGroupTotalsAndCreditorIdsBack()
        ' The control sum is changed to 1500.25, which no longer matches the 300.5 of the amounts.
        ' The creditor id NOTPROVIDED becomes VAT123. Reading the file back must keep both as
        ' written, not recompute or reset them.
        Dim pain As String = Convert(Data("50_TRIBAN_TRIBAN.txt"), FileType.TRIBAN, FileType.Pain001).
            Replace("<CtrlSum>300.5</CtrlSum><PmtTpInf>", "<CtrlSum>1500.25</CtrlSum><PmtTpInf>").Replace("<Othr><Id>NOTPROVIDED</Id></Othr></OrgId></Id></Cdtr>", "<Othr><Id>VAT123</Id></Othr></OrgId></Id></Cdtr>")
        Dim again As String = Convert(Encoding.UTF8.GetBytes(pain), FileType.Pain001, FileType.Pain001)
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>1500.25</CtrlSum><PmtTpInf>", again)
        Assert.Contains("<Cdtr><Nm>ΝΙΚΟΛΑΟΥ</Nm><Id><OrgId><Othr><Id>VAT123</Id>", again)
        ' A group without the optional batch booking is written without it.
        Dim unbooked As String = System.Text.RegularExpressions.Regex.Replace(pain, "<BtchBookg>[^<]*</BtchBookg>", "")
        Dim rewritten As String = Convert(Encoding.UTF8.GetBytes(unbooked), FileType.Pain001, FileType.Pain001)
        Assert.Contains("<NbOfTxs>2</NbOfTxs><CtrlSum>1500.25</CtrlSum><PmtTpInf>", rewritten)
        Assert.DoesNotContain("<BtchBookg>", rewritten)
    End Sub

    <Fact>
    Public Sub DiasRejectionCodesAreLatin()
        ' The pain.002 reason AC04 must map to the DIAS code E17 for TR.
        Assert.Equal("E17", Utils.Pain.GetPain002RejectionDIASCodeForTR("AC04"))
    End Sub
End Class
