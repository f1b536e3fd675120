' Loads, checks, edits and saves tab-separated bank transfer and payment files for one window,
' mainForm, using module-level state: sTransferType selects the file type, FileSaved tracks
' unsaved edits, and Header holds the line written before the rows on save. readfile reads a text
' file, or a pain001 XML file first converted to text through a temporary file. It validates the
' header and each record with CheckAccount, checkammount, checkReason, CheckAFM, checkAME and
' CheckTEVE, and fills the AccountsFile and Amounts lists that FindTotals sums. WriteFile writes
' Header and the list rows to the chosen text file, then converts that text into pain001 XML saved
' beside it. IBANUtils turns 15-digit local numbers into 27-character GR IBANs and checks them
' with the mod-97 test; many checks convert a local number first and then read fixed positions in
' the IBAN. Main must run first, because it creates mainForm, which the form routines write to.
Imports TorroVel
Imports System.IO
Imports System.Text
Imports System.Configuration
Imports Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Public fields here are shared by every routine in the module and by the form, so their values
''' carry over from one call to the next, and from one loaded file to the next, until something
''' resets them.
''' </summary>
Module Module1
    ' θέτει περιορισμούς για το πλήθος των λογαριασμών, δεν δέχεται αρχεία με περισσότερους λογαριασμούς από το limit όριο.
    Public Const limit As Short = 1000

    'Το ημερολόγιο των φορμ δεν επιτρέπει να επιλεχθεί η σημερινή ημερομηνία.
    Public MINIMUM_DATE As Date = Now.AddDays(1)

    'Μήνυμα όταν κλείνει το αρχείο ενώ υπάρχουν αλλαγές που δεν έχουν αποθηκευθεί.
    Public Const ExitMessage As String = "Υπάρχουν αλλαγές στο αρχείο σας που δεν έχουν αποθηκευθεί!" & vbNewLine & _
                                        "Πατήστε Yes για να για να κλείσετε το αρχείο χωρίς να το αποθηκεύσετε ή" & vbNewLine & _
                                        "πατήστε Νο αν θέλετε να επιστρέψετε στην φόρμα του αρχείου ώστε να το αποθηκεύσετε"

    'Μήνυμα όταν κλείνει η εφαρμογή ενώ υπάρχουν αλλαγές που δεν έχουν αποθηκευθεί.
    Public Const ExitMessageApplication As String = "Υπάρχουν αλλαγές στο αρχείο σας που δεν έχουν αποθηκευθεί!" & vbNewLine & _
                                        "Πατήστε Yes για να για να κλείσετε την εφαρμογή χωρίς να αποθηκεύσετε το αρχείο ή" & vbNewLine & _
                                        "πατήστε Νο αν θέλετε να επιστρέψετε στην φόρμα του αρχείου ώστε να το αποθηκεύσετε"

    'Μήνυμα όταν ο χρήστης προχωρά σε άλλη ενέργεια ενώ υπάρχουν αλλαγές που δεν έχουν αποθηκευθεί.
    Public Const ExitMessageNavigate As String = "Υπάρχουν αλλαγές στο αρχείο σας που δεν έχουν αποθηκευθεί!" & vbNewLine & _
                                        "Πατήστε Yes για να για να προχωρήσετε χωρίς να αποθηκεύσετε το αρχείο ή" & vbNewLine & _
                                        "πατήστε Νο αν θέλετε να επιστρέψετε στην φόρμα του αρχείου ώστε να το αποθηκεύσετε"

    ''' <summary>
    ''' readfile declares a local array with the same name, so inside readfile that array is used
    ''' and this list is left alone.
    ''' </summary>
    Public FileRowsList As New List(Of String) 'Μεταβλητή που κρατάει μια γραμμη απο το αρχείο.
    Public AmountsList As New List(Of String)  'Μεταβλητή που κρατάει ένα ποσό από μια γραμμή του αρχείου
    ''' <summary>
    ''' Main creates the form once; HideSave, HideAllControls, fillcombos and the other form
    ''' routines write to its controls, so none of them may run before Main.
    ''' </summary>
    Public mainForm As ShowFile 'Mainform

    ''' <summary>
    ''' WriteFile prints this before the first non-blank row; readfile assigns it only for the
    ''' undated types 00 to 03, as header account, tab, type code, tab, record count.
    ''' </summary>
    Public Header As String ' Μεταβλητή που αποθηκεύει την πρώτη γραμμή του αρχείου.
    Public Files_Location As String ' Μεταβλητή που αποθηκεύει το path αρχείου.
    ''' <summary>
    ''' Set from sTransferType by readfile and handlestransfertype, and quoted by readfile in its
    ''' wrong-type message.
    ''' </summary>
    Public stransfertypename As String 'Μεταβλητή που αποθηκεύει τον τίτλο του αρχείου.(Λοιπών μισθοδοσίας, Λοιπών Άμεσων .... κ.λ.π)
    Public SelectedFileName As String 'Μεταβλητή που κρατάει το όνομα του αρχείου

    ''' <summary>
    ''' readfile numbers every non-blank line with this, header included, and uses those numbers to
    ''' report rejected records.
    ''' </summary>
    Public counter As Short 'Μετρητής
    ''' <summary>
    ''' A two-character code read by the Select blocks in readfile, WriteFile, CheckAccount,
    ''' handlestransfertype and the save checks: 00 to 04 are transfer files, 20, 21 and 22 payment
    ''' files. An unlisted value, such as the 00000 Main sets on first start, makes readfile and
    ''' handlestransfertype exit early.
    ''' </summary>
    Public sTransferType As String ' Τύπος του αρχείου.

    ''' <summary>
    ''' CheckSavedWhenNavigate returns True at once while this is True; readfile and a successful
    ''' WriteFile set it True, and WriteFile sets it False when saving fails.
    ''' </summary>
    Public FileSaved As Boolean 'Μεταβλητή που σημαίνει αν το αρχείο έχει αποθηκευθεί(αν είναι αναγνωσμένο η αν έχουν αποθηκευθεί οι αλλαγές του).

    'Κρύβει όλα τα controls της φόρμας
    Public Function HideAllControls()
        ' The form is cleared before the controls are hidden, so a hidden form never still shows
        ' rows from an earlier file.
        Initialize()
        ' mainForm.Controls lists only top-level controls, so a control tagged "hide" inside a
        ' container keeps its visibility.
        For Each ctl As Control In mainForm.Controls
            If ctl.Tag = "hide" Then ctl.Visible = False
        Next
    End Function


    'Εμφανίζει όλα τα controls της φόρμας
    Public Function ShowAllControls()
        ' The same Tag "hide" selection as HideAllControls, so the two routines undo each other.
        For Each ctl As Control In mainForm.Controls
            If ctl.Tag = "hide" Then ctl.Visible = True
        Next
        ' Marks the file as saved, then handlestransfertype labels and sizes the fields for the
        ' current sTransferType; for a code it does not list, that step exits without changing the
        ' fields.
        FileSaved = True
        handlestransfertype()
    End Function

    ''' <summary>
    ''' Runs in two modes. The first call creates the form and blocks in Application.Run until the
    ''' form closes. A later call, made while the form already exists, resets the same state in
    ''' place with type 02 and clears the saved file name, and does not start a second message loop.
    ''' </summary>
    Sub Main()
        ' An error during setup shows its number and description, and Main returns.
        On Error GoTo l01
        If mainForm Is Nothing Then
            ' The form has to exist before HideSave, HideAllControls and fillcombos run, since
            ' each of them writes to its controls.
            mainForm = New ShowFile("kjh")
            Files_Location = CurDir()
            FileSaved = True
            HideSave() 'Κρύψε την επιλογή αποθήκευση 
            ' 00000 matches no case in handlestransfertype or readfile, so no field layout is
            ' applied until sTransferType is set to a listed code.
            sTransferType = "00000"
            HideAllControls() ' Κρύψε όλα τα controls της φόρμας.
            fillcombos() ' Συμπλήρωσε τα combos της φόρμας.
            ' getversion(1) also calls HideAllControls, so the controls are hidden, and the form
            ' cleared, a second time here.
            mainForm.Text = getversion(1)
            Application.Run(mainForm)
        Else
            Files_Location = CurDir()
            FileSaved = True
            HideSave() 'Κρύψε την επιλογή αποθήκευση 
            ' On this path the type starts as 02, not as the unset code used on first start.
            sTransferType = "02"
            HideAllControls() ' Κρύψε όλα τα controls της φόρμας.
            fillcombos() ' Συμπλήρωσε τα combos της φόρμας.
            mainForm.Text = getversion(1)
            mainForm.FileNameSaved.Text = ""
        End If
        Exit Sub
