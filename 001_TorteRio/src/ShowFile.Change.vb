' Edits the selected row of the AccountsFile list in place, after validating the form fields
' according to the current sTransferType. Each transfer type runs its own chain of checks,
' stopping at the first failure with a message box. If all checks pass, it builds a tab-separated
' row whose layout depends on the type. It then writes the row into AccountsFile and the
' normalized amount into Amounts at the same index, so the two lists stay aligned. Finally it
' recomputes totals through FindTotals and marks the file unsaved.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class ShowFile
	Inherits System.Windows.Forms.Form

	Private Sub Change_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Change.Click
		Dim ReasonCheck As String
		Dim AmountCheck As String
		Dim Check As String
		Dim OK As String
		
		' Any runtime error raised in this handler or in the helpers it calls lands in
		' ChangeError. If the error comes before the two SetItemString calls, the lists are left
		' as they were.
		On Error GoTo ChangeError
		
		Dim Line As Integer
		Dim Text As String
		
		Line = AccountsFile.SelectedIndex
		
		' A SelectedIndex of -1 means no row is selected, so there is nothing to replace.
		If AccountsFile.SelectedIndex = - 1 Then
			MsgBox("Πρέπει πρώτα να επιλέξετε την γραμμή που θέλετε να μεταβληθεί ", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Αποτυχημένη ενέργεια")
			Exit Sub
		End If
		
		
		' No message is shown here when CheckNulls returns False; the handler just stops.
		If CheckNulls() = False Then Exit Sub
		
		' The transfer type decides both which checks run and how the row text is laid out. A
		' value matching none of these cases runs no checks and builds no row text.
		Select Case sTransferType
			Case "00", "01", "02", "03", "04"
				'       DEI, OTE (Simple one way transfer )
				'       .... ( Multiple one way transfer
				OK = CheckAccountFromAndTo(CreditAccount.Text, DebitAccount.Text, 0)
				If OK <> "OK" Then
					MsgBox(OK, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				
				If validateCheckDigit(CreditAccount.Text, "014") = False Then
					MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				If validateCheckDigit(DebitAccount.Text, "014") = False Then
					MsgBox("Ο πιστούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				If CheckAccount(CreditAccount.Text, "Credit", sTransferType) = False Then
					MsgBox("Ο χρεούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				If CheckAccount(DebitAccount.Text, "Debit", sTransferType) = False Then
					MsgBox("Ο πιστούμενος λογαριασμός δεν είναι αποδεκτός", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				' The amount is checked against the credit account, and a non-"OK" result is the
				' message to display.
				AmountCheck = checkammount(CreditAccount.Text, Amount.Text, 0)
				If AmountCheck <> "OK" Then
					MsgBox(AmountCheck, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				
				' The amount is normalized before any row is built, and this normalized text is
				' what later goes into the Amounts list.
				Amount.Text = Formatnum(Amount.Text)
				Amount.Refresh()
				ReasonCheck = checkReason(ReasonFrom.Text, 0)
				If ReasonCheck <> "OK" Then
					MsgBox(ReasonCheck, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				' The amount is right-aligned in an 11-character column. For example, an
				' 8-character formatted amount gets 3 leading spaces. A longer amount makes Space
				' receive a negative count, which raises an error and lands in ChangeError.
				Text = DebitAccount.Text & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text)
				' Type "04" rows have four fields: account, amount, ReasonFrom padded to 20, and
				' remittance padded to 140. The other types also add ReasonTo before the
				' remittance.
				If sTransferType = "04" Then
					If Not IsDbNull(ReasonFrom.Text) AndAlso (LTrim(RTrim(ReasonFrom.Text)) <> "") Then
						' Padding keeps the reason columns fixed-width. A 5-character reason gets
						' 15 trailing spaces; a blank one becomes 20 spaces.
						Text = Text & vbTab & ReasonFrom.Text & Space(20 - Len(ReasonFrom.Text))
					Else 
						Text = Text & vbTab & Space(20)
					End If 
					
					If Not IsDbNull(REMITTANCEtxt.Text) AndAlso (LTrim(RTrim(REMITTANCEtxt.Text)) <> "") Then
						Text = Text & vbTab & REMITTANCEtxt.Text & Space(140 - Len(REMITTANCEtxt.Text))
					Else 
						Text = Text & vbTab & Space(140)
					End If 
				Else
					If Not IsDbNull(ReasonFrom.Text) AndAlso (LTrim(RTrim(ReasonFrom.Text)) <> "") Then
						Text = Text & vbTab & ReasonFrom.Text & Space(20 - Len(ReasonFrom.Text))
					Else 
						Text = Text & vbTab & Space(20)
					End If 
					' ReasonTo is checked only for these types. A failure here exits before
					' anything is written, even though Text is already partly built.
					ReasonCheck = checkReason(ReasonTo.Text, 0)
					If ReasonCheck <> "OK" Then
						MsgBox(ReasonCheck, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
						Exit Sub
					End If
					
					If Not IsDbNull(ReasonTo.Text) AndAlso (LTrim(RTrim(ReasonTo.Text)) <> "") Then
						Text = Text & vbTab & ReasonTo.Text & Space(20 - Len(ReasonTo.Text))
					Else 
						Text = Text & vbTab & Space(20)
					End If
					If Not IsDbNull(REMITTANCEtxt.Text) AndAlso (LTrim(RTrim(REMITTANCEtxt.Text)) <> "") Then
						Text = Text & vbTab & REMITTANCEtxt.Text & Space(140 - Len(REMITTANCEtxt.Text))
					Else 
						Text = Text & vbTab & Space(140)
					End If 
				End If 
			Case "20"
				'        AADE (Market tax )
				If validateCheckDigit(CreditAccount.Text, "014") = False Then
					MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				If CheckAFM(DebitAccount.Text) = False Then
					MsgBox("Το Α.Φ.Μ. είναι λανθασμένο!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				Check = checkammount(CreditAccount.Text, Amount.Text, 0)
				If Check <> "OK" Then
					MsgBox(Check, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				
				Amount.Text = Formatnum(Amount.Text)
				Amount.Refresh()
				Text = DebitAccount.Text & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text)
			Case "21"
				'        IKA 2 (Τμήμα Προεισπραχδόμενης Εισφοράς ΙΚΑ ΟΑΕΕ)
				If validateCheckDigit(CreditAccount.Text, "014") = False Then
					MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				If CheckAFM(DebitAccount.Text) = False Then
					MsgBox("Το Α.Φ.Μ. είναι λανθασμένο!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				Check = checkammount(CreditAccount.Text, Amount.Text, 0)
				If Check <> "OK" Then
					MsgBox(Check, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				
				Amount.Text = Formatnum(Amount.Text)
				Amount.Refresh()
				' ReasonFrom must pass checkAME and is appended unpadded as the row's last field.
				If checkAME(ReasonFrom.Text) = False Then
					MsgBox("Το A.M.E. είναι λανθασμένο!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				Dim Period As String
				Dim PeriodYear As Object
				Dim Year As String
				
				' resolve maps the chosen month text to a period. A result whose Val is 0 is
				' rejected.
				Period = resolve("month", LTrim(RTrim(cmbperiod.Text)))
				Year = LTrim(RTrim(cmbyear.Text))
				
				If Val(Period) = 0 Then
					MsgBox("Η μισθολογική περίοδος που δηλώσατε είναι λανθασμένη!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				' Only the previous, current or next calendar year by the system clock is
				' accepted.
				If Year <> CStr(Now.AddYears(- 1).Year) And Year <> CStr(Now.Year) And Year <> CStr(Now.AddYears(1).Year) Then
					MsgBox("Η μισθολογική περίοδος που δηλώσατε είναι λανθασμένη!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				PeriodYear = Period & Year
				' Unlike the other types, DebitAccount is trimmed before it goes into the row.
				Text = LTrim(RTrim(DebitAccount.Text)) & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text) & vbTab & ReasonFrom.Text
			Case "22"
				'           OAEE      (Test )
				If validateCheckDigit(CreditAccount.Text, "014") = False Then
					MsgBox("Ο χρεούμενος λογαριασμός είναι λανθασμένος", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				' For type "22", DebitAccount holds a payment-order code checked by CheckTEVE.
				If CheckTEVE(DebitAccount.Text) = False Then
					MsgBox("Ο Κωδικός εντολής πληρωμής OAEE είναι λανθασμένος", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				Check = checkammount(CreditAccount.Text, Amount.Text, 0)
				If Check <> "OK" Then
					MsgBox(Check, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη")
					Exit Sub
				End If
				
				Amount.Text = Formatnum(Amount.Text)
				Amount.Refresh()
				Text = DebitAccount.Text & vbTab & Space(11 - Len(Formatnum(Amount.Text))) & Formatnum(Amount.Text)
		End Select 
		
		' At limit records even an edit of an existing line is refused, and nothing has been
		' written to the lists yet.
		If counter = limit Then
			MsgBox("Δεν μπορείτε να εισάγετε πάνω από " & limit & " εγγραφές!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Σφάλμα χρήστη!")
			Exit Sub
		End If
		' Both lists are written at the same index so each row keeps its matching amount.
		' FindTotals runs afterwards so the totals reflect the replaced amount.
		Microsoft.VisualBasic.Compatibility.VB6.SetItemString((AccountsFile), AccountsFile.SelectedIndex, Text)
		Microsoft.VisualBasic.Compatibility.VB6.SetItemString((Amounts), AccountsFile.SelectedIndex, Amount.Text)
		FindTotals()
		' Only these fields are cleared, so CreditAccount and ReasonFrom carry over to the next
		' edit.
		DebitAccount.Text = ""
		ReasonTo.Text = ""
		Amount.Text = ""
		REMITTANCEtxt.Text = ""
		FileSaved = False
		MsgBox("Επιτυχημένη μεταβολή!", MsgBoxStyle.Information, "Επιτυχημένη ενέργεια")
		Exit Sub
		
		
ChangeError: 
		' Shows the error number and description.
		MsgBox(Err.Number & ":" & Err.Description, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Γενικό Σφάλμα!")
		Exit Sub
	End Sub
End Class
