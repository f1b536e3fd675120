' Declares the controls of a Windows Forms window as public WithEvents fields: menu items, text
' boxes, combo boxes, list boxes, buttons, labels and two drawn lines. Because each field is
' WithEvents, handlers elsewhere in the class can attach to it with a Handles clause. If a field
' is assigned a new control, those handlers move to the new object and stop firing for the old
' one. Public access lets code outside the form reach every control directly.
Partial Class ShowFile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Menu entries are ToolStripMenuItem fields, so each raises its own Click event for
    ''' Handles-bound handlers.
    ''' </summary>
    Public WithEvents mnuOpenFileALPHALINEOtherSelectedDate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileAlphaline As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileFTPItemSalary As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileFTPItemSuppliers As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileFtp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuconvertfile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSaveFileItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSaveFileItemLike As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSaveFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpPdf As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelpedition As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuhelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExitfile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExitChoose As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents ReasonFrom As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Combo boxes whose selected text other code can read, with no binding declared here.
    ''' </summary>
    Public WithEvents cmbperiod As System.Windows.Forms.ComboBox
    Public WithEvents cmbyear As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' AccountsFile and Amounts are separate ListBox controls. Nothing in this declaration keeps
    ''' their items in step.
    ''' </summary>
    Public WithEvents AccountsFile As System.Windows.Forms.ListBox
    Public WithEvents AddToFile As System.Windows.Forms.Button
    Public WithEvents RemoveFromFile As System.Windows.Forms.Button
    Public WithEvents Change As System.Windows.Forms.Button
    ''' <summary>
    ''' cmdPrintText is a PictureBox, not a Button, so it responds through its Click event but has
    ''' no button behaviour such as AcceptButton or keyboard activation.
    ''' </summary>
    Public WithEvents cmdPrintText As System.Windows.Forms.PictureBox
    Public WithEvents Amounts As System.Windows.Forms.ListBox
    Public WithEvents Amount As System.Windows.Forms.TextBox
    Public WithEvents ReasonTo As System.Windows.Forms.TextBox
    Public WithEvents DebitAccount As System.Windows.Forms.TextBox
    Public WithEvents CreditAccount As System.Windows.Forms.TextBox
    Public WithEvents Lbmisthper As System.Windows.Forms.Label
    Public WithEvents Labeltochange2 As System.Windows.Forms.Label
    Public WithEvents Labeldate2 As System.Windows.Forms.Label
    Public WithEvents Labeldate1 As System.Windows.Forms.Label
    Public WithEvents Label9 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Total As System.Windows.Forms.Label
    Public WithEvents TotalAMount As System.Windows.Forms.Label
    Public WithEvents lblnumofrows As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' PowerPacks LineShape is not a Control and is drawn only when it sits in a ShapeContainer's
    ''' shapes collection.
    ''' </summary>
    Public WithEvents Line2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Public WithEvents LblFILENAME As System.Windows.Forms.Label
    Public WithEvents FileNameSaved As System.Windows.Forms.Label
    Public WithEvents Line1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents tittle As System.Windows.Forms.Label
    Public WithEvents Labeldate As System.Windows.Forms.Label
    Public WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents Labeltohide As System.Windows.Forms.Label
    Public WithEvents Labeltochange As System.Windows.Forms.Label
    Public WithEvents LabelToAccount As System.Windows.Forms.Label

    Public WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Hosts the PowerPacks shapes Line1 and Line2 on the form's surface.
    ''' </summary>
    Public WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
End Class