l01:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Sub

    Function getversion(ByVal whattype As Short) As String
        ' whattype 1 gives the one-line window title and, as a side effect, hides the controls;
        ' any other value gives a two-line text with the version indented by 25 spaces. Both read
        ' the assembly version as Major.Minor.Revision and leave out the build number.
        Select Case whattype
            Case 1  ' title
                HideAllControls()
                getversion = "Northwind Online - Εργαλείο δημιουργίας αρχείων" & " (" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision & ")"
            Case Else
                getversion = "Northwind Online - Εργαλείο δημιουργίας αρχείων " & vbNewLine & Space(25) & "Έκδοση " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision
        End Select
    End Function

    'Εμφανίζει το κουμπί αποθήκευση (.Αρχείο->Αποθήκευση και Αρχείο-> Έαυτο Ως(ENG->SaveAs)
    Sub ShowSave()
        ' Save, Save As and mnuExitfile are enabled and disabled as a group, here and in HideSave,
        ' so the three always agree.
        mainForm.mnuSaveFileItem.Enabled = True
        mainForm.mnuSaveFileItemLike.Enabled = True
        mainForm.mnuExitfile.Enabled = True
    End Sub

    'Κρύβει το κουμπί αποθήκευση (.Αρχείο->Αποθήκευση και Αρχείο-> Έαυτο Ως(ENG->SaveAs))
    Sub HideSave()
        mainForm.mnuSaveFileItem.Enabled = False
        mainForm.mnuSaveFileItemLike.Enabled = False
        mainForm.mnuExitfile.Enabled = False
    End Sub

    Public Sub AddColumn(ByRef lList As ListBox, ByRef stype As String)
        ' Switches to the wait cursor and straight back to the arrow; neither parameter is read.
        Cursor.Current = Cursors.WaitCursor
        Cursor.Current = Cursors.Arrow
    End Sub


    ' Δημιουργεί το αρχείο που θα αποθηκεύσει ο χρήστης στο path που δώσει.
    Public Sub WriteFile()
        ' Any runtime error, including one that Convert raises, jumps to errorproc, which closes
        ' the file, deletes PAIN001.TMP, shows the error and leaves FileSaved False.
        On Error GoTo errorproc
        Dim s, sAcName As String
        ' Total is reused as the column where the next field starts; it is not a sum.
        Dim Total, j, position(4), i, pos As Integer
        Total = 1
        ' An empty list is refused before the output file is opened, so an existing file at the
        ' save path is left untouched.
        If mainForm.AccountsFile.Items.Count < 1 Then
            MsgBox("Δεν μπορείτε να δημιουργήσετε αρχείο με λιγότερο από 1 εγγραφή!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        Dim HeaderPending As Boolean
        ' The header line is printed just before the first non-blank row, so a list that holds
        ' only blank rows produces a file with no header.
        HeaderPending = True

        'Δημιουργεί αρχείο text ,
        Dim FileNumber As Short = FreeFile()
        ' OpenMode.Output creates the file at the save dialog's path, or overwrites it if it
        ' exists.
        FileOpen(FileNumber, mainForm.CommonDialog1Save.FileName, OpenMode.Output)
        For j = 0 To mainForm.AccountsFile.Items.Count - 1
            ' Rows that are empty after trimming are skipped and produce no line in the output.
            If Not (IsDBNull(mainForm.AccountsFile.Items.Count)) And (Not LTrim(RTrim(GetItemString(mainForm.AccountsFile, j))) = "") Then
                If HeaderPending = True Then
                    PrintLine(FileNumber, Header)
                    HeaderPending = False
                End If
                s = ""
                Total = 1
                i = 0
                ' Each pass cuts the text from column Total to the next tab, trims it and appends
                ' it to s with a tab between fields; for the row A<tab>B<tab>C the passes give A,
                ' then B, and then, with no tab left after B, the last field C is taken by the
                ' branch below.
                For pos = 1 To 7
                    position(pos) = InStr(Total, mainForm.AccountsFile.Items(j), vbTab)
                    If position(pos) > 0 Then
                        sAcName = Mid(mainForm.AccountsFile.Items(j), Total, position(pos) - Total)
                        If s = "" Then
                            s = s & LTrim(RTrim(sAcName))
                        Else
                            s = s & vbTab & LTrim(RTrim(sAcName))
                        End If

                        ' Total moves past the tab just found, so the next InStr searches only
                        ' after it.
                        Total = position(pos) + 1
                        ' When no tab follows, this is the last field. It is cut to 140 characters,
                        ' and a space is kept after it.
                        If position(pos) > 0 And InStr(Total, mainForm.AccountsFile.Items(j), vbTab) <= 0 Then
                            ' δημιουργείται το τελευταίο πεδίο της γραμμής
                            i = Total + 140
                            ' Mid stops at the end of the row, so a last field shorter than 140
                            ' characters is taken whole and a longer one is cut at 140.
                            sAcName = Mid(mainForm.AccountsFile.Items(j), Total, i - Total)
                            s = s & vbTab & LTrim(RTrim(sAcName)) & Chr(32)
                            ' For types 00 and 02 loaded from a .txt file, a row with fewer than
                            ' four tabs gets one more tab and a space, adding one empty field; the
                            ' test reads the name in the open dialog, not the save dialog.
                            If (sTransferType = "00" Or sTransferType = "02") And mainForm.CommonDialog1Open.FileName.ToUpper.Contains(".TXT") Then
                                If s.Split(vbTab).Length - 1 < 4 Then
                                    s += vbTab & Chr(32)
                                End If
                            End If
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next
                ' PrintLine ends each row with a line break.
                PrintLine(FileNumber, s)
            End If
        Next
        ' The text file is closed before it is read back below, so everything printed is on disk
        ' when StreamReader opens it.
        FileClose(FileNumber)

        SelectedFileName = mainForm.CommonDialog1Save.FileName

        ' The text file is read back in the system's code page, the one FileOpen wrote it in, and
        ' handed to the converter as code page 1253, which the converter reads.
        Dim sReader As StreamReader = New StreamReader(SelectedFileName, System.Text.Encoding.Default)
        Dim data As String = String.Empty
        Using (sReader)
            data = sReader.ReadToEnd
        End Using

        Dim mStream As New MemoryStream(Encoding.GetEncoding(1253).GetBytes(data))
        Dim bytes() As Byte = Nothing
        Dim gFile As New TorroVel.GenericFile
        Dim fTransferType As TorroVel.FileType
        ' Types 00 and 04 both map to AWBOtherIBAN; codes not listed here, such as 01 or 20, leave
        ' fTransferType at its default value.
        Select Case sTransferType
            Case "02" ' Μισθοδοσίας
                fTransferType = TorroVel.FileType.AWBPayrollIBAN
            Case "03" ' Προμηθευτών
                fTransferType = TorroVel.FileType.AWBSuppliersIBAN
            Case "00"
                fTransferType = TorroVel.FileType.AWBOtherIBAN
            Case "04"
                fTransferType = TorroVel.FileType.AWBOtherIBAN
        End Select
        gFile.ByPass737 = True
        ' Convert reads the text stream in the layout given by fTransferType and returns pain001
        ' bytes; whether it succeeded is read from ErrorCode afterwards.
        bytes = gFile.Convert(mStream, fTransferType, TorroVel.FileType.pain001)
        ' When ErrorCode is set the empty branch runs and execution falls into errorproc, so the
        ' save is reported as failed and FileSaved becomes False.
        If gFile.ErrorCode Then
        Else
            ' The XML is written beside the text file, ".txt" becoming ".xml" in any case.
            FileOpen(FileNumber, Replace(mainForm.CommonDialog1Save.FileName, ".txt", ".xml", 1, -1, CompareMethod.Text), OpenMode.Output)
            ' The first character of the UTF-8 decoded text is dropped before the XML is written.
            Dim sStreamData As String = Mid(System.Text.Encoding.UTF8.GetString(bytes), 2)
            PrintLine(FileNumber, sStreamData)
            FileClose(FileNumber)
            MsgBox("To αρχείο αποθηκεύτηκε στήν διαδρομή: " & vbCr & Replace(mainForm.CommonDialog1Save.FileName, ".txt", ".xml", 1, -1, CompareMethod.Text), MsgBoxStyle.Information, "Επιτυχημένη ενέργεια")
            Cursor.Current = Cursors.Arrow
            ' FileSaved, the save menu items and the file name label change only here, after the
            ' XML file has been written.
            FileSaved = True
            Files_Location = CurDir()
            ShowSave()
            SelectedFileName = mainForm.CommonDialog1Save.FileName
            mainForm.FileNameSaved.Text = SelectedFileName
            ' PAIN001.TMP is the temporary file readfile writes when it loads XML; it is deleted
            ' from the current directory if present.
            If System.IO.File.Exists("PAIN001.TMP") Then System.IO.File.Delete("PAIN001.TMP")
            Exit Sub
        End If
errorproc:
        FileClose(FileNumber)
        If System.IO.File.Exists("PAIN001.TMP") Then System.IO.File.Delete("PAIN001.TMP")
        Cursor.Current = Cursors.Arrow
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Σφάλμα!")
        FileSaved = False
    End Sub


    'Μεθοδος που ελέγχει έναν αριθμό λογαριασμού της τράπεζας, ελέγχει τα ψηφία του και το ψηφίο ελέγχου.
    Function CheckDigit(ByVal AccountNumber As String) As Boolean
        Dim MyCheckDigit As Short, Coefficients(15) As Short
        Dim s As String
        ' The accepted four-digit groups for positions 6 to 9 of a local account, separated by
        ' spaces so that a four-digit match can only be a whole group.
        s = "2101 2785 2786 2787 2788 2789 2310 2340 2320 2330 2002 2001 2005 2007 2000 2006 2010 2015 2020 2025 2030 2035 2040 2045 2100 2106 2110 2115 2120 2125 2130 2135 2140 2145"

        Dim BankCode As String
        ' Ελέγχει αν ο αριθμός έχει 15 ψηφία
        If Len(AccountNumber) <> 15 Then Return False

        ' Ελέγχει αν ο αριθμός είναι numeric
        MyCheckDigit = 1
        ' After this the input is known to be 15 characters that IsNumeric accepts.
        If Not (IsNumeric(AccountNumber)) Then Return False

        For MyCheckDigit = 1 To 15
            Coefficients(MyCheckDigit) = Mid(AccountNumber, MyCheckDigit, 1)
        Next MyCheckDigit
        ' Ελέγχει αν τα ψηφία 6-9 υπάρχουν στα αποδεκτά, που αποθηκεύονται στη μεταβλητή s.
        If InStr(1, s, Mid(AccountNumber, 6, 4)) = 0 Then Return False
        ' BankCode is passed on, but validateCheckDigit converts and checks with the GalroTor bank
        ' mode whatever it holds.
        BankCode = "014" 'Κωδικός τράπεζας

        ' Ελέγχει τον αριθμό με το ψηφίο ελέγχου
        If validateCheckDigit(AccountNumber, BankCode) = False Then Return False
        Return True

    End Function


    'Ελέγχει αν ο πιστούμενος και ο χρεούμενος έχουν διαφορετικούς αριθμούς λογαριασμού με το ίδιο νόμισμα
    'Αν δεν έχουν επιστρέφει κατάλληλο μήνυμα λάθους, αλλιώς επιστρέφει "ΟΚ".
    Function CheckAccountFromAndTo(ByRef AccountNumberFrom As String, ByRef AccountNumberTo As String, ByVal langid As Short) As String
        ' Both arguments are ByRef, so a local number is replaced by its IBAN, and a property
        ' passed by the caller receives the IBAN when the call returns. Any text with no "GR" in
        ' it is treated as local.
        If InStr(AccountNumberFrom, "GR") = 0 Then AccountNumberFrom = IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, AccountNumberFrom)
        If InStr(AccountNumberTo, "GR") = 0 Then AccountNumberTo = IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, AccountNumberTo)
        ' langid 1 skips both checks and returns "OK"; only langid 0, which every caller shown
        ' passes, tests anything.
        Select Case langid
            Case 0

                ' Both sides are in IBAN form by now, so the same account given once as a local
                ' number and once as an IBAN still counts as equal.
                If AccountNumberFrom = AccountNumberTo Then
                    Return " Ο πιστούμενος και ο χρεούμενος λογαριασμός δεν μπορούν να είναι ίδιοι!"
                End If
                ' από το 16ο ψηφίο του αριθμού λογ/σμού βρίσκεται το νόμισμα, αν είναι διαφορετικό κάνει return
                If Mid(AccountNumberFrom, 16, 2) <> Mid(AccountNumberTo, 16, 2) Then
                    Return " Ο πιστούμενος και ο χρεούμενος λογαριασμός δεν μπορούν να είναι " & vbCr & "διαφορετικού νομίσματος"
                End If

            Case 1
        End Select
        Return "OK"
    End Function
    'Ελέγχει αν ένα αριθμός λογαριασμού είναι αποδεκτός.
    'AccountNumber -> Ο αριθμός λογαριασμού που θα ληφθεί για έλεγχο. To παιρνει ByRef επειδή αν δεν είναι IBAN μετατρέπεται σε IBAN.
    'AccountType  ->  Ο τύπος του λογαριασμού στην περίπτωση αυτή Credit ή Debit.
    'Transfer type-> Ο τύπος του αρχείου
    Function CheckAccount(ByRef AccountNumber As String, ByVal AccountType As String, ByVal TransferType As String) As Boolean
        Dim tLocalAccounts As String ' αποδεκτοί τύποι λογαριασμών
        Dim tForeignaccounts As String ' αποδεκτοί τύποι λογαριασμών

        Dim i As Integer ' δείκτης έναρξης συγκρισης αριθμού λογαριασμού

        ' i is the position of the four-character account type: 6 in a 15-digit local number and
        ' 18 in the IBAN, which adds 12 characters in front; in local 123456789012345 the type is
        ' 6789 in both forms.
        i = 6

        ' A number with no "GR" is converted in place, and since AccountNumber is ByRef the caller
        ' sees the IBAN; i moves to 18 only when the converted text passes CheckIbanAccount,
        ' otherwise it stays 6 and is read against the converted text.
        If InStr(AccountNumber, "GR") = 0 Then
            AccountNumber = IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, AccountNumber)
            If IBANUtils.CheckIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, AccountNumber) Then
                i += 12
            End If
        Else
            i += 12
        End If

        Select Case TransferType
            Case "02" 'Πληρωμή μισθοδοσίας
                ' A Credit account is looked up in payroll_account_types_debit and a Debit account
                ' in payroll_account_types_credit. The lookup is a substring search in the
                ' setting's text, and a missing setting makes InStr return 0, so every account is
                ' refused for that case.
                tLocalAccounts = System.Configuration.ConfigurationManager.AppSettings("payroll_account_types_debit")
                tForeignaccounts = System.Configuration.ConfigurationManager.AppSettings("payroll_account_types_credit")

                Select Case AccountType
                    Case "Credit"
                        If InStr(1, tLocalAccounts, Mid(AccountNumber, i, 4)) = 0 Then Return False
                    Case "Debit"
                        If InStr(1, tForeignaccounts, Mid(AccountNumber, i, 4)) = 0 Then Return False
                End Select

            Case "03" 'Πληρωμή προμηθευτών
                ' Type 03 restricts only Credit accounts; Debit accounts pass without a check.
                tLocalAccounts = System.Configuration.ConfigurationManager.AppSettings("suppliers_account_types_debit")

                Select Case AccountType
                    Case "Credit"
                        If InStr(1, tLocalAccounts, Mid(AccountNumber, i, 4)) = 0 Then Return False
                    Case "Debit"

                End Select

            ' Types 00 and 01 accept any account here.
            Case "01", "00" 'Οποιοδήποτε άμεσο
            Case "04"
                ' For type 04, IBAN positions 16 and 17, local positions 4 and 5, must read 00:
                ' local 123004567890123 passes, 123184567890123 does not.
                If Mid(AccountNumber, 16, 2) <> "00" Then Return False

            Case "20", "21", "22" 'Πληρωμές ΦΠΑ, ΙΚΑ, ΟΑΕΕ
                ' For types 20, 21 and 22 the account must carry "00" as currency, just before the
                ' type, and a type listed in payments_account_types_debit.
                If Mid(AccountNumber, i - 2, 2) <> "00" Then Return False
                ' Types 20, 21 and 22 use one setting, payments_account_types_debit, whatever
                ' AccountType says; with i at 18, the currency test above reads positions 16 and
                ' 17, the same two that type 04 tests.
                tLocalAccounts = System.Configuration.ConfigurationManager.AppSettings("payments_account_types_debit")
                If InStr(1, tLocalAccounts, Mid(AccountNumber, i, 4)) = 0 Then Return False
        End Select

        ' Codes not listed in the Select, and accounts that pass their checks, return True.
        Return True
    End Function

    'Ελέγχει αν η ημερομηνία είναι έγκυρη και περιέχει "/"
    Function checkdate(ByVal ExecDate As String) As Boolean
        ' IsDate accepts any form the current culture parses, so the slash test is what rejects
        ' dates written with another separator.
        If Not IsDate(ExecDate) Or InStr(1, ExecDate, "/") < 1 Then
            checkdate = False
        Else
            checkdate = True
        End If
    End Function


    Function checkammount(ByVal Account As String, ByVal Amount As String, ByRef langid As Short) As String
        Dim pos As Short
        ' Ελέγχει αν το ποσό είναι numeric, >=0 και έχει το πολύ δύο δεκαδικά.
        Amount = LTrim(RTrim(Amount))
        ' pos is the first comma; more than two characters after it fails, so "1234,56" passes and
        ' "1234,567" fails.
        pos = InStr(1, Amount, ",")
        If pos > 0 And (Len(Amount) - pos) > 2 Then
            If langid = 0 Then
                Return "Δεν επιτρέπονται πάνω από 2 υποδιαστολές ή παραπάνω από 2 δεκαδικά στο ποσό"
            End If
        Else
            ' With langid 0, the result becomes "OK" only in this Else; each later test either
            ' returns its own message or leaves that value in place.
            checkammount = "OK"
        End If
        ' Accounts whose positions 16 and 17 read 18 take whole amounts only. Callers pass the
        ' header account, so this rule follows the file's account, not the record's.
        If Mid(Account, 16, 2) = "18" And InStr(1, Amount, ",") > 0 Then
            If langid = 0 Then
                Return "Δεν επιτρέπονται δεκαδικά στο ποσό "
            Else
                checkammount = "OK"
            End If
        End If
        ' The amount must be numeric, contain no dot, be at most 11 characters long and not be
        ' negative; "99999999,99" is exactly 11 characters.
        If (Not IsNumeric(Amount) Or InStr(1, Amount, ".") Or Len(Amount) > 11 Or Val(Amount) < 0) Then
            If langid = 0 Then
                Return "To ποσό που δώσατε είναι λανθασμένο "
            Else
                checkammount = "OK"
            End If
        End If
        ' Comparing the string with a Double converts it to a number in the current culture.
        If (Amount > 99999999.99) Then
            If langid = 0 Then
                Return ("Το ποσό δεν πρέπει να είναι μεγαλύτερο από 99999999,99 ")
            Else
                Return ("OK")
            End If
        End If
    End Function

    'Ελέγχει αν η αιτιολογία είναι μέχρι 20 χαρακτήρες
    Function checkReason(ByVal reason As String, ByVal langid As Short) As String
        ' Len counts the untrimmed text, so leading or trailing spaces count toward the 20.
        If Len(reason) > 20 Then
            If langid = 0 Then
                Return "Η αιτιολογία δεν πρέπει να είναι " & vbCr & "μεγαλύτερη από 20 χαρακτήρες "
            Else
                Return (" " & vbCr & " ")
            End If
        End If
        Return "OK"
    End Function

    ' Μορφοποιεί το ποσό
    Public Function Formatnum(ByVal num As String) As String
        Dim st As String
        Dim pos As String
        ' Both the header account and the entry field are tested; if either has 18 at positions 16
        ' and 17, the amount is not padded.
        If Mid(mainForm.CreditAccount.Text, 16, 2) <> "18" And Mid(mainForm.DebitAccount.Text, 16, 2) <> "18" Then
            ' The pattern pads to twelve integer digits and two decimals; with a comma as the
            ' culture's decimal separator, "1234,5" becomes "000000001234,50".
            st = Format(CDbl(num), "000000000000.00")
        Else
            st = num
        End If

        ' CDbl of the text up to and including the comma drops the leading zeros and gives 1234,
        ' and the comma with two decimals is appended, so the result is "1234,50". Without a
        ' comma, as for whole amounts on 18 accounts, num is returned as given.
        pos = InStr(1, st, ",")
        If pos > 0 Then
            Return CDbl(Mid(st, 1, pos)) & Mid(st, pos, 3)
        Else
            Return num
        End If
    End Function

    'Ελέγχει αν ο αριθμός λογαριασμού είναι έγκυρος
    Public Function validateCheckDigit(ByRef Account As String, ByRef BankCode As String) As Boolean
        ' Account is ByRef: a local number is replaced by its IBAN before the check, so a caller
        ' passing a variable or a property gets the converted value back, and an IBAN is checked
        ' as given. BankCode is not read; the bank is always GalroTor.
        If InStr(Account, "GR") > 0 Then
            Return IBANUtils.CheckIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Account)
        Else
            Account = IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Account)
            Return IBANUtils.CheckIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Account)
        End If
    End Function



    'Διαβάζει το αρχείο που επέλεξε ο χρήστης, ελέγχει τις γραμμές του και τις φορτώνει στη φόρμα.
    Public Sub readfile()
        ' An unexpected error goes to errorproc, which closes the file, clears the form, sets
        ' sTransferType to an empty code and deletes PAIN001.TMP.
        On Error GoTo errorproc
        Cursor.Current = Cursors.WaitCursor
        Const dcakkounum As Short = 3 ' Αριθμός λογαριασμού στο αρχείο.
        Dim accountToTalAmount As String ' Αποτέλεσμα των ελέγχων κάθε γραμμής.
        Dim dcammount As String ' Κείμενο της κάθε γραμμής που προστίθεται στη λίστα.
        Dim fExists As String ' Πλήθος εγγραφών που δηλώνει το αρχείο.
        Dim i, j, k, l As Short
        Dim FileNumber As Integer
        Dim InputFile As String
        Dim bfirst As Boolean
        Dim sPerirgrafh As String
        Dim total As Double
        Dim yearres, periodres As String
        Dim FileToTalAmount As Object
        Dim errorlines As String
        ' This local array hides the module's FileRowsList list inside readfile.
        Dim FileRowsList() As Object
        Dim q As Short = 0

        FileNumber = FreeFile()
        bfirst = True
        errorlines = ""
        FileSaved = True

        ReDim FileRowsList(1000)

        ' counter starts at 0 for the header, so the first record is numbered 1 in the
        ' rejected-records message.
        counter = 0
        ' The form is cleared before parsing, so a rejected file leaves an empty form instead of
        ' the previous file's rows.
        Initialize() ' αδειάζει το main form
        Files_Location = CurDir()

        ' Codes outside this list end the load before any file is opened.
        Select Case sTransferType ' Καθορίζει το stransfertypename και το τίτλο της φόρμας (show file) ανάλογα με το τύπο του αρχείου
            Case "01", "00"
                stransfertypename = "Λοιπών Άμεσων Μεταφορών"
                mainForm.Text = "Δημιουργία αρχείου λοιπών άμεσων μεταφορών"

            Case "02" 'Μισθοδοσία
                stransfertypename = "Μισθοδοσίας"
                mainForm.Text = "Δημιουργία αρχείου μισθοδοσίας"

            Case "03" ' Πληρωμή προμηθευτών
                stransfertypename = "Πληρωμής Προμηθευτών"
                mainForm.Text = "Δημιουργία αρχείου πληρωμής προμηθευτών"

            Case "04"
                stransfertypename = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
                mainForm.Text = "Δημιουργία αρχείου λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
            Case "20"
                stransfertypename = "Φ.Π.Α."
                mainForm.Text = "Δημιουργία αρχείου Φ.Π.Α."
            Case "21"
                stransfertypename = "I.K.Α."
                mainForm.Text = "Δημιουργία αρχείου I.K.Α."
            Case "22"
                stransfertypename = "OAEE"
                mainForm.Text = "Δημιουργία αρχείου OAEE"
            Case Else
                ' Αν δεν γίνει επιλογή τύπου αρχείου δε συνεχίζουμε
                Exit Sub
        End Select

        'ελέγχει αν είναι xml αρχείο
        Dim filename As String ' περιέχει το path του αρχείου που θα διαβαστεί

        ' The extension test is a case-insensitive search for ".xml" anywhere in the name.
        If InStr(mainForm.CommonDialog1Open.FileName.ToUpper, ".xml".ToUpper) > 0 Then

            Dim bytes() As Byte = Nothing
            Dim gFile As New TorroVel.GenericFile
            Dim fTransferType As TorroVel.FileType
            ' Types 01, 20, 21 and 22 are not listed and leave fTransferType at its default value.
            Select Case sTransferType
                Case "02" ' Μισθοδοσίας
                    fTransferType = TorroVel.FileType.AWBPayrollIBAN
                Case "03" ' Προμηθευτών
                    fTransferType = TorroVel.FileType.AWBSuppliersIBAN
                Case "00"
                    fTransferType = TorroVel.FileType.AWBOtherIBAN
                Case "04"
                    fTransferType = TorroVel.FileType.AWBOtherIBAN
            End Select


            ' The XML is decoded as UTF-8 and encoded back to UTF-8 bytes for the converter.
            Dim sReader As StreamReader = New StreamReader(mainForm.CommonDialog1Open.FileName, System.Text.Encoding.UTF8)
            Dim data As String = String.Empty
            Using (sReader)
                data = sReader.ReadToEnd
            End Using

            gFile.FileName = mainForm.CommonDialog1Open.FileName

            Dim fstream As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(data))
            ' Convert runs here from pain001 to the tool's text layout, the opposite direction
            ' from WriteFile.
            bytes = gFile.Convert(fstream, TorroVel.FileType.pain001, fTransferType)

            ' When ErrorCode is set, filename is never assigned, so the FileOpen below raises and
            ' errorproc reports that the file could not be loaded.
            If gFile.ErrorCode Then
            Else
                ' The converted bytes are decoded from code page 1253 and written to PAIN001.TMP
                ' in the current directory; that file is then read by the same loop as a text file
                ' and deleted when the load ends.
                FileOpen(FileNumber, "PAIN001.TMP", OpenMode.Output)
                Dim sStr As String
                sStr = System.Text.Encoding.GetEncoding(1253).GetString(bytes)
                PrintLine(FileNumber, sStr)
                FileClose(FileNumber)
                filename = "PAIN001.TMP"
            End If
        Else
            filename = mainForm.CommonDialog1Open.FileName
        End If

        ' From here on, both input kinds are read line by line in the same way.
        FileOpen(FileNumber, filename, OpenMode.Input)
        ' Επεξεργάζεται κάθε γραμμή του αρχείου και την περνάει στο mainForm αντικείμενο
        While Not EOF(FileNumber)
            InputFile = LineInput(FileNumber) ' Επεξεργάζεται κάθε γραμμή του αρχείου
            ' Blank lines skip ahead before next_record, so they neither advance counter nor get a
            ' number.
            If InputFile.Trim = "" Then Continue While

            ' bfirst marks the first non-blank line as the header; every later line is a record.
            If bfirst = True Then
                'ελέγχει αν το αρχείο είναι όντως της ίδιας κατηγορίας
                If Val(sTransferType) <= 3 Then
                    If InStr(1, InputFile, "/") > 0 Then
                        HideAllControls()

                        MsgBox("Το αρχείο που επιλέξατε δεν είναι τύπου " & stransfertypename, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        Cursor.Current = Cursors.Arrow
                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Sub
                    End If
                End If

                ' The header must start with 15 characters that IsNumeric accepts, or contain "GR"
                ' in its first 15 characters.
                If Not IsNumeric(Mid(InputFile, 1, 15)) And InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                    HideAllControls()
                    MsgBox("To αρχείο δεν είναι της σωστής μορφής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")

                    Cursor.Current = Cursors.Arrow
                    FileClose(FileNumber)
                    FileSaved = True
                    Exit Sub

                End If

                'ελέγχει αν ο χρεούμενος είναι σωστός
                If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                    ' A local header account is converted to IBAN inside validateCheckDigit and
                    ' then checked.
                    Dim acc As String
                    Dim bankCode As String
                    acc = Mid(InputFile, 1, 15)
                    bankCode = "014"
                    If validateCheckDigit(acc, bankCode) = False Then
                        HideAllControls()
                        Cursor.Current = Cursors.Arrow
                        MsgBox("Ο χρεούμενος λογαριασμός στο αρχείο είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")

                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Sub
                    End If
                Else
                    ' An IBAN header is checked on its first 27 characters, the length of a GR
                    ' IBAN.
                    If InStr(Mid(InputFile, 1, 15), "GR") > 0 Then
                        If IBANUtils.CheckIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(InputFile, 1, 27)) = False Then
                            HideAllControls()
                            Cursor.Current = Cursors.Arrow
                            MsgBox("Ο χρεούμενος λογαριασμός στο αρχείο είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If
                    End If

                End If


                ' The header account is checked as Credit for the selected type; CheckAccount
                ' converts a local acc itself.
                If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                    Dim acc As String

                    acc = Mid(InputFile, 1, 15)
                    ' Έλεγχος αποδοχής χρεούμενου
                    If CheckAccount(acc, "Credit", sTransferType) = False Then
                        HideAllControls()
                        Cursor.Current = Cursors.Arrow
                        MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Sub
                    End If
                Else
                    Dim acc As String
                    acc = Mid(InputFile, 1, 27)
                    If CheckAccount(acc, "Credit", sTransferType) = False Then
                        HideAllControls()
                        Cursor.Current = Cursors.Arrow
                        MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Sub
                    End If
                End If


                ' Dated types 20, 21, 22 and 04 put the date after the first tab; the undated
                ' types put the type code there.
                Select Case sTransferType
                    Case "20", "21", "22", "04"

                        ' i is the tab before the date and j the tab after it.
                        i = InStr(1, InputFile, vbTab)
                        j = InStr(i + 1, InputFile, vbTab)

                        'ελέγχει αν το αρχείο είναι όντως της ίδιας κατηγορίας
                        If sTransferType = "20" Or sTransferType = "22" Then
                            ' For 20 and 22 the type code follows the second tab, in the account,
                            ' date, type, count order that SaveHeader writes.
                            If sTransferType <> Mid(InputFile, (j + 1), 2) Then
                                HideAllControls()
                                MsgBox("Το αρχείο που επιλέξατε δεν είναι τύπου " & stransfertypename, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                Cursor.Current = Cursors.Arrow
                                FileClose(FileNumber)
                                FileSaved = True
                                Exit Sub
                            End If
                        End If
                        If sTransferType = "04" Then ' Μεταφορές σε επιλεγμένη ημερομηνία
                            'ελέγχει το πλήθος των εγγραφών
                            fExists = LTrim(RTrim(Mid(InputFile, (j + 1), 4)))
                            If Not IsNumeric(fExists) Then
                                HideAllControls()
                                MsgBox("Το πλήθος των εγγραφών μπορεί να είναι μέχρι " & limit & ". Για να φορτωθεί το αρχείο πρέπει πρώτα να διορθωθεί το πλήθος των εγγραφών.", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                Cursor.Current = Cursors.Arrow
                                FileClose(FileNumber)
                                FileSaved = True
                                Exit Sub
                            End If
                        Else
                            ' Type 21 has an extra field after the date, a two-digit period code
                            ' followed by a four-digit year, and then the type and the count.
                            If sTransferType = "21" Then
                                ' Ελέγχει αν το αρχείο είναι του τύπου που επιλέχθηκε
                                ' και το πλήθος των εγγραφών.
                                k = InStr(j + 1, InputFile, vbTab) ' Θέση 3ου tab
                                l = InStr(k + 1, InputFile, vbTab) ' Θέση 4ου tab

                                ' έλεγχος αρχείου
                                If sTransferType <> Mid(InputFile, (k + 1), 2) Then
                                    HideAllControls()
                                    MsgBox("Το αρχείο που επιλέξατε δεν είναι τύπου " & stransfertypename, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                    Cursor.Current = Cursors.Arrow
                                    FileClose(FileNumber)
                                    FileSaved = True
                                    Exit Sub
                                End If
                                ' Εντοπίζει τον μήνα της μισθολογικής περιόδου.
                                periodres = resolve("reversemonth", Mid(InputFile, (j + 1), 2))
                                If periodres <> "" Then
                                Else
                                    HideAllControls()
                                    MsgBox("Το αρχείο που επιλέξατε έχει λανθασμένη μιθολογική περίοδο πληρωμής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                    Cursor.Current = Cursors.Arrow
                                    FileClose(FileNumber)
                                    FileSaved = True
                                    Exit Sub
                                End If
                                'ελέγχει έτος
                                yearres = resolve("reverseyear", Mid(InputFile, (j + 3), 4))
                                If yearres <> "" Then
                                Else
                                    HideAllControls()
                                    MsgBox("Το αρχείο που επιλέξατε έχει λανθασμένη μιθολογική περίοδο πληρωμής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                    Cursor.Current = Cursors.Arrow
                                    FileClose(FileNumber)
                                    FileSaved = True
                                    Exit Sub
                                End If
                                fExists = LTrim(RTrim(Mid(InputFile, (l + 1), 4)))
                                If Not IsNumeric(fExists) Then
                                    HideAllControls()
                                    MsgBox("Το πλήθος των εγγραφών μπορεί να είναι μέχρι " & limit & ". Για να φορτωθεί το αρχείο πρέπει πρώτα να διορθωθεί το πλήθος των εγγραφών.", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                    Cursor.Current = Cursors.Arrow
                                    FileClose(FileNumber)
                                    FileSaved = True
                                    Exit Sub
                                End If
                            Else
                                ' Types 20 and 22 reach this branch; their count follows the third
                                ' tab.
                                k = InStr(j + 1, InputFile, vbTab)
                                fExists = LTrim(RTrim(Mid(InputFile, (k + 1), 4)))
                                If Not IsNumeric(fExists) Then
                                    HideAllControls()
                                    MsgBox("Το πλήθος των εγγραφών μπορεί να είναι μέχρι " & limit & ". Για να φορτωθεί το αρχείο πρέπει πρώτα να διορθωθεί το πλήθος των εγγραφών.", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                    Cursor.Current = Cursors.Arrow
                                    FileClose(FileNumber)
                                    FileSaved = True
                                    Exit Sub
                                End If

                            End If
                        End If
                        ' Ελέγχει αν η ημερομηνία είναι έγκυρη και την περνάει στη φόρμα
                        If checkdate(Mid(InputFile, (i + 1), 10)) = True Then
                            'Ορίζει το mindate που επιτρέπεται
                            mainForm.TransferDate.MinDate = String.Format(Now.AddDays(1).Day & "/" & Now.AddDays(1).Month & "/" & Now.AddDays(1).Year, "dd/mm/yyyy")
                            ' The picker raises when the file's date is earlier than MinDate, so
                            ' an old date ends the load through errorproc.
                            mainForm.TransferDate.Text = String.Format(Mid(InputFile, (i + 1), 10), "dd/mm/yyyy")

                            'μετατρέπει τον χρεούμενο σε IBAN
                            If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                                ' Converting the header account adds 12 characters before the
                                ' first tab, so both tab positions found above move by 12.
                                InputFile = InputFile.Replace(Mid(InputFile, 1, 15), IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(InputFile, 1, 15)))
                                j += 12
                                i += 12
                            End If

                            mainForm.CreditAccount.Text = Mid(InputFile, 1, 27)
                            mainForm.Total.Text = Mid(InputFile, (j + 1), 3)
                            ' The date text is kept and written back into TransferDate after
                            ' ShowAllControls, because handlestransfertype resets the picker to
                            ' tomorrow.
                            sPerirgrafh = String.Format(Mid(InputFile, (i + 1), 10), "dd/mm/yyyy") 'Ημερομηνία μεταφοράς
                            If sTransferType = "21" Then
                                mainForm.cmbperiod.Text = periodres ' Μισθολογική περίοδος.
                                mainForm.cmbyear.Text = yearres 'Έτος.
                            End If

                        Else
                            HideAllControls()
                            MsgBox("Στο αρχείο βρέθηκε λανθασμένη ημερομηνία εκτελέσεως (πρέπει να είναι της μορφής ηη/μμ/εεεε)", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If
                    Case Else

                        ' μετατροπή του χρεούμενου λογαριασμού σε IBAN

                        If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                            ' For the undated types the account is converted before the tabs are
                            ' found, so i and j need no shift.
                            InputFile = InputFile.Replace(Mid(InputFile, 1, 15), IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(InputFile, 1, 15)))
                        End If

                        i = InStr(1, InputFile, vbTab)
                        j = InStr(i + 1, InputFile, vbTab)
                        'ελέγχει αν το αρχείο είναι όντως της ίδιας κατηγορίας
                        If sTransferType <> Mid(InputFile, (i + 1), 2) Then
                            HideAllControls()
                            MsgBox("Το αρχείο που επιλέξατε δεν είναι τύπου " & stransfertypename, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If
                        mainForm.CreditAccount.Text = Mid(InputFile, 1, 27)
                        'ελέγχει το πλήθος των εγγραφών
                        If InStr(Mid(InputFile, 1, 15), "GR") > 0 Then
                            ' After the conversion above the line starts with "GR", so the count
                            ' is read after the second tab.
                            fExists = LTrim(RTrim(Mid(InputFile, (j + 1), 4)))
                        Else
                            fExists = LTrim(RTrim(Mid(InputFile, (j + 1 + 12), 4)))
                        End If

                        If Not IsNumeric(fExists) Then
                            HideAllControls()
                            MsgBox("Το πλήθος των εγγραφών μπορεί να είναι μέχρι " & limit & ". Για να φορτωθεί το αρχείο πρέπει πρώτα να διορθωθεί το πλήθος των εγγραφών.", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If
                        mainForm.Total.Text = fExists
                        ' Η πρώτη γραμμή του αρχείου
                        Header = mainForm.CreditAccount.Text & vbTab & sTransferType & vbTab & mainForm.Total.Text
                End Select
                ' The header is handled once; every later line takes the record branch.
                bfirst = False
            Else

                Select Case sTransferType

                    ' Transfer records: account, tab, amount, tab, depositor reason, tab,
                    ' beneficiary reason, and an optional tab followed by a message.
                    Case "00", "01", "02", "03"

                        i = InStr(1, InputFile, vbTab)
                        j = InStr(i + 1, InputFile, vbTab)

                        k = InStr(j + 1, InputFile, vbTab)
                        l = InStr(k + 1, InputFile, vbTab)
                        ' Without a fourth tab the message field is absent, and l is set just past
                        ' the end of the line so the beneficiary reason runs to the end.
                        If l = 0 Then l = Len(InputFile) + 1

                        'ελέγχει αν είναι local η' iban ο πιστούμενος λογαριασμός

                        If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                            ' The conversion adds 12 characters before the first tab, so each tab
                            ' position found above moves by 12.
                            InputFile = InputFile.Replace(Mid(InputFile, 1, 15), IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(InputFile, 1, 15)))
                            i += 12
                            j += 12
                            k += 12
                            l += 12

                        End If
                        ' Έλεγχος χρεούμενου και πιστούμενου
                        accountToTalAmount = CheckAccountFromAndTo(mainForm.CreditAccount.Text, Mid(InputFile, 1, 27), 0)
                        If accountToTalAmount <> "OK" Then
                            ' A rejected record appends its counter value and a comma to
                            ' errorlines and jumps to next_record, so it is neither added to the
                            ' form nor counted in q.
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                            InputFile = InputFile.Replace(Mid(InputFile, 1, 15), IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(InputFile, 1, 15)))
                        End If

                        ' Έλεγχος ψηφίου ελέγχου πιστούμενου
                        accountToTalAmount = Mid(InputFile, 1, 27)
                        ' validateCheckDigit gets a variable holding the first 27 characters, and
                        ' CheckAccount then tests that same text as Debit for the record's type.
                        If validateCheckDigit(accountToTalAmount, "014") = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        ' Έλεγχος πιστούμενου σε σχέση με τον τύπο αρχείου
                        If CheckAccount(accountToTalAmount, "Debit", sTransferType) = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If


                        ' The amount is the text between the first and second tab; the header
                        ' account decides whether decimals are allowed.
                        accountToTalAmount = checkammount(mainForm.CreditAccount.Text, Mid(InputFile, (i + 1), (j - i) - 1), 0)
                        ' Έλεγχος ποσού
                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' Έλεγχος αιτιολογίας
                        dcammount = checkReason(Mid(InputFile, (j + 1), (k - j) - 1), 0)
                        If dcammount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' Δημιουργία της γραμμής: λογαριασμός και ποσό
                        dcammount = Mid(InputFile, 1, 27) & vbTab _
            & Space(11 - Len(Formatnum(Trim(Mid(InputFile, (i + 1), (j - i) - 1))))) & _
            Formatnum(Mid(InputFile, (i + 1), (j - i) - 1))

                        ' Αιτιολογία καταθέτη

                        Select Case sTransferType
                            Case "04"
                                If Not (IsDBNull(Mid(InputFile, (j + 1), (k - j) - 1)) OrElse LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1))) = "") Then
                                    dcammount = dcammount & vbTab & Mid(InputFile, (j + 1), (k - j) - 1) & Space(20 - Len(Mid(InputFile, (j + 1), (k - j) - 1)))
                                Else
                                    dcammount = dcammount & Space(20) & vbTab
                                End If
                            Case Else

                                ' A non-empty reason is trimmed and added after a tab, padded to
                                ' 20 characters; an empty one adds 20 spaces followed by a tab.
                                If Not (IsDBNull(Mid(InputFile, (j + 1), (k - j) - 1)) OrElse LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1))) = "") Then
                                    dcammount = dcammount & vbTab & LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1))) & Space(20 - Len(LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1)))))
                                Else
                                    dcammount = dcammount & Space(20) & vbTab
                                End If


                        End Select

                        ' Έλεγχος αιτιολογίας δικαιούχου
                        If l > k Then
                            accountToTalAmount = checkReason(Mid(InputFile, (k + 1), (l - k) - 1), 0)
                        Else
                            accountToTalAmount = checkReason(Mid(InputFile, (k + 1), Len(InputFile) - k), 0)
                        End If

                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        If l > k Then
                            If Not (IsDBNull(Mid(InputFile, (k + 1), (l - k) - 1)) OrElse LTrim(RTrim(Mid(InputFile, (k + 1), (l - k) - 1))) = "") Then
                                ' The beneficiary reason is padded toward 140 characters; Space
                                ' raises on a negative count, and that error would end the load
                                ' through errorproc.
                                dcammount = dcammount & vbTab & LTrim(RTrim(Mid(InputFile, (k + 1), (l - k) - 1))) _
                                    & Space(140 - Len(LTrim(RTrim(Mid(InputFile, (k + 1), (l - k))))))

                            Else
                                dcammount = dcammount & Space(20) & vbTab
                            End If
                        Else
                            If Not (IsDBNull(Mid(InputFile, (k + 1), (l - k))) OrElse LTrim(RTrim(Mid(InputFile, (k + 1), (l - k)))) = "") Then
                                dcammount = dcammount & vbTab & LTrim(RTrim(Mid(InputFile, (k + 1), (l - k) - 1))) _
                                    & Space(20 - Len(LTrim(RTrim(Mid(InputFile, (k + 1), (l - k) - 1)))))
                            Else
                                dcammount = dcammount & Space(20) & vbTab


                            End If
                        End If


                        ' Μήνυμα προς δικαιούχο

                        If l > 0 Then
                            ' The message is everything after the fourth tab, trimmed and padded
                            ' toward 140 characters; when l was set past the line's end, Mid
                            ' returns an empty string and 140 spaces and a tab are added.
                            If Not (IsDBNull(Mid(InputFile, (l + 1))) OrElse LTrim(RTrim(Mid(InputFile, (l + 1)))) = "") Then
                                dcammount = dcammount & vbTab & LTrim(RTrim(Mid(InputFile, (l + 1)))) _
                                    & Space(140 - Len(LTrim(RTrim(Mid(InputFile, (l - 1), 140)))))
                            Else
                                dcammount = dcammount & Space(140) & vbTab
                            End If
                        End If

                        ' q is tested before this record is added, so the 1001st valid record
                        ' clears the form through HideAllControls and ends the whole load.
                        If q = limit Then
                            HideAllControls()
                            MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If

                    ' Type 04 records: account, amount, one reason shared by depositor and
                    ' beneficiary, and an optional further field after a third tab.
                    Case "04"


                        ' Μεταφορά σε ημερομηνία που ορίζει ο χρήστης

                        i = InStr(1, InputFile, vbTab)
                        j = InStr(i + 1, InputFile, vbTab)
                        k = InStr(j + 1, InputFile, vbTab)

                        'ελέγχει αν δόθηκε iban ή local στον πιστούμενο λογαριασμό και τον μετατρέπει αν δεν είναι
                        If InStr(Mid(InputFile, 1, 15), "GR") = 0 Then
                            InputFile = InputFile.Replace(Mid(InputFile, 1, 15), IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(InputFile, 1, 15)))
                            i += 12
                            j += 12
                            ' k stays 0 when there is no third tab, so it is shifted only when one
                            ' was found.
                            If k > 0 Then k += 12
                            accountToTalAmount = CheckAccountFromAndTo(mainForm.CreditAccount.Text, Mid(InputFile, 1, 27), 0)
                        Else
                            accountToTalAmount = CheckAccountFromAndTo(mainForm.CreditAccount.Text, Mid(InputFile, 1, 27), 0)
                        End If

                        ' Έλεγχος χρεούμενου και πιστούμενου
                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' Έλεγχος ψηφίου ελέγχου πιστούμενου
                        accountToTalAmount = Mid(InputFile, 1, 27)
                        If validateCheckDigit(accountToTalAmount, "014") = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' Έλεγχος πιστούμενου σε σχέση με τον τύπο αρχείου
                        If CheckAccount(Mid(InputFile, 1, 27), "Debit", sTransferType) = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If


                        accountToTalAmount = checkammount(mainForm.CreditAccount.Text, Mid(InputFile, (i + 1), (j - i) - 1), 0)
                        ' Έλεγχος ποσού
                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' Έλεγχος αιτιολογίας
                        dcammount = checkReason(Mid(InputFile, (j + 1), 20), 0)

                        If dcammount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        ' Δημιουργία της γραμμής: λογαριασμός και ποσό
                        dcammount = Mid(InputFile, 1, 27) & vbTab _
            & Space(11 - Len(Formatnum(Mid(InputFile, (i + 1), (j - i) - 1)))) & _
            Formatnum(Mid(InputFile, (i + 1), (j - i) - 1))

                        Select Case sTransferType
                            Case "04"
                                ' With a third tab, the reason is the text between the second and
                                ' third tab; without one, the first 20 characters after the second
                                ' tab are used.
                                If k > 0 Then
                                    If Not (IsDBNull(Mid(InputFile, (j + 1), (k - j) - 1)) OrElse LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1))) = "") Then
                                        dcammount = dcammount & vbTab & Mid(InputFile, (j + 1), (k - j) - 1) & Space(20 - Len(Mid(InputFile, (j + 1), (k - j) - 1)))
                                    Else
                                        dcammount = dcammount & Space(20) & vbTab
                                    End If

                                    If Not (IsDBNull(Mid(InputFile, (k + 1), (Len(InputFile) - k - 1))) OrElse LTrim(RTrim(Mid(InputFile, (l + 1), (Len(InputFile) - k - 1)))) = "") Then
                                        dcammount = dcammount & vbTab & LTrim(RTrim(Mid(InputFile, (k + 1), (Len(InputFile) - l - 1)))) _
                                            & Space(140 - Len(LTrim(RTrim(Mid(InputFile, (k - 1), 140)))))
                                    Else
                                        dcammount = dcammount & Space(140) & vbTab
                                    End If
                                Else
                                    ' Αν δεν υπάρχει δεύτερη αιτιολογία
                                    If Not (IsDBNull(Mid(InputFile, (j + 1), 20)) OrElse LTrim(RTrim(Mid(InputFile, (j + 1), 20))) = "") Then
                                        dcammount = dcammount & vbTab & Mid(InputFile, (j + 1), 20) & Space(20 - Len(Mid(InputFile, (j + 1), 20)))

                                    Else
                                        dcammount = dcammount & Space(20) & vbTab
                                    End If
                                End If

                            Case Else
                                If Not (IsDBNull(Mid(InputFile, (j + 1), (k - j) - 1)) OrElse LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1))) = "") Then
                                    dcammount = dcammount & vbTab & LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1))) _
                                    & Space(20 - Len(LTrim(RTrim(Mid(InputFile, (j + 1), (k - j) - 1)))))
                                Else
                                    dcammount = dcammount & Space(20) & vbTab
                                End If
                        End Select


                        If q = limit Then
                            HideAllControls()
                            MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If
                    ' Type 20 records: a nine-digit number checked by CheckAFM, a tab and an
                    ' amount of fixed width 11; j = i + 12 marks the amount's end in place of a
                    ' tab.
                    Case "20" ' ΦΠΑ
                        i = InStr(1, InputFile, vbTab)
                        j = i + 12
                        ' έλεγχος ΑΦΜ
                        If CheckAFM(Mid(InputFile, 1, 9)) = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' έλεγχος ποσού
                        accountToTalAmount = checkammount(mainForm.CreditAccount.Text, (Mid(InputFile, i + 1, 11)), 0)
                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        ' Mid(i + 1, j - i - 1) reads the same 11 characters as Mid(i + 1, 11), so
                        ' the padding and the value agree.
                        dcammount = Mid(InputFile, 1, 9) & vbTab & Space(11 - Len(Formatnum(Mid(InputFile, (i + 1), 11)))) _
                        & Formatnum(Mid(InputFile, (i + 1), (j - i) - 1))
                        If q = limit Then
                            HideAllControls()
                            MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If

                    ' Type 21 records: a nine-digit number checked by CheckAFM, tab, amount, tab,
                    ' and a ten-digit number checked by checkAME; the row keeps all three fields.
                    Case "21" ' IKA
                        'Ελέγχει το ΑΦΜ, το ποσό και τον ΑΜΕ
                        i = InStr(1, InputFile, vbTab)
                        j = InStr(i + 1, InputFile, vbTab)
                        If CheckAFM(Mid(InputFile, 1, 9)) = False Then ' έλεγχος ΑΦΜ
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        accountToTalAmount = checkammount(mainForm.CreditAccount.Text, Mid(InputFile, (i + 1), (j - i) - 1), 0)
                        ' έλεγχος ποσού
                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        If checkAME(Mid(InputFile, j + 1, 10)) = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If

                        ' Δημιουργία της γραμμής: ΑΦΜ, ποσό και ΑΜΕ
                        dcammount = Mid(InputFile, 1, 9) & vbTab _
                        & Space(11 - Len(Formatnum(CStr(Mid(InputFile, (i + 1), (j - i) - 1))))) _
                        & Formatnum(Mid(InputFile, (i + 1), (j - i) - 1)) & vbTab _
                        & Mid(InputFile, j + 1, 10)

                        If q = limit Then
                            HideAllControls()
                            MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If

                    ' Type 22 records: a 13-digit payment code checked by CheckTEVE, a tab and an
                    ' amount of fixed width 11.
                    Case "22" ' OAEE
                        'Ελέγχει τον κωδικό πληρωμής και το ποσό σε σχέση με τον τύπο πληρωμής
                        i = InStr(1, InputFile, vbTab)
                        j = i + 12
                        ' Έλεγχος κωδικού πληρωμής ΟΑΕΕ
                        If CheckTEVE(Mid(InputFile, 1, 13)) = False Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        ' The code's 12th character sets a ceiling: 1 to 6 allow at most 5000 and
                        ' 0 at most 50000. Val stops at the first character it cannot read, a
                        ' comma included, so "5000,50" reads as 5000 and passes.
                        If (Val(Mid(InputFile, 12, 1)) >= 1 And Val(Mid(InputFile, 12, 1)) <= 6) Then
                            If Val(Mid(InputFile, (i + 1), 11)) > 5000 Then
                                errorlines = errorlines & CStr(counter) & ","
                                GoTo next_record
                            End If
                        End If
                        If (Val(Mid(InputFile, 12, 1)) = 0) Then
                            If Val(Mid(InputFile, (i + 1), 11)) > 50000 Then
                                errorlines = errorlines & CStr(counter) & ","
                                GoTo next_record
                            End If
                        End If
                        ' Έλεγχος ποσού
                        accountToTalAmount = checkammount(mainForm.CreditAccount.Text, Mid(InputFile, (i + 1), 11), 0)
                        If accountToTalAmount <> "OK" Then
                            errorlines = errorlines & CStr(counter) & ","
                            GoTo next_record
                        End If
                        dcammount = Mid(InputFile, 1, 13) & vbTab _
    & Space(11 - Len(Formatnum(Mid(InputFile, (i + 1), 11)))) & _
    Formatnum(Mid(InputFile, (i + 1), (j - i) - 1))
                        If q = limit Then
                            HideAllControls()
                            MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                            Cursor.Current = Cursors.Arrow
                            FileClose(FileNumber)
                            FileSaved = True
                            Exit Sub
                        End If

                End Select

                ' Προσθέτει τη γραμμή και το ποσό της στη φόρμα
                q += 1
                mainForm.AccountsFile.Items.Add(dcammount)
                ' Amounts keeps the raw amount text, which FindTotals sums; i and j are the
                ' positions the record's own case set.
                mainForm.Amounts.Items.Add(Mid(InputFile, i + 1, (j - i) - 1))
                mainForm.Total_Amount = total + Mid(InputFile, i + 1, (j - i) - 1)
            End If
