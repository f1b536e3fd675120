' Builds the Aspose.Cells worksheet layouts that show payment batches in Excel, and translates
' bank status, rejection and indicator codes to and from display text. The header builders write
' Greek labels into fixed cells: batch fields go in column C with their values styled in column D,
' and detail column titles sit on row 9, or on row 11 for the DIAS IBAN layout. All styling goes
' through the SetRange* helpers, and each helper resolves an A1-style range string and rewrites
' the style of every cell in it. The debit and IBAN builders call the credit builders and only add
' columns, so a change to a credit header also changes them. The remaining functions are stateless
' Select Case lookups.
Imports System.Drawing
Imports Aspose.Cells

Partial Public Class Utils
    Public Class Excel

        ''' <summary>
        ''' Lays out an 8-row batch block with labels in C1:C8. D5:D6 get a date format on a yellow
        ''' fill, and D7 gets Courier New on a paler fill. Only C1:D7 is framed, so row 8 (the
        ''' total) has no border and gets its own bold font across C8:E8. The details header written
        ''' by ExcelCreditCreateDetailsHeader starts on row 9, just below this block.
        ''' </summary>
        Public Shared Sub ExcelCreditCreateHeader(ByRef workSheet As Worksheet)
            Dim style As Style = New Style()

            'Batch Information
            SetRangeOutline(workSheet, "C1:D7", CellBorderType.Thin, "#000000")
            SetRangeFont(workSheet, "C1:D7", "Arial Greek", 10, "#800000")

            ' Per-cell borders cover only the lower three rows, so C1:D4 keep just the outer frame
            ' drawn by the outline call above.
            SetRangeBorder(workSheet, "C5:D7", CellBorderType.Thin, "#000000")

            ' A custom number format changes only how numeric or date cell values are shown; text
            ' put into D5:D6 appears as written.
            SetRangeCustomFormat(workSheet, "D5:D6", "dd/MM/yyyy")
            SetRangeBackgroundColor(workSheet, "D5:D6", "#ffff99")
            SetRangeAlignment(workSheet, "D5:D6", TextAlignmentType.Right)

            SetRangeBackgroundColor(workSheet, "D7", "#ffffcc")
            SetRangeAlignment(workSheet, "D7", TextAlignmentType.Left)
            ' This four-argument overload passes Nothing for colour and bold. D7 therefore keeps
            ' the #800000 colour set on C1:D7 above, and only its font name and size change.
            SetRangeFont(workSheet, "D7", "Courier New", 10)

            ' C8:E8 lies outside the C1:D7 range styled earlier, so this call alone sets its font,
            ' colour and bold.
            SetRangeFont(workSheet, "C8:E8", "Arial Greek", 10, "#993366", True)

            workSheet.Cells("C1").PutValue("Κωδικός Χ/Π Πελάτη")
            workSheet.Cells("C2").PutValue("Επωνυμία")
            workSheet.Cells("C3").PutValue("Όνομα κατάστασης")
            workSheet.Cells("C4").PutValue("Κατάστημα")
            workSheet.Cells("C5").PutValue("Ημ. Πληρωμής")
            workSheet.Cells("C6").PutValue("Ημ. Δημιουργίας Αρχείου")
            workSheet.Cells("C7").PutValue("Λογαριασμός Χρέωσης")
            workSheet.Cells("C8").PutValue("Συνολικό Ποσό")
        End Sub

        ''' <summary>
        ''' The credit IBAN header is the same block as the plain credit header, with no extra
        ''' fields.
        ''' </summary>
        Public Shared Sub ExcelCreditIBANCreateHeader(ByRef workSheet As Worksheet)
            ExcelCreditCreateHeader(workSheet)
        End Sub

        ''' <summary>
        ''' Writes the detail column titles for columns A to F on row 9. The four styling passes
        ''' each read a cell's style, change only their own properties and write it back, so their
        ''' order does not change the result.
        ''' </summary>
        Public Shared Sub ExcelCreditCreateDetailsHeader(ByRef workSheet As Worksheet)
            workSheet.Cells("A9").PutValue("Α/Α")
            workSheet.Cells("B9").PutValue("Λογαριασμός")
            workSheet.Cells("C9").PutValue("Αιτιολογία-Ονομα (Μέχρι 28 Χαρακτήρες)")
            workSheet.Cells("D9").PutValue("Ποσό Αποστολής")
            workSheet.Cells("E9").PutValue("Ποσό Εκτέλεσης")
            workSheet.Cells("F9").PutValue("Reference")

            SetRangeBorder(workSheet, "A9:F9", CellBorderType.Hair, "#000000")
            SetRangeAlignment(workSheet, "A9:F9", TextAlignmentType.Center)
            SetRangeBackgroundColor(workSheet, "A9:F9", "#ffffcc")
            SetRangeFont(workSheet, "A9:F9", "Arial Greek", 10, "#800000", True)
        End Sub

        ''' <summary>
        ''' Builds A9:F9 through the credit details header, then adds G9 and repeats the same four
        ''' styling calls on that one cell so it matches. A restyle of row 9 has to be made both
        ''' here and in ExcelCreditCreateDetailsHeader.
        ''' </summary>
        Public Shared Sub ExcelCreditIBANCreateDetailsHeader(ByRef workSheet As Worksheet)
            ExcelCreditCreateDetailsHeader(workSheet)
            workSheet.Cells("G9").PutValue("Πρόσθετη Πληροφορία")

            SetRangeBorder(workSheet, "G9", CellBorderType.Hair, "#000000")
            SetRangeAlignment(workSheet, "G9", TextAlignmentType.Center)
            SetRangeBackgroundColor(workSheet, "G9", "#ffffcc")
            SetRangeFont(workSheet, "G9", "Arial Greek", 10, "#800000", True)
        End Sub

        ''' <summary>
        ''' The debit header is the same block as the credit header.
        ''' </summary>
        Public Shared Sub ExcelDebitCreateHeader(ByRef workSheet As Worksheet)
            ExcelCreditCreateHeader(workSheet)
        End Sub

        ''' <summary>
        ''' The debit details header is the same A9:F9 row as the credit one.
        ''' </summary>
        Public Shared Sub ExcelDebitCreateDetailsHeader(ByRef workSheet As Worksheet)
            ExcelCreditCreateDetailsHeader(workSheet)
        End Sub

        ''' <summary>
        ''' The debit IBAN header is the same block as the credit header.
        ''' </summary>
        Public Shared Sub ExcelDebitIBANCreateHeader(ByRef workSheet As Worksheet)
            ExcelCreditCreateHeader(workSheet)
        End Sub

        ''' <summary>
        ''' Goes through ExcelDebitCreateDetailsHeader, and from there to the credit details header,
        ''' for A9:F9. It then writes G9:P9 itself. G9 gets the same label as the credit IBAN
        ''' variant, but that label is written here separately, so the two must be kept in step by
        ''' hand.
        ''' </summary>
        Public Shared Sub ExcelDebitIBANCreateDetailsHeader(ByRef workSheet As Worksheet)
            ExcelDebitCreateDetailsHeader(workSheet)

            workSheet.Cells("G9").PutValue("Πρόσθετη Πληροφορία")
            workSheet.Cells("H9").PutValue("Όνομα οφειλέτη")
            workSheet.Cells("I9").PutValue("Σκοπός")
            workSheet.Cells("J9").PutValue("Κατηγορία σκοπού")
            workSheet.Cells("K9").PutValue("Είδος άμεσης χρέωσης")
            workSheet.Cells("L9").PutValue("Μοναδικό στοιχείο αναφοράς της εντολής")
            workSheet.Cells("M9").PutValue("Ημερομηνία υπογραφής της εντολής")
            workSheet.Cells("N9").PutValue("Αναγνωριστικός κωδικός του δικαιούχου")
            workSheet.Cells("O9").PutValue("Μοναδικό στοιχείο αναφοράς της εντολής του αρχικού δικαιούχου")
            workSheet.Cells("P9").PutValue("Αναγνωριστικός κωδικός του αρχικού δικαιούχου")

            SetRangeBorder(workSheet, "G9:P9", CellBorderType.Hair, "#000000")
            SetRangeAlignment(workSheet, "G9:P9", TextAlignmentType.Center)
            SetRangeBackgroundColor(workSheet, "G9:P9", "#ffffcc")
            SetRangeFont(workSheet, "G9:P9", "Arial Greek", 10, "#800000", True)
        End Sub

        ''' <summary>
        ''' Lays out a 10-row batch block in C1:D10 and frames it. Every cell in the block gets hair
        ''' borders, D3:D4 get a date format, D1:D8 are left-aligned and D9:D10 are right-aligned.
        ''' The detail titles from ExcelDIASIBANCreateDetailsHeader go on row 11, directly below.
        ''' </summary>
        Public Shared Sub ExcelDIASIBANCreateHeader(ByRef workSheet As Worksheet)
            Dim style As Style = New Style()

            'Batch Information
            SetRangeOutline(workSheet, "C1:D10", CellBorderType.Thin, "#000000")
            SetRangeFont(workSheet, "C1:D10", "Arial Greek", 10, "#800000")
            SetRangeBorder(workSheet, "C1:D10", CellBorderType.Hair, "#000000")
            SetRangeCustomFormat(workSheet, "D3:D4", "dd/MM/yyyy")
            SetRangeAlignment(workSheet, "D1:D8", TextAlignmentType.Left)
            SetRangeAlignment(workSheet, "D9:D10", TextAlignmentType.Right)


            workSheet.Cells("C1").PutValue("Κωδικός Χ/Π Πελάτη")
            workSheet.Cells("C2").PutValue("Επωνυμία")
            workSheet.Cells("C3").PutValue("Ημ.Πληρωμής")
            workSheet.Cells("C4").PutValue("Ημ Δημιουργίας Αρχείου")
            workSheet.Cells("C5").PutValue("Λογαριασμός Χρέωσης IBAN")
            workSheet.Cells("C6").PutValue("Αιτιολογία χρεώσεως του εντολέα - πληρωτή")
            workSheet.Cells("C7").PutValue("Τρόπος χρέωσης των ενδοτραπεζικών μεταφορών μόνο")
            workSheet.Cells("C8").PutValue("Νόμισμα")
            workSheet.Cells("C9").PutValue("Αρίθμηση αρχείου")
            workSheet.Cells("C10").PutValue("Συνολικό ποσό χρεώσεως / πληρωμών του αρχείου")
            ' The label column is right-aligned so each label sits against its value in column D.
            SetRangeAlignment(workSheet, "C1:C10", TextAlignmentType.Right)
        End Sub

        ''' <summary>
        ''' Writes eleven detail column titles on row 11 and styles them. Titles in D11:K11 contain
        ''' vbCrLf breaks and only show on two lines because wrapping is switched on for that range
        ''' at the end of this method.
        ''' </summary>
        Public Shared Sub ExcelDIASIBANCreateDetailsHeader(ByRef workSheet As Worksheet)
            workSheet.Cells("A11").PutValue("Α/Α")
            workSheet.Cells("B11").PutValue("Λογαριασμός Πίστωσης")
            workSheet.Cells("C11").PutValue("Ποσό Αποστολής")
            workSheet.Cells("D11").PutValue("Κωδ. Αναφοράς" & vbCrLf & "Συναλλαγής GalroTor")
            workSheet.Cells("E11").PutValue("Πρόσθετη" & vbCrLf & "Πληροφορία")
            workSheet.Cells("F11").PutValue("Αιτιολογία Πίστωσης" & vbCrLf & "(Μέχρι 20 Χαρακτήρες)")
            workSheet.Cells("G11").PutValue("Ένδειξη Εξόδων" & vbCrLf & "Διατραπεζικών")
            workSheet.Cells("H11").PutValue("Κωδ. Εξυπηρετούμενης" & vbCrLf & "Εργασίας")
            workSheet.Cells("I11").PutValue("Ονοματεπώνυμο" & vbCrLf & "Δικαιούχου")
            workSheet.Cells("J11").PutValue("Κατάσταση" & vbCrLf & "Πληρωμής")
            workSheet.Cells("K11").PutValue("Αιτιολογία Απόρριψης / Επιστροφής")

            SetRangeBorder(workSheet, "A11:K11", CellBorderType.Hair, "#000000")
            ' The range here is A1:K11, not just row 11. If ExcelDIASIBANCreateHeader ran first,
            ' this call replaces its left and right alignments in C1:D10 with centred text, so the
            ' order of the two calls decides how the header block is aligned.
            SetRangeAlignment(workSheet, "A1:K11", TextAlignmentType.Center)
            SetRangeBackgroundColor(workSheet, "A11:K11", "#ffffcc")
            SetRangeFont(workSheet, "A11:K11", "Arial Greek", 10, "#800000", True)

            ' Wrapping is set on D11:K11 only; the titles in A11:C11 have no line breaks.
            Dim rng As Range = workSheet.Cells.CreateRange("D11:K11")
            Dim cl As Cell
            For Each cl In rng
                Dim style = cl.GetStyle()
                style.IsTextWrapped = True
                cl.SetStyle(style)
            Next
        End Sub

        ''' <summary>
        ''' Draws only the outer edge of the range through Range.SetOutlineBorder; inner cell edges
        ''' stay unchanged. SetRangeBorder, by contrast, puts all four borders on every cell.
        ''' ColorTranslator.FromHtml accepts "#rrggbb" strings and HTML colour names, and throws on
        ''' a string it cannot parse.
        ''' </summary>
        Public Shared Sub SetRangeOutline(ByRef workSheet As Worksheet, ByVal Range As String, ByVal borderStyle As CellBorderType, ByVal hexBorderColor As String)
            Dim r As Aspose.Cells.Range = workSheet.Cells.CreateRange(Range)
            r.SetOutlineBorder(BorderType.TopBorder, borderStyle, ColorTranslator.FromHtml(hexBorderColor))
            r.SetOutlineBorder(BorderType.BottomBorder, borderStyle, ColorTranslator.FromHtml(hexBorderColor))
            r.SetOutlineBorder(BorderType.LeftBorder, borderStyle, ColorTranslator.FromHtml(hexBorderColor))
            r.SetOutlineBorder(BorderType.RightBorder, borderStyle, ColorTranslator.FromHtml(hexBorderColor))
        End Sub

        ''' <summary>
        ''' Gives each cell in the range all four borders with the same line style and colour.
        ''' Neighbouring cells both set their shared edge. Each cell's style is read, changed and
        ''' written back, so its font, fill and format are kept.
        ''' </summary>
        Public Shared Sub SetRangeBorder(ByRef workSheet As Worksheet, ByVal Range As String, ByVal borderStyle As CellBorderType, ByVal hexBorderColor As String)
            Dim rng As Aspose.Cells.Range = workSheet.Cells.CreateRange(Range)
            Dim cl As Cell
            For Each cl In rng
                Dim style = cl.GetStyle()
                style.Borders(BorderType.LeftBorder).LineStyle = borderStyle
                style.Borders(BorderType.RightBorder).LineStyle = borderStyle
                style.Borders(BorderType.TopBorder).LineStyle = borderStyle
                style.Borders(BorderType.BottomBorder).LineStyle = borderStyle

                style.Borders(BorderType.LeftBorder).Color = ColorTranslator.FromHtml(hexBorderColor)
                style.Borders(BorderType.RightBorder).Color = ColorTranslator.FromHtml(hexBorderColor)
                style.Borders(BorderType.TopBorder).Color = ColorTranslator.FromHtml(hexBorderColor)
                style.Borders(BorderType.BottomBorder).Color = ColorTranslator.FromHtml(hexBorderColor)

                cl.SetStyle(style)
            Next
        End Sub

        ''' <summary>
        ''' Changes only the font name, because the chained call passes Nothing for size, colour and
        ''' bold and the main overload skips Nothing values.
        ''' </summary>
        Public Shared Sub SetRangeFont(ByRef workSheet As Worksheet, ByVal Range As String, ByVal fontName As String)
            Call SetRangeFont(workSheet, Range, fontName, Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Changes font name and size; colour and bold stay as they were.
        ''' </summary>
        Public Shared Sub SetRangeFont(ByRef workSheet As Worksheet, ByVal Range As String, ByVal fontName As String, ByVal fontSize? As Integer)
            Call SetRangeFont(workSheet, Range, fontName, fontSize, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Changes font name, size and colour; bold stays as it was.
        ''' </summary>
        Public Shared Sub SetRangeFont(ByRef workSheet As Worksheet, ByVal Range As String, ByVal fontName As String, ByVal fontSize? As Integer, ByVal fontColor As String)
            Call SetRangeFont(workSheet, Range, fontName, fontSize, fontColor, Nothing)
        End Sub

        ''' <summary>
        ''' All the shorter overloads end up here. The font name is always written, while size,
        ''' colour and bold are written only when the caller supplies them. That lets a later call
        ''' change one property without resetting the ones set by an earlier call.
        ''' </summary>
        Public Shared Sub SetRangeFont(ByRef workSheet As Worksheet, ByVal Range As String, ByVal fontName As String, ByVal fontSize? As Integer, ByVal fontColor As String, ByVal Bold? As Boolean)
            Dim rng As Aspose.Cells.Range = workSheet.Cells.CreateRange(Range)
            Dim cl As Cell
            For Each cl In rng
                Dim style = cl.GetStyle()
                style.Font.Name = fontName
                ' For a nullable Integer, IsNot Nothing tests whether it has a value, and the
                ' assignment below uses that value.
                If fontSize IsNot Nothing Then
                    style.Font.Size = fontSize
                End If
                If fontColor IsNot Nothing Then
                    style.Font.Color = ColorTranslator.FromHtml(fontColor)
                End If
                If Bold IsNot Nothing Then
                    style.Font.IsBold = Bold
                End If
                cl.SetStyle(style)
            Next
        End Sub

        ''' <summary>
        ''' The fill colour goes into ForegroundColor together with a Solid pattern; without the
        ''' pattern the colour would not be painted as a cell fill.
        ''' </summary>
        Public Shared Sub SetRangeBackgroundColor(ByRef workSheet As Worksheet, ByVal Range As String, ByVal hexBackgroundColor As String)
            Dim rng As Aspose.Cells.Range = workSheet.Cells.CreateRange(Range)
            Dim cl As Cell
            For Each cl In rng
                Dim style = cl.GetStyle()
                style.Pattern = BackgroundType.Solid
                style.ForegroundColor = ColorTranslator.FromHtml(hexBackgroundColor)

                cl.SetStyle(style)
            Next
        End Sub

        ''' <summary>
        ''' Replaces any number format already on each cell with the given custom format string.
        ''' </summary>
        Public Shared Sub SetRangeCustomFormat(ByRef workSheet As Worksheet, ByVal Range As String, ByVal format As String)
            Dim rng As Aspose.Cells.Range = workSheet.Cells.CreateRange(Range)
            Dim cl As Cell
            For Each cl In rng
                Dim style = cl.GetStyle()
                style.Custom = format
                cl.SetStyle(style)
            Next
        End Sub

        ''' <summary>
        ''' Sets only the horizontal alignment; vertical alignment and text wrapping are left as
        ''' they were.
        ''' </summary>
        Public Shared Sub SetRangeAlignment(ByRef workSheet As Worksheet, ByVal Range As String, ByVal alignment As TextAlignmentType)
            Dim rng As Aspose.Cells.Range = workSheet.Cells.CreateRange(Range)
            Dim cl As Cell
            For Each cl In rng
                Dim style = cl.GetStyle()
                style.HorizontalAlignment = alignment
                cl.SetStyle(style)
            Next
        End Sub

        ''' <summary>
        ''' Returns Greek status text for code 1 and codes 20 to 42. Any other Byte value, such as
        ''' 0, 2 to 19 or 43 to 255, matches no case and returns an empty string.
        ''' </summary>
        Public Shared Function GetGalroTorRejectionDescription(ByVal GalroTorRejectionCode As Byte) As String
            Dim galrotorRejectionMessage As String = String.Empty
            Select Case GalroTorRejectionCode
                Case 1
                    galrotorRejectionMessage = "ΕΠΙΤΥΧΗΣ ΚΙΝΗΣΗ"
                Case 20
                    galrotorRejectionMessage = "ANYΠΑΡΚΤΟΣ ΛOΓΑΡΙΑΣΜΟΣ"
                Case 21
                    galrotorRejectionMessage = "ΛAΘOΣ ΣYΣTHMATOΣ"
                Case 22
                    galrotorRejectionMessage = "ΛOΓΑΡΙΑΣΜΟΣ XOPHΓΗΣΕΩΝ – ΔΕΝ ΜΠΟΡΕΙ ΝΑ ΠΙΣΤΩΘΕΙ"
                Case 23
                    galrotorRejectionMessage = "ΛOΓΑΡΙΑΣΜΟΣ KΛEIΣTOΣ"
                Case 24
                    galrotorRejectionMessage = "ΛOΓΑΡΙΑΣΜΟΣ ΔEΣMEYMΕΝΟΣ"
                Case 25
                    galrotorRejectionMessage = "ΛOΓΑΡΙΑΣΜΟΣ AKINHTOΣ"
                Case 26
                    galrotorRejectionMessage = "MHΔENΙΚΟ YΠOΛΟΙΠΟ"
                Case 27
                    galrotorRejectionMessage = "ANEΠΑΡΚΕΣ YΠOΛΟΙΠΟ"
                Case 28
                    galrotorRejectionMessage = "EΓINE MEPIKH XPEΩΣH"
                Case 29
                    galrotorRejectionMessage = "ΛHΞH ETAIPΙΚΟΥ / ΕΓΓΡΑΦΩΝ ΝΟΜΙΜΟΠΟΙΗΣΕΩΣ ΕΤΑΙΡΙΑΣ"
                Case 30
                    galrotorRejectionMessage = "ΛAΘOΣ KΩΔΙΚΟΣ NOMIΣMΑΤΟΣ"
                Case 31
                    galrotorRejectionMessage = "MH AΠOΔΕΚΤΗ  KATHΓΟΡΙΑ ΠEΛATH"
                Case 32
                    galrotorRejectionMessage = "ΛAΘOΣ ΓEN. ΛOΓAP."
                Case 33
                    galrotorRejectionMessage = "AΞ. ΔIAΘ. < AΞ. EKT."
                Case 34
                    galrotorRejectionMessage = "ΑΔΥΝΑΤΗ ΧΡΕΩΠΙΣΤΩΣΗ"
                Case 35
                    galrotorRejectionMessage = "ΑΝΥΠ. ΚΩΔ. ΟΡΓΑΝΙΣΜΟΥ"
                Case 36
                    galrotorRejectionMessage = "ΑΣΥΜΦ. ΣΤΟΙΧΕΙΩΝ ΟΦΕΙΛΗΣ"
                Case 37
                    galrotorRejectionMessage = "ΠΛΗΡΩΜΗ ΜΙΚΡ. ΟΦΕΙΛΗΣ"
                Case 38
                    galrotorRejectionMessage = "ΠΛΗΡΩΜΗ ΜΕΓ. ΟΦΕΙΛΗΣ"
                Case 39
                    galrotorRejectionMessage = "ΑΝΥΠΑΡΚΤΟΣ ΚΩΔ. ΤΡΑΠΕΖΑΣ"
                Case 40
                    galrotorRejectionMessage = "ΛΑΘΟΣ ΚΑΤΗΓΟΡΙΑ ΠΛΗΡΩΜΩΝ"
                Case 41
                    galrotorRejectionMessage = "ΛΑΘΟΣ ΗΜ/ΝΙΑ ΟΦΕΙΛΗΣ"
                Case 42
                    galrotorRejectionMessage = "ΥΠΟΧΡΕΤΙΚΟ ΠΕΔΙΟ ΜΗ ΣΥΜΠΛΗΡΩΜΕΝΟ"
            End Select

            Return galrotorRejectionMessage
        End Function

        ''' <summary>
        ''' Starts from a generic rejection text and replaces it when the code is listed. The code
        ''' is then always added in parentheses, so "AC04" gives its own text plus " (AC04)", and an
        ''' unlisted code gives the generic text plus the code.
        ''' </summary>
        Public Shared Function GetDiasReturnCodeDescription(ByVal DiasReturnCode As String) As String
            Dim result As String = "Γενικός κωδικός απόρριψης"
            Select Case DiasReturnCode
                Case "AC01"
                    result = "Ανύπαρκτος ή κλειστός λογαριασμός"
                Case "AC06"
                    result = "Δέσμευση πίστωσης του λογαριασμού"
                Case "X100"
                    result = "Ανύπαρκτο κατάστημα"
                Case "AG01"
                    result = "Το είδος λογαριασμού δεν μπορεί να πιστωθεί αυτόματα (κατηγορία πληρωμής 001 και 005)"
                Case "AC04"
                    result = "Κλειστός Λογαριασμός"
                Case "AC01"
                    result = "Ανύπαρκτος Λογαριασμός"
                Case "X101"
                    result = "Κάρτα εκδόσεως άλλης τράπεζας ή ανύπαρκτη κάρτα (κατηγορία πληρωμής 004)"
                Case "BE01"
                    result = "Ασυμφωνία ονοματεπωνύμου δικαιούχου (κατηγορία πληρωμής 001)"
                Case "AM09"
                    result = "Επιστροφή ανεκτέλεστης εντολής λόγω παραβίασης ορίου ποσού"
                Case "X008"
                    result = "Υποχρεωτικό πεδίο μη συμπληρωμένο"
                Case "X040"
                    result = "Λάθος τιμή κατηγορίας πληρωμών"
                Case "AM06"
                    result = "Λανθασμένο ελάχιστο όριο ποσού"
                Case "AC03"
                    result = "Λανθασμένος IBAN"
                Case "DT01"
                    result = "Ημερομηνία αξίας αποστέλλουσας εκτός ορίων"
                Case "X102"
                    result = "Μη προσέλευση δικαιούχων (κατηγορία πληρωμής 002)"
                Case "X018"
                    result = "Λανθασμένο ποσό διατραπεζικού εξόδου"
                Case "X103"
                    result = "Το Κατάστημα Δικαιούχου είναι υποχρεωτικό"
                Case "RF01"
                    result = "Ο Αριθμός Αναφοράς Αρχικού Αποστολέα πρέπει να είναι μοναδικός"
                Case "BE06"
                    result = "Μη επαρκείς πληροφορίες για μη αυτόματη πίστωση λογαριασμού"
                Case "X104"
                    result = "Τα στοιχεία του Δικαιούχου πελάτη είναι υποχρεωτικά"
                Case "N/A"
                    result = "Λανθασμένο character set"
                Case "X105"
                    result = "Δεν υπάρχει διμερής συμφωνία ή δεν τηρούνται οι όροι της διμερούς συμφωνίας"
                ' MS03, DUPL, FRAD and TECH return the same text as the default, so these four
                ' cases give the same output as the fallback.
                Case "MS03"
                    result = "Γενικός κωδικός απόρριψης"
                Case "DUPL"
                    result = "Γενικός κωδικός απόρριψης"
                Case "FRAD"
                    result = "Γενικός κωδικός απόρριψης"
                Case "TECH"
                    result = "Γενικός κωδικός απόρριψης"
            End Select

            Return result & " (" & DiasReturnCode & ")"
        End Function

        ''' <summary>
        ''' The input is trimmed and upper-cased before matching. Blank gives "K", "OUR" gives "O",
        ''' "SHA" gives "S", and anything else gives a single space.
        ''' Pain.GetPain002FeesFromIndicatorCharacter turns "O" and "S" back into "OUR" and "SHA"
        ''' and turns "K" back into an empty string. A Nothing argument throws on ToUpper.
        ''' </summary>
        Public Shared Function ExcelDIASGetFeesIndicatorCharacter(ByVal FeeIndicator As String) As String
            Dim result As String = String.Empty
            Select Case FeeIndicator.ToUpper().Trim()
                Case String.Empty
                    result = "K"
                Case "OUR"
                    result = "O"
                Case "SHA"
                    result = "S"
                Case Else
                    result = " "
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Turns ten purpose codes into one character: digits "1" to "6" and letters "A" to "D".
        ''' Pain.GetPain002TaskIndicatorFromCharacter reverses each of them. That function also
        ''' reads "0", "7" and "8" as OTHR, GSCB and INVS, but this one maps those three codes, and
        ''' any other code, to a space.
        ''' </summary>
        Public Shared Function ExcelDIASGetTaskIndicatorCharacter(ByVal TaskIndicator As String) As String
            Dim result As String = String.Empty
            Select Case TaskIndicator.ToUpper().Trim()
                Case "SALA"
                    result = "1"
                Case "PENS"
                    result = "2"
                Case "SSBE"
                    result = "3"
                Case "DIVD"
                    result = "4"
                Case "INSU"
                    result = "5"
                Case "SUPP"
                    result = "6"
                Case "MDCS"
                    result = "A"
                Case "GDSV"
                    result = "B"
                Case "BENE"
                    result = "C"
                Case "INTC"
                    result = "D"
                Case Else
                    result = " "
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Blank gives "0", "TRUE" gives "1" and "FALSE" gives "2", matched after trimming and
        ''' upper-casing, so "True" also gives "1". Pain.GetPain002ChargeTypeFromCharacter reverses
        ''' the mapping, with "0" going back to an empty string.
        ''' </summary>
        Public Shared Function ExcelDIASGetChargeTypeCharacter(ByVal ChargeIndicator As String) As String
            Dim result As String = String.Empty
            Select Case ChargeIndicator.ToUpper().Trim()
                Case String.Empty
                    result = "0"
                Case "TRUE"
                    result = "1"
                Case "FALSE"
                    result = "2"
                Case Else
                    result = " "
            End Select

            Return result
        End Function

        ''' <summary>
        ''' The numbering here is different from the task indicator characters. For example, 2 gives
        ''' SUPP here, but the character "2" stands for PENS in ExcelDIASGetTaskIndicatorCharacter,
        ''' so the two sets of numbers cannot be swapped. Values outside 1 to 10 return an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetExcelPaymentType(ByVal PaymentType As Long) As String
            Dim result As String = String.Empty
            Select Case PaymentType
                Case 1
                    result = "SALA"
                Case 2
                    result = "SUPP"
                Case 3
                    result = "PENS"
                Case 4
                    result = "SSBE"
                Case 5
                    result = "INSU"
                Case 6
                    result = "MDCS"
                Case 7
                    result = "GDSV"
                Case 8
                    result = "BENE"
                Case 9
                    result = "INTC"
                Case 10
                    result = "DIVD"
            End Select

            Return result
        End Function

        ''' <summary>
        ''' Each listed ISO reason code returns its English text straight from its Case. The local
        ''' result only supplies the "Rejected" text for codes that match no case, including an
        ''' empty code.
        ''' </summary>
        Public Shared Function GetExcelDIASPain002ISOCode(ByVal isoCode As String) As String
            Dim result As String = "Rejected"
            Select Case isoCode
                Case "AC01"
                    Return "Format of the account number specified is not correct"
                Case "AC03"
                    Return "Wrong IBAN in SCT"
                Case "AC04"
                    Return "Account number specified has been closed on the bank of account's books"
                Case "AC06"
                    Return "Account specified is blocked, prohibiting posting of transactions against it"
                Case "AC13"
                    Return "Debtor account type is missing or invalid"
                Case "AG01"
                    Return "Transaction forbidden on this type of account (formerly NoAgreement)"
                Case "AG02"
                    Return "Bank Operation code specified in the message is not valid for receiver"
                Case "AM01"
                    Return "Specified message amount is equal to zero"
                Case "AM02"
                    Return "Specific transaction/message amount is greater than allowed maximum"
                Case "AM03"
                    Return "Specified message amount is an non processable currency outside of existing agreement"
                Case "AM04"
                    Return "Amount of funds available to cover specified message amount is insufficient"
                Case "AM05"
                    Return "Duplication"
                Case "AM06"
                    Return "Specified transaction amount is less than agreed minimum"
                Case "AM07"
                    Return "Amount of funds available to cover specified message amount is insufficient"
                Case "AM09"
                    Return "Amount received is not the amount agreed or expected"
                Case "AM10"
                    Return "Sum of instructed amounts does not equal the control sum"
                Case "ARDT"
                    Return "Already returned original SCT"
                Case "BE01"
                    Return "Identification of end customer is not consistent with associated account number (formerly CreditorConsistency)"
                Case "BE04"
                    Return "Specification of creditor's address, which is required for payment, is missing/not correct (formerly IncorrectCreditorAddress)"
                Case "BE05"
                    Return "Party who initiated the message is not recognised by the end customer"
                Case "BE06"
                    Return "End customer specified is not known at associated Sort/National Bank Code or does no longer exist in the books"
                Case "BE07"
                    Return "Specification of debtor's address, which is required for payment, is missing/not correct"
                Case "CNOR"
                    Return "Creditor bank is not registered under this BIC in the CSM"
                Case "CURR"
                    Return "Currency of the payment is incorrect"
                Case "CUST"
                    Return "Cancellation requested by the Debtor"
                Case "DNOR"
                    Return "Debtor bank is not registered under this BIC in the CSM"
                Case "DT01"
                    Return "Invalid date (eg, wrong settlement date)"
                Case "ED01"
                    Return "Correspondent bank not possible"
                Case "ED03"
                    Return "Balance of payments complementary info is requested"
                Case "ED05"
                    Return "Settlement of the transaction has failed"
                Case "EMVL"
                    Return "The card payment is fraudulent and was not processed with EMV technology for an EMV card. "
                Case "FF05"
                    Return "Local Instrument code is missing or invalid"
                Case "FOCR"
                    Return "Return following a cancellation request"
                Case "MD01"
                    Return "No Mandate"
                Case "MD02"
                    Return "Mandate related information data required by the scheme is missing"
                Case "MD06"
                    Return "Return of funds requested by end customer"
                Case "MD07"
                    Return "End customer is deceased"
                Case "MS02"
                    Return "Reason has not been specified by end customer"
                Case "MS03"
                    Return "Reason has not been specified by agent"
                Case "NARR"
                    Return "Reason is provided as narrative information in the additional reason information"
                Case "NOAS"
                    Return vbTab & "No response from Beneficiary"
                Case "NOOR"
                    Return "Original SCT never received"
                Case "PINL"
                    Return "The card payment is fraudulent (lost and stolen fraud) and was processed as EMV transaction without PIN verification"
                Case "RC01"
                    Return "Bank Identifier code specified in the message has an incorrect format (formerly IncorrectFormatForRoutingCode)"
                Case "RC07"
                    Return "Incorrrect BIC of the beneficiary Bank in the SCTR"
                Case "RF01"
                    Return "Transaction reference is not unique within the message"
                Case "RR01"
                    Return "Specification of the debtor’s account or unique identification needed for reasons of regulatory requirements is insufficient or missing"
                Case "RR02"
                    Return "Specification of the debtor’s name and/or address needed for regulatory requirements is insufficient or missing"
                Case "RR03"
                    Return "Specification of the creditor’s name and/or address needed for regulatory requirements is insufficient or missing"
                Case "RR04"
                    Return "Regulatory Reason"
                Case "SL01"
                    Return "Due to specific service offered by the Debtor Agent"
                Case "SL02"
                    Return "Due to specific service offered by the Creditor Agent"
                Case "SVNR"
                    Return "The card payment is returned since a cash amount rendered was not correct or goods or a service was not rendered to the customer, e.g. in an e-commerce situation"
                Case "TM01"
                    Return "Associated message was received after agreed processing cut-off time"
            End Select


            Return result
        End Function
    End Class
End Class
