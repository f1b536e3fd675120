' Shows the rows of a transfer file in the AccountsFile list and splits the selected row into
' editable fields. The constructor hides every top-level control tagged "hide", and
' ShowAllControls shows them again, sets FileSaved and calls handlestransfertype. On each
' selection, sTransferType picks the row layout: fixed-width account numbers, tab-delimited
' amounts and reasons, and remittance text at fixed offsets.
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class ShowFile
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    Public Sub New(ByVal papaki As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so the tagged controls exist before they are hidden; only
        ' direct children of the form are checked, not controls nested in containers.
        HideAllControls()
    End Sub
    Public Sub HideAllControls() 'this code hides all marked controls of the form
        Dim c As Control
        For Each c In Me.Controls

            Debug.Print(c.Name)
            If c.Tag = "hide" Then
                c.Visible = False
                ' Processes pending messages after each hide so the form repaints while the loop
                ' runs.
                System.Windows.Forms.Application.DoEvents()
            End If

        Next

    End Sub
    Public Sub ShowAllControls()
        Dim c As Control
        For Each c In Me.Controls

            If c.Tag = "hide" Then
                c.Visible = True
            End If

        Next
        FileSaved = True
        handlestransfertype()
    End Sub

    Public WithEvents Label2 As System.Windows.Forms.Label
#End Region

    Private Sub AccountsFile_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AccountsFile.SelectedIndexChanged
        Dim LookInCol1 As Integer, LookInCol2 As Integer, LookInCol3 As Integer, LookInCol4 As Integer
        Dim YouChoose As String

        If AccountsFile.SelectedIndex = -1 Then Exit Sub 'add/delete

        YouChoose = VB6.GetItemString(AccountsFile, AccountsFile.SelectedIndex)
        ' Shows the 1-based position against the total, e.g. the third of ten rows gives "3/10".
        lblnumofrows.Text = CStr(AccountsFile.SelectedIndex + 1) & "/" & AccountsFile.Items.Count
        Select Case sTransferType

            Case "00", "01", "02", "03"
                ' InStr returns the 1-based position of each tab, or 0 when there is none; with
                ' tabs at 28 and 41, the amount is Mid(YouChoose, 29, 12).
                LookInCol1 = InStr(1, YouChoose, vbTab)
                LookInCol2 = InStr(LookInCol1 + 1, YouChoose, vbTab)
                LookInCol3 = InStr(LookInCol2 + 1, YouChoose, vbTab)
                LookInCol4 = InStr(LookInCol3 + 1, YouChoose, vbTab)
                DebitAccount.Text = Mid(YouChoose, 1, 27)
                Amount.Text = LTrim(RTrim(Mid(YouChoose, LookInCol1 + 1, LookInCol2 - LookInCol1 - 1))) 'Amount
                ReasonFrom.Text = LTrim(RTrim(Mid(YouChoose, LookInCol2 + 1, LookInCol3 - LookInCol2 - 1)))
                ' With a fourth tab, the text after the third tab is the second reason line and
                ' the remittance text follows; without it, up to 20 characters after the third tab
                ' are the second reason line and there is no remittance text.
                If LookInCol4 > 0 Then 'if there is any second line of reason / remittance text
                    ReasonTo.Text = LTrim(RTrim(Mid(YouChoose, LookInCol3 + 1, LookInCol4 - LookInCol3 - 1)))
                    REMITTANCEtxt.Text = LTrim(RTrim(Mid(YouChoose, LookInCol4 + 1, 140)))
                Else
                    ReasonTo.Text = LTrim(RTrim(Mid(YouChoose, LookInCol3 + 1, 20)))
                    REMITTANCEtxt.Text = ""
                End If

            Case "04"
                LookInCol1 = InStr(1, YouChoose, vbTab)
                LookInCol2 = InStr(LookInCol1 + 1, YouChoose, vbTab)
                DebitAccount.Text = Mid(YouChoose, 1, 27)
                Amount.Text = LTrim(RTrim(Mid(YouChoose, LookInCol1 + 1, LookInCol2 - LookInCol1 - 1)))
                ReasonFrom.Text = LTrim(RTrim(Mid(YouChoose, LookInCol2 + 1, 20)))
                ' The remittance text starts 22 characters past the second tab, one character
                ' after the 20-character reason field ends.
                REMITTANCEtxt.Text = LTrim(RTrim(Mid(YouChoose, LookInCol2 + 22, 140)))
            Case "20"
                LookInCol1 = InStr(1, YouChoose, vbTab)
                ' Only the account and amount are set here, so the reason and remittance boxes
                ' keep the values of the previously selected row.
                DebitAccount.Text = Mid(YouChoose, 1, 9)
                Amount.Text = LTrim(RTrim(Mid(YouChoose, LookInCol1 + 1, 12))) ' amount

            Case "21"
                LookInCol1 = InStr(1, YouChoose, vbTab)
                LookInCol2 = InStr(LookInCol1 + 1, YouChoose, vbTab)
                DebitAccount.Text = Mid(YouChoose, 1, 9)
                Amount.Text = LTrim(RTrim(Mid(YouChoose, LookInCol1 + 1, LookInCol2 - LookInCol1 - 1)))
                ' The reason is only 10 characters, yet the remittance text still starts at the
                ' same offset, so the 11 characters between them are not shown.
                ReasonFrom.Text = LTrim(RTrim(Mid(YouChoose, LookInCol2 + 1, 10)))
                REMITTANCEtxt.Text = LTrim(RTrim(Mid(YouChoose, LookInCol2 + 22, 140)))
            Case "22"
                LookInCol1 = InStr(1, YouChoose, vbTab)
                ' This type uses a 13-character account number and, like "20", fixed 12 characters
                ' for the amount.
                DebitAccount.Text = Mid(YouChoose, 1, 13)
                Amount.Text = LTrim(RTrim(Mid(YouChoose, LookInCol1 + 1, 12)))
        End Select
    End Sub
End Class