' Both rejected and accepted records reach this label, and both advance counter.
next_record:
            counter += 1
        End While
        ' Totals are recomputed from Amounts before the count comparison below shows TotalAMount.
        FindTotals()

        counter = counter - 1 ' μείωσε τον μετρητή κατά ένα για την πρώτη γραμμή του αρχείου
        ' Ελέγχει αν όλες οι γραμμές φορτώθηκαν χωρίς κανένα πρόβλημα και εμφανίζει κατάλληλο μήνυμα
        Select Case (counter - q)
            ' counter - q is the number of rejected records; 0 means every record loaded, and the
            ' declared count is then compared with q.
            Case 0
                ShowAllControls()
                ' Answering No to the count question clears the form and ends the load.
                If checkinserted("readfile", fExists, q, FileToTalAmount) = False Then
                    HideAllControls()
                    Cursor.Current = Cursors.Arrow
                    FileClose(FileNumber)
                    Exit Sub
                Else
                    MsgBox("Το αρχείο φορτώθηκε επιτυχώς!", MsgBoxStyle.Information, "Επιτυχημένη ενέργεια")
                End If
            Case Is < 2
                ' errorlines ends with a comma, which Mid removes: "3,7," becomes "3,7".
                MsgBox("Στο αρχείο δεν μπόρεσε να φορτωθεί η παρακάτω γραμμή λόγω του ότι είναι λανθασμένη:" & vbCr & Mid(errorlines, 1, Len(errorlines) - 1), MsgBoxStyle.Critical, "Προβληματικό Αρχείο")
                If checkinserted("readfile", fExists, q, FileToTalAmount) = False Then
                    HideAllControls()
                    Cursor.Current = Cursors.Arrow
                    FileClose(FileNumber)
                    Exit Sub
                End If
            ' Two or more rejected records get the plural message; in both cases the count
            ' comparison still runs and a No answer clears the form.
            Case Is >= 2
                MsgBox("Στο αρχείο δεν μπόρεσαν να φορτωθούν οι παρακάτω γραμμές λόγω του ότι είναι λανθασμένες:" & vbCr & Mid(errorlines, 1, Len(errorlines) - 1), MsgBoxStyle.Critical, "Προβληματικό Αρχείο")
                If checkinserted("readfile", fExists, q, FileToTalAmount) = False Then
                    HideAllControls()
                    Cursor.Current = Cursors.Arrow
                    FileClose(FileNumber)
                    Exit Sub
                End If
            Case Else
                MsgBox("Προβληματικό Αρχείο", MsgBoxStyle.Critical, "Προβληματικό Αρχείο")
                HideAllControls()
                Cursor.Current = Cursors.Arrow
                FileClose(FileNumber)
                FileSaved = True
                Exit Sub
        End Select

        ' ShowAllControls runs again, and handlestransfertype resets the date picker, so the saved
        ' header date is put back just below.
        ShowAllControls()
        If sTransferType = "04" Or sTransferType = "20" Or sTransferType = "21" Or sTransferType = "22" Then
            mainForm.TransferDate.Text = sPerirgrafh
        End If

        FileSaved = True
        'Κλείνει το αρχείο εαν είναι ανοιχτό.
        FileClose(FileNumber)
        If q >= 1 Then

            'Αν το αρχείο περιέχει εγγραφές τότε 
            SelectedFileName = mainForm.CommonDialog1Open.FileName
            ShowSave()
        Else 'Αν όλες οι εγγραφές του αρχείου έχουν λάθη δε θα εισαχθεί τίποτα
            MsgBox("Το αρχείο δεν μπόρεσε να εισαχθεί λόγω προβλήματος σε όλες τις εγγραφές του!", MsgBoxStyle.Critical, "Πρόβλημα Εφαρμογής")
            HideAllControls()
            Cursor.Current = Cursors.Arrow
            FileSaved = True
            Exit Sub
        End If


        'Επαναφέρει τον cursor στην default κατάσταση
        Cursor.Current = Cursors.Arrow

        ' Αλλάζει το text του FileNameSaved σύμφωνα με την διαδρομή του αρχείου που φορτώθηκε.
        Files_Location = CurDir()
        mainForm.FileNameSaved.Text = SelectedFileName

        'Μεταφέρει το focus στο πεδίο του πιστούμενου για να ξεκινήσει η προσθήκη εγγραφών.
        mainForm.DebitAccount.Focus()
        ' PAIN001.TMP, if an XML load created it, is deleted after a successful load; errorproc
        ' deletes it on failure.
        If System.IO.File.Exists("PAIN001.TMP") Then System.IO.File.Delete("PAIN001.TMP")
        Exit Sub
