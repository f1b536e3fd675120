''' <summary>
''' Loads two kinds of fixed-width transfer file, picked in mainForm's open dialog, into the main
''' form's lists, and also provides two character-conversion helpers and an amount formatter.
''' ReadFTPfiles expects a "0" header, then a "1" batch line, then "2" detail lines; ReadAlinefiles
''' expects every line to start with "1" and to carry its own pair of accounts. Both readers follow
''' the same path. They set the form title from sTransferType and read line by line. A rejected
''' detail line only has its number added to a comma list, while a file-level problem aborts the
''' load. Accepted lines go to AccountsFile and Amounts and are added to Total_Amount, and the run
''' ends with FindTotals, checkinserted and a summary message. The readers share module and program
''' state such as counter, FileSaved, SelectedFileName, Files_Location, limit and the two
''' transfer-type fields.
''' </summary>
Module ReadOtherFiles
    ''' <summary>
    ''' Expected transfer type for ReadFTPfiles: the header's three-character type field must equal
    ''' it. ReadFTPfiles clears it when it rejects the file format, hits the record limit, fails
    ''' with a runtime error or completes a load.
    ''' </summary>
    Public FTPsTransferType As String
    ''' <summary>
    ''' ReadAlinefiles only clears this field. It does so when it aborts on a bad debited account, a
    ''' rejected name, the record limit or a runtime error, and after a successful load.
    ''' </summary>
    Public ALINEsTransferType As String

    ''' <summary>
    ''' Reads the file chosen in CommonDialog1Open as one header, one batch line and any number of
    ''' detail lines. A problem in the header or batch line aborts the whole load; a problem in a
    ''' detail line only skips it and records its number. Every path returns Nothing, so results
    ''' reach the caller only through mainForm and module state.
    ''' </summary>
    Public Function ReadFTPfiles()
        On Error GoTo ErrLine

        Dim fileTransferType As String
        Dim ammount As String
        Dim analipsi As String
        Dim sDescription As String
        Dim reasonCheck As Object
        Dim reason As Object
        Dim FileNumber As Object
        Dim Proeleuseis As String
        Dim exoflisi As String
        Dim lNextOrder As Object
        Dim sLine As String
        Dim xreousi As String
        Dim data_pliromis As String
        Dim batch_exoflisi As String
        Dim currency As String
        Dim accountsCheck As Object
        Dim amountCheck As Object
        Dim Temp As Object
        Dim AmountAccount As String
        Dim HeaderRecord As Boolean
        ' Stays True until the batch line has passed its checks, so the line after the header is
        ' the only one treated as the batch record.
        Dim FirstRecord As Boolean = True
        Dim totalRecords As Short      'The total number of records in a file
        Dim finalRecords As Short      'The records (counter - maxRecords) that could not be loaded. Must be Zero
        Dim maxRecords As Short        'The valid records so far for a file
        Dim codePageFlag As String

        Dim myInputBuffer() As Object

        ' totalRecords is set here and not changed later; the record counts used at the end come
        ' from counter and maxRecords.
        maxRecords = 0
        totalRecords = 0
        Cursor.Current = Cursors.WaitCursor

        ' FreeFile gives an unused file number. Every exit path after FileOpen closes that number,
        ' except the exits taken after the file was already closed near the end.
        FileNumber = FreeFile()
        HeaderRecord = True
        ' Temp collects the numbers of rejected detail lines as "n," pieces; the trailing comma is
        ' cut off before the list is shown.
        Temp = ""
        FileSaved = True
        ReDim myInputBuffer(1000)
        ' The header and batch lines take -1 and 0, so records are numbered from 1 as readfile numbers them.
        counter = -1

        Initialize()

        ' An unknown sTransferType returns before the file is opened, so there is nothing to close
        ' on that path.
        Select Case sTransferType

            Case "00", "01"
                stransfertypename = "Λοιπών Άμεσων Μεταφορών"
                mainForm.Text = "Δημιουργία αρχείου λοιπών μεταφορών"

            Case "02"
                stransfertypename = "Μισθοδοσίας"
                mainForm.Text = "Δημιουργία αρχείου μισθοδοσίας"

            Case "03"
                stransfertypename = "Πληρωμής Προμηθευτών"
                mainForm.Text = "Δημιουργία αρχείου πληρωμής προμηθευτών"

            Case "04"
                stransfertypename = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
                mainForm.Text = "Δημιουργία αρχείου λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
            Case Else
                Return Nothing
        End Select

        Files_Location = CurDir()
        ' Input mode with LineInput below reads the file one text line at a time.
        FileOpen(FileNumber, mainForm.CommonDialog1Open.FileName, OpenMode.Input)

        'We'll read all the records unless we reach eof
        Do While Not EOF(FileNumber)


            'Read a new line and increase counter
            lNextOrder = LineInput(FileNumber)
            ' The first character of each line is its record type: "0" for the header, "1" for the
            ' batch line, "2" for detail lines.
            sLine = Mid(lNextOrder, 1, 1)

            'This is the start of our file
            'First field can only be "0"
            If HeaderRecord Then

                ' The very first line must be a header. Anything else rejects the whole file,
                ' closes it and clears FTPsTransferType.
                If sLine <> "0" Then
                    HideAllControls()
                    MsgBox("To αρχείο δεν είναι της σωστής μορφής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FTPsTransferType = ""
                    FileClose(FileNumber)
                    FileSaved = True

                    Exit Function
                End If

                'Get the Firm's name
                analipsi = Mid(lNextOrder, 21, 20)

                'Check the code page flag
                codePageFlag = Mid(lNextOrder, 42, 1)

                ' The code-page flag at column 42 is read once here and reused for every detail
                ' description. Only "1" triggers Translate with the cp437to928 table; any other
                ' value leaves the text as read.
                If (codePageFlag = "1") Then
                    analipsi = Translate(analipsi, cp437to928())
                End If

                'Check Currency
                currency = Mid(lNextOrder, 43, 3)
                ' Only a currency field of exactly "EUR" in columns 43-45 is accepted; for example
                ' "USD" or blanks abort the load.
                If (currency <> "EUR") Then
                    HideAllControls()
                    MsgBox("To αρχείο δεν είναι της σωστής μορφής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FTPsTransferType = ""
                    FileClose(FileNumber)
                    FileSaved = True
                    Exit Function
                End If

                'Get the Transfer Type    
                fileTransferType = Mid(lNextOrder, 46, 3)
                ' A blank or non-numeric type defaults to "199". For example "   ", "000" and
                ' "abc" all give Val 0, so all become "199" before the comparison below.
                If fileTransferType = "   " Or Val(fileTransferType) = 0 Then fileTransferType = "199"

                ' The header's type must match the FTPsTransferType set before this call; a
                ' mismatch aborts with the generic format message.
                If fileTransferType <> FTPsTransferType Then
                    HideAllControls()
                    MsgBox("To αρχείο δεν είναι της σωστής μορφής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FTPsTransferType = ""
                    FileClose(FileNumber)
                    FileSaved = True

                    Exit Function

                Else

                    ' checkReason signals success with "OK". Any other result is shown to the user
                    ' as the error text, and the whole file is rejected, not only a line.
                    reasonCheck = checkReason(analipsi, 0)
                    If reasonCheck <> "OK" Then
                        HideAllControls()
                        MsgBox(reasonCheck, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                        FileClose(FileNumber)
                        FTPsTransferType = ""
                        FileSaved = True
                        Exit Function
                    End If

                End If

                ' From here on every line goes to the batch or detail branch, and the header check
                ' is never run again.
                HeaderRecord = False
                sLine = ""
                '********** End of Header Information  ******************
            Else
                'First Record can only "1"
                If FirstRecord Then

                    ' The second line must be the batch record; without it there is no debited
                    ' account or control total, so the file is rejected.
                    If sLine <> "1" Then
                        HideAllControls()
                        MsgBox("To αρχείο δεν είναι της σωστής μορφής", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

                        FTPsTransferType = ""
                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Function
                    End If

                    ' Batch layout: account in columns 7-21, batch field in 28-32, total amount in
                    ' 33-45 with two implied decimals, and a date field in 73-80.
                    Proeleuseis = Mid(lNextOrder, 7, 15)
                    batch_exoflisi = Mid(lNextOrder, 28, 5)
                    xreousi = Mid(lNextOrder, 33, 13)
                    ' Inserts the decimal point before the last two digits. For example
                    ' "0000000150000" becomes "00000001500.00", Val gives 1500, and Formatnum then
                    ' formats it.
                    xreousi = Mid(xreousi, 1, Len(xreousi) - 2) & "." & Mid(xreousi, Len(xreousi) - 1, 2)
                    xreousi = Val(xreousi)
                    xreousi = Formatnum(xreousi)
                    data_pliromis = Mid(lNextOrder, 73, 8)

                    ' The batch account is used for every detail line, so a failed check digit
                    ' rejects the whole file rather than single lines.
                    If Not validateCheckDigit(Proeleuseis, "014") Then
                        HideAllControls()
                        MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                        FTPsTransferType = ""
                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Function
                    End If
                    ' The batch account is checked in the "Credit" role for sTransferType, while
                    ' detail accounts below are checked as "Debit".
                    If Not CheckAccount(Proeleuseis, "Credit", sTransferType) Then
                        HideAllControls()
                        MsgBox("χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                        FTPsTransferType = ""
                        FileClose(FileNumber)
                        FileSaved = True
                        Exit Function

                    End If

                    ' Marks the batch line as handled so every later line goes to the detail
                    ' branch.
                    FirstRecord = False
                    sLine = ""
                Else        'We have reached the second record of our file
                    'The second record can only be "2"

                    If sLine <> "2" Then
                        ' After the batch line, a line of any other type is counted as rejected.
                        ' It still advances counter, so it counts toward the total used at the
                        ' end.
                        Temp = Temp & CStr(counter) & ","
                    Else
                        'We found a line starting with "2"

                        'Getting the iban for one record
                        exoflisi = Mid(lNextOrder, 10, 15)

                        'A non numeric amount means that we got an error so we put this errorline on the string
                        If Not IsNumeric(Mid(lNextOrder, 25, 10)) Then
                            ' GoTo NextRecord skips the remaining checks and the list insert, but
                            ' counter is still incremented there, so line numbering stays aligned.
                            Temp = Temp & CStr(counter) & ","
                            GoTo NextRecord
                        End If

                        'Formatting the amount 
                        ammount = Mid(lNextOrder, 25, 10)
                        ' The 10-character amount has two implied decimals. For example
                        ' "0000012345" becomes "00000123.45", which Val turns into 123.45.
                        ammount = Mid(ammount, 1, Len(ammount) - 2) & "." & Mid(ammount, Len(ammount) - 1, 2)
                        ammount = Val(ammount)

                        'Read the description only when its flag is set
                        If Mid(lNextOrder, 35, 1) = "1" Then

                            ' Description text is taken from columns 37-56 only when column 35
                            ' holds "1"; otherwise it stays empty.
                            sDescription = Mid(lNextOrder, 37, 20)
                        Else
                            sDescription = ""
                        End If


                        'Translate the description from cp437 to cp928
                        If codePageFlag = "1" Then
                            ' Uses the same header code-page flag, so either all descriptions in a
                            ' file are translated or none are.
                            sDescription = Translate(sDescription, cp437to928())
                        End If


                        ' Types 00-03 and 04 run the same account and amount checks. Only 00-03
                        ' also validate the description and append it to the display line.
                        Select Case sTransferType


                            Case "00", "01", "02", "03"

                                ' Checks the batch account and this detail account as a pair; any
                                ' result other than "OK" rejects just this line.
                                accountsCheck = CheckAccountFromAndTo(Proeleuseis, exoflisi, 0)
                                If accountsCheck <> "OK" Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Control for having validate number for iban number
                                If Not validateCheckDigit(exoflisi, "014") Then
                                    ' The same "014" check-digit rule applied to the batch account
                                    ' is applied here to each detail account.
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Control if iban number is already memorized for the time we choose as TransferType
                                If Not CheckAccount(exoflisi, "Debit", sTransferType) Then
                                    ' CheckAccount in the "Debit" role for the current transfer
                                    ' type; failure skips the line instead of aborting.
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Control for having  amounts in file the same with the total amounts and the total ammounts field in the file are the same 
                                amountCheck = checkammount(Proeleuseis, ammount, 0)
                                ' checkammount gets the batch account and the parsed amount; a
                                ' result other than "OK" rejects only this line.
                                If amountCheck <> "OK" Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Formating the additional account 
                                AmountAccount = exoflisi & vbTab & Space(11 - Len(Formatnum(ammount))) & Formatnum(ammount)

                                'Add to description the Firm's name (supplier name) 
                                If Not IsDBNull(analipsi) AndAlso LTrim(RTrim(analipsi)) <> "" Then
                                    ' Display line format: account, tab, amount right-aligned in
                                    ' 11 columns, then a tab and the trimmed name padded to 20
                                    ' columns. For example a 6-character formatted amount gets 5
                                    ' leading spaces. A blank name is replaced by 20 spaces and a
                                    ' tab.
                                    AmountAccount = AmountAccount & vbTab & LTrim(RTrim(analipsi)) & _
                                                             Space(20 - Len(LTrim(RTrim(analipsi))))
                                Else
                                    AmountAccount = AmountAccount & Space(20) & vbTab
                                End If

                                'Validating the description of every record again
                                reason = checkReason(sDescription, 0)

                                ' Unlike the header, a description that fails checkReason only
                                ' drops this detail line.
                                If reason <> "OK" Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Next add to description (the last 38-57)  
                                If Not IsDBNull(sDescription) And LTrim(RTrim(sDescription)) <> "" Then
                                    ' The trimmed description is appended as a second 20-column
                                    ' field, or 20 spaces and a tab when it is blank.
                                    AmountAccount = AmountAccount & vbTab & LTrim(RTrim(sDescription)) & _
                                             Space(20 - Len(LTrim(RTrim(sDescription))))
                                Else
                                    AmountAccount = AmountAccount & Space(20) & vbTab
                                End If
                                ' The limit test runs before maxRecords is incremented, so at most
                                ' limit lines are added. One more valid line abandons the whole
                                ' load, and the message then shows the limit value. Lines already
                                ' added to the form lists are not removed here.
                                If maxRecords = limit Then
                                    HideAllControls()
                                    MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & maxRecords & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                                    FTPsTransferType = ""
                                    FileSaved = True
                                    FileClose(FileNumber)
                                    Exit Function
                                End If

                            ' The type 04 path repeats the account, check-digit, "Debit" and
                            ' amount checks, but it neither validates nor appends the description.
                            Case "04"
                                accountsCheck = CheckAccountFromAndTo(Proeleuseis, exoflisi, 0)
                                If accountsCheck <> "OK" Then
                                    Temp = Temp & CStr(counter) & ","

                                    GoTo NextRecord
                                End If

                                'Control for having validate number for iban number
                                If Not validateCheckDigit(exoflisi, "014") Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Control if iban number is already memorized for the time we choose as TransferType
                                If Not CheckAccount(exoflisi, "Debit", sTransferType) Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Control for having  amounts in file the same with the total amounts and the total ammounts field in the file are the same 
                                amountCheck = checkammount(Proeleuseis, ammount, 0)
                                If amountCheck <> "OK" Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Formating the additional account 
                                AmountAccount = exoflisi & vbTab & Space(11 - Len(Formatnum(ammount))) & Formatnum(ammount)

                                'Add to description the Firm's name (supplier name) 
                                If Not IsDBNull(analipsi) AndAlso LTrim(RTrim(analipsi)) <> "" Then
                                    AmountAccount = AmountAccount & vbTab & LTrim(RTrim(analipsi)) & _
                                                             Space(20 - Len(LTrim(RTrim(analipsi))))
                                Else
                                    AmountAccount = AmountAccount & Space(20) & vbTab
                                End If


                                ' Same record-limit abort as in the 00-03 branch.
                                If maxRecords = limit Then
                                    HideAllControls()
                                    MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & maxRecords & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                                    FTPsTransferType = ""
                                    FileClose(FileNumber)
                                    FileSaved = True
                                    Exit Function
                                End If

                        End Select


                        'Count the valid record
                        maxRecords = maxRecords + 1

                        'Store the variables to the visible listboxes
                        mainForm.AccountsFile.Items.Add(AmountAccount)
                        ' Amounts receives the numeric amount, while AccountsFile holds the
                        ' formatted line, so the two lists grow in step for accepted lines.
                        mainForm.Amounts.Items.Add(ammount)
                        ' Total_Amount is a running sum over accepted lines only; rejected lines
                        ' never reach this point.
                        mainForm.Total_Amount = mainForm.Total_Amount + CDbl(ammount)


                        'reset the line that is read
                        sLine = ""

                    End If
                End If
            End If

NextRecord:
            ' Runs for every line, including the header and batch line, which is why counter
            ' starts at -1.
            counter = counter + 1
        Loop

        ' Shows the batch account read from the "1" line.
        mainForm.CreditAccount.Text = Proeleuseis
        'The Function presents the totals  from the files
        FindTotals()


        'Figuring out the  total number of records
        counter = counter - 1

        'Figuring out the final theoretical amount minus the teperary  total records we got to constitute our final records of information for our program
        finalRecords = counter - maxRecords


        ' After the loop, counter equals the number of lines minus two, which is the number of
        ' detail lines. For example, 12 lines with 8 accepted gives counter 11, then 10, so
        ' finalRecords is 2. With no rejects, checkinserted gets the batch field, the accepted
        ' count and the batch total. A False result ends the load without a message here.
        If finalRecords = 0 Then

            'If the records available are not zero just load them
            'but present the succesful message
            If Not checkinserted("readFTPfile", batch_exoflisi, maxRecords, xreousi) Then
                HideAllControls()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                FileClose(FileNumber)
                Exit Function
            End If

            MsgBox("Το αρχείο φορτώθηκε επιτυχώς!", MsgBoxStyle.Information, "Επιτυχημένη ενέργεια")

        Else
            'The file contains up to 2 incorrect lines
            If finalRecords <= 2 Then
                ' Mid drops the trailing comma from Temp; for example "3,7," is shown as "3,7".
                ' The load still continues with the accepted lines.
                MsgBox("Στο αρχείο δεν μπόρεσε να φορτωθεί η παρακάτω γραμμή λόγω του ότι είναι λανθασμένη:" & vbCr & Mid(Temp, 1, Len(Temp) - 1), MsgBoxStyle.Critical, "Προβληματικό Αρχείο")

                ' The rejected-line branches call checkinserted with the same arguments, so a
                ' partial file goes through the same final check.
                If Not checkinserted("readFTPfile", batch_exoflisi, maxRecords, xreousi) Then
                    HideAllControls()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FileClose(FileNumber)
                    Exit Function
                End If

            ElseIf finalRecords > 2 Then
                ' Same as the branch above, with the plural wording for more than two rejected
                ' lines.
                MsgBox("Στο αρχείο δεν μπόρεσαν να φορτωθούν οι παρακάτω γραμμές λόγω του ότι είναι λανθασμένες:" & vbCr & Mid(Temp, 1, Len(Temp) - 1), MsgBoxStyle.Critical, "Προβληματικό Αρχείο")

                'The file contains more than 2 incorrect lines
                If Not checkinserted("readFTPfile", batch_exoflisi, maxRecords, xreousi) Then
                    HideAllControls()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FileClose(FileNumber)
                    Exit Function
                End If
            End If

        End If


        ' The controls are shown only once checkinserted has accepted the load.
        ShowAllControls()
        FileSaved = True

        'Close the file and release the filenumber 
        FileClose(FileNumber)


        ' The file name is remembered and ShowSave called only if at least one detail line was
        ' accepted.
        If maxRecords >= 1 Then
            SelectedFileName = mainForm.CommonDialog1Open.FileName
            ShowSave()
        Else

            'If all the amounts are out of the acceptable values and the file cannot be load succesfully
            MsgBox("Το αρχείο δεν μπόρεσε να εισαχθεί λόγω προβλήματος σε όλες τις εγγραφές του!" & vbCrLf & Err().Number & ":" & Err.Description, MsgBoxStyle.Critical, "Πρόβλημα Εφαρμογής")
            ' When no detail line passed, the load ends hidden. The file was already closed above.
            HideAllControls()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

            Exit Function
        End If


        ' The arrow cursor replaces the wait cursor set at the start.
        Cursor.Current = Cursors.Arrow

        'Files located here while reading can be loaded
        Files_Location = CurDir()

        ' Shows the name recorded just above from the open dialog.
        mainForm.FileNameSaved.Text = SelectedFileName

        ' Clears the expected type so the next call must set it again.
        FTPsTransferType = ""

        ' Leaves the input focus on the DebitAccount field.
        mainForm.DebitAccount.Focus()

        Exit Function
' Any runtime error after On Error lands here. The handler closes the file, hides the controls,
' clears the expected type and shows the error number and description.
ErrLine:
        FileClose(FileNumber)
        HideAllControls()
        FTPsTransferType = ""
        Cursor.Current = Cursors.Arrow
        MsgBox("Το αρχείο δεν μπόρεσε να εισαχθεί σωστά λόγω προβλήματος" & vbCrLf & Err().Number & ":" & Err.Description, MsgBoxStyle.Critical, "Πρόβλημα Εφαρμογής")
        FileSaved = True
        Exit Function
    End Function


    ''' <summary>
    ''' Reads the file chosen in CommonDialog1Open where every line is a "1" record carrying both
    ''' accounts, an amount, a transfer-day flag, a date and a name. A bad debited account or a
    ''' rejected name aborts at once. Mixed debited accounts, immediate-type files containing future
    ''' orders, and mismatched dates under type 04 abort after the loop. Every path returns Nothing.
    ''' </summary>
    Public Function ReadAlinefiles()
        On Error GoTo ErrLine


        Dim ammount As String
        Dim analipsi As String
        Dim sDescription As String
        Dim reasonCheck As Object
        Dim FileNumber As Object
        Dim Proeleuseis As String
        Dim exoflisi As String
        Dim lNextOrder As Object
        Dim sLine As String
        Dim dmetafora As String
        Dim xreousi_imera As String
        Dim AmountAccount As String
        Dim Temp As Object
        Dim futureOrderLines As Object
        Dim k As Object
        Dim accountsCheck As Object
        Dim amountCheck As Object
        Dim reason As Object
        Dim totalRecords As Short      'The total number of records in a file
        Dim finalRecords As Short      'The records (counter - maxRecords) that could not be loaded. Must be Zero
        Dim maxRecords As Short        'The valid records so far for a file
        Dim check As String

        Dim myInputBuffer() As Object
        Dim myCheckRecords() As String
        Dim myCheckTheDate() As String

        ' Three flags are set during the loop and checked only after it, so the whole file is read
        ' before these rejections are reported.
        Dim exoflisi_exeption As Boolean
        Dim differentDebitAccounts As Boolean
        Dim validdatecheck As Boolean

        Dim totalAmount As String

        Dim date_correct As String
        maxRecords = 0
        totalRecords = 0
        Cursor.Current = Cursors.WaitCursor

        FileNumber = FreeFile()
        Temp = ""
        FileSaved = True
        ReDim myInputBuffer(1000)
        ReDim myCheckRecords(1000)
        ReDim myCheckTheDate(1000)
        ' No header here, so counter starts at 1 and matches the file's line numbers.
        counter = 1

        Initialize()

        exoflisi_exeption = False
        differentDebitAccounts = False
        validdatecheck = False

        Select Case sTransferType

            Case "00", "01"
                stransfertypename = "Λοιπών Άμεσων Μεταφορών"
                mainForm.Text = "Δημιουργία αρχείου λοιπών μεταφορών"

            Case "02"
                stransfertypename = "Μισθοδοσίας"
                mainForm.Text = "Δημιουργία αρχείου μισθοδοσίας"

            Case "03"
                stransfertypename = "Πληρωμής Προμηθευτών"
                mainForm.Text = "Δημιουργία αρχείου πληρωμής προμηθευτών"

            Case "04"
                stransfertypename = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
                mainForm.Text = "Δημιουργία αρχείου λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
            Case Else
                Return Nothing
        End Select

        Files_Location = CurDir()
        FileOpen(FileNumber, mainForm.CommonDialog1Open.FileName, OpenMode.Input)

        'We'll read all the records unless we reach eof
        Do While Not EOF(FileNumber)

            'Read a new line and increase counter
            lNextOrder = LineInput(FileNumber)

            ' Every valid line starts with "1"; there are no header or batch lines in this format.
            sLine = Mid(lNextOrder, 1, 1)

            'A file with more lines than the arrays hold widens them, so the record limit stops it
            If counter > UBound(myCheckRecords) Then
                ReDim Preserve myCheckRecords(counter)
                ReDim Preserve myCheckTheDate(counter)
            End If

            'Every record can only start with "1"
            If (sLine <> "1") Then
                ' A line not starting with "1" is rejected, and no account is stored for it.
                Temp = Temp & CStr(counter) & ","
            Else
                'Getting the debited account of the record
                Proeleuseis = Mid(lNextOrder, 2, 15)

                'Getting the beneficiary account of the record
                exoflisi = Mid(lNextOrder, 17, 15)

                'A non numeric amount means that we got an error so we put this errorline on the string
                If Not IsNumeric(Mid(lNextOrder, 32, 12)) Then
                    ' Skips lines whose 12-character amount field in columns 32-43 is not numeric,
                    ' before anything is stored for the line.
                    Temp = Temp & CStr(counter) & ","
                    GoTo NextRecord
                End If

                'Formatting the amount 
                ammount = Mid(lNextOrder, 32, 12)
                ' For example "000000012345" becomes "0000000123.45", which Val turns into 123.45.
                ammount = Mid(ammount, 1, Len(ammount) - 2) & "." & Mid(ammount, Len(ammount) - 1, 2)
                ammount = Val(ammount)
                ' The transfer-day flag at column 44 decides below whether the date in columns
                ' 45-52 is used.
                dmetafora = Mid(lNextOrder, 44, 1)
                ' The name in columns 53-72 is trimmed and also used as the description, so both
                ' display fields hold the same text.
                analipsi = LTrim(RTrim(Mid(lNextOrder, 53, 20)))
                sDescription = analipsi

                ' The debited account is stored before any account check. Lines rejected later
                ' still keep their entry, except those cleared for a bad transfer-day flag.
                myCheckRecords(counter) = Proeleuseis

                For k = 1 To counter
                    If myCheckRecords(k) <> Proeleuseis And myCheckRecords(k) <> "" Then
                        differentDebitAccounts = True
                    End If
                Next

                ' The account pair must return "OK"; otherwise only this line is skipped.
                accountsCheck = CheckAccountFromAndTo(Proeleuseis, exoflisi, 0)

                If accountsCheck <> "OK" Then
                    Temp = Temp & CStr(counter) & ","
                    GoTo NextRecord
                Else
                    check = "014"
                    ' A bad check digit on the debited account aborts the whole load and names the
                    ' line number, unlike the beneficiary check below, which only skips the line.
                    If Not validateCheckDigit(Proeleuseis, check) Then
                        HideAllControls()
                        MsgBox("Ο χρεούμενος λογαριασμός στην γραμμή " & counter & " δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                        ALINEsTransferType = ""
                        FileClose(FileNumber)
                        Exit Function
                    Else
                        check = "014"
                        If Not validateCheckDigit(exoflisi, check) Then
                            Temp = Temp & CStr(counter) & ","
                            GoTo NextRecord
                        End If
                    End If

                    ' The debited account fails the "Credit" role check with an abort, while the
                    ' beneficiary account failing the "Debit" role only skips the line.
                    If Not CheckAccount(Proeleuseis, "Credit", sTransferType) Then
                        HideAllControls()
                        MsgBox("Ο χρεούμενος λογαριασμός στην γραμμή " & counter & " δεν είναι αποδεκτός", MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                        ALINEsTransferType = ""
                        FileClose(FileNumber)
                        Exit Function

                    ElseIf Not CheckAccount(exoflisi, "Debit", sTransferType) Then
                        ' A beneficiary account that fails the "Debit" check skips only this line.
                        Temp = Temp & CStr(counter) & ","
                        GoTo NextRecord
                    Else
                        ' checkammount gets the debited account and the parsed amount; a result
                        ' other than "OK" rejects the line.
                        amountCheck = checkammount(Proeleuseis, ammount, 0)
                        If amountCheck <> "OK" Then
                            Temp = Temp & CStr(counter) & ","
                            GoTo NextRecord
                        Else
                            ' A name rejected by checkReason aborts the whole load and shows the
                            ' returned text.
                            reason = checkReason(analipsi, 0)

                            If reason <> "OK" Then
                                HideAllControls()
                                MsgBox(reason, MsgBoxStyle.Critical, "Σφάλμα χρήστη")
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                                FileClose(FileNumber)
                                ALINEsTransferType = ""
                                Exit Function
                            End If

                            'Check the transfer day type against the transfer type
                            If CStr(dmetafora) <> "2" And sTransferType = "04" Then
                                Temp = Temp & CStr(counter) & ","

                                GoTo NextRecord
                            Else
                                ' A "2" flag means a dated order. Under immediate types the line
                                ' is noted and still loaded, and the flag blocks the file after
                                ' the loop.
                                If CStr(dmetafora) = "2" Then
                                    If sTransferType <> "04" Then
                                        ' futureOrderLines starts as Nothing, which the & operator
                                        ' treats as empty text, so the first append gives "n,".
                                        exoflisi_exeption = True
                                        futureOrderLines = futureOrderLines & CStr(counter) & ","
                                    Else
                                        ' The date field is read as yyyymmdd. It is rearranged to
                                        ' yyyy/mm/dd for IsDate and, if valid, to dd/mm/yyyy for
                                        ' display.
                                        date_correct = Mid(lNextOrder, 45, 8)

                                        'Formating the date to show it on a  comprehencing format for the validation
                                        If Not IsDate(Mid(date_correct, 1, 4) + "/" + Mid(date_correct, 5, 2) + "/" + Mid(date_correct, 7, 2)) Then
                                            ' An impossible date, such as month 13, rejects only
                                            ' this line.
                                            Temp = Temp & CStr(counter) & ","
                                            GoTo NextRecord
                                        Else
                                            'Creation of the right format date
                                            date_correct = Mid(date_correct, 7, 2) + "/" + Mid(date_correct, 5, 2) + "/" + Mid(date_correct, 1, 4)
                                        End If

                                    End If

                                ElseIf dmetafora = "0" Then
                                    ' An immediate order must carry eight zeros in the date field;
                                    ' any other content rejects the line.
                                    If Mid(lNextOrder, 45, 8) <> "00000000" Then
                                        Temp = Temp & CStr(counter) & ","
                                        GoTo NextRecord
                                    End If
                                Else

                                    'Any other transfer day type is rejected
                                    myCheckRecords(counter) = ""
                                    ' Flags other than "0" and "2" reject the line, and the stored
                                    ' account above is blanked so this line does not count in the
                                    ' mixed-account test.
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Checking that all the records have the same transfer date
                                If sTransferType = "04" Then
                                    ' Stores the formatted date and compares it with every earlier
                                    ' stored date. Any difference sets validdatecheck, and
                                    ' Debug.Print writes the line number and both dates.
                                    myCheckTheDate(counter) = date_correct
                                    For k = 1 To counter
                                        If myCheckTheDate(k) <> date_correct And myCheckTheDate(k) <> "" Then
                                            Debug.Print(CStr(counter) & " - " & myCheckTheDate(k) & " - " & date_correct)
                                            validdatecheck = True
                                        End If
                                    Next

                                End If

                                ' The display line has the same layout as in ReadFTPfiles:
                                ' account, tab, amount right-aligned in 11 columns, then the name
                                ' padded to 20.
                                AmountAccount = exoflisi & vbTab & Space(11 - Len(Formatnum(ammount))) & Formatnum(ammount)

                                'Add to description the Firm's name (supplier name) 
                                If Not IsDBNull(analipsi) AndAlso LTrim(RTrim(analipsi)) <> "" Then
                                    AmountAccount = AmountAccount & vbTab & LTrim(RTrim(analipsi)) & _
                                                             Space(20 - Len(LTrim(RTrim(analipsi))))
                                Else
                                    AmountAccount = AmountAccount & Space(20) & vbTab
                                End If

                                'Validating the description of every record again
                                reasonCheck = checkReason(sDescription, 0)

                                ' sDescription holds the same trimmed name that already passed
                                ' checkReason above.
                                If reasonCheck <> "OK" Then
                                    Temp = Temp & CStr(counter) & ","
                                    GoTo NextRecord
                                End If

                                'Next add to description (the last 38-57)
                                If sTransferType <> "04" Then
                                    ' Only non-04 types append the description as a second
                                    ' 20-column field; type 04 lines end after the name.
                                    If Not IsDBNull(sDescription) And LTrim(RTrim(sDescription)) <> "" Then
                                        AmountAccount = AmountAccount & vbTab & LTrim(RTrim(sDescription)) & _
                                                 Space(20 - Len(LTrim(RTrim(sDescription))))
                                    Else
                                        AmountAccount = AmountAccount & Space(20) & vbTab
                                    End If
                                End If


                                ' The limit is tested before counting, so one valid line beyond
                                ' the limit abandons the whole load.
                                If maxRecords = limit Then
                                    HideAllControls()
                                    MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & maxRecords & " εγγραφές!", MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
                                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

                                    ALINEsTransferType = ""
                                    FileClose(FileNumber)
                                    Exit Function
                                End If

                                'Count the valid record
                                maxRecords = maxRecords + 1

                                'Store the variables to the visible listboxes
                                mainForm.AccountsFile.Items.Add(AmountAccount)
                                mainForm.Amounts.Items.Add(ammount)
                                ' Only lines that reach this point add to Total_Amount and the two
                                ' form lists.
                                mainForm.Total_Amount = mainForm.Total_Amount + CDbl(ammount)

                                'reset the line that is read
                                sLine = ""
                            End If
                        End If
                    End If
                End If
            End If

NextRecord:
            ' Runs for every line, rejected or not, so after the loop counter is one more than the
            ' number of lines.
            counter = counter + 1
        Loop

        ' Shows the debited account of the last line that started with "1", whether or not that
        ' line was accepted.
        mainForm.CreditAccount.Text = Proeleuseis

        'The Function presents the totals  from the files
        FindTotals()

        'Figuring out the  total number of records
        counter = counter - 1


        ' The three file-level checks run in this order: mixed debited accounts, then future
        ' orders, then type 04 dates. Each one aborts before checkinserted is called.
        If differentDebitAccounts Then
            MsgBox("Στο αρχείο βρεθήκαν εγγραφές με διαφορετικούς χρεούμενους λογαριασμούς" + vbLf + _
                 "Για να φορτώσετε το αρχείο πρέπει όλες οι εγγραφές να έχουν τον ίδιο χρεούμενο λογαριασμό." _
                 , MsgBoxStyle.Critical, "Προβληματικό αρχείο")

            HideAllControls()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            FileClose(FileNumber)

            Exit Function
        End If


        If exoflisi_exeption Then
            ' futureOrderLines keeps its trailing comma in this message.
            MsgBox("Στο αρχείο βρεθήκαν εγγραφές που περιέχουν μελλοντικές εντολές στις γραμμές: " & vbLf & futureOrderLines & vbLf & _
                   "Για να φορτώσετε το αρχείο πρέπει όλες οι εγγραφές να είναι άμεσες." _
                   , MsgBoxStyle.Critical, "Προβληματικό αρχείο")

            HideAllControls()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            FileClose(FileNumber)

            Exit Function
        End If

        If sTransferType = "04" Then
            ' validdatecheck can only be set under type 04, so this test only matters for that
            ' type.
            If validdatecheck Then
                MsgBox("Στο αρχείο βρεθήκαν εγγραφές με ανύπαρκτες ή λάθος ή διαφορετικές ημερομηνίες.  " + vbLf + _
                     "Για να φορτώσετε το αρχείο πρέπει όλες οι εγγραφές να έχουν την ίδια ημερομηνία. " _
                     , MsgBoxStyle.Critical, "Προβληματικό αρχείο")
                HideAllControls()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                FileClose(FileNumber)
                Exit Function
            End If
        End If

        'Figuring out the final theoretical amount minus the teperary  total records we got to constitute our final records of information for our program
        finalRecords = counter - maxRecords

        ' counter now equals the line count. For example, 5 lines with 4 accepted gives
        ' finalRecords 1 and the singular message.
        If finalRecords = 0 Then

            If Not checkinserted("readAlinefile", xreousi_imera, maxRecords, totalAmount) Then
                HideAllControls()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                FileClose(FileNumber)
                Exit Function
            End If
            MsgBox("Το αρχείο φορτώθηκε επιτυχώς!", MsgBoxStyle.Information, "Επιτυχημένη ενέργεια")

        Else

            'The file contains one incorrect line
            If finalRecords < 2 Then

                ' The message lists the rejected line number without its trailing comma, and the
                ' load then continues.
                MsgBox("Στο αρχείο δεν μπόρεσε να φορτωθεί η παρακάτω γραμμή λόγω του ότι είναι λανθασμένη:" & vbCr & Mid(Temp, 1, Len(Temp) - 1), MsgBoxStyle.Critical, "Προβληματικό Αρχείο")
                If Not checkinserted("readAlinefile", xreousi_imera, maxRecords, totalAmount) Then
                    HideAllControls()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FileClose(FileNumber)

                    Exit Function
                End If

                'The file contains more incorrect lines
            ElseIf finalRecords > 1 Then
                MsgBox("Στο αρχείο δεν μπόρεσαν να φορτωθούν οι παρακάτω γραμμές λόγω του ότι είναι λανθασμένες:" & vbCr & Mid(Temp, 1, Len(Temp) - 1), MsgBoxStyle.Critical, "Προβληματικό Αρχείο")
                ' With two or more rejects the plural message is shown, and the same checkinserted
                ' call follows.
                If Not checkinserted("readAlinefile", xreousi_imera, maxRecords, totalAmount) Then
                    HideAllControls()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                    FileClose(FileNumber)

                    Exit Function
                End If

            End If

        End If

        ShowAllControls()

        ' Shows the date of the last date-bearing line that got that far; the date check above
        ' makes all stored dates equal.
        If sTransferType = "04" Or sTransferType = "20" Or sTransferType = "21" Or sTransferType = "22" Then
            mainForm.TransferDate.Text = date_correct
        End If

        FileSaved = True


        'Close the file and release the filenumber 
        FileClose(FileNumber)

        ' As in ReadFTPfiles, ShowSave runs only when at least one line was accepted.
        If maxRecords >= 1 Then

            SelectedFileName = mainForm.CommonDialog1Open.FileName
            ShowSave()
        Else
            'If all the amounts are out of the acceptable values and the file cannot be load succesfully
            MsgBox("Το αρχείο δεν μπόρεσε να εισαχθεί λόγω προβλήματος σε όλες τις εγγραφές του!" & vbCrLf & Err().Number & ":" & Err.Description, MsgBoxStyle.Critical, "Πρόβλημα Εφαρμογής")
            HideAllControls()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

            Exit Function
        End If

        ' The arrow cursor replaces the wait cursor set at the start.
        Cursor.Current = Cursors.Arrow

        'Files located here while reading can be loaded
        Files_Location = CurDir()

        mainForm.FileNameSaved.Text = SelectedFileName

        ' Clears the transfer type once the load is complete.
        ALINEsTransferType = ""

        mainForm.DebitAccount.Focus()

        Exit Function
' Any runtime error lands here. The handler closes the file, hides the controls, clears the type
' and shows the error number and description.
ErrLine:

        FileClose(FileNumber)
        HideAllControls()
        ALINEsTransferType = ""
        Cursor.Current = Cursors.Arrow
        MsgBox("Το αρχείο δεν μπόρεσε να εισαχθεί σωστά λόγω προβλήματος" & vbCrLf & Err().Number & ":" & Err.Description, MsgBoxStyle.Critical, "Πρόβλημα Εφαρμογής")

    End Function



    'This function is for memorizing the following variable FileAmount if and only if thi vars is != than 0 then it makes it  a readable string
    Public Function printFileAmount(ByRef FileAmount)

        ' Inserts a comma before the last two digits, and the ByRef parameter also changes the
        ' caller's variable. For example "12345" becomes "123,45"; "0" becomes "0,00".
        If FileAmount <> "0" Then
            FileAmount = Mid(FileAmount, 1, Len(FileAmount) - 2) & "," & Mid(FileAmount, Len(FileAmount) - 1, 2)
        Else
            FileAmount = "0,00"
        End If


        Return FileAmount
    End Function

    ''' <summary>
    ''' Converts at most 20 characters by position lookup in one combined table string. Characters
    ''' with codes up to 127 pass through unchanged.
    ''' </summary>
    Public Function c437to928(ByVal aMsg As String) As String


        Dim letters(20) As Object
        Dim greektext As Object
        Dim codegreektext As Object
        Dim upperCaseAccents As Object
        Dim codeUpperCaseAccents As Object
        Dim grchars As Object
        Dim codegrchars As Object
        Dim engchars As Object
        Dim codeengchars As Object
        Dim chars As String
        Dim outstr As String
        Dim pos, i As Short

        ' Trimming happens after Left takes 20 characters, so the result can be shorter than 20.
        aMsg = LTrim(RTrim(Left(aMsg, 20)))

        ' letters always holds 20 slots. Slots past the text's length get empty strings, and the
        ' loop below only visits the actual length.
        For i = 1 To 20
            letters(i) = Mid(aMsg, i, 1)
        Next i

        greektext = "·ΈΉ»Ό½ΎΖΗΘΙΚΛΜΞΟ"

        codegreektext = "ΔΕΒΑ³Γ΄ΐΩΪΏΝ²Ίµ¶"

        upperCaseAccents = "ΠΡ" & ChrW(&HF8FA) & "ΥΦΧΨΫάέήίμνξο"

        codeUpperCaseAccents = "πρςστυφχψωϊϋόύώ" & ChrW(255)

        grchars = ""
        codegrchars = ChrW(143) & ChrW(144) & "°‘’""•–—κλαβγε'"

        engchars = ""
        codeengchars = "§¨" & ChrW(&HF8F9) & "©«¬" & ChrW(173) & "®―ΰδθζηι±'"
        ' The order of the concatenated parts matters: a character's position in chars decides its
        ' output code.
        chars = greektext & codegreektext & upperCaseAccents & codeUpperCaseAccents & grchars & codegrchars & engchars & codeengchars

        outstr = ""
        For pos = 1 To Len(aMsg)
            ' A character with an Asc code above 127 becomes Chr of its first position in chars
            ' plus 127; for example a character found first at position 5 becomes Chr(132). A
            ' character not in chars gives InStr 0 and so Chr(127).
            If Asc(letters(pos)) > 127 Then
                outstr = outstr & Chr(InStr(1, chars, letters(pos)) + 127)
            Else
                outstr = outstr + letters(pos)
            End If
        Next pos
        Return (outstr)
    End Function


    ''' <summary>
    ''' Maps each of up to 20 characters through a fixed Select Case table. Characters without a
    ''' case are copied unchanged.
    ''' </summary>
    Public Function Convert437To928(ByVal aMsg As String) As String
        Dim letters(20) As Object
        Dim outbuffer As String
        Dim pos As Short


        ' Only the first 20 characters are kept, then they are trimmed, so surrounding spaces
        ' never reach the table.
        aMsg = LTrim(RTrim(Left(aMsg, 20)))
        ' Always runs 20 times. Positions past the text's end yield empty strings, which fall to
        ' Case Else and append nothing.
        For pos = 1 To 20
            letters(pos) = Mid(aMsg, pos, 1)

            ' Select Case runs only the first Case that matches, so for any input character only
            ' the earliest listed mapping applies.
            Select Case letters(pos)
                Case "€"
                    outbuffer = outbuffer & "A"
                Case ChrW(129)
                    outbuffer = outbuffer & "B"
                Case "‚"
                    outbuffer = outbuffer & "G"
                Case "ƒ"
                    outbuffer = outbuffer & "D"
                Case "„"
                    outbuffer = outbuffer & "E"
                Case "…"
                    outbuffer = outbuffer & "Z"
                Case "†"
                    outbuffer = outbuffer & "H"
                Case "‡"
                    outbuffer = outbuffer & "Q"
                Case ChrW(136)
                    outbuffer = outbuffer & "I"
                Case "‰"
                    outbuffer = outbuffer & "K"
                Case ChrW(138)
                    outbuffer = outbuffer & "L"
                Case "‹"
                    outbuffer = outbuffer & "M"
                Case ChrW(140)
                    outbuffer = outbuffer & "N"
                Case ChrW(141)
                    outbuffer = outbuffer & "J"
                Case ChrW(142)
                    outbuffer = outbuffer & "O"
                Case ChrW(143)
                    outbuffer = outbuffer & "P"
                Case ChrW(144)
                    outbuffer = outbuffer & "R"
                Case "‘"
                    outbuffer = outbuffer & "S"
                Case "’"
                    outbuffer = outbuffer & "T"
                Case """"
                    outbuffer = outbuffer & "Y"
                Case """"
                    outbuffer = outbuffer & "F"
                Case "•"
                    outbuffer = outbuffer & "X"
                Case "–"
                    outbuffer = outbuffer & "C"
                Case "—"
                    outbuffer = outbuffer & "W"


                Case "κ"
                    outbuffer = outbuffer & "A"
                Case "λ"
                    outbuffer = outbuffer & "E"
                Case "μ"
                    outbuffer = outbuffer & "H"
                Case "ν"
                    outbuffer = outbuffer & "I"
                Case "ξ"
                    outbuffer = outbuffer & "O"
                Case "?"
                    outbuffer = outbuffer & "Y"
                Case "?"
                    outbuffer = outbuffer & "W"
                Case ChrW(152)
                    outbuffer = outbuffer & "α"
                Case "™"
                    outbuffer = outbuffer & "β"
                Case ChrW(154)
                    outbuffer = outbuffer & "γ"
                Case "›"
                    outbuffer = outbuffer & "δ"
                Case ChrW(156)
                    outbuffer = outbuffer & "ε"
                Case ChrW(157)
                    outbuffer = outbuffer & "ζ"
                Case ChrW(158)
                    outbuffer = outbuffer & "η"
                Case ChrW(159)
                    outbuffer = outbuffer & "θ"
                Case " "
                    outbuffer = outbuffer & "ι"
                Case "΅"
                    outbuffer = outbuffer & "κ"
                Case "Ά"
                    outbuffer = outbuffer & "λ"
                Case "£"
                    outbuffer = outbuffer & "μ"
                Case "¤"
                    outbuffer = outbuffer & "ν"
                Case "¥"
                    outbuffer = outbuffer & "ξ"
                Case "¦"
                    outbuffer = outbuffer & "ο"
                Case "§"
                    outbuffer = outbuffer & "π"
                Case "¨"
                    outbuffer = outbuffer & "ρ"
                Case "©"
                    outbuffer = outbuffer & "σ"
                Case "«"
                    outbuffer = outbuffer & "τ"
                Case "¬"
                    outbuffer = outbuffer & "υ"
                Case ChrW(173)
                    outbuffer = outbuffer & "φ"
                Case "®"
                    outbuffer = outbuffer & "χ"
                Case "―"
                    outbuffer = outbuffer & "ψ"
                Case "ΰ"
                    outbuffer = outbuffer & "ω"
                Case ChrW(&HF8F9)
                    outbuffer = outbuffer & "ς"
                Case "δ"
                    outbuffer = outbuffer & "ϊ"
                Case "θ"
                    outbuffer = outbuffer & "ϋ"
                ' Any character not listed is appended exactly as read.
                Case Else
                    outbuffer = outbuffer + letters(pos)
            End Select
        Next pos
        ' The result is as long as the trimmed input, because each matched character is replaced
        ' by exactly one character.
        Return outbuffer
    End Function
End Module
