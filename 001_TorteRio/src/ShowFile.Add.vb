' Validates one payment line typed on the form and, if every check passes, appends it as a
' tab-separated, space-padded text record to the AccountsFile list and its amount to Amounts. The
' click handler branches on the shared sTransferType. Codes 00–04 check both accounts, the amount
' and the reason texts. Codes 20 and 21 check the credit account and pass DebitAccount to
' CheckAFM, and 21 also checks checkAME and a pay period. Code 22 passes DebitAccount to CheckTEVE
' and caps the amount by one of its characters. A successful add advances counter, clears the
' entry fields, calls FindTotals and clears FileSaved, while a key filter limits what reaches the
' Amount box.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.PowerPacks
Partial Friend Class ShowFile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each failed check shows a critical message and leaves with the list, counter and fields
    ''' untouched. Amount.Text is the exception: it may already have been rewritten by Formatnum
    ''' when a later check, such as a reason check, fails.
    ''' </summary>
    Public Sub AddToFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddToFile.Click

        Dim REcord As String

        Dim sCheck As String
        Dim sCheckCredit As String
        Dim sCheckDebit As String
        Dim sReasonTo As String
        Dim mycode, myyear, sReasonFrom As String
        ' Any runtime error jumps to PROC_ERR and nothing is added. One example is Space receiving
        ' a negative count when a field is longer than its padding width.
        On Error GoTo PROC_ERR
        If CheckNulls() = False Then
            Exit Sub
        End If

        Select Case sTransferType
            Case "00", "01", "02", "03", "04"
                ' CheckAccountFromAndTo and the other check* helpers return "OK" on success, or
                ' else the message text that is shown to the user.
                sCheck = CheckAccountFromAndTo(CreditAccount.Text, DebitAccount.Text, 0)
                If sCheck <> "OK" Then
                    MsgBox(sCheck, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                Else
                    If validateCheckDigit(CreditAccount.Text, "014") = False Then
                        MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                    End If

                    If validateCheckDigit(DebitAccount.Text, "014") = False Then
                        MsgBox("Ο πιστούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                    End If

                    If CheckAccount(CreditAccount.Text, "Credit", sTransferType) = False Then
                        MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                    End If
                    If CheckAccount(DebitAccount.Text, "Debit", sTransferType) = False Then
                        MsgBox("Ο πιστούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                    End If

                    ' Once the amount passes, it is rewritten through Formatnum, so the record and
                    ' the Amounts list both carry the formatted form.
                    sCheckCredit = checkammount(CreditAccount.Text, Amount.Text, 0)
                    If sCheckCredit <> "OK" Then
                        MsgBox(sCheckCredit, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                    Else
                        Amount.Text = Formatnum(Amount.Text)
                        Amount.Refresh()
                    End If

                    sReasonFrom = checkReason(ReasonFrom.Text, 0)
                    If sReasonFrom <> "OK" Then
                        MsgBox(sReasonFrom, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                    End If

                    ' The amount is right-aligned in 11 columns after the debit account. For
                    ' example, an 8-character formatted amount gets 3 leading spaces.
                    REcord = DebitAccount.Text & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text)
                    Select Case sTransferType
                        ' Type 04 writes ReasonFrom and the remittance only, and ReasonTo is
                        ' neither checked nor written.
                        Case "04"

                            ' A TextBox's Text is a String and never DBNull, so only the
                            ' trimmed-empty test chooses between the padded text and 20 blanks.
                            If Not IsDBNull(ReasonFrom.Text) Then
                                If LTrim(RTrim(ReasonFrom.Text)) <> "" Then
                                    ' The reason is padded to 20 columns, so a 15-character reason
                                    ' gets 5 trailing spaces. A reason longer than 20 characters
                                    ' gives Space a negative count and ends at PROC_ERR.
                                    REcord = REcord & vbTab & ReasonFrom.Text & Space(20 - Len(ReasonFrom.Text))
                                Else
                                    REcord = REcord & vbTab & Space(20)
                                End If
                            End If
                            If Not IsDBNull(REMITTANCEtxt.Text) Then
                                If LTrim(RTrim(REMITTANCEtxt.Text)) <> "" Then
                                    ' A filled remittance is padded to 140 columns, but a blank
                                    ' one contributes only 20 spaces, so record widths differ
                                    ' between the two cases.
                                    REcord = REcord & vbTab & REMITTANCEtxt.Text & Space(140 - Len(REMITTANCEtxt.Text))
                                Else
                                    REcord = REcord & vbTab & Space(20)
                                End If
                            End If

                        Case Else

                            If Not IsDBNull(ReasonFrom.Text) Then
                                If LTrim(RTrim(ReasonFrom.Text)) <> "" Then
                                    REcord = REcord & vbTab & ReasonFrom.Text & Space(20 - Len(ReasonFrom.Text))
                                Else
                                    REcord = REcord & vbTab & Space(20)
                                End If
                            End If

                            ' ReasonFrom has already been appended when ReasonTo is checked, but a
                            ' failure here exits before REcord is used, so nothing partial is
                            ' stored.
                            sReasonTo = checkReason(ReasonTo.Text, 0)
                            If sReasonTo <> "OK" Then
                                MsgBox(sReasonTo, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                                Exit Sub
                            Else
                                If Not IsDBNull(ReasonTo.Text) Then
                                    If LTrim(RTrim(ReasonTo.Text)) <> "" Then
                                        REcord = REcord & vbTab & ReasonTo.Text & Space(20 - Len(ReasonTo.Text))
                                    Else
                                        REcord = REcord & vbTab & Space(20)
                                    End If
                                End If
                                If Not IsDBNull(REMITTANCEtxt.Text) Then
                                    If LTrim(RTrim(REMITTANCEtxt.Text)) <> "" Then
                                        REcord = REcord & vbTab & REMITTANCEtxt.Text & Space(140 - Len(REMITTANCEtxt.Text))
                                    Else
                                        REcord = REcord & vbTab & Space(20)
                                    End If
                                End If
                            End If
                    End Select
                End If

            ' Here the credit account goes through CheckAccount before the check-digit test, which
            ' is the reverse of the 00–04 order. The record holds only the DebitAccount text and
            ' the amount.
            Case "20"

                If CheckAccount(CreditAccount.Text, "Credit", sTransferType) = False Then
                    MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                If validateCheckDigit(CreditAccount.Text, "014") = False Then
                    MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                If CheckAFM(DebitAccount.Text) = False Then
                    MsgBox("Το Α.Φ.Μ. είναι λανθασμένο!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                sCheckDebit = checkammount(CreditAccount.Text, Amount.Text, 0)
                If sCheckDebit <> "OK" Then
                    MsgBox(sCheckDebit, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                Else
                    Amount.Text = Formatnum(Amount.Text)
                    Amount.Refresh()
                End If

                REcord = DebitAccount.Text & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text)

            Case "21"

                If CheckAccount(CreditAccount.Text, "Credit", sTransferType) = False Then
                    MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                If validateCheckDigit(CreditAccount.Text, "014") = False Then
                    MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                If CheckAFM(DebitAccount.Text) = False Then
                    MsgBox("Το Α.Φ.Μ. είναι λανθασμένο!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                sCheckDebit = checkammount(CreditAccount.Text, Amount.Text, 0)
                If sCheckDebit <> "OK" Then
                    MsgBox(sCheckDebit, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                Else
                    Amount.Text = Formatnum(Amount.Text)
                    Amount.Refresh()
                End If

                ' For type 21, ReasonFrom must pass checkAME and is appended unpadded as the third
                ' field.
                If checkAME(ReasonFrom.Text) = False Then
                    MsgBox("Το A.M.E. είναι λανθασμένο!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If
                ' The period text must resolve to a value whose Val is nonzero. Any text that
                ' resolve maps to something non-numeric or zero is refused.
                mycode = resolve("month", LTrim(RTrim(cmbperiod.Text)))
                myyear = LTrim(RTrim(cmbyear.Text))
                Select Case Val(mycode)
                    Case 0
                        MsgBox("Η μισθολογική περίοδος που δηλώσατε είναι λανθασμένη!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub
                End Select

                ' The year must be the previous, current or next calendar year by the system
                ' clock; if run in year Y, only Y-1, Y and Y+1 pass. The period and year only gate
                ' the add and are not written into the record.
                Select Case myyear
                    Case CStr(Now.AddYears(-1).Year), CStr(Now.Year), CStr(Now.AddYears(+1).Year)
                    Case Else

                        MsgBox("Η μισθολογική περίοδος που δηλώσατε είναι λανθασμένη!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                        Exit Sub

                End Select

                ' This is the only branch that trims DebitAccount before writing it.
                REcord = LTrim(RTrim(DebitAccount.Text)) & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text) & vbTab & ReasonFrom.Text

            Case "22"

                If CheckAccount(CreditAccount.Text, "Credit", sTransferType) = False Then
                    MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                If validateCheckDigit(CreditAccount.Text, "014") = False Then
                    MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                End If

                If CheckTEVE(DebitAccount.Text) = False Then
                    MsgBox("Ο Κωδικός εντολής πληρωμής OAEE είναι λανθασμένος", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                Else
                    ' The 12th character of DebitAccount sets the cap. Digits 1–6 allow at most
                    ' 5000, while 0, or any non-digit (Val gives 0), allows at most 50000. Digits
                    ' 7–9 add no cap here.
                    If (Val(Mid(DebitAccount.Text, 12, 1)) >= 1 And Val(Mid(DebitAccount.Text, 12, 1)) <= 6) Then
                        ' Val reads the raw, still unformatted text and stops at the first comma,
                        ' so "5000,99" is read as 5000 and passes the 5000 cap.
                        If (Val(Amount.Text) > 5000) Then
                            MsgBox("To ποσό πληρωμής δεν πρέπει να υπερβαίνει τα 5000 Ευρώ", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                            Exit Sub
                        End If
                    Else
                        If (Val(Mid(DebitAccount.Text, 12, 1)) = 0) Then
                            If (Val(Amount.Text) > 50000) Then
                                MsgBox("To ποσό πληρωμής δεν πρέπει να υπερβαίνει τα 50000 Ευρώ", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                sCheckDebit = checkammount(CreditAccount.Text, Amount.Text, 0)
                If sCheckDebit <> "OK" Then
                    MsgBox(sCheckDebit, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη")
                    Exit Sub
                Else
                    Amount.Text = Formatnum(Amount.Text)
                    Amount.Refresh()
                End If

                REcord = DebitAccount.Text & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text)

        End Select

        ' The limit is tested after all field checks, so a valid line is still refused once limit
        ' lines have been added. counter rises only after a successful add.
        If counter = limit Then
            MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Σφάλμα χρήστη!")
            Exit Sub
        End If

        ' The record and its amount are added in the same step, so each line keeps a matching
        ' position in AccountsFile and Amounts.
        AccountsFile.Items.Add(REcord)

        counter = counter + 1
        Amounts.Items.Add(Amount.Text)
        mnuSaveFileItemLike.Enabled = True
        DebitAccount.Text = ""
        Amount.Text = ""
        REMITTANCEtxt.Text = ""
        ' ReasonFrom is kept for types 21 and 04 so the next line reuses it. CreditAccount,
        ' ReasonTo and the period boxes are never cleared here.
        If sTransferType <> "21" And sTransferType <> "04" Then
            ReasonFrom.Text = ""
        End If
        ' FindTotals runs only after Amounts has gained the new entry, and FileSaved is then
        ' cleared so the added line counts as unsaved.
        FindTotals()
        FileSaved = False
        DebitAccount.Focus()

        Exit Sub

PROC_ERR:
        ' The error number and description come from the VB Err object set by the failing
        ' statement.
        MsgBox(CStr(Err.Number) & ":" & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Γενικό Σφάλμα!")

    End Sub

    ''' <summary>
    ''' Each typed character is passed through NumericOnlyAndComma as a character code. A result of
    ''' 0 suppresses the key; otherwise the returned code replaces the typed character.
    ''' </summary>
    Private Sub Amount_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Amount.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        KeyAscii = NumericOnlyAndComma(KeyAscii)
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

End Class
