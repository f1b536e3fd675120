Imports System.Reflection

''' <summary>Delete, the remittance keys, conversions, print, the manual and Close file.</summary>
Public Class JobTests
    ''' <summary>
    ''' Calls the protected OnKeyPress through reflection, so the box's KeyPress handlers run as
    ''' they would for a typed key. Handled being True means the key was swallowed.
    ''' </summary>
    Private Shared Function Press(ByVal box As Control, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        Return e.Handled
    End Function

    <Fact>
    Public Sub DeleteRemovesTheSelectedRowOrAsksForOne()
        ProgramRun.Messages.Clear()
        ProgramRun.Run(Sub()
                           FileTests.NewPayroll()
                           ' With no row selected, Remove only shows a message and the list keeps
                           ' its three rows.
                           mainForm.AccountsFile.SelectedIndex = -1
                           mainForm.RemoveFromFile.PerformClick()
                           Assert.Equal(3, mainForm.AccountsFile.Items.Count)
                           FileSaved = True
                           ' Index 1 is the second payroll row, GR6301401000100002000000004 with
                           ' 75,50.
                           mainForm.AccountsFile.SelectedIndex = 1
                           mainForm.RemoveFromFile.PerformClick()
                           Assert.Equal(2, mainForm.AccountsFile.Items.Count)
                           ' The Amounts list shrinks in step with the rows, and the totals fall
                           ' to 2 rows and 150,00 + 10 = 160,00. The account box is cleared and
                           ' the file is marked unsaved.
                           Assert.Equal(2, mainForm.Amounts.Items.Count)
                           Assert.DoesNotContain(FileTests.Rows(), Function(r) r.StartsWith("GR6301401000100002000000004"))
                           Assert.Equal("2", mainForm.Total.Text)
                           Assert.Equal("160,00", mainForm.TotalAMount.Text)
                           Assert.Equal("", mainForm.DebitAccount.Text)
                           Assert.False(FileSaved)
                       End Sub)
        Assert.Contains(ProgramRun.Messages, Function(m) m.Contains("Πρέπει πρώτα να επιλέξετε την γραμμή"))
    End Sub

    <Fact>
    Public Sub RemittanceBoxRefusesTabsAndLineBreaks()
        ProgramRun.Run(Sub()
                           ' Tab, CR and LF are swallowed, and the saved text file uses these as
                           ' its field and row separators. Letters and Backspace pass through.
                           Assert.True(Press(mainForm.REMITTANCEtxt, ControlChars.Tab))
                           Assert.True(Press(mainForm.REMITTANCEtxt, ControlChars.Cr))
                           Assert.True(Press(mainForm.REMITTANCEtxt, ControlChars.Lf))
                           Assert.False(Press(mainForm.REMITTANCEtxt, "Α"c))
                           Assert.False(Press(mainForm.REMITTANCEtxt, ControlChars.Back))
                       End Sub)
    End Sub

    ''' <summary>
    ''' Writes a file in another layout, opens it through the given menu, saves it under a new name
    ''' and checks the result against the program's own text format.
    ''' </summary>
    Private Shared Sub ConvertAndSave(ByVal source As String, ByVal lines() As String, ByVal menu As Func(Of ToolStripMenuItem))
        IO.File.WriteAllLines(source, lines)
        ' ChangeExtension turns name.txt into name.saved.txt, so the output never overwrites the
        ' source.
        Dim saved As String = IO.Path.ChangeExtension(source, ".saved.txt")
        IO.File.Delete(saved)
        ProgramRun.Run(Sub()
                           FileSaved = True
                           ProgramRun.NextFile = source
                           ' The menu is passed as a function, so the item is looked up inside
                           ' Run, on the form Run works with.
                           menu().PerformClick()
                           Assert.Equal(2, mainForm.AccountsFile.Items.Count)
                           ' A cancelled open of another type changes neither the type nor Save.
                           mainForm.mnuOpenFileItemSuppliers.PerformClick()
                           ProgramRun.NextFile = saved
                           mainForm.mnuSaveFileItem.PerformClick()
                       End Sub)
        ' The source file must be left exactly as it was written.
        Assert.Equal(lines, IO.File.ReadAllLines(source))
        Dim text() As String = IO.File.ReadAllLines(saved)
        ' Both layouts carry the payer 100002101000001, which is saved as its IBAN in the header,
        ' with 02 and a count of two rows.
        Assert.Equal("GR4101401000100002101000001" & vbTab & "02" & vbTab & "0002", text(0))
        Assert.StartsWith("GR9001401000100002000000003" & vbTab & "150,00" & vbTab, text(1))
        Assert.StartsWith("GR6301401000100002000000004" & vbTab & "75,50" & vbTab, text(2))
    End Sub

    <Fact>
    Public Sub AlphalineFileIsConvertedAndSavedUnderANewName()
        ' Each line names the payer and one payee. The saved file must show the payees' IBANs with
        ' 150,00 and 75,50.
        ConvertAndSave(IO.Path.Combine(FileTests.Folder, "alphaline.txt"),
                       {"1100002101000001100002000000003000000015000000000000SALARY JAN          ",
                        "1100002101000001100002000000004000000007550000000000SALARY JAN          "},
                       Function() mainForm.mnuOpenFileALPHALINEItemSalary)
    End Sub

    <Fact>
    Public Sub DisketteFileIsConvertedAndSavedUnderANewName()
        ' The file has a header record, a record with the payer account and two detail records,
        ' one per payee. Only the detail records become rows.
        ConvertAndSave(IO.Path.Combine(FileTests.Folder, "diskette.txt"),
                       {"00010000001260010001NORTHWIND SA         0EUR1990000000001                  2026",
                        "100101100002101000001161226000020000000022550                           20261216",
                        "20010000110000200000000300000150001 JANUARY SALARY                              ",
                        "20010000210000200000000400000075500                                             "},
                       Function() mainForm.mnuOpenFileFTPItemSalary)
    End Sub

    <Fact>
    Public Sub PrintDrawsTheHeadingRowsAndTotal()
        ProgramRun.Run(Sub()
                           FileTests.NewPayroll()
                           ' Removing the third row leaves 150,00 + 75,50 = 225,50 to print.
                           mainForm.AccountsFile.SelectedIndex = 2
                           mainForm.RemoveFromFile.PerformClick()
                           FileSaved = True
                           mainForm.TextBox1.Text = ""
                           ' Cancel in the print dialog prints nothing.
                           ProgramRun.PrintButton = "Cancel"
                           ' OnClick is invoked through reflection so the button's Click handlers
                           ' run the print. The dialog's answer comes from ProgramRun.PrintButton.
                           GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mainForm.cmdPrintText, {EventArgs.Empty})
                           Assert.Equal("", mainForm.TextBox1.Text)
                           ProgramRun.PrintButton = "OK"
                           GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mainForm.cmdPrintText, {EventArgs.Empty})
                       End Sub)
        Dim printed As String = ""
        ProgramRun.Run(Sub() printed = mainForm.TextBox1.Text)
        Assert.Contains("Τύπος αρχείου: Μισθοδοσίας" & vbTab & "Ημερομηνία μεταφοράς: ΑΜΕΣΑ (μετά την έγκριση)", printed)
        ' Each printed row starts with its number padded to 10 characters, then a tab and the
        ' payer account.
        Assert.Contains("1         " & vbTab & FileTests.Payer, printed)
        Assert.Contains("2         " & vbTab & FileTests.Payer, printed)
        Assert.Contains("Συνολικό ποσό: 225,50", printed)
        Assert.Contains("Σελίδα 1", printed)
        ' Single fails unless exactly one page was recorded. A page wider than it is tall shows
        ' the output is landscape.
        Dim page = Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer.LastPages.Single()
        Using image As New System.Drawing.Bitmap(page)
            Assert.True(image.Width > image.Height)
        End Using
    End Sub

    <Fact>
    Public Sub HelpHandsTheManualToTheDesktopOpener()
        Dim bin As String = IO.Directory.CreateDirectory(IO.Path.Combine(FileTests.Folder, "bin")).FullName
        Dim opened As String = IO.Path.Combine(FileTests.Folder, "opened.txt")
        IO.File.Delete(opened)
        IO.File.WriteAllText(IO.Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & opened & vbLf)
        ' The chmod call and the colon used as the PATH separator tie this test to a Unix-like
        ' host.
        Process.Start("chmod", "+x " & IO.Path.Combine(bin, "xdg-open")).WaitForExit()
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & path)
        Try
            ProgramRun.Run(Sub() mainForm.mnuHelpPdf.PerformClick())
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
        Assert.EndsWith("/Manual.pdf", IO.File.ReadAllText(opened).Trim())
        Assert.True(IO.File.Exists(IO.File.ReadAllText(opened).Trim()))

        ProgramRun.Messages.Clear()
        ' With the original PATH back, the same menu must report the general error about opening
        ' the manual.
        ProgramRun.Run(Sub() mainForm.mnuHelpPdf.PerformClick())
        Assert.Contains(ProgramRun.Messages, Function(m) m.StartsWith("Γενικό Σφάλμα!: Δεν ήταν δυνατό να ανοίξουν οι οδηγίες χρήσης"))
    End Sub

    <Fact>
    Public Sub CloseFileClearsTheFormWithoutDoublingTheCombos()
        ProgramRun.Run(Sub()
                           FileTests.NewPayroll()
                           Dim periods As Integer = mainForm.cmbperiod.Items.Count
                           ' Yes answers the close question. The item is enabled first because
                           ' PerformClick does nothing on a disabled menu item.
                           ProgramRun.Answer = DialogResult.Yes
                           mainForm.mnuExitfile.Enabled = True
                           mainForm.mnuExitfile.PerformClick()
                           Assert.Equal(0, mainForm.AccountsFile.Items.Count)
                           Assert.False(mainForm.AccountsFile.Visible)
                           ' Closing must not refill the combos twice: the period count stays the
                           ' same and the year combo holds exactly 3 entries.
                           Assert.Equal(periods, mainForm.cmbperiod.Items.Count)
                           Assert.Equal(3, mainForm.cmbyear.Items.Count)
                           ' After closing, creating a file of another type shows the list again.
                           mainForm.mnuCreateFileItemSuppliers.PerformClick()
                           Assert.True(mainForm.AccountsFile.Visible)
                       End Sub)
    End Sub
    <Fact>
    Public Sub DisketteTextInTheDosCodePageIsConverted()
        Dim source As String = IO.Path.Combine(FileTests.Folder, "diskette_dos.txt")
        ' "ΜΙΣΘΟΙ 01/26" in the DOS Greek code page, as the Greek Windows code page shows it.
        Dim dos As String = "‹" & ChrW(&H88) & "‘‡" & ChrW(&H8E) & ChrW(&H88) & " 01/26"
        ' Unlike the plain diskette file, this header has 1 before EUR. The reason is padded to 44
        ' characters, the same width JANUARY SALARY takes with its spaces in the plain file.
        IO.File.WriteAllLines(source, {"00010000001260010001NORTHWIND SA         1EUR1990000000001                  2026",
                                       "100101100002101000001161226000020000000022550                           20261216",
                                       "20010000110000200000000300000150001 " & dos.PadRight(44),
                                       "20010000210000200000000400000075500                                             "})
        ProgramRun.Run(Sub()
                           FileSaved = True
                           ProgramRun.NextFile = source
                           mainForm.mnuOpenFileFTPItemSalary.PerformClick()
                           ' The loaded row must show the reason in Greek letters.
                           Assert.Contains(FileTests.Rows(), Function(r) r.Contains("ΜΙΣΘΟΙ 01/26"))
                       End Sub)
    End Sub

    <Fact>
    Public Sub ExitWithUnsavedChangesAsksOnce()
        ' The event args are created outside Run, so Cancel can be checked after the handler has
        ' run.
        Dim e As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ProgramRun.Messages.Clear()
        ProgramRun.Run(Sub()
                           FileSaved = False
                           ProgramRun.Answer = DialogResult.Yes
                           ' An unsaved file with a Yes answer: the close must go ahead, and
                           ' exactly one message must be recorded.
                           GetType(Form).GetMethod("OnFormClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mainForm, {e})
                           FileSaved = True
                       End Sub)
        Assert.False(e.Cancel)
        Assert.Single(ProgramRun.Messages)
    End Sub

    <Fact>
    Public Sub CheckDigitAcceptsAListedAccountOnly()
        ' CheckDigit accepts 100002000000003, a payee account used in the other tests, and refuses
        ' 100009999000003.
        Assert.True(CheckDigit("100002000000003"))
        Assert.False(CheckDigit("100009999000003"))
    End Sub

    <Fact>
    Public Sub DisketteBadRecordIsNamedByItsNumber()
        Dim source As String = IO.Path.Combine(FileTests.Folder, "diskette_bad.txt")
        ' The second detail record has ABC in its amount, so only the first record loads and the
        ' message names record 2.
        IO.File.WriteAllLines(source, {"00010000001260010001NORTHWIND SA         0EUR1990000000001                  2026",
                                       "100101100002101000001161226000020000000022550                           20261216",
                                       "20010000110000200000000300000150001 JANUARY SALARY                              ",
                                       "20010000210000200000000400000ABC00                                             "})
        ProgramRun.Messages.Clear()
        ProgramRun.Run(Sub()
                           FileSaved = True
                           ProgramRun.NextFile = source
                           mainForm.mnuOpenFileFTPItemSalary.PerformClick()
                           Assert.Equal(1, mainForm.AccountsFile.Items.Count)
                       End Sub)
        Assert.Contains(ProgramRun.Messages, Function(m) m.Contains("Στο αρχείο δεν μπόρεσε να φορτωθεί η παρακάτω γραμμή") AndAlso m.EndsWith(vbCr & "2"))
    End Sub
End Class
