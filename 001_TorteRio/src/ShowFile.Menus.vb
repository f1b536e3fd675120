' Handles the menu and button actions of the transfer-file form: printing the rows, creating and
' opening files of a transfer type, saving, removing rows, filtering keys and closing.
' sTransferType holds the type code, and ReadOtherFiles.FTPsTransferType and ALINEsTransferType
' decide which reader OpenFileProc calls. Create handlers reset those values and run ShowFile_Load
' again. Open handlers go through OpenFileAs, which puts the old values back if the dialog is
' cancelled. FileSaved gates the close and exit paths. SelectedFileName and ConvertedSource decide
' whether Save writes in place or asks for a new name.
Option Explicit On

#Region "Imports directives"
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports System.Runtime.InteropServices
#End Region

Partial Friend Class ShowFile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints every non-blank row of AccountsFile on the chosen printer in landscape, once per
    ''' copy. Each copy gets a heading block before its first row, a page number and repeated column
    ''' header at each page break, and the total at the end. Every printed line is also appended to
    ''' TextBox1, so that box grows with each copy.
    ''' </summary>
    Private Sub cmdPrintText_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdPrintText.Click
        Dim varFrom, varTo, current_position, CountLines As Integer
        Dim Print_OK As Boolean
        Dim datestring, TransType As String
        Dim maxcols As Integer
        Dim maxlines As Integer
        Dim copies As Short
        Dim LastLine As String
        Dim oPrinter As New Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        Dim LengthOfMessage As Integer
        Dim txt As String

        Dim Copied As Integer

        TransType = ""
        LastLine = ""
        On Error GoTo ErrHandler
        ' Cancel prints nothing.
        If CommonDialog2Print.ShowDialog() <> DialogResult.OK Then Exit Sub
        varFrom = CommonDialog2Print.PrinterSettings.FromPage
        varTo = CommonDialog2Print.PrinterSettings.ToPage
        copies = CommonDialog2Print.PrinterSettings.Copies
        ' Only the dialog's page settings get landscape here; the page itself is turned by
        ' oPrinter.Orientation below.
        CommonDialog2Print.PrinterSettings.DefaultPageSettings.Landscape = True

        ' The printer picked in the dialog prints.
        For Each p As Printer In Printers
            ' If no installed printer has the chosen name, oPrinter stays the new Printer object
            ' created above.
            If p.DeviceName = CommonDialog2Print.PrinterSettings.PrinterName Then oPrinter = p
        Next
        oPrinter.Orientation = PrinterObjectConstants.vbPRORLandscape

        oPrinter.Font = TextBox1.Font
        ' Page capacity is measured in lines and columns of the letter "X", less a margin. For
        ' example, a Height of 11000 and a TextHeight of 240 give Int(45.8) - 4 = 41 lines.
        maxlines = CInt(Int(oPrinter.Height / oPrinter.TextHeight("X")) - 4)
        maxcols = CInt(Int(oPrinter.Width / oPrinter.TextWidth("X")) - 6)

        ' Maps the type code to the heading label; "00" and "01" share one label. Any other code
        ' jumps to the handler before anything is printed, so it ends in the handler's message
        ' box.
        Select Case sTransferType
            Case "00", "01"
                TransType = "Λοιπών άμεσων μεταφορών"

            Case "02"
                TransType = "Μισθοδοσίας"

            Case "03"
                TransType = "Πληρωμής Προμηθευτών"

            Case "04"
                TransType = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"

            Case "20"
                TransType = "Φ.Π.Α."
            Case "21"
                TransType = "Ι.Κ.Α."
            Case "22"
                TransType = "O.A.E.Ε"

            Case Else
                GoTo ErrHandler
        End Select

        oPrinter.Orientation = PrinterObjectConstants.vbPRORLandscape
        ' Each copy is a separate print document: it ends with EndDoc and starts with CountLines
        ' at 0.
        For Copied = 1 To copies
            CountLines = 0
            Print_OK = True
            For current_position = 0 To (AccountsFile.Items.Count - 1)
                ' Blank or whitespace-only rows print nothing, but the page-count step after this
                ' block still runs for them and adds 2.
                If ((Not (IsDBNull(AccountsFile.Items.Count))) And (Not (LTrim(RTrim(GetItemString(Me.AccountsFile, current_position))) = ""))) Then
                    ' Print_OK is reset for each copy and turned off after the heading, so the
                    ' heading block prints once per copy, just before the first non-blank row.
                    If Print_OK Then

                        ' The heading block counts as 10 lines, and a split file name adds 2 more.
                        CountLines = CountLines + 10
                        oPrinter.Print(vbLf)

                        If FileSaved = True Then
                            LengthOfMessage = VB.Len("Αρχείο: " & SelectedFileName)
                            ' A file label wider than maxcols is split at half its length. For
                            ' example, "Αρχείο: " (8 characters) plus a 50-character name gives
                            ' 58, so name characters 1 to 29 go on the first line and the rest
                            ' from 30 on the next.
                            If LengthOfMessage > maxcols Then
                                CountLines = CountLines + 2
                                txt = "Αρχείο: " & VB.Mid(SelectedFileName, 1, CInt(LengthOfMessage / 2)) & vbLf & VB.Mid(SelectedFileName, CInt(LengthOfMessage / 2) + 1)
                            Else
                                txt = "Αρχείο: " & SelectedFileName
                            End If
                        Else
                            txt = "Αρχείο: Δεν έχει αποθηκευτεί στον δίσκο"
                        End If
                        oPrinter.CurrentX = (oPrinter.ScaleWidth - oPrinter.TextWidth("Contoso Online Αρχεία μεταφορών - πιστώσεων")) \ 2
                        oPrinter.FontBold = True
                        oPrinter.Print("Contoso Online Αρχεία μεταφορών - πιστώσεων")
                        oPrinter.CurrentX = 0

                        oPrinter.FontBold = True
                        oPrinter.Print(txt)

                        TextBox1.Text = TextBox1.Text & txt & vbCrLf

                        ' Types 04, 20, 21 and 22 show the date typed in TransferDate; the other
                        ' types print the fixed "immediately after approval" text.
                        If sTransferType = "04" Or sTransferType = "20" Or sTransferType = "21" Or sTransferType = "22" Then
                            datestring = TransferDate.Text
                        Else
                            datestring = "ΑΜΕΣΑ (μετά την έγκριση)"
                        End If

                        oPrinter.Print()
                        oPrinter.Print("Τύπος αρχείου: " & TransType & vbTab & "Ημερομηνία μεταφοράς: " & datestring)
                        TextBox1.Text = TextBox1.Text & "Τύπος αρχείου: " & TransType & vbTab & "Ημερομηνία μεταφοράς: " & datestring & vbCrLf
                        oPrinter.Print()
                        oPrinter.CurrentX = 0
                        ' The column header is "A/A" padded to 10 and the source account padded to
                        ' 35, then tittle.Text with tabs turned into 10 spaces. Only the printed
                        ' copy widens the "Ποσό" and "Αιτιολογία Καταθέτη" labels with extra
                        ' spaces.
                        oPrinter.Print(VB.LSet("A/A", 10) & vbTab & VB.LSet("Από λογαριασμό", 35) & vbTab & _
                                Replace(Replace(Replace(tittle.Text, vbTab, Space(10), 1, -1), "Ποσό", "Ποσό         ", 1, -1), "Αιτιολογία Καταθέτη", "Αιτιολογία Καταθέτη      ", 1, -1))
                        TextBox1.Text = TextBox1.Text & VB.LSet("A/A", 10) & vbTab & VB.LSet("Από λογαριασμό", 35) & vbTab & _
                                Replace(tittle.Text, vbTab, Space(10)) & vbCrLf
                        oPrinter.Print(vbLf)
                        Print_OK = False
                        oPrinter.FontBold = False
                    End If
                    ' Each row prints its 1-based index in AccountsFile, so skipped blank rows
                    ' leave gaps in the numbering. Next comes CreditAccount.Text as the source
                    ' account on every row, then the row text with tabs turned into spaces; LSet
                    ' pads or cuts each field to its width.
                    oPrinter.Print(VB.LSet(CStr(current_position + 1), 10) & vbTab & VB.LSet(CreditAccount.Text, 35) & vbTab & _
                                Replace(GetItemString(Me.AccountsFile, current_position), vbTab, Space(10), 1, -1) & vbCrLf)
                    TextBox1.Text = TextBox1.Text & VB.LSet(CStr(current_position + 1), 10) & vbTab & VB.LSet(CreditAccount.Text, 35) & vbTab & _
                                Replace(GetItemString(Me.AccountsFile, current_position), vbTab, Space(10), 1, -1) & vbCrLf
                    oPrinter.Print()
                End If


                ' A page break happens when the count reaches maxlines - 4. The count then
                ' restarts at 4, for the repeated heading and the blank line after it.
                If CountLines >= (maxlines - 4) And (LastLine Is Nothing) = False Then
                    CountLines = 4
                    oPrinter.CurrentX = (oPrinter.ScaleWidth / 2) - (oPrinter.TextWidth(LastLine) / 2)
                    ' The page number goes three text heights above the bottom of the printable
                    ' area.
                    oPrinter.CurrentY = Int(oPrinter.ScaleHeight - 3 * oPrinter.TextHeight("X"))
                    oPrinter.Print("Σελίδα " & CStr(oPrinter.Page))
                    TextBox1.Text = TextBox1.Text & "Σελίδα " & CStr(oPrinter.Page) & vbCrLf
                    oPrinter.NewPage()
                    oPrinter.FontBold = True
                    ' The repeated header on later pages prints tittle.Text as it is, without the
                    ' padding used on the first page.
                    oPrinter.Print("A/A" & vbTab & "Από λογαριασμό" & vbTab & tittle.Text)
                    TextBox1.Text = TextBox1.Text & VB.LSet("A/A", 10) & vbTab & VB.LSet("Από λογαριασμό", 29) & vbTab & tittle.Text & vbCrLf
                    oPrinter.FontBold = False
                    oPrinter.Print(vbLf)
                Else
                    CountLines = CountLines + 2

                End If
            Next


            ' When the last row filled the page, the footer is printed and the total goes
            ' on a page of its own with its own page number.
            If CountLines >= (maxlines - 4) Then
                ' Here the total goes alone on a new page, after the page number of the full page.
                LastLine = ""
                oPrinter.CurrentX = (oPrinter.ScaleWidth / 2) - (oPrinter.TextWidth(LastLine) / 2)
                oPrinter.CurrentY = Int(oPrinter.ScaleHeight - 3 * oPrinter.TextHeight("X"))
                oPrinter.Print("Σελίδα " & CStr(oPrinter.Page))
                TextBox1.Text = TextBox1.Text & "Σελίδα " & CStr(oPrinter.Page) & vbCrLf
                oPrinter.NewPage()
                oPrinter.Print(vbLf)
                oPrinter.Print("Συνολικό ποσό: " & TotalAMount.Text)
                TextBox1.Text = TextBox1.Text & "Συνολικό ποσό: " & TotalAMount.Text & vbCrLf
                oPrinter.CurrentX = (oPrinter.ScaleWidth / 2) - (oPrinter.TextWidth(LastLine) / 2)
                oPrinter.CurrentY = Int(oPrinter.ScaleHeight - 3 * oPrinter.TextHeight("X"))
                oPrinter.Print("Σελίδα " & CStr(oPrinter.Page))
                TextBox1.Text = TextBox1.Text & "Σελίδα " & CStr(oPrinter.Page) & vbCrLf
            Else
                ' Otherwise the total follows the last row on the same page, and LastLine keeps
                ' the total text.
                oPrinter.Print()
                LastLine = "Συνολικό ποσό: " & TotalAMount.Text
                TextBox1.Text = TextBox1.Text & LastLine & vbCrLf
                oPrinter.Print(LastLine)
                oPrinter.CurrentX = (oPrinter.ScaleWidth / 2) - (oPrinter.TextWidth(LastLine) / 2)
                oPrinter.CurrentY = Int(oPrinter.ScaleHeight - 3 * oPrinter.TextHeight("X"))
                oPrinter.Print("Σελίδα " & CStr(oPrinter.Page))
                TextBox1.Text = TextBox1.Text & "Σελίδα " & CStr(oPrinter.Page) & vbCrLf
            End If

            ' EndDoc sends this copy to the printer, so the next copy starts a new document and a
            ' new page count.
            oPrinter.EndDoc()
            CountLines = 0
        Next
        Exit Sub