errorproc:
        FileClose(FileNumber)
        HideAllControls()
        ' An empty code makes readfile and handlestransfertype exit early until a listed type is
        ' set again.
        sTransferType = ""
        If System.IO.File.Exists("PAIN001.TMP") Then System.IO.File.Delete("PAIN001.TMP")
        Cursor.Current = Cursors.Arrow
        MsgBox("Το αρχείο δεν μπόρεσε να εισαχθεί λόγω προβλήματος", MsgBoxStyle.Critical, "Πρόβλημα Εφαρμογής")
        FileSaved = True
    End Sub


    'Ελέγχει αν ο χρεούμενος, πιστούμενος, ποσό και ημερομηνία δεν είναι κενά
    Function CheckNulls() As Boolean
        ' An error jumps to the empty label at the end, and the function returns False, its
        ' default value.
        On Error GoTo LABELERROR

        If LTrim(RTrim(mainForm.CreditAccount.Text)) = "" Then
            MsgBox("Ο χρεούμενος λογ/σμός δεν μπορεί να είναι κενός!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If

        ' A 15-character account is replaced in the text box by its IBAN before the 27-character
        ' test.
        If Len(LTrim(RTrim(mainForm.CreditAccount.Text))) = 15 Then
            mainForm.CreditAccount.Text = IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, LTrim(RTrim(mainForm.CreditAccount.Text)))
        End If

        If Len(LTrim(RTrim(mainForm.CreditAccount.Text))) <> 27 Then
            MsgBox("Ο χρεούμενος λογαριασμός Northwind πρέπει να αποτελείται από 27 ψηφία", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If


        ' Types 20, 21 and 22 have Val of 20 or more and skip both account tests; for them the
        ' field holds the number or code that handlestransfertype labels it for.
        If LTrim(RTrim(mainForm.DebitAccount.Text)) = "" And Val(sTransferType) < 10 Then
            MsgBox("Ο πιστούμενος λογ/σμός δεν μπορεί να είναι κενός!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If

        If Len(LTrim(RTrim(mainForm.DebitAccount.Text))) = 15 Then
            mainForm.DebitAccount.Text = IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, LTrim(RTrim(mainForm.DebitAccount.Text)))

        End If

        If Len(LTrim(RTrim(mainForm.DebitAccount.Text))) <> 27 And Val(sTransferType) < 10 Then
            MsgBox("Ο πιστούμενος λογαριασμός Northwind πρέπει να αποτελείται από 27 ψηφία", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If

        ' This later test catches an empty field for types 20 to 22, with a message named for the
        ' type.
        If LTrim(RTrim(mainForm.DebitAccount.Text)) = "" Then
            Select Case sTransferType
                Case "20"
                    MsgBox("Το Α.Φ.Μ. δεν μπορεί να είναι κενό!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                Case "22"
                    MsgBox("Ο Κωδικός εντολής πληρωμής OAEE δεν μπορεί να είναι κενός!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                Case Else
                    MsgBox("Ο πιστούμενος λογ/σμός δεν μπορεί να είναι κενός!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            End Select
            Return False
        End If
        If LTrim(RTrim(mainForm.Amount.Text)) = "" Then

            MsgBox("Το ποσό δεν μπορεί να είναι κενό,μηδέν ή να περιέχει χαρακτήρες!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False

        End If

        ' Text that is not a number, or a zero amount, is refused; "0,50" passes.
        If Not IsNumeric(mainForm.Amount.Text) OrElse CDbl(mainForm.Amount.Text) = 0 Then
            MsgBox("Το ποσό δεν μπορεί να είναι κενό,μηδέν ή να περιέχει χαρακτήρες!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If

        ' Types 04, 20, 21 and 22 require a transfer date.
        If sTransferType = "04" Or sTransferType = "22" Or sTransferType = "20" Or sTransferType = "21" Then
            If LTrim(RTrim(mainForm.TransferDate.Text)) = "" Then
                MsgBox("H ημερομηνία μεταφοράς/πληρωμής δεν μπορεί να είναι κενή!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                Return False

            End If
        End If
        Return True
LABELERROR:

    End Function

    ' Η πρώτη γραμμή του αρχείου: ο τρέχων χρεούμενος, ο τύπος και το πλήθος των εγγραφών, όπως τη διαβάζει η readfile.
    Function SaveHeader() As String
        ' Val of the record count formatted to four digits, so 7 becomes "0007", the width
        ' readfile reads the count with.
        Dim count As String = Format(Val(mainForm.Total.Text), "0000")
        ' The date as readfile reads it back, whatever the system's short date.
        Dim transferDate As String = Format(mainForm.TransferDate.Value, "dd/MM/yyyy")
        Select Case sTransferType
            Case "04"
                ' Each layout places its fields where readfile reads them: 04 puts the count after
                ' the date, and 20 and 22 put the type code between the date and the count.
                Return mainForm.CreditAccount.Text & vbTab & transferDate & vbTab & count
            Case "20", "22"
                Return mainForm.CreditAccount.Text & vbTab & transferDate & vbTab & sTransferType & vbTab & count
            Case "21"
                ' Type 21 adds the period, a two-digit month code such as 03 followed by the
                ' four-digit year, before the type code.
                Return mainForm.CreditAccount.Text & vbTab & transferDate & vbTab & resolve("month", LTrim(RTrim(mainForm.cmbperiod.Text))) & LTrim(RTrim(mainForm.cmbyear.Text)) & vbTab & sTransferType & vbTab & count
            Case Else
                Return mainForm.CreditAccount.Text & vbTab & sTransferType & vbTab & count
        End Select
    End Function

    'Ελέγχει αν υπάρχουν εγγραφές, αν ο χρεούμενος είναι έγκυρος και αν έχει δοθεί ημερομηνία
    Function CheckHeader() As Boolean
        On Error GoTo LABELERROR
        'ελέγχει αν υπάρχει καποια εγγραφή
        If Val(mainForm.Total.Text) = 0 Then
            MsgBox("Πρέπει να ειγάγετε πρώτα κινήσεις, συμπληρώνοντας τα πεδία και πατώτας προσθήκη ή να φορτώσετε κάποιο " & " αρχείο", MsgBoxStyle.Critical, "Αποτυχημένη ενέργεια")
            Return False
        End If
        ' Έλεγχος χρεούμενου λογαριασμού
        If LTrim(RTrim(mainForm.CreditAccount.Text)) = "" Then
            MsgBox("Ο χρεούμενος λογ/σμός δεν μπορεί να είναι κενός!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If
        ' The property is passed ByRef, so a local number in the box is replaced by its IBAN
        ' before the check.
        If validateCheckDigit(mainForm.CreditAccount.Text, "014") = False Then
            MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
            Return False
        End If

        If sTransferType = "04" Or sTransferType = "22" Or sTransferType = "20" Or sTransferType = "21" Then
            If LTrim(RTrim(mainForm.TransferDate.Text)) = "" Then
                MsgBox("H ημερομηνία μεταφοράς/πληρωμής δεν μπορεί να είναι κενή!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                Return False
            End If
        End If

        Return True
LABELERROR:


    End Function

    'Καθαρίζει τα πεδία της φόρμας
    Sub Initialize()
        On Error GoTo Label1
        ' Both lists are cleared together, since readfile always adds one item to each for every
        ' record.
        mainForm.AccountsFile.Items.Clear()
        mainForm.Amounts.Items.Clear()
        mainForm.CreditAccount.Text = ""
        mainForm.DebitAccount.Text = ""
        mainForm.Amount.Text = ""
        mainForm.ReasonFrom.Text = ""
        mainForm.ReasonTo.Text = ""
        mainForm.TransferDate.Text = ""
        mainForm.REMITTANCEtxt.Text = ""
        ' FindTotals then shows a count of 0 and a zero total, "0,00" when the decimal separator
        ' is a comma.
        FindTotals()
        Exit Sub
Label1:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Sub

    ' Επιστρέφει το όνομα του αρχείου, σπασμένο σε γραμμές των 80 χαρακτήρων αν είναι μεγάλο.
    Function ShowFileName() As String
        On Error GoTo errorproc
        Dim nameLength As Integer
        Dim position As Integer
        Dim resto As String
        Dim groupnum As Integer
        groupnum = 80
        ' Names longer than 80 characters are cut into 80-character pieces, each followed by a
        ' line feed, so a 170-character name gives pieces of 80, 80 and 10. Shorter names are
        ' prefixed with Files_Location as it is, with no separator added.
        If SelectedFileName <> "" Then
            nameLength = Len(SelectedFileName)

            If nameLength > groupnum Then
                For position = 0 To nameLength Step groupnum

                    resto = resto & Mid(SelectedFileName, position + 1, groupnum) & vbLf
                Next
                ShowFileName = resto

            Else
                ShowFileName = Files_Location & SelectedFileName
            End If
            mainForm.LblFILENAME.Visible = True
        Else
            ShowFileName = ""
            mainForm.LblFILENAME.Visible = False
        End If
        Exit Function
errorproc:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Function


    Public Sub handlestransfertype()
        ' Ρυθμίζει τα πεδία και τον τίτλο της φόρμας ανάλογα με τον τύπο αρχείου.
        On Error GoTo errorproc
        ' The first Select labels and sizes the entry fields. Within one case, a later assignment
        ' to the same control overrides an earlier one, so the last value written is the one that
        ' stays.
        Select Case sTransferType
            Case "00", "01", "02", "03"
                mainForm.DebitAccount.MaxLength = 27

                mainForm.ReasonFrom.MaxLength = 20
                mainForm.TransferDate.Visible = False
                mainForm.Labeldate.Text = "Ημ/νία Μεταφοράς:"
                mainForm.LabelToAccount.Text = "Σε λογαριασμό:"
                mainForm.Labeltochange.Text = "Αιτιολογία για καταθέτη:"
                mainForm.Labeltochange.Visible = True

                ' TwipsToPixelsX converts twips, 1440 to the inch, to pixels at the screen
                ' resolution: 3060 twips is 204 pixels at 96 dots per inch.
                mainForm.ReasonFrom.Width = CInt(TwipsToPixelsX(3060))
                mainForm.ReasonFrom.Visible = True
                mainForm.ReasonFrom.TextAlign = HorizontalAlignment.Left
                mainForm.Labeltochange2.Visible = False

                mainForm.Labeltohide.Text = "Αιτιολογία για δικαιούχο:"
                mainForm.Labeltohide.Visible = True
                mainForm.ReasonTo.Visible = True
                mainForm.ReasonTo.TextAlign = HorizontalAlignment.Left

                mainForm.tittle.Text = "Σε λογαριασμό" & Space(25) & "Ποσό" & Space(7) _
                & "Αιτιολογία Καταθέτη" & Space(4) _
                & "Αιτιολογία Δικαιούχου" & Space(4) & _
                "Μήνυμα προς Δικαιούχο"

                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = False
                mainForm.Labeldate2.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False
            Case "04"
                mainForm.DebitAccount.MaxLength = 27

                mainForm.ReasonFrom.MaxLength = 20
                mainForm.ReasonFrom.TextAlign = HorizontalAlignment.Left
                mainForm.ReasonFrom.Width = CInt(TwipsToPixelsX(3060))
                mainForm.Labeldate.Text = "Ημ/νία Μεταφοράς:"
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = True
                mainForm.Labeldate2.Visible = True
                mainForm.TransferDate.Visible = True
                ' The picker starts at tomorrow, and MinDate, built in the same way as in
                ' readfile, keeps earlier days out.
                mainForm.TransferDate.Text = Format(Now.AddDays(1), "dd/MM/yyyy")
                mainForm.TransferDate.MinDate = String.Format(Now.AddDays(1).Day & "/" & Now.AddDays(1).Month & "/" & Now.AddDays(1).Year, "dd/mm/yyyy")
                mainForm.LabelToAccount.Text = "Σε λογαριασμό:"
                mainForm.Labeltochange.Text = "Αιτιολογία για καταθέτη"
                mainForm.Labeltochange2.Text = "και δικαιούχο:"
                mainForm.Labeltochange2.Visible = True
                mainForm.Labeltohide.Visible = False
                mainForm.ReasonTo.Visible = False

                mainForm.tittle.Text = "Σε λογαριασμό" & Space(25) & "Ποσό" & Space(7) & "Αιτιολογία προς καταθέτη και δικαιούχο"


                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = False
                mainForm.Labeldate2.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False
            Case "22" 'ΟΑΕΕ
                mainForm.Labeldate.Text = "Ημ/νία Πληρωμής:"
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = True
                mainForm.Labeldate2.Visible = True
                mainForm.TransferDate.Visible = True
                mainForm.TransferDate.Text = Format(Now.AddDays(1), "dd/MM/yyyy")

                mainForm.TransferDate.MinDate = String.Format(Now.AddDays(1).Day & "/" & Now.AddDays(1).Month & "/" & Now.AddDays(1).Year, "dd/mm/yyyy")
                mainForm.LabelToAccount.Text = "Κωδικός Πληρωμής OAEE:"
                mainForm.DebitAccount.MaxLength = 27
                mainForm.ReasonFrom.Width = CInt(TwipsToPixelsX(3060))
                mainForm.ReasonFrom.Visible = False
                mainForm.Labeltochange.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.Labeltohide.Visible = False
                mainForm.ReasonTo.Visible = False
                mainForm.tittle.Text = "Κωδικός OAEE" & Space(10) & "Ποσό"
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = False
                mainForm.Labeldate2.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False
            Case "20" ' ΦΠΑ
                mainForm.Labeldate.Text = "Ημ/νία Πληρωμής:"
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = True
                mainForm.Labeldate2.Visible = True
                mainForm.TransferDate.Visible = True
                mainForm.ReasonFrom.TextAlign = HorizontalAlignment.Left
                mainForm.TransferDate.Text = Format(Now.AddDays(1), "dd/MM/yyyy")
                mainForm.TransferDate.MinDate = String.Format(Now.AddDays(1).Day & "/" & Now.AddDays(1).Month & "/" & Now.AddDays(1).Year, "dd/mm/yyyy")
                mainForm.LabelToAccount.Text = "ΑΦΜ:"
                ' Type 20 takes a nine-character entry, the length CheckAFM requires.
                mainForm.DebitAccount.MaxLength = 9
                mainForm.Lbmisthper.Visible = False
                mainForm.ReasonFrom.Width = CInt(TwipsToPixelsX(3060))
                mainForm.ReasonFrom.Visible = False
                mainForm.Labeltochange.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.Labeltohide.Visible = False
                mainForm.ReasonTo.Visible = False
                mainForm.tittle.Text = "ΑΦΜ" & Space(19) & "Ποσό"
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = False
                mainForm.Labeldate2.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False
            Case "21" ' I.K.A.
                mainForm.Labeldate.Text = "Ημ/νία Πληρωμής:"

                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = True

                mainForm.Labeldate2.Visible = True
                mainForm.TransferDate.Visible = True
                mainForm.TransferDate.Text = Format(Now.AddDays(1), "dd/MM/yyyy")

                mainForm.TransferDate.MinDate = String.Format(Now.AddDays(1).Day & "/" & Now.AddDays(1).Month & "/" & Now.AddDays(1).Year, "dd/mm/yyyy")
                mainForm.LabelToAccount.Text = "ΑΦΜ:"
                mainForm.DebitAccount.MaxLength = 9
                mainForm.Labeltochange.Text = "Αρ. Μητρώου εργοδότη:"

                ' This field takes ten characters, the length checkAME requires.
                mainForm.ReasonFrom.MaxLength = 10

                ' 1575 twips is 105 pixels at 96 dots per inch.
                mainForm.ReasonFrom.Width = CInt(TwipsToPixelsX(1575))
                mainForm.ReasonFrom.Visible = True
                mainForm.ReasonFrom.TextAlign = HorizontalAlignment.Right
                mainForm.Labeltochange.Visible = True
                mainForm.Labeltochange2.Visible = True
                mainForm.Labeltochange2.Text = "(Α.Μ.Ε.)"
                mainForm.Lbmisthper.Text = "Μισθ. Περίοδος:"
                mainForm.Lbmisthper.Visible = False
                mainForm.Labeltohide.Visible = False
                mainForm.Labeltohide.Visible = False
                mainForm.ReasonTo.Visible = False
                mainForm.tittle.Text = "Α.Φ.Μ." & Space(14) & "Ποσό" & Space(11) & "Α.Μ.Ε."
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Labeldate.Visible = False
                mainForm.Labeldate1.Visible = False
                mainForm.Labeldate2.Visible = False
                mainForm.Labeltochange2.Visible = False
                mainForm.cmbperiod.Visible = False
                mainForm.cmbyear.Visible = False
                mainForm.Lbmisthper.Visible = False


        End Select


        ' The second Select sets the name used in messages and the window title; an unlisted code
        ' exits before the focus moves.
        Select Case sTransferType
            Case "00", "01"
                stransfertypename = "Λοιπών Άμεσων Μεταφορών"
                mainForm.Text = "Δημιουργία αρχείου λοιπών άμεσων μεταφορών"
            Case "02" 'Μισθοδοσία
                stransfertypename = "Μισθοδοσίας"
                mainForm.Text = "Δημιουργία αρχείου μισθοδοσίας"

            Case "03" ' Πληρωμή προμηθευτών
                stransfertypename = "Πληρωμής Προμηθευτών"
                mainForm.Text = "Δημιουργία αρχείου πληρωμής προμηθευτών"
            Case "04"
                stransfertypename = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
                mainForm.Text = "Δημιουργία αρχείου λοιπών μεταφορών σε επιλεγμένη ημερομηνία"

            Case "20"
                stransfertypename = "ΦΠΑ"
                mainForm.Text = "Δημιουργία αρχείου ΦΠΑ"
            Case "21"
                stransfertypename = "IKA"
                mainForm.Text = "Δημιουργία αρχείου IKA"

            Case "22"
                stransfertypename = "OAEE"
                mainForm.Text = "Δημιουργία αρχείου OAEE"
            Case Else
                Exit Sub

        End Select
        'Δίνει το focus στον χρεούμενο αριθμό λογαριασμού

        mainForm.CreditAccount.Focus()
        Exit Sub
errorproc:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Sub


    'Υπολογίζει το πλήθος των εγγραφών και το σύνολο του ποσού των εγγραφών (mainForm.Total, mainForm.TotalAMount)
    'και εμφανίζει τη θέση της επιλεγμένης εγγραφής σε σχέση με το σύνολο στο lblnumofrows της φόρμας showfile
    Sub FindTotals()
        On Error GoTo errorproc
        Dim Total, j As Object
        ' The count shown is the number of rows in AccountsFile, blank rows included.
        mainForm.Total.Text = mainForm.AccountsFile.Items.Count
        Total = 0

        'αθροίζει το ποσό
        For j = 0 To mainForm.Amounts.Items.Count - 1
            ' Amounts are converted with CDbl in the current culture, so "1234,50" counts as
            ' 1234.5 where the comma is the decimal separator; blank entries are skipped.
            If Not (IsDBNull(mainForm.Amounts.Items.Count)) And (Not LTrim(RTrim(GetItemString(mainForm.Amounts, j))) = "") Then
                Total = Total + CDbl(mainForm.Amounts.Items(j))
            End If
        Next

        'Μορφοποιεί το συνολικό ποσό
        mainForm.TotalAMount.Text = Formatnum(Total)
        ' Refresh repaints the labels at once instead of waiting for the next paint message.
        mainForm.Total.Refresh()
        mainForm.TotalAMount.Refresh()

        'Αλλάζει το lblnumofrows της showfile, που γράφει πόσοι είναι οι λογαριασμοί και σε ποιόν βρίσκεται ο χρήστης
        If (Val(mainForm.AccountsFile.SelectedIndex) <> -1) Then
            ' Shows the selected row as position over count, "3/10" for the third of ten rows;
            ' with no selection the label is cleared.
            mainForm.lblnumofrows.Text = mainForm.AccountsFile.SelectedIndex + 1 & "/" & mainForm.AccountsFile.Items.Count
        Else
            mainForm.lblnumofrows.Text = ""
        End If
        Exit Sub
errorproc:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Sub


    'Συγκρίνει το πλήθος των εγγραφών που δήλωνε το αρχείο με αυτό που φορτώθηκε
    'και ρωτάει τον χρήστη αν θέλει να συνεχίσει με την φόρτωση του αρχείου.
    Public Function checkinserted(ByRef Functiontype As Object, ByRef FileAccountsNo As Object, ByRef Posa As Object, ByRef FileToTalAmount As Object) As Boolean
        On Error GoTo errorproc

        ' Functiontype selects the comparison; any other value reaches Exit Function and returns
        ' False.
        Select Case Functiontype
            Case "readFTPfile"
                ' readFTPfile also compares the declared total amount with TotalAMount, as trimmed
                ' text.
                If LTrim(RTrim(Val(FileAccountsNo))) = LTrim(RTrim(Posa)) And LTrim(RTrim(FileToTalAmount)) = LTrim(RTrim(mainForm.TotalAMount.Text)) Then
                    Return True
                Else
                    If MsgBox("Είχατε δηλωσει στο αρχείο " & Val(FileAccountsNo) & " εγγραφές και μπήκαν " & Posa & vbLf & "Είχατε δηλωσει στο αρχείο συνολικό ποσό " & FileToTalAmount & "  και το συνολικό ποσό των εγγραφών που φορτώθηκαν τελικά είναι " & mainForm.TotalAMount.Text & vbLf & "Θέλετε να συνεχίσετε;", MsgBoxStyle.Information + (MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2), "Ερώτηση για συνέχεια") = MsgBoxResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Case "readAlinefile"
                ' readAlinefile first copies the loaded count into FileAccountsNo, so the declared
                ' count it then compares is the loaded one.
                FileAccountsNo = Posa
                If LTrim(RTrim(Val(FileAccountsNo))) = LTrim(RTrim(Posa)) Then
                    Return True
                Else
                    If MsgBox("Οι συνολικές εγγραφές που φορτώθηκαν είναι " & Posa & vbLf & "To συνολικό ποσό των εγγραφών που φορτώθηκαν τελικά είναι " & mainForm.TotalAMount.Text & vbLf & "Θέλετε να συνεχίσετε;", MsgBoxStyle.Information + (MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2), "Ερώτηση για συνέχεια") = MsgBoxResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Case "readfile"
                'ελέγχει αν όλες οι γραμμές που δήλωνε το αρχείο αποθηκεύτηκαν στο listbox.
                'εμφανίζει προειδοποιητικό μήνυμα
                If LTrim(RTrim(Val(FileAccountsNo))) = LTrim(RTrim(Posa)) Then
                    Return True
                Else
                    ' No is the default button, so pressing Enter refuses the file with the
                    ' mismatched count.
                    If MsgBox("Είχατε δηλωσει στο αρχείο " & Val(FileAccountsNo) & " εγγραφές και μπήκαν " & Posa & vbLf & "To συνολικό ποσό των εγγραφών που φορτώθηκαν τελικά είναι " & mainForm.TotalAMount.Text & vbLf & "Θέλετε να συνεχίσετε;", MsgBoxStyle.Information + (MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2), "Ερώτηση για συνέχεια") = MsgBoxResult.No Then
                        Return False
                    Else
                        Return True
                    End If
                End If
        End Select
        Exit Function
errorproc:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Function


    'Ελέγχει το ψηφίο ελέγχου του κωδικού πληρωμής ΟΑΕΕ
    Public Function CheckTEVE(ByVal RegNumber As String) As Boolean
        On Error GoTo LABELERROR
        Dim i As Short
        Dim j As Short
        Dim Total As Object
        Total = 0
        ' Digits 1 to 12 are summed, even positions doubled, and a doubled value of 10 or more
        ' adds its two digits, so 6 doubled adds 1 + 2.
        For i = 1 To 12
            If i Mod 2 = 0 Then
                j = CShort(Mid(RegNumber, i, 1)) * 2
            Else
                j = CShort(Mid(RegNumber, i, 1))
            End If
            If j >= 10 Then
                Total = Total + CShort(Mid(j, 1, 1)) + CShort(Mid(j, 2, 1))
            Else
                Total = Total + j

            End If

        Next
        ' i grows until 10 * i is at least Total, which gives the next multiple of ten, never less
        ' than 10.
        i = 1
        While Total > (10 * i)
            i = i + 1
        End While
        ' The 13th digit must equal the gap: for 1234567890128 the sum is 52, the next multiple is
        ' 60, and 8 matches.
        If (10 * i) - Total = CShort(Mid(RegNumber, 13, 1)) Then
            Return True
        Else
            Return False
        End If
' A non-digit makes CShort raise, which jumps here, and the function returns False, its default.
LABELERROR:

    End Function

    'Ελέγχει έγκυρο ΑΦΜ
    Function CheckAFM(ByVal sAfm As String) As Boolean
        Dim iAfm(9) As Short
        Dim iMod As Object = 0
        Dim iSum As Object = 0
        Dim i As Short
        Dim Dive As Object = 512
        Dim Dimod As Object = 0

        ' Only nine-character input that IsNumeric accepts is checked further.
        If Not (IsNumeric(sAfm)) Or Not (Len(sAfm) = 9) Then
            Return False
        End If

        For i = 1 To Len(sAfm)
            iAfm(i) = Mid(sAfm, i, 1)
        Next i

        ' Dive halves before each use, so digits 1 to 8 are weighted 256, 128, 64, 32, 16, 8, 4
        ' and 2.
        For iMod = 1 To 8
            Dive = Dive / 2
            iSum = iSum + (iAfm(iMod) * Dive)
        Next iMod

        ' The weighted sum mod 11, with 10 taken as 0, must equal the ninth digit: for 123456783
        ' the sum is 1004, which leaves 3, and the last digit is 3.
        Dimod = iSum Mod 11

        If Dimod > 9 Then
            Dimod = 0
        End If

        If iAfm(9) <> Dimod Then
            Return False
        Else
            Return True
        End If

    End Function


    'Ελέγχει έγκυρο ΑΜΕ
    Public Function checkAME(ByVal sAME As String) As Boolean
        Dim iAme(10) As Short
        Dim iMod As Object = 0
        Dim iSum As Object = 0
        Dim i As Short
        Dim Dive As Object = 1024
        Dim Dimod As Object = 0
        If Not (IsNumeric(sAME)) Or Not (Len(sAME) = 10) Then
            Return False
        End If

        For i = 1 To Len(sAME)
            iAme(i) = Mid(sAME, i, 1)
        Next i

        ' Digits 1 to 9 are weighted 512 down to 2, and the sum mod 11, with 10 taken as 0, must
        ' equal the tenth digit: 1234567892 sums to 2026, which leaves 2.
        For iMod = 1 To 9

            Dive = Dive / 2
            iSum = iSum + (iAme(iMod) * Dive)

        Next iMod
        Dimod = iSum Mod 11
        If Dimod > 9 Then
            Dimod = 0
        End If

        If iAme(10) <> Dimod Then
            Return False
        Else
            Return True

        End If

    End Function


    'Φορτώνει το mainForm.cmbperiod και το mainForm.cmbyear με τις αποδεκτές τιμές
    Public Function fillcombos()
        Dim y As Integer
        ' x is filled from index 1, so each name's index equals its code in resolve.
        Dim x(0 To 15) As String
        Dim i As Short
        Dim yr(0 To 3) As String
        x(1) = "Ιανουάριος"
        x(2) = "Φεβρουάριος"
        x(3) = "Μάρτιος"
        x(4) = "Απρίλιος"
        x(5) = "Μάιος"
        x(6) = "Ιούνιος"
        x(7) = "Ιούλιος"
        x(8) = "Αύγουστος"
        x(9) = "Σεπτέμβριος"
        x(10) = "Οκτώβριος"
        x(11) = "Νοέμβριος"
        x(12) = "Δεκέμβριος"
        x(13) = "Δώρο Πάσχα"
        x(14) = "Επίδομα Αδείας"
        x(15) = "Δώρο Χριστουγέννων"
        ' Κλείσιμο αρχείου ξανατρέχει τη Main: τα combos γεμίζουν από την αρχή.
        mainForm.cmbperiod.Items.Clear()
        mainForm.cmbyear.Items.Clear()
        For i = 1 To 15
            If i <> 14 Then

                mainForm.cmbperiod.Items.Add(x(i))
                ' αγνόησε το 14
            End If
        Next
        mainForm.cmbperiod.Text = x(1)
        ' These are the same three years that resolve accepts for reverseyear and
        ' CheckBeforeSaveFile accepts on save.
        yr(1) = Now.AddYears(-1).Year.ToString ' το προηγούμενο έτος
        yr(2) = Now.Year.ToString
        yr(3) = Now.AddYears(1).Year.ToString ' το επόμενο έτος
        For y = 1 To 3
            mainForm.cmbyear.Items.Add(yr(y))
        Next
        mainForm.cmbyear.Text = yr(2) ' the current year
    End Function


    'Μετατρέπει τους μήνες σε κωδικούς και αντίστροφα και ελέγχει τα έτη
    Public Function resolve(ByVal stype As String, ByVal what As String) As String

        ' month turns a name into its two-digit code, reversemonth turns a code into its name, and
        ' reverseyear passes a year through only if it is the previous, current or next year; any
        ' other stype leaves the result Nothing.
        Select Case stype
            Case "month"
                Select Case what
                    Case "Ιανουάριος"
                        resolve = "01"
                    Case "Φεβρουάριος"
                        resolve = "02"

                    Case "Μάρτιος"
                        resolve = "03"

                    Case "Απρίλιος"
                        resolve = "04"

                    Case "Μάιος"
                        resolve = "05"

                    Case "Ιούνιος"
                        resolve = "06"

                    Case "Ιούλιος"
                        resolve = "07"

                    Case "Αύγουστος"
                        resolve = "08"

                    Case "Σεπτέμβριος"
                        resolve = "09"

                    Case "Οκτώβριος"
                        resolve = "10"

                    Case "Νοέμβριος"
                        resolve = "11"

                    Case "Δεκέμβριος"
                        resolve = "12"

                    Case "Δώρο Πάσχα"
                        resolve = "13"

                    Case "Επίδομα Αδείας"
                        resolve = "14"

                    Case "Δώρο Χριστουγέννων"
                        resolve = "15"

                    Case Else
                        ' An unknown name gives "0", which CheckBeforeSaveFile catches with Val =
                        ' 0.
                        resolve = "0"
                End Select

            Case "reversemonth"
                Select Case what
                    Case "01"
                        resolve = "Ιανουάριος"
                    Case "02"
                        resolve = "Φεβρουάριος"

                    Case "03"
                        resolve = "Μάρτιος"

                    Case "04"
                        resolve = "Απρίλιος"

                    Case "05"
                        resolve = "Μάιος"

                    Case "06"
                        resolve = "Ιούνιος"

                    Case "07"
                        resolve = "Ιούλιος"

                    Case "08"
                        resolve = "Αύγουστος"

                    Case "09"
                        resolve = "Σεπτέμβριος"

                    Case "10"
                        resolve = "Οκτώβριος"

                    Case "11"
                        resolve = "Νοέμβριος"

                    Case "12"
                        resolve = "Δεκέμβριος"

                    Case "13"
                        resolve = "Δώρο Πάσχα"

                    ' Code 14 is resolved here although fillcombos leaves its name out of the
                    ' period list.
                    Case "14"
                        resolve = "Επίδομα Αδείας"

                    Case "15"
                        resolve = "Δώρο Χριστουγέννων"
                    Case Else
                        ' An unknown code gives "", which readfile treats as a wrong period.
                        resolve = ""

                End Select

            Case "reverseyear"
                If what = Now.AddYears(-1).Year.ToString Then
                    resolve = what
                ElseIf what = Now.Year.ToString Then
                    resolve = what
                ElseIf what = Now.AddYears(1).Year.ToString Then
                    resolve = what
                Else
                    resolve = ""
                End If
        End Select

    End Function
    'Για το Show File
    'Ελέγχει Αριθμητικά Ψηφία Μόνο
    Public Function NumericOnly(ByRef KeyAscii As Short) As Short
        ' Returns 0 for any key that is neither a digit nor Backspace, whose code is 8, and the
        ' key code otherwise.
        If ((Not IsNumeric(Chr(KeyAscii))) And Not KeyAscii = System.Windows.Forms.Keys.Back) Then
            NumericOnly = 0
        Else
            NumericOnly = KeyAscii
        End If
    End Function

    'Ελέγχει Αριθμητικό ψηφία και το "," Μόνο
    Public Function NumericOnlyAndComma(ByRef KeyAscii As Short) As Short
        ' The same test with the comma also allowed; it runs per key, so nothing here limits how
        ' many commas are typed.
        If (Not (IsNumeric(Chr(KeyAscii))) And Not KeyAscii = System.Windows.Forms.Keys.Back) And Not KeyAscii = Asc(",") Then
            NumericOnlyAndComma = 0
        Else
            NumericOnlyAndComma = KeyAscii
        End If
    End Function

    'Ελέγχει Αριθμητικό ψηφία και το "/" Μόνο
    Public Function NumericOnlyAndSlash(ByRef KeyAscii As Short) As Short
        ' The same test with the slash also allowed.
        If (Not (IsNumeric(Chr(KeyAscii))) And Not KeyAscii = System.Windows.Forms.Keys.Back) And Not KeyAscii = Asc("/") Then
            NumericOnlyAndSlash = 0
        Else
            NumericOnlyAndSlash = KeyAscii
        End If
    End Function


    'Πριν ο χρήστης προχωρήσει σε άλλη ενέργεια, ελέγχει αν το αρχείο που είχε ανοίξει έχει αποθηκευθεί και αν όχι εμφανίζει μήνυμα.
    Public Function CheckSavedWhenNavigate() As Boolean
        On Error GoTo errorproc
        Dim answer As Short
        If FileSaved = True Then
            Return True
        End If
        ' No is the default button, so pressing Enter returns False.
        answer = MsgBox(ExitMessageNavigate, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Επιβεβαίωση εξόδου")
        If answer = MsgBoxResult.Yes Then
            ' επέστρεψε true
            Return True
        End If
        Return False
' An error shows its message and the function returns False, its default.
errorproc:
        MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
    End Function


    'Ελέγχει όλες τις εγγραφές πριν αποθηκευθεί το αρχείο και εμφανίζει κατάλληλο μήνυμα αν κάποια δεν είναι έγκυρη.
    Public Function CheckBeforeSaveFile() As Boolean
        Dim tempresult As String
        Dim row As String
        Dim result As Object
        Dim errorlines As String
        Dim i As Object, rowNumber As Short
        Dim tab1, tab2, tab3 As Integer
        Dim month As Object
        Dim year As Object

        ' rowNumber numbers only the non-blank rows, starting at 1, and is used in the messages.
        ' Checking stops at the first invalid row.
        rowNumber = 1
        ' Every non-blank row is checked against the current header account and type; the first
        ' failure shows a message and returns False, so True means every row passed.
        For i = 0 To mainForm.AccountsFile.Items.Count - 1
            If Not (IsDBNull(mainForm.AccountsFile.Items.Count)) And (Not LTrim(RTrim(GetItemString(mainForm.AccountsFile, i))) = "") Then

                row = LTrim(RTrim(mainForm.AccountsFile.Items(i)))

                If InStr(Mid(row, 1, 15), "GR") = 0 Then row.Replace(Mid(row, 1, 15), IBANUtils.GetIbanAccount(IBANUtils.CountryMode.GR, IBANUtils.BankMode.GalroTor, Mid(row, 1, 15)))

                Select Case sTransferType

                    ' Transfer rows repeat the header account checks for each row, so a wrong
                    ' header account fails on the first row.
                    Case "00", "01", "02", "03", "04"
                        tab1 = InStr(1, row, vbTab)
                        tab2 = InStr(tab1 + 1, row, vbTab)
                        tab3 = InStr(tab2 + 1, row, vbTab)

                        ' Έλεγχος χρεούμενου και πιστούμενου
                        tempresult = CheckAccountFromAndTo(mainForm.CreditAccount.Text, Mid(row, 1, 27), 0)
                        If tempresult <> "OK" Then
                            MsgBox(tempresult, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        ' Έλεγχος ψηφίου ελέγχου χρεούμενου
                        If Not validateCheckDigit(mainForm.CreditAccount.Text, "014") Then
                            MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not validateCheckDigit(Mid(row, 1, 27), "014") Then
                            MsgBox("Ο πιστούμενος λογαριασμός στην γραμμή " & CStr(rowNumber) & "είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not CheckAccount(mainForm.CreditAccount.Text, "Credit", sTransferType) Then
                            MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not CheckAccount(Mid(row, 1, 27), "Debit", sTransferType) Then
                            MsgBox("Ο πιστούμενος λογαριασμός στην γραμμή " & CStr(rowNumber) & "δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If


                        ' Έλεγχος ποσού
                        result = checkammount(mainForm.CreditAccount.Text, Mid(row, tab1 + 1, (tab2 - tab1) - 1), 0)

                        If result <> "OK" Then
                            MsgBox(result, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                    Case "20" 'ΦΠΑ
                        tab1 = InStr(1, row, vbTab)
                        ' Type 20 rows have the fixed 11-character amount after the tab that
                        ' readfile builds.
                        tab2 = tab1 + 12

                        If Not CheckAccount(mainForm.CreditAccount.Text, "Credit", sTransferType) Then
                            MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not validateCheckDigit(mainForm.CreditAccount.Text, "014") Then
                            MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not CheckAFM(Mid(row, 1, 9)) Then ' έλεγχος ΑΦΜ
                            MsgBox("Το Α.Φ.Μ. είναι λανθασμένο!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If


                        result = checkammount(mainForm.CreditAccount.Text, (Mid(row, tab1 + 1, 11)), 0)

                        If result <> "OK" Then
                            MsgBox(result, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                    Case "21" ' ΙΚΑ
                        tab1 = InStr(1, row, vbTab)
                        tab2 = InStr(tab1 + 1, row, vbTab)

                        If Not CheckAccount(mainForm.CreditAccount.Text, "Credit", sTransferType) Then
                            MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not validateCheckDigit(mainForm.CreditAccount.Text, "014") Then
                            MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not CheckAFM(Mid(row, 1, 9)) Then ' έλεγχος ΑΦΜ
                            MsgBox("Το Α.Φ.Μ. στην γραμμή " & CStr(rowNumber) & " είναι λανθασμένο!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If


                        result = checkammount(mainForm.CreditAccount.Text, Mid(row, tab1 + 1, (tab2 - tab1) - 1), 0)
                        If result <> "OK" Then
                            errorlines = errorlines & CStr(rowNumber) & ","
                            Return False
                        End If
                        If Not checkAME(Mid(row, tab2 + 1, 10)) Then
                            MsgBox("Το A.M.E. στην γραμμή " & CStr(rowNumber) & " είναι λανθασμένο!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        ' The period and year come from the combos, not from the row, so the same
                        ' test repeats for every row.
                        month = resolve("month", LTrim(RTrim(mainForm.cmbperiod.Text)))
                        year = LTrim(RTrim(mainForm.cmbyear.Text))
                        If Val(month) = 0 Then
                            MsgBox("Η μισθολογική περίοδος που δηλώσατε είναι λανθασμένη!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        ' The year must be one of the same three years that resolve accepts.
                        If year <> Now.AddYears(-1).Year.ToString And year <> Now.Year.ToString And year <> Now.AddYears(1).Year.ToString Then
                            MsgBox("Η μισθολογική περίοδος που δηλώσατε είναι λανθασμένη!", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If
                    Case "22" ' OAEE
                        'Ελέγχει τον κωδικό πληρωμής
                        tab1 = InStr(1, row, vbTab)
                        tab2 = tab1 + 12
                        If Not CheckAccount(mainForm.CreditAccount.Text, "Credit", sTransferType) Then
                            MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not validateCheckDigit(mainForm.CreditAccount.Text, "014") Then
                            MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If

                        If Not CheckTEVE(Mid(row, 1, 13)) Then
                            MsgBox("Ο Κωδικός εντολής πληρωμής OAEE στην γραμμή " & CStr(rowNumber) & " είναι λανθασμένος", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            errorlines = errorlines & CStr(rowNumber) & ","
                            Return False
                        End If


                        ' The same ceilings as readfile: character 12 of 1 to 6 allows 5000 and 0
                        ' allows 50000, with Val stopping at the comma.
                        If (Val(Mid(row, 12, 1)) >= 1 And Val(Mid(row, 12, 1)) <= 6) Then
                            If Val(Mid(row, tab1 + 1, 11)) > 5000 Then
                                MsgBox("To ποσό πληρωμής δεν πρέπει να υπερβαίνει τα 5000 Ευρώ", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                Return False
                            End If
                        End If
                        If (Val(Mid(row, 12, 1)) = 0) Then
                            If Val(Mid(row, tab1 + 1, 11)) > 50000 Then
                                MsgBox("To ποσό πληρωμής δεν πρέπει να υπερβαίνει τα 50000 Ευρώ", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                Return False
                            End If
                        End If
                        ' Έλεγχος ποσού
                        result = checkammount(mainForm.CreditAccount.Text, Mid(row, tab1 + 1, 11), 0)
                        If result <> "OK" Then
                            MsgBox(result, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                            Return False
                        End If
                End Select

                rowNumber += 1
            End If
        Next i

        Return True
    End Function

    ''' <summary>
    ''' Converts between 15-digit local numbers and 27-character GR IBANs and checks IBANs with the
    ''' mod-97 test; each public function builds the letter table on first use.
    ''' </summary>
    Public Class IBANUtils

        ''' <summary>
        ''' Only the numeric value is used, written as three digits in the IBAN's bank field.
        ''' </summary>
        Public Enum BankMode
            GalroTor = 14
            BOG = 10
            NBG = 11
            Geniki = 15
            AtticaBank = 16
            PiraeusBank = 17
            Eurobank = 26
            IBG = 34
            BNPparibas = 39
            FGABANK = 40
            paneliniabank = 49
            abbank = 56
            CREDICOMCONSUMERFINANCE = 57
            uci = 58
            gmacfs = 59
            fordcredit = 61
            rbs = 64
            chaniabank = 69
            hsbc = 71
            hypovereinsbank = 72
            cyprusbank = 73
            epirusbank = 75
            bankamerica = 81
            citibank = 84
            pancretabank = 87
            evrosbank = 88
            karditsabank = 89
            bankofthessaly = 91
            cbp = 92
            pieriabank = 94
            dramabank = 95
            ttbank = 96
            tpd = 97
            serrescoopbank = 99
            VOLKSWAGENBANK = 102
            BMWAUSTRIABANK = 105
            MERCEDESBENZBANKPOLSKA = 106
            KEDR = 107
            ZIRAAT = 109
            DEUTSCHEBANK = 111
            SAXOBANK = 112
            CreditSuisse = 113
            FIMBank = 114
        End Enum

        ''' <summary>
        ''' ToString gives "GR", used as the IBAN prefix and, converted letter by letter, in the
        ''' checksum.
        ''' </summary>
        Public Enum CountryMode
            GR = 1
        End Enum

        ''' <summary>
        ''' Maps each letter A to Z to 10 to 35 for the mod-97 arithmetic; Nothing until the first
        ''' call.
        ''' </summary>
        Private Shared CountryISOConvertionTable As List(Of KeyValuePair(Of String, String)) = Nothing
        Public Shared Function GetLocalAccount(ByVal countryMode As CountryMode, ByVal bankMode As BankMode, ByVal IbanAccount As String) As String

            ' Inside this class, Initialize means the class's own table builder, not the module's
            ' form-clearing Initialize.
            If (CountryISOConvertionTable Is Nothing) Then
                Initialize()
            End If

            ' A valid IBAN loses its first 12 characters, leaving the 15 local digits; anything
            ' else is returned as given.
            If (CheckIbanAccount(countryMode, bankMode, IbanAccount)) Then
                Return IbanAccount.Substring(12)
            End If

            Return IbanAccount
        End Function


        Public Shared Function GetIbanAccount(ByVal countryMode As CountryMode, ByVal bankMode As BankMode, ByVal localAccount As String) As String
            Dim Region As String
            Dim iCode As Integer
            Dim cISOCountryCodeIban As String
            Dim CheckSum As String

            If (CountryISOConvertionTable Is Nothing) Then
                Initialize()
            End If

            ' An empty or Nothing input gives an empty string; otherwise the input needs at least
            ' three characters for Substring and only digits for the Integer.Parse calls below.
            If (String.IsNullOrEmpty(localAccount)) Then
                Return String.Empty
            End If

            iCode = Convert.ToInt32(bankMode)
            Region = iCode.ToString("000")
            cISOCountryCodeIban = GetCountryCode(countryMode.ToString())

            ' The digits that follow the IBAN's first four characters, then the country letters as
            ' digits and "00" in place of the check digits: for local 123456789012345 this starts
            ' 014012301, and "GR" becomes 1627.
            Dim BBAN91 As String = Region & "0" & localAccount.Substring(0, 3) & "0" & localAccount & cISOCountryCodeIban & "00"

            ' The number is reduced nine digits at a time: 14012301 mod 97 is 69, so the text goes
            ' on as 69 followed by the rest, and the loop stops at eight digits or fewer.
            Do
                iCode = Integer.Parse(BBAN91.Substring(0, 9)) Mod 97
                BBAN91 = iCode.ToString() & BBAN91.Substring(9)
            Loop While BBAN91.Length > 8

            ' Mod binds tighter than subtraction, so this is 98 minus the remainder, which gives 1
            ' to 98.
            iCode = 98 - Integer.Parse(BBAN91) Mod 97
            CheckSum = iCode.ToString("00")                     ' checksum to string with length two, 01 instead of 1

            ' The IBAN is "GR", two check digits, the three-digit bank code ("014" for GalroTor),
            ' "0", the first three local digits, "0", then the 15 local digits: 2+2+3+1+3+1+15 =
            ' 27 characters. The local number therefore starts at position 13, so local position p
            ' becomes IBAN position p + 12. readfile and CheckAccount add 12 to their positions
            ' for this reason.
            Return countryMode.ToString() & CheckSum & Region & "0" & localAccount.Substring(0, 3) & "0" & localAccount

        End Function

        Public Shared Function CheckIbanAccount(ByVal country As CountryMode, ByVal bankMode As BankMode, ByVal IbanAccount As String) As Boolean
            If (CountryISOConvertionTable Is Nothing) Then
                Initialize()
            End If
            Dim iCode As Integer
            Dim cISOCountryCode As Integer = 0

            ' The IBAN must start with the country letters, and characters 3 and 4 must parse as a
            ' number.
            If Not IbanAccount.StartsWith(country.ToString()) Then
                Return False
            End If

            If Not Integer.TryParse(IbanAccount.Substring(2, 2), cISOCountryCode) Then
                Return False
            End If

            If country = CountryMode.GR And IbanAccount.Length <> 27 Then
                Return False
            ElseIf country <> CountryMode.GR And IbanAccount.Length <> 35 Then
                Return False
            End If

            ' Characters 5-7 must equal the bank code as three digits, "014" for GalroTor. An IBAN
            ' of any other bank is refused even when its check digits are correct.
            Dim Region As String = IbanAccount.Substring(4, 3)
            iCode = Convert.ToInt32(bankMode)
            If Region <> iCode.ToString("000") Then
                Return False
            End If

            ' The first four characters move to the end, with the letters turned into digits: the
            ' standard rearrangement before the mod-97 test.
            Dim BBAN9 As String = IbanAccount.Substring(4) + GetCountryCode(IbanAccount.Substring(0, 2)) + IbanAccount.Substring(2, 2)

            ' The same nine-digit reduction as GetIbanAccount, stopping at nine digits or fewer; a
            ' valid IBAN leaves remainder 1, and Integer.Parse raises on any non-digit left in the
            ' text.
            Do
                iCode = Integer.Parse(BBAN9.Substring(0, 9)) Mod 97
                BBAN9 = iCode.ToString() & BBAN9.Substring(9)
            Loop While BBAN9.Length > 9

            Return Integer.Parse(BBAN9) Mod 97 = 1
        End Function

        ''' <summary>
        ''' Fills the table with the standard letter values, A as 10 through Z as 35.
        ''' </summary>
        Private Shared Sub Initialize()
            CountryISOConvertionTable = New List(Of KeyValuePair(Of String, String))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("A", "10"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("G", "16"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("M", "22"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("S", "28"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("Y", "34"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("B", "11"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("H", "17"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("N", "23"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("T", "29"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("Z", "35"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("C", "12"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("I", "18"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("O", "24"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("U", "30"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("D", "13"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("J", "19"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("P", "25"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("V", "31"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("E", "14"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("K", "20"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("Q", "26"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("W", "32"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("F", "15"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("L", "21"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("R", "27"))
            CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("X", "33"))
        End Sub

        Private Shared Function GetCountryCode(ByVal isoCountryCode As String) As String

            Dim res As String = ""


            ' Each character is looked up and replaced by its two digits; characters not in the
            ' table, such as digits, add nothing, so "GR" gives "1627".
            For I As Integer = 0 To isoCountryCode.Length - 1

                Dim Code As String = isoCountryCode(I).ToString()

                For Each entry In CountryISOConvertionTable

                    If (Code = entry.Key) Then
                        res &= entry.Value
                        Exit For
                    End If

                Next

            Next

            Return res

        End Function
    End Class
End Module
