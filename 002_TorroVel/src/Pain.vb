' Translates the codes used in pain XML payment messages to and from the codes and texts of other
' file formats. It covers purpose codes to AWB file types, product codes and single-character
' indicators to purpose codes, bank numbers to and from BIC strings, and pain.002 rejection codes
' to numeric codes, Greek reason texts and three-character DIAS codes. Every function is a shared
' Select Case or dictionary lookup that keeps no state between calls. Several reverse or feed
' functions in Excel: GetPain002RejectionCodeForTR gives keys for
' Excel.GetGalroTorRejectionDescription, and the fee, task and charge converters reverse the Excel
' DIAS character functions.
Imports System.Xml.XPath

Partial Public Class Utils
    Public Class Pain
        ''' <summary>
        ''' The purpose code decides first. The target file type is used only when PurposeCode is
        ''' none of SALA, SUPP or GDSV. For example, "PENS" with AWBSuppliersIBAN gives "03", and "SALA"
        ''' with AWBOther gives "02". When neither matches, the result is an empty string.
        ''' </summary>
        Public Shared Function GetPainToAWBFileType(ByVal PurposeCode As String, ByVal targetFileType As FileType) As String
            Dim awbFileType As String = String.Empty

            Select Case PurposeCode
                Case "SALA"
                    awbFileType = "02"
                Case "SUPP"
                    awbFileType = "03"
                Case "GDSV"
                    awbFileType = "00"
            End Select

            If awbFileType = String.Empty Then
                Select Case targetFileType
                    Case FileType.AWBPayroll, FileType.AWBPayrollIBAN
                        Return "02"
                    Case FileType.AWBSuppliers, FileType.AWBSuppliersIBAN
                        Return "03"
                    Case FileType.AWBOther, FileType.AWBOtherIBAN
                        Return "00"
                End Select
            End If
            Return awbFileType
        End Function

        ''' <summary>
        ''' Product codes 1 to 5 and 201 to 203 each map to a four-letter purpose code. Any other
        ''' code returns the literal text "Unknown Product Code", not an empty string, so callers
        ''' cannot test the result for emptiness. GSCB and INVS have no character in
        ''' Excel.ExcelDIASGetTaskIndicatorCharacter, which turns them into a space.
        ''' </summary>
        Public Shared Function GetPurposeCodeFromProductCode(ByVal productCode As Integer) As String
            Dim Purpose As String = String.Empty
            Select Case productCode
                Case 1
                    Purpose = "SALA"
                Case 2
                    Purpose = "PENS"
                Case 3
                    Purpose = "SSBE"
                Case 4
                    Purpose = "DIVD"
                Case 5
                    Purpose = "INSU"
                Case 201
                    Purpose = "SUPP"
                Case 202
                    Purpose = "GSCB"
                Case 203
                    Purpose = "INVS"
                Case Else
                    Purpose = "Unknown Product Code"
            End Select

            Return Purpose
        End Function


        ''' <summary>
        ''' Reads the two characters at zero-based positions 15 and 16 of MsgId. "01" or "91", "02"
        ''' or "92", and "03" each select one of three file type names, and any other pair gives an
        ''' empty string. A MsgId shorter than 17 characters makes Substring throw.
        ''' </summary>
        Public Shared Function GetFileType(ByVal MsgId As String) As String
            Dim FileType As String = String.Empty
            Dim FileTypeIndicator As String = MsgId.Substring(15, 2)

            If FileTypeIndicator = "01" Or FileTypeIndicator = "91" Then
                FileType = "TR014I00"
            ElseIf FileTypeIndicator = "02" Or FileTypeIndicator = "92" Then
                FileType = "TR014O00"
            ElseIf FileTypeIndicator = "03" Then
                FileType = "TR014R00"
            End If

            Return FileType
        End Function

        ''' <summary>
        ''' Finds a BIC by a linear scan that trims both sides and compares them in lower case, so "
        ''' pirbgraaxxx " matches. It returns that BIC's bank number, or -1 when none match. Each
        ''' BIC appears once in this table, but the Integer overload maps several bank numbers to
        ''' one BIC. Looking up 15 there gives "PIRBGRAAXXX", and looking that up here gives 17, not
        ''' 15.
        ''' </summary>
        Public Shared Function GetBICCode(ByVal BICCode As String) As Integer
            Dim Result As Integer = -1
            ' The dictionary is rebuilt on every call, and this table is smaller than the one in
            ' the Integer overload.
            Dim BICCodes As New Dictionary(Of Integer, String)()
            BICCodes.Add(10, "BNGRGRAAXXX")
            BICCodes.Add(11, "ETHNGRAAXXX")
            BICCodes.Add(14, "CRBAGRAAXXX")
            BICCodes.Add(16, "ATTIGRAAXXX")
            BICCodes.Add(17, "PIRBGRAAXXX")
            BICCodes.Add(26, "ERBKGRAAXXX")
            BICCodes.Add(34, "IBOGGRAAXXX")
            BICCodes.Add(39, "PARBGRAX")
            BICCodes.Add(40, "FIATGRA1")
            BICCodes.Add(50, "BSIRGRAAXXX")
            BICCodes.Add(56, "AEGEGRAAXXX")
            BICCodes.Add(64, "RBOSGRAAXXX")
            BICCodes.Add(69, "STXAGRA1XXX")
            BICCodes.Add(71, "MIDLGRAAXXX")
            BICCodes.Add(72, "HYVEGRAAXXX")
            BICCodes.Add(75, "STIOGR21XXX")
            BICCodes.Add(81, "BOFAGR2XXXX")
            BICCodes.Add(84, "CITIGRAAXXX")
            BICCodes.Add(87, "STPGGRA1XXX")
            BICCodes.Add(88, "STEOGR21XXX")
            BICCodes.Add(89, "STKAGRA1XXX")
            BICCodes.Add(91, "STTKGR21XXX")
            BICCodes.Add(92, "STKPGRA1XXX")
            BICCodes.Add(94, "STPIGR21XXX")
            BICCodes.Add(95, "STDRGR21XXX")
            BICCodes.Add(97, "CDLFGRA1XXX")
            BICCodes.Add(99, "COESGR21XXX")
            BICCodes.Add(107, "KEDRGRAAXXX")
            BICCodes.Add(109, "TCZBGRATXXX")
            BICCodes.Add(199, "HEPOGR21XXX")
            For Each BIC As KeyValuePair(Of Integer, String) In BICCodes
                If BICCode.ToLower().Trim() = BIC.Value.ToLower().Trim() Then
                    Result = BIC.Key
                    Exit For
                End If
            Next

            Return Result
        End Function

        ''' <summary>
        ''' Several bank numbers share one BIC; for example, 12, 13, 14, 36, 79 and 93 all give
        ''' "CRBAGRAAXXX". A number not in the table returns an empty string.
        ''' </summary>
        Public Shared Function GetBICCode(ByVal BankCode As Integer) As String
            Dim Result As String = String.Empty
            Dim BICCodes As New Dictionary(Of Integer, String)()
            BICCodes.Add(10, "BNGRGRAAXXX")
            BICCodes.Add(11, "ETHNGRAAXXX")
            BICCodes.Add(12, "CRBAGRAAXXX")
            BICCodes.Add(13, "CRBAGRAAXXX")
            BICCodes.Add(14, "CRBAGRAAXXX")
            BICCodes.Add(15, "PIRBGRAAXXX")
            BICCodes.Add(16, "ATTIGRAAXXX")
            BICCodes.Add(17, "PIRBGRAAXXX")
            BICCodes.Add(26, "ERBKGRAAXXX")
            BICCodes.Add(28, "PIRBGRAAXXX")
            BICCodes.Add(32, "PIRBGRAAXXX")
            BICCodes.Add(34, "IBOGGRAAXXX")
            BICCodes.Add(36, "CRBAGRAAXXX")
            BICCodes.Add(37, "ERBKGRAAXXX")
            BICCodes.Add(38, "PIRBGRAAXXX")
            BICCodes.Add(39, "PARBGRAX")
            BICCodes.Add(40, "FIATGRA1")
            BICCodes.Add(43, "PIRBGRAAXXX")
            BICCodes.Add(47, "ERBKGRAAXXX")
            BICCodes.Add(49, "PIRBGRAAXXX")
            BICCodes.Add(50, "BSIRGRAAXXX")
            BICCodes.Add(54, "ETHNGRAAXXX")
            BICCodes.Add(55, "ETHNGRAAXXX")
            BICCodes.Add(56, "AEGEGRAAXXX")
            BICCodes.Add(59, "BNGRGRAAXXX")
            BICCodes.Add(64, "RBOSGRAAXXX")
            BICCodes.Add(69, "STXAGRA1XXX")
            BICCodes.Add(71, "MIDLGRAAXXX")
            BICCodes.Add(72, "HYVEGRAAXXX")
            BICCodes.Add(73, "PIRBGRAAXXX")
            BICCodes.Add(75, "STIOGR21XXX")
            BICCodes.Add(79, "CRBAGRAAXXX")
            BICCodes.Add(81, "BOFAGR2XXXX")
            BICCodes.Add(84, "CITIGRAAXXX")
            BICCodes.Add(87, "STPGGRA1XXX")
            BICCodes.Add(88, "STEOGR21XXX")
            BICCodes.Add(89, "STKAGRA1XXX")
            BICCodes.Add(91, "STTKGR21XXX")
            BICCodes.Add(92, "STKPGRA1XXX")
            BICCodes.Add(93, "CRBAGRAAXXX")
            BICCodes.Add(94, "STPIGR21XXX")
            BICCodes.Add(95, "STDRGR21XXX")
            BICCodes.Add(96, "ERBKGRAAXXX")
            BICCodes.Add(97, "CDLFGRA1XXX")
            BICCodes.Add(99, "COESGR21XXX")
            BICCodes.Add(107, "KEDRGRAAXXX")
            BICCodes.Add(109, "TCZBGRATXXX")
            BICCodes.Add(199, "HEPOGR21XXX")

            If BICCodes.ContainsKey(BankCode) Then
                Result = BICCodes(BankCode)
            End If

            Return Result
        End Function

        ''' <summary>
        ''' Returns a Byte code, or Byte.MaxValue (255) when the code matches no case. In decimal,
        ''' AC03 gives 20, AC04 23, AC06 24, AM04 27, CURR 30, BE01 5, BE06 3 and an empty code 50,
        ''' while AG01, DT01, MS03, RGCT and RJCT give 99. An empty code gives 50 here, but
        ''' GetPain002RejectionCodeForTR gives 1 for it.
        ''' </summary>
        Public Shared Function GetPain002RejectionCode(ByVal rejectionCode As String) As Byte
            Dim resultCode As Byte = Byte.MaxValue

            Select Case rejectionCode
                Case "AC03"
                    Return &H14
                Case "AC04"
                    Return &H17
                Case "AC06"
                    Return &H18
                Case "AC06"
                    Return &H1D
                Case "AG01"
                    Return &H63
                Case "AM04"
                    Return &H1B
                Case "BE01"
                    Return &H5
                Case "BE06"
                    Return &H3
                Case "CURR"
                    Return &H1E
                Case "DT01"
                    Return &H63
                Case ""
                    Return &H32
                Case "MS03"
                    Return &H63
                Case "RGCT"
                    Return &H63
                Case "RJCT"
                    Return &H63
            End Select

            Return resultCode
        End Function

        ''' <summary>
        ''' Returns a short Greek reason for a pain.002 code. An empty code returns the success
        ''' text, and an unlisted code returns an empty string.
        ''' </summary>
        Public Shared Function GetPain002RejectionReason(ByVal rejectionCode As String) As String
            Dim result As String = String.Empty
            Select Case rejectionCode
                Case "AC03"
                    Return "ANYΠΑΡΚΤΟΣ ΛOΓΑΡΙΑΣΜΟΣ"
                Case "AC04"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ KΛEIΣTOΣ"
                Case "AC06"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ ΔEΣMEYMΕΝΟΣ"
                Case "AC06"
                    Return "ΛHΞH ETAIPΙΚΟΥ"
                Case "AG01"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ XOPHΓΗΣΕΩΝ"
                Case "AG01"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ AKINHTOΣ"
                Case "AG01"
                    Return "MH AΠOΔΕΚΤΗ KATHΓΟΡΙΑ ΠEΛATH"
                Case "AG01"
                    Return "ΛAΘOΣ ΓENΙΚΟΣ ΛOΓAPΙΑΣΜΟΣ"
                Case "AG01"
                    Return "AΞ. ΔIAΘΕΣΙΜΟΤΗΤΑΣ < AΞ. EKTΟΚΙΣΜΟΥ"
                Case "AM04"
                    Return "MHΔENΙΚΟ YΠOΛΟΙΠΟ"
                Case "AM04"
                    Return "ANEΠΑΡΚΕΣ YΠOΛΟΙΠΟ"
                Case "BE01"
                    Return "ΛΟΓΑΡΙΑΣΜΟΣ ΔΕΝ ΑΝΗΚΕΙ ΣΤΟΝ ΠΕΛΑΤΗ"
                Case "BE06"
                    Return "ΑΝΥΠΑΡΚΤΟΣ ΠΕΛΑΤΗΣ"
                Case "CURR"
                    Return "ΛAΘOΣ KΩΔΙΚΟΣ NOMIΣMΑΤΟΣ"
                Case "DT01"
                    Return "ΗΜΕΡΟΜΗΝΙΑ ΧΡΕΩΣΗΣ ΜΗ ΑΠΟΔΕΚΤΗ"
                Case ""
                    Return "ΕΠΙΤΥΧΗΣ"
                Case "MS03"
                    Return "ΆΛΛΗ ΑΙΤΙΑ ΑΠΟΡΡΙΨΗΣ"
                Case "RGCT"
                    Return "ΑΣΥΜΦΩΝΙΑ ΣΥΝΟΛΟΥ ΕΓΓΡΑΦΩΝ"
                Case "RJCT"
                    Return "ΜΗ ΑΠΟΔΕΚΤΟΣ ΤΥΠΟΣ ΕΓΓΡΑΦΗΣ"
                Case "RJCT"
                    Return "ΜΗ ΑΠΟΔΕΚΤΗ ΣΕΙΡΑ ΕΓΓΡΑΦΩΝ"
                Case "RJCT"
                    Return "ΜΗ ΑΠΟΔΕΚΤΟΣ ΑΡ. ΟΜΑΔΑΣ ΣΕ ΕΓΓΡΑΦΗ ΤΥΠΟΥ 2"
                Case "RJCT"
                    Return "ΜΗ ΑΡΙΘΜΗΤΙΚΟ ΠΟΣΟ"
                Case "RJCT"
                    Return "ΑΣΥΜΦΩΝΙΑ ΣΥΝΟΛΙΚΟΥ ΠΟΣΟΥ"
                Case "RJCT"
                    Return "ΜΗ ΑΠΟΔΕΚΤΗ ΕΝΔΕΙΞΗ ISO(EUR)"
                Case "RJCT"
                    Return "ΑΔΥΝΑΤΗ ΧΡΕΩΠΙΣΤΩΣΗ"
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Unlike the other reason lookups, this never returns an empty string. Unknown codes fall
        ''' back to the same text as the RJCT case. The texts match entries of
        ''' Excel.GetGalroTorRejectionDescription.
        ''' </summary>
        Public Shared Function GetPain002GalroTorRejectionReason(ByVal rejectionCode As String) As String
            ' An empty code is not listed, so it gets the fallback text rather than the success
            ' text that "KENO" returns.
            Select Case rejectionCode
                Case "KENO"
                    Return "ΕΠΙΤΥΧΗΣ ΚΙΝΗΣΗ"
                Case "AC01"
                    Return "ANYΠΑΡΚΤΟΣ ΛOΓΑΡΙΑΣΜΟΣ"
                Case "MS03"
                    Return "ΛAΘOΣ ΣYΣTHMATOΣ"
                Case "AG01"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ XOPHΓΗΣΕΩΝ – ΔΕΝ ΜΠΟΡΕΙ ΝΑ ΠΙΣΤΩΘΕΙ"
                Case "AC04"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ KΛEIΣTOΣ"
                Case "AC06"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ ΔEΣMEYMΕΝΟΣ"
                Case "AG01"
                    Return "ΛOΓΑΡΙΑΣΜΟΣ AKINHTOΣ"
                Case "AM04"
                    Return "MHΔENΙΚΟ YΠOΛΟΙΠΟ"
                Case "AM04"
                    Return "ANEΠΑΡΚΕΣ YΠOΛΟΙΠΟ"
                Case "KENO"
                    Return "EΓINE MEPIKH XPEΩΣH"
                Case "AC06"
                    Return "ΛHΞH ETAIPΙΚΟΥ / ΕΓΓΡΑΦΩΝ ΝΟΜΙΜΟΠΟΙΗΣΕΩΣ ΕΤΑΙΡΙΑΣ"
                Case "CURR"
                    Return "ΛAΘOΣ KΩΔΙΚΟΣ NOMIΣMΑΤΟΣ"
                Case "AG01"
                    Return "MH AΠOΔΕΚΤΗ  KATHΓΟΡΙΑ ΠEΛATH"
                Case "AG01"
                    Return "ΛAΘOΣ ΓEN. ΛOΓAP"
                Case "DT01"
                    Return "AΞ. ΔIAΘ. < AΞ. EKT"
                Case "RJCT"
                    Return "ΑΔΥΝΑΤΗ ΧΡΕΩΠΙΣΤΩΣΗ"
                Case "MD01"
                    Return "ΑΝΥΠ. ΚΩΔ. ΟΡΓΑΝΙΣΜΟΥ"
                Case "MS03"
                    Return "ΑΣΥΜΦ. ΣΤΟΙΧΕΙΩΝ ΟΦΕΙΛΗΣ"
                Case "MS03"
                    Return "ΠΛΗΡΩΜΗ ΜΙΚΡ. ΟΦΕΙΛΗΣ"
                Case "MS03"
                    Return "ΠΛΗΡΩΜΗ ΜΕΓ. ΟΦΕΙΛΗΣ"
                Case "RC01"
                    Return "ΑΝΥΠΑΡΚΤΟΣ ΚΩΔ. ΤΡΑΠΕΖΑΣ"
                Case "MS03"
                    Return "ΛΑΘΟΣ ΚΑΤΗΓΟΡΙΑ ΠΛΗΡΩΜΩΝ"
                Case "DT01"
                    Return "ΛΑΘΟΣ ΗΜ/ΝΙΑ ΟΦΕΙΛΗΣ"
                Case "MD02"
                    Return "ΥΠΟΧΡΕΤΙΚΟ ΠΕΔΙΟ ΜΗ ΣΥΜΠΛΗΡΩΜΕΝΟ"
            End Select

            Return "ΑΔΥΝΑΤΗ ΧΡΕΩΠΙΣΤΩΣΗ"
        End Function

        ''' <summary>
        ''' Results are the numeric keys of Excel.GetGalroTorRejectionDescription. For example,
        ''' "AC04" gives &amp;H17 = 23, the closed-account text, and "" gives 1, the success text.
        ''' AC06, AG01, MS03 and RJCT all map to &amp;H22 = 34. Unknown codes return -1, which that
        ''' lookup turns into an empty string.
        ''' </summary>
        Public Shared Function GetPain002RejectionCodeForTR(ByVal rejectionCode As String) As Integer
            Dim resultCode As Integer = -1

            ' The other results in decimal: AC01 gives 20, AM04 27, CURR 30, DT01 33, MD01 35,
            ' RC01 39 and MD02 42. Each is a key in Excel.GetGalroTorRejectionDescription.
            Select Case rejectionCode
                Case "AC01"
                    Return &H14
                Case "AC04"
                    Return &H17
                Case "AC06"
                    Return &H22
                Case "AG01"
                    Return &H22
                Case "AM04"
                    Return &H1B
                Case "CURR"
                    Return &H1E
                Case "DT01"
                    Return &H21
                Case ""
                    Return &H1
                Case "MD01"
                    Return &H23
                Case "MD02"
                    Return &H2A
                Case "MS03"
                    Return &H22
                Case "RC01"
                    Return &H27
                Case "RJCT"
                    Return &H22
            End Select

            Return resultCode
        End Function

        ''' <summary>
        ''' Maps a pain.002 reason code to a three-character code, with DUPL, FRAD, MS03, NA and
        ''' TECH all giving "E99". An unlisted code, including an empty one, returns an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetPain002RejectionDIASCodeForTR(ByVal rejectionCode As String) As String
            Dim resultCode As String = String.Empty

            Select Case rejectionCode
                Case "AC01"
                    Return "E18"
                Case "AC04"
                    Return "E17"
                Case "AC06"
                    Return "E12"
                Case "AG01"
                    Return "E15"
                Case "AM06"
                    Return "D24"
                Case "AM09"
                    Return "D21"
                Case "BE01"
                    Return "E20"
                Case "BE06"
                    Return "E43"
                Case "DT01"
                    Return "D26"
                Case "DUPL"
                    Return "E99"
                Case "FRAD"
                    Return "E99"
                Case "MS03"
                    Return "E99"
                Case "NA"
                    Return "E99"
                Case "RF01"
                    Return "D42"
                Case "TECH"
                    Return "E99"
                Case "X008"
                    Return "D22"
                Case "X018"
                    Return "E40"
                Case "X040"
                    Return "D23"
                Case "X100"
                    Return "E13"
                Case "X101"
                    Return "E19"
                Case "X102"
                    Return "E30"
                Case "X103"
                    Return "E41"
                Case "X104"
                    Return "E44"
                Case "X105"
                    Return "E50"
            End Select

            Return resultCode
        End Function

        ''' <summary>
        ''' Reverses Excel.ExcelDIASGetFeesIndicatorCharacter after trimming and upper-casing. Only
        ''' "O" and "S" give a value ("OUR" and "SHA"). "K", blank and any other input give an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetPain002FeesFromIndicatorCharacter(ByVal FeeIndicator As String) As String
            Dim result As String = String.Empty
            Select Case FeeIndicator.ToUpper().Trim()
                Case "K", " "
                    result = String.Empty
                Case "O"
                    result = "OUR"
                Case "S"
                    result = "SHA"
                Case Else
                    result = String.Empty
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Reverses Excel.ExcelDIASGetTaskIndicatorCharacter and also accepts "0", "7" and "8",
        ''' which that function never produces. Only Trim is applied before matching. Unlisted input
        ''' gives an empty string, and Nothing throws.
        ''' </summary>
        Public Shared Function GetPain002TaskIndicatorFromCharacter(ByVal TaskIndicator As String) As String
            Dim result As String = String.Empty
            Select Case TaskIndicator.Trim()
                Case "0"
                    Return "OTHR"
                Case "1"
                    Return "SALA"
                Case "2"
                    Return "PENS"
                Case "3"
                    Return "SSBE"
                Case "4"
                    Return "DIVD"
                Case "5"
                    Return "INSU"
                Case "6"
                    Return "SUPP"
                Case "7"
                    Return "GSCB"
                Case "8"
                    Return "INVS"
                Case "A"
                    Return "MDCS"
                Case "B"
                    Return "GDSV"
                Case "C"
                    Return "BENE"
                Case "D"
                    Return "INTC"
                Case Else
                    result = String.Empty
            End Select

            Return result
        End Function

        ''' <summary>
        ''' "0" and any unlisted input both give an empty string, so an empty charge value
        ''' round-trips through Excel.ExcelDIASGetChargeTypeCharacter as "" to "0" and back to "".
        ''' "1" gives "TRUE" and "2" gives "FALSE".
        ''' </summary>
        Public Shared Function GetPain002ChargeTypeFromCharacter(ByVal ChargeIndicator As String) As String
            Dim result As String = String.Empty
            Select Case ChargeIndicator.ToUpper().Trim()
                Case "0"
                    result = String.Empty
                Case "1"
                    result = "TRUE"
                Case "2"
                    result = "FALSE"
                Case Else
                    result = String.Empty
            End Select

            Return result
        End Function
    End Class
End Class
