''' <summary>Create, Save As, Save, Open of the program's text file and of its pain.001 XML.</summary>
Public Class FileTests
    ''' <summary>
    ''' The folder is created once under the temp folder. CreateDirectory does nothing if the folder
    ''' already exists, so each test deletes or overwrites its own files in it.
    ''' </summary>
    Public Shared ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "TorteRioTests")).FullName
    ''' <summary>
    ''' The payer IBAN, which is also the IBAN form of the local account 100002101000001 used by the
    ''' converted and dated files.
    ''' </summary>
    Public Const Payer As String = "GR4101401000100002101000001"

    ''' <summary>
    ''' Rows go through the form's own boxes and Add button, so each row takes the same path and
    ''' checks as a typed one. The message is empty unless given.
    ''' </summary>
    Public Shared Sub AddRow(ByVal account As String, ByVal amount As String, ByVal reason1 As String, ByVal reason2 As String, Optional ByVal message As String = "")
        mainForm.DebitAccount.Text = account
        mainForm.Amount.Text = amount
        mainForm.ReasonFrom.Text = reason1
        mainForm.ReasonTo.Text = reason2
        mainForm.REMITTANCEtxt.Text = message
        mainForm.AddToFile.PerformClick()
    End Sub

    ''' <summary>A new payroll file with three rows, one with a Greek reason.</summary>
    Public Shared Sub NewPayroll()
        FileSaved = True
        mainForm.mnuCreateFileItemSalary.PerformClick()
        mainForm.CreditAccount.Text = Payer
        AddRow("GR9001401000100002000000003", "150,00", "ΜΙΣΘΟΣ", "ΙΑΝΟΥΑΡΙΟΣ", "Πληρωμή μηνός")
        AddRow("GR6301401000100002000000004", "75,50", "MISTHOS", "FEB")
        ' The third row uses a 15-digit local account, which the saved pain.001 shows as
        ' GR8301401000100002001000005.
        AddRow("100002001000005", "10", "MISTHOS", "MAR")
    End Sub

    Public Shared Function Rows() As List(Of String)
        ' Copies the list box items into strings, so a snapshot taken inside ProgramRun.Run can
        ' still be checked after it returns.
        Return mainForm.AccountsFile.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToList()
    End Function

    <Fact>
    Public Sub SaveAsWritesTheTextAndThePain001AndBothOpenAgain()
        Dim txt As String = IO.Path.Combine(Folder, "payroll.txt")
        Dim xml As String = IO.Path.Combine(Folder, "payroll.xml")
        ' Removing earlier outputs makes sure the assertions read files written by this run.
        IO.File.Delete(txt) : IO.File.Delete(xml)
        Dim created As List(Of String) = Nothing
        ProgramRun.Run(Sub()
                           NewPayroll()
                           created = Rows()
                           ' NextFile is set before each menu click that needs a file name, and
                           ' the file is then written or read under that name.
                           ProgramRun.NextFile = txt
                           mainForm.mnuSaveFileItemLike.PerformClick()
                       End Sub)
        Assert.Equal(3, created.Count)
        Dim text() As String = IO.File.ReadAllLines(txt)
        ' The header line is the payer, 02 and the row count as four digits, so three rows give
        ' 0003 and two rows give 0002.
        Assert.Equal(Payer & vbTab & "02" & vbTab & "0003", text(0))
        Assert.Contains("ΙΑΝΟΥΑΡΙΟΣ", text(1))
        ' Save As also writes a pain.001 beside the text file, under the same name with an .xml
        ' extension. In it, 75,50 becomes 75.5 and the first reason appears as Issr.
        Dim pain As String = IO.File.ReadAllText(xml)
        Assert.Contains("<IBAN>GR9001401000100002000000003</IBAN>", pain)
        Assert.Contains("<InstdAmt Ccy=""EUR"">75.5</InstdAmt>", pain)
        Assert.Contains("<Issr>ΜΙΣΘΟΣ</Issr>", pain)
        Assert.Contains("ΙΑΝΟΥΑΡΙΟΣ", pain)
        Assert.Contains("<IBAN>GR8301401000100002001000005</IBAN>", pain)

        ' The text file and its XML must both open through the payroll menu, leave the list
        ' visible and restore the payer.
        For Each name In {txt, xml}
            Dim opened As List(Of String) = Nothing
            ProgramRun.Run(Sub()
                               ProgramRun.NextFile = name
                               mainForm.mnuOpenFileItemSalary.PerformClick()
                               opened = Rows()
                               Assert.True(mainForm.AccountsFile.Visible)
                               Assert.Equal(Payer, mainForm.CreditAccount.Text)
                           End Sub)
            ' Only the first 40 characters of each row are compared, so the Greek reason is
            ' checked separately, anywhere in a row.
            Assert.Equal(created.Select(Function(r) r.Substring(0, 40)), opened.Select(Function(r) r.Substring(0, 40)))
            Assert.Contains(opened, Function(r) r.Contains("ΙΑΝΟΥΑΡΙΟΣ"))
        Next
        Assert.Contains("Το αρχείο φορτώθηκε επιτυχώς!", String.Join("|", ProgramRun.Messages))
    End Sub
    <Fact>
    Public Sub SaveWritesBackToTheOpenedFileWithTheCurrentHeader()
        Dim txt As String = IO.Path.Combine(Folder, "resave.txt")
        ' A one-row file whose header says 0001.
        IO.File.WriteAllText(txt, Payer & vbTab & "02" & vbTab & "0001" & vbCrLf & "GR9001401000100002000000003" & vbTab & "150,00" & vbTab & "A" & vbTab & "B" & vbCrLf)
        ProgramRun.Run(Sub()
                           ProgramRun.NextFile = txt
                           mainForm.mnuOpenFileItemSalary.PerformClick()
                           AddRow("GR6301401000100002000000004", "20", "C", "D")
                           mainForm.mnuSaveFileItem.PerformClick()
                           Assert.True(FileSaved)
                       End Sub)
        Dim text() As String = IO.File.ReadAllLines(txt)
        ' Save rewrites the opened file in place, updates the count to 0002, stores the new amount
        ' 20 as 20,00 and writes the .xml next to it.
        Assert.Equal(Payer & vbTab & "02" & vbTab & "0002", text(0))
        Assert.StartsWith("GR6301401000100002000000004" & vbTab & "20,00", text(2))
        Assert.True(IO.File.Exists(IO.Path.ChangeExtension(txt, ".xml")))
    End Sub

    <Fact>
    Public Sub OpenNamesTheBadRowsAndRefusesAnotherType()
        Dim txt As String = IO.Path.Combine(Folder, "bad.txt")
        ' The second row's amount 1,234 has three decimal places, and that is the row Open refuses
        ' to load.
        IO.File.WriteAllText(txt, Payer & vbTab & "02" & vbTab & "0002" & vbCrLf &
                             "GR9001401000100002000000003" & vbTab & "150,00" & vbTab & "A" & vbTab & "B" & vbCrLf &
                             "GR6301401000100002000000004" & vbTab & "1,234" & vbTab & "A" & vbTab & "B" & vbCrLf)
        ' Messages are cleared so the assertions see only this test's messages.
        ProgramRun.Messages.Clear()
        ProgramRun.Run(Sub()
                           ProgramRun.NextFile = txt
                           mainForm.mnuOpenFileItemSalary.PerformClick()
                           Assert.Equal(1, mainForm.AccountsFile.Items.Count)
                           ProgramRun.NextFile = txt
                           ' Opening the same payroll file through the suppliers menu is refused
                           ' and leaves the list empty.
                           mainForm.mnuOpenFileItemSuppliers.PerformClick()
                           Assert.Equal(0, mainForm.AccountsFile.Items.Count)
                       End Sub)
        ' The refused row is named by its place among the data rows: the file's third line, after
        ' the header, is row 2.
        Assert.Contains(ProgramRun.Messages, Function(m) m.Contains("Στο αρχείο δεν μπόρεσε να φορτωθεί η παρακάτω γραμμή") AndAlso m.EndsWith(vbCr & "2"))
        Assert.Contains(ProgramRun.Messages, Function(m) m.Contains("Το αρχείο που επιλέξατε δεν είναι τύπου Πληρωμής Προμηθευτών"))
    End Sub

    <Fact>
    Public Sub OpenKeepsTheWholeReasonAndMessage()
        Dim txt As String = IO.Path.Combine(Folder, "reasons.txt")
        ' The first row has five fields, including a message. The second has four fields and a
        ' 15-digit local account.
        IO.File.WriteAllText(txt, Payer & vbTab & "02" & vbTab & "0002" & vbCrLf &
                             "GR9001401000100002000000003" & vbTab & "150,00" & vbTab & "A" & vbTab & "ΙΑΝΟΥΑΡΙΟΣ" & vbTab & "Message one" & vbCrLf &
                             "100002000000004" & vbTab & "75,5" & vbTab & "MISTHOS" & vbTab & "FEB" & vbCrLf)
        ProgramRun.Run(Sub()
                           ProgramRun.NextFile = txt
                           mainForm.mnuOpenFileItemSalary.PerformClick()
                           mainForm.AccountsFile.SelectedIndex = 0
                           Assert.Equal("ΙΑΝΟΥΑΡΙΟΣ", mainForm.ReasonTo.Text)
                           Assert.Equal("Message one", mainForm.REMITTANCEtxt.Text)
                           mainForm.AccountsFile.SelectedIndex = 1
                           ' Selecting a row fills the boxes: the local account is shown as its
                           ' IBAN, 75,5 as 75,50, and a missing message as an empty box.
                           Assert.Equal("GR6301401000100002000000004", mainForm.DebitAccount.Text)
                           Assert.Equal("75,50", mainForm.Amount.Text)
                           Assert.Equal("FEB", mainForm.ReasonTo.Text)
                           Assert.Equal("", mainForm.REMITTANCEtxt.Text)
                       End Sub)
    End Sub

    <Fact>
    Public Sub DatedFileOpensWithItsDateAndSavesItsPain001()
        Dim txt As String = IO.Path.Combine(Folder, "dated.txt")
        Dim saved As String = IO.Path.Combine(Folder, "dated-saved.txt")
        IO.File.Delete(saved) : IO.File.Delete(IO.Path.ChangeExtension(saved, ".xml"))
        ' A day in January of next year keeps the transfer date in the future whenever the test
        ' runs.
        Dim day As New Date(Now.Year + 1, 1, 5)
        ' The header's second field is a dd/MM/yyyy date, in place of the 02 the payroll files
        ' carry.
        IO.File.WriteAllText(txt, "100002101000001" & vbTab & Format(day, "dd/MM/yyyy") & vbTab & "0002" & vbCrLf &
                             "100002000000003" & vbTab & "10,00" & vbTab & "REASON04" & vbTab & "Remittance text here" & vbCrLf &
                             "GR6301401000100002000000004" & vbTab & "20,00" & vbTab & "REASON2" & vbCrLf)
        Dim savedXml As String = IO.Path.ChangeExtension(saved, ".xml")
        ' The original, its Save As copy and that copy's XML must all reopen with the same rows
        ' and date. Only the first pass saves; the later passes return before saving.
        For Each name In {txt, saved, savedXml}
            ProgramRun.Run(Sub()
                               ProgramRun.NextFile = name
                               mainForm.mnuOpenFileItemSelectedDate.PerformClick()
                               Assert.Equal(2, mainForm.AccountsFile.Items.Count)
                               Assert.Equal(day, mainForm.TransferDate.Value.Date)
                               mainForm.AccountsFile.SelectedIndex = 0
                               Assert.Equal("GR9001401000100002000000003", mainForm.DebitAccount.Text)
                               Assert.Equal("REASON04", mainForm.ReasonFrom.Text)
                               Assert.Equal("Remittance text here", mainForm.REMITTANCEtxt.Text)
                               If name <> txt Then Return
                               ProgramRun.NextFile = saved
                               mainForm.mnuSaveFileItemLike.PerformClick()
                               Assert.True(FileSaved)
                           End Sub)
        Next
        ' The dated file's pain.001 is not an other-transfers (00) file.
        ProgramRun.Messages.Clear()
        ProgramRun.Run(Sub()
                           ProgramRun.NextFile = savedXml
                           mainForm.mnuOpenFileItemOtherDirect.PerformClick()
                           Assert.Equal(0, mainForm.AccountsFile.Items.Count)
                       End Sub)
        Assert.Contains(ProgramRun.Messages, Function(m) m.Contains("Το αρχείο που επιλέξατε δεν είναι τύπου"))
        Dim pain As String = IO.File.ReadAllText(savedXml)
        ' Each of the two transactions carries the chosen day as its execution date, and 20,00 is
        ' written as 20.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(pain, "<ReqdExctnDt>" & Format(day, "yyyy-MM-dd") & "</ReqdExctnDt>").Count)
        Assert.Contains("<InstdAmt Ccy=""EUR"">20</InstdAmt>", pain)
        Assert.Contains("Remittance text here", pain)
    End Sub
End Class