ErrHandler:
        ' Error 2 ends silently; any other error shows its number and description.
        If Err.Number = 2 Then

            Exit Sub ' User error.
        Else
            MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Παρουσιάστηκε σφάλμα στην εκτύπωση!")
        End If
    End Sub
    ''' <summary>
    ''' With unsaved rows it asks first. Yes marks the file as saved before closing, and No leaves
    ''' the form open.
    ''' </summary>
    Private Sub ExitShowFile_Click()

        On Error GoTo ErrHandler


        If FileSaved = True Then
            Me.Close()
        Else
            Dim myAlert As Short = CShort(MsgBox("1111!" & vbCr & "Πατήστε Yes για να βγείτε χωρίς να το σώσετε ή " & vbCr & "πατήστε No αν θέλετε να επιστρέψετε στην φόρμα ώστε να το αποθηκεύσετε πριν κάνετε έξοδο", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.ApplicationModal, "Επιβεβαίωση εξόδου"))

            If myAlert = MsgBoxResult.Yes Then
                ' The answer stands, so the closing event does not ask again.
                FileSaved = True
                Me.Close()
            End If
        End If
        Exit Sub
ErrHandler:

        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Γενικό Σφάλμα!")
    End Sub
    ''' <summary>
    ''' The letters g, r, G and R pass straight through, and every other key goes through
    ''' NumericOnly. A result of 0 marks the key as swallowed, so nothing reaches the box.
    ''' </summary>
    Private Sub CreditAccount_KeyPress(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CreditAccount.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
        If Not eventArgs.KeyChar = "g" And Not eventArgs.KeyChar = "r" And Not eventArgs.KeyChar = "R" And Not eventArgs.KeyChar = "G" Then
            KeyAscii = NumericOnly(KeyAscii)
        End If
        ' The key is upper-cased as it is typed, so "gr" comes in as "GR".
        eventArgs.KeyChar = UCase(Chr(KeyAscii))
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
	''' <summary>
	''' Same filter as CreditAccount, but the key is not upper-cased, so a typed "g" or "r" stays
	''' lower case.
	''' </summary>
	Private Sub DebitAccount_KeyPress(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles DebitAccount.KeyPress
		Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
		If Not eventArgs.KeyChar = "g" And Not eventArgs.KeyChar = "r" And Not eventArgs.KeyChar = "R" And Not eventArgs.KeyChar = "G" Then 
			KeyAscii = NumericOnly(KeyAscii)
		End If
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	''' <summary>
	''' Lets through only what NumericOnlyAndSlash keeps; a result of 0 swallows the key.
	''' </summary>
	Private Sub TransferDate_KeyPress(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyPressEventArgs)
		Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))
		KeyAscii = NumericOnlyAndSlash(KeyAscii)
		eventArgs.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then
			eventArgs.Handled = True
		End If
	End Sub
	''' <summary>
	''' Also called directly by the create handlers to reset the form. It clears counter and
	''' SelectedFileName, shows the trimmed ShowFileName() result, and then runs Initialize and
	''' handlestransfertype in that order.
	''' </summary>
	Private Sub ShowFile_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo ErrHandler


		counter = 0
		SelectedFileName = ""
		FileNameSaved.Text = LTrim(RTrim(ShowFileName()))

        Initialize()
        handlestransfertype()
		Exit Sub
ErrHandler: 
		MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Γενικό Σφάλμα!")
	End Sub
	''' <summary>
	''' A saved file closes without a question. DefaultButton2 makes No the default answer, so Enter
	''' keeps the form open. If an error occurs, the handler still writes back the Cancel value
	''' reached so far.
	''' </summary>
	Private Sub ShowFile_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim myAlert As Short

		On Error GoTo ErrHandler

		If FileSaved = True Then
			Exit Sub
		Else
			myAlert = CShort(MsgBox("Υπάρχουν αλλαγές στο αρχείο σας που δεν έχουν αποθηκευθεί!" & vbCrLf & "Πατήστε Yes για να για να κλείσετε την εφαρμογή χωρίς να αποθηκεύσετε το αρχείο ή" & vbCrLf & "πατήστε Νο αν θέλετε να επιστρέψετε στην φόρμα του αρχείου ώστε να το αποθηκεύσετε", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.ApplicationModal, "Επιβεβαίωση εξόδου"))


			' Yes lets the close go on; No sets Cancel, which keeps the form open so the file can be saved.
			If myAlert = MsgBoxResult.Yes Then
				Cancel = False
			Else
				Cancel = True
			End If
		End If

		eventArgs.Cancel = Cancel
		Exit Sub

ErrHandler: 
		MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Γενικό Σφάλμα!")
		eventArgs.Cancel = Cancel
	End Sub
    ''' <summary>
    ''' Creates a new file of type 20. CheckSavedWhenNavigate returning False stops here with
    ''' nothing changed. The empty SelectedFileName makes the next Save go to Save As.
    ''' </summary>
    Public Sub mnuCreateFileItemFPA_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemFPA.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ' Both other-format types are cleared so OpenFileProc falls through to TorteRio.readfile.
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "20"
        SelectedFileName = ""
        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same steps as the type 20 handler, with type code 21.
    ''' </summary>
    Public Sub mnuCreateFileItemIKA_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemIKA.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "21"
        SelectedFileName = ""
        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same steps with type code 00, which prints under the same label as 01.
    ''' </summary>
    Public Sub mnuCreateFileItemOtherDirect_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemOtherDirect.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "00"
        SelectedFileName = ""
        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same steps with type code 02.
    ''' </summary>
    Public Sub mnuCreateFileItemSalary_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemSalary.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "02"
        SelectedFileName = ""
        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same steps with type code 04, one of the types that prints the TransferDate date.
    ''' </summary>
    Public Sub mnuCreateFileItemSelectedTransfers_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemSelectedTransfers.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "04"
        SelectedFileName = ""
        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Same steps with type code 03.
    ''' </summary>
    Public Sub mnuCreateFileItemSuppliers_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemSuppliers.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "03"
        SelectedFileName = ""
        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    ' False when the dialog is cancelled: then nothing is loaded.
    Public Function OpenFileProc() As Boolean

        ' Besides a cancelled dialog, an error jumping to the handler also makes the function
        ' return False, so OpenFileAs puts the previous types back then too.
        On Error GoTo ErrHandler
        With CommonDialog1Open
            If (ReadOtherFiles.FTPsTransferType <> "") Then
                .Filter = "All files (*.*)|*.*"
            ElseIf (ReadOtherFiles.ALINEsTransferType <> "") Then
                .Filter = "All files (*.*)|*.*"
            Else
                .Filter = "All files (*.*)|*.*"
            End If

            .Title = "Επιλέξτε το όνομα και την διαδρομή του αρχείου "
            .InitialDirectory = Files_Location
            .ShowReadOnly = False
            .CheckPathExists = True
            .CheckPathExists = True
            ' Cancel loads nothing.
            If .ShowDialog() <> DialogResult.OK Then Return False
        End With


        If (Len(Me.CommonDialog1Open.FileName) >= 1) Then
            ' The diskette reader wins over the other-format reader, and the native reader runs
            ' only when both type strings are empty.
            If (ReadOtherFiles.FTPsTransferType <> "") Then
                ReadOtherFiles.ReadFTPfiles()
            ElseIf (ReadOtherFiles.ALINEsTransferType <> "") Then
                ReadOtherFiles.ReadAlinefiles()
            Else
                TorteRio.readfile()
            End If
        Else
            MsgBox("Πρέπει να επιλέξετε αρχείο ", MsgBoxStyle.Critical, "Αποτυχημένη ενέργεια")
        End If

        Return True
ErrHandler:

        If Err.Number = 2 Then

            Exit Function ' User error.
        Else

            MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Γενικό Σφάλμα!")
        End If
    End Function

    ''' <summary>
    ''' True while the rows come from a file of another format (diskette, Alphaline, pain.001), so
    ''' that Save asks for a name instead of writing over that file.
    ''' </summary>
    Private ConvertedSource As Boolean

    ' Opens a file of the given type: ftpType or alineType non-empty picks the converting reader.
    Private Sub OpenFileAs(ByVal transferType As String, ByVal ftpType As String, ByVal alineType As String)
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ' Takes a snapshot of the three shared type values before they are changed, so a cancelled
        ' open can put them back.
        Dim previous() As String = {ReadOtherFiles.FTPsTransferType, ReadOtherFiles.ALINEsTransferType, sTransferType}
        ReadOtherFiles.FTPsTransferType = ftpType
        ReadOtherFiles.ALINEsTransferType = alineType
        sTransferType = transferType
        If OpenFileProc() Then
            ' An .xml name counts wherever ".XML" appears in the path, in any case. For example,
            ' "pay.xml.txt" also counts, and the next Save then asks for a new name.
            ConvertedSource = ftpType <> "" Or alineType <> "" Or InStr(CommonDialog1Open.FileName.ToUpper, ".XML") > 0
        Else
            ' A cancelled dialog leaves the file's type and Save as they were.
            ReadOtherFiles.FTPsTransferType = previous(0)
            ReadOtherFiles.ALINEsTransferType = previous(1)
            sTransferType = previous(2)
        End If
    End Sub
    Public Sub mnuOpenFileItemSalary_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemSalary.Click
        OpenFileAs("02", "", "")
    End Sub
    Public Sub mnuOpenFileItemSuppliers_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemSuppliers.Click
        OpenFileAs("03", "", "")
    End Sub
    Public Sub mnuOpenFileItemOtherDirect_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemOtherDirect.Click
        OpenFileAs("00", "", "")
    End Sub
    Public Sub mnuOpenFileItemSelectedDate_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemSelectedDate.Click
        OpenFileAs("04", "", "")
    End Sub
    Public Sub mnuOpenFileItemTEBE_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemTEBE.Click
        ' TEBE files use type code 22.
        OpenFileAs("22", "", "")
    End Sub
    Public Sub mnuOpenFileItemIKA_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemIKA.Click
        OpenFileAs("21", "", "")
    End Sub
    Public Sub mnuOpenFileItemFPA_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileItemFPA.Click
        OpenFileAs("20", "", "")
    End Sub

    ' Αποθήκευση: στο ίδιο αρχείο, ή με νέο όνομα για νέο αρχείο ή αρχείο από μετατροπή.
    Public Sub mnuSaveFileItem_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuSaveFileItem.Click
        ' AndAlso runs CheckBeforeSaveFile only after CheckHeader passes. The current name is put
        ' into CommonDialog1Save.FileName without showing the dialog, and WriteFile is then
        ' called.
        If SelectedFileName = "" Or ConvertedSource Then
            mnuSaveFileItemLike_Click(eventSender, eventArgs)
        ElseIf CheckHeader() AndAlso CheckBeforeSaveFile() Then
            CommonDialog1Save.FileName = SelectedFileName
            Header = SaveHeader()
            WriteFile()
        End If
    End Sub

    ' Αποθήκευση ως: το αρχείο κειμένου (.txt) και το pain.001 (.xml) δίπλα του.
    Public Sub mnuSaveFileItemLike_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuSaveFileItemLike.Click
        ' The checks run before the dialog, so a file that fails them is never given a name.
        If Not (CheckHeader() AndAlso CheckBeforeSaveFile()) Then Exit Sub
        With CommonDialog1Save
            .Filter = "Text files (*.txt)|*.txt"
            .DefaultExt = "txt"
            .Title = "Επιλέξτε το όνομα και την διαδρομή του αρχείου "
            .InitialDirectory = Files_Location
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
        End With
        Header = SaveHeader()
        WriteFile()
        ' ConvertedSource is cleared only when WriteFile left FileSaved True, so after a failed
        ' write Save still asks for a name.
        If FileSaved Then ConvertedSource = False
    End Sub

    Public Sub mnuOpenFileALPHALINEItemSalary_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileALPHALINEItemSalary.Click
        ' An empty second argument and a set third argument choose the other-format reader, with
        ' the same code as the type.
        OpenFileAs("02", "", "02")
    End Sub
    Public Sub mnuOpenFileALPHALINEItemSuppliers_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileALPHALINEItemSuppliers.Click
        OpenFileAs("03", "", "03")
    End Sub
    Public Sub mnuOpenFileALPHALINEOtherDirect_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileALPHALINEOtherDirect.Click
        OpenFileAs("00", "", "00")
    End Sub
    Public Sub mnuOpenFileALPHALINEOtherSelectedDate_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileALPHALINEOtherSelectedDate.Click
        OpenFileAs("04", "", "04")
    End Sub
    ' Αρχείο δισκέτας: κωδικός υπηρεσίας 199 για μισθοδοσία, 401 για προμηθευτές.
    Public Sub mnuOpenFileFTPItemSalary_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileFTPItemSalary.Click
        ' The second argument chooses the diskette reader, while the first still sets the form's
        ' type code.
        OpenFileAs("02", "199", "")
    End Sub
    Public Sub mnuOpenFileFTPItemSuppliers_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuOpenFileFTPItemSuppliers.Click
        OpenFileAs("03", "401", "")
    End Sub

    ' Διαγραφή της επιλεγμένης γραμμής.
    Private Sub RemoveFromFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RemoveFromFile.Click
        On Error GoTo RemoveError
        ' A SelectedIndex of -1 means no row is selected.
        Dim Line As Integer = AccountsFile.SelectedIndex
        If Line = -1 Then
            MsgBox("Πρέπει πρώτα να επιλέξετε την γραμμή που θέλετε να μεταβληθεί ", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Αποτυχημένη ενέργεια")
            Exit Sub
        End If
        ' AccountsFile and Amounts are parallel lists: the row leaves both at the same index.
        AccountsFile.Items.RemoveAt(Line)
        Amounts.Items.RemoveAt(Line)
        ' counter follows the row count, and FindTotals recalculates the totals without the
        ' removed row. The edit fields are cleared so they no longer show the removed row, and
        ' FileSaved False makes the close paths ask before leaving.
        counter = counter - 1
        FindTotals()
        DebitAccount.Text = ""
        ReasonTo.Text = ""
        Amount.Text = ""
        REMITTANCEtxt.Text = ""
        FileSaved = False
        Exit Sub
RemoveError:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Sub

    Private Sub REMITTANCEtxt_KeyPress(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles REMITTANCEtxt.KeyPress
        ' A tab would split the saved row into more fields and a line break into two rows.
        Dim KeyAscii As Short = CShort(AscW(eventArgs.KeyChar))
        ' AscW gives the code of the Unicode character, so Greek letters pass through unchanged.
        If KeyAscii = 9 Or KeyAscii = 10 Or KeyAscii = 13 Then
            eventArgs.Handled = True
        End If
    End Sub

    ' Οδηγίες χρήσης: το εγχειρίδιο (PDF) δίπλα στο πρόγραμμα.
    Public Sub mnuHelpPdf_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelpPdf.Click
        ' The manual is looked for in the program's own folder.
        Dim manual As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Manual.pdf")
        ' ShellExecute returns a value of 32 or less on failure; show mode 1 opens the viewer in a
        ' normal window.
        If ShellExecute(0, "open", manual, "", "", 1) <= 32 Then
            MsgBox("Δεν ήταν δυνατό να ανοίξουν οι οδηγίες χρήσης: " & manual, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
        End If
    End Sub

    Public Sub mnuCreateFileItemTEBE_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCreateFileItemTEBE.Click
        If CheckSavedWhenNavigate() = False Then
            Exit Sub
        End If
        ShowAllControls()
        ReadOtherFiles.FTPsTransferType = ""
        ReadOtherFiles.ALINEsTransferType = ""
        sTransferType = "22"
        SelectedFileName = ""

        HideSave()
        ShowFile_Load(Me, New System.EventArgs())
    End Sub
    Public Sub mnuExit_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuExit.Click

        On Error GoTo ErrHandler


        ' Close raises FormClosing, so the question about unsaved changes is asked there and not
        ' here.
        Me.Close()
        Exit Sub
ErrHandler:

        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Γενικό Σφάλμα!")
    End Sub
    Public Sub mnuExitfile_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuExitfile.Click

        On Error GoTo ErrHandler

        If FileSaved = True Then
            ' Leaves the file through Main() instead of closing the form, and asks first if
            ' changes are unsaved, with No as the default answer.
            Main()
        Else
            Dim myAlert As Short = CShort(MsgBox("Υπάρχουν αλλαγές στο αρχείο σας που δεν έχουν αποθηκευθεί!" & vbCrLf & "Πατήστε Yes για να για να κλείσετε το αρχείο χωρίς να το αποθηκεύσετε ή" & vbCrLf & "πατήστε Νο αν θέλετε να επιστρέψετε στην φόρμα του αρχείου ώστε να το αποθηκεύσετε", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.ApplicationModal, "Επιβεβαίωση εξόδου"))

            If myAlert = MsgBoxResult.Yes Then
                Main()
            End If
        End If
        Exit Sub
ErrHandler: 
		MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical Or MsgBoxStyle.ApplicationModal, "Γενικό Σφάλμα!")
	End Sub
	Public Sub mnuHelpedition_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelpedition.Click
		' Shows the string that getversion returns for argument 2.
		MsgBox(getversion(2), MsgBoxStyle.Information, "Έκδοση εφαρμογής")
	End Sub
End Class
