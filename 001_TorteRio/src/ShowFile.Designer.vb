Partial Class ShowFile
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShowFile))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.Line2 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.Line1 = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip
        Me.mnuCreateFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemSalary = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemSuppliers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemOtherDirect = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemSelectedTransfers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemTEBE = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemIKA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCreateFileItemFPA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemSalary = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemSuppliers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemOtherDirect = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemSelectedDate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemTEBE = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemIKA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileItemFPA = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuconvertfile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileAlphaline = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileALPHALINEItemSalary = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileALPHALINEItemSuppliers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileALPHALINEOtherDirect = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileALPHALINEOtherSelectedDate = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileFtp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileFTPItemSalary = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpenFileFTPItemSuppliers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveFileItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveFileItemLike = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuhelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpPdf = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpedition = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExitChoose = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExitfile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.ReasonFrom = New System.Windows.Forms.TextBox
        Me.cmbperiod = New System.Windows.Forms.ComboBox
        Me.cmbyear = New System.Windows.Forms.ComboBox
        Me.AccountsFile = New System.Windows.Forms.ListBox
        Me.AddToFile = New System.Windows.Forms.Button
        Me.RemoveFromFile = New System.Windows.Forms.Button
        Me.Change = New System.Windows.Forms.Button
        Me.CommonDialog2Print = New System.Windows.Forms.PrintDialog
        Me.cmdPrintText = New System.Windows.Forms.PictureBox
        Me.Amounts = New System.Windows.Forms.ListBox
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
        Me.Amount = New System.Windows.Forms.TextBox
        Me.ReasonTo = New System.Windows.Forms.TextBox
        Me.DebitAccount = New System.Windows.Forms.TextBox
        Me.CreditAccount = New System.Windows.Forms.TextBox
        Me.Lbmisthper = New System.Windows.Forms.Label
        Me.Labeltochange2 = New System.Windows.Forms.Label
        Me.Labeldate2 = New System.Windows.Forms.Label
        Me.Labeldate1 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Total = New System.Windows.Forms.Label
        Me.TotalAMount = New System.Windows.Forms.Label
        Me.lblnumofrows = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.LblFILENAME = New System.Windows.Forms.Label
        Me.FileNameSaved = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.tittle = New System.Windows.Forms.Label
        Me.Labeldate = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Labeltohide = New System.Windows.Forms.Label
        Me.Labeltochange = New System.Windows.Forms.Label
        Me.LabelToAccount = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.TransferDate = New System.Windows.Forms.DateTimePicker
        Me.REMITTANCEtxt = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.TextBox1 = New System.Windows.Forms.RichTextBox
        Me.MainMenu1.SuspendLayout()
        CType(Me.cmdPrintText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.Line2, Me.Line1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(874, 609)
        Me.ShapeContainer1.TabIndex = 36
        Me.ShapeContainer1.TabStop = False
        '
        'Line2
        '
        Me.Line2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Line2.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line2.Name = "Line2"
        Me.Line2.Tag = "hide"
        Me.Line2.X1 = 8
        Me.Line2.X2 = 865
        Me.Line2.Y1 = 141
        Me.Line2.Y2 = 141
        '
        'Line1
        '
        Me.Line1.BorderColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Name = "Line1"
        Me.Line1.X1 = 0
        Me.Line1.X2 = 648
        Me.Line1.Y1 = 0
        Me.Line1.Y2 = 0
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCreateFile, Me.mnuOpenFile, Me.mnuconvertfile, Me.mnuSaveFile, Me.mnuhelp, Me.mnuExitChoose})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.MainMenu1.Size = New System.Drawing.Size(874, 24)
        Me.MainMenu1.TabIndex = 37
        '
        'mnuCreateFile
        '
        Me.mnuCreateFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCreateFileItemSalary, Me.mnuCreateFileItemSuppliers, Me.mnuCreateFileItemOtherDirect, Me.mnuCreateFileItemSelectedTransfers, Me.mnuCreateFileItemTEBE, Me.mnuCreateFileItemIKA, Me.mnuCreateFileItemFPA})
        Me.mnuCreateFile.Name = "mnuCreateFile"
        Me.mnuCreateFile.Size = New System.Drawing.Size(112, 20)
        Me.mnuCreateFile.Text = "Δημιουργία αρχείου"
        '
        'mnuCreateFileItemSalary
        '
        Me.mnuCreateFileItemSalary.Name = "mnuCreateFileItemSalary"
        Me.mnuCreateFileItemSalary.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemSalary.Text = "Μισθοδοσίας"
        '
        'mnuCreateFileItemSuppliers
        '
        Me.mnuCreateFileItemSuppliers.Name = "mnuCreateFileItemSuppliers"
        Me.mnuCreateFileItemSuppliers.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemSuppliers.Text = "Πληρωμής προμηθευτών"
        '
        'mnuCreateFileItemOtherDirect
        '
        Me.mnuCreateFileItemOtherDirect.Name = "mnuCreateFileItemOtherDirect"
        Me.mnuCreateFileItemOtherDirect.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemOtherDirect.Text = "Λοιπών μεταφορών"
        '
        'mnuCreateFileItemSelectedTransfers
        '
        Me.mnuCreateFileItemSelectedTransfers.Enabled = False
        Me.mnuCreateFileItemSelectedTransfers.Name = "mnuCreateFileItemSelectedTransfers"
        Me.mnuCreateFileItemSelectedTransfers.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemSelectedTransfers.Text = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
        Me.mnuCreateFileItemSelectedTransfers.Visible = False
        '
        'mnuCreateFileItemTEBE
        '
        Me.mnuCreateFileItemTEBE.Name = "mnuCreateFileItemTEBE"
        Me.mnuCreateFileItemTEBE.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemTEBE.Text = "Ο.Α.Ε.Ε. (Τ.Ε.Β.Ε. - Τ.Α.Ε. - Τ.Σ.Α.)"
        Me.mnuCreateFileItemTEBE.Visible = False
        '
        'mnuCreateFileItemIKA
        '
        Me.mnuCreateFileItemIKA.Name = "mnuCreateFileItemIKA"
        Me.mnuCreateFileItemIKA.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemIKA.Text = "IKA"
        Me.mnuCreateFileItemIKA.Visible = False
        '
        'mnuCreateFileItemFPA
        '
        Me.mnuCreateFileItemFPA.Name = "mnuCreateFileItemFPA"
        Me.mnuCreateFileItemFPA.Size = New System.Drawing.Size(307, 22)
        Me.mnuCreateFileItemFPA.Text = "ΦΠΑ"
        Me.mnuCreateFileItemFPA.Visible = False
        '
        'mnuOpenFile
        '
        Me.mnuOpenFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenFileItemSalary, Me.mnuOpenFileItemSuppliers, Me.mnuOpenFileItemOtherDirect, Me.mnuOpenFileItemSelectedDate, Me.mnuOpenFileItemTEBE, Me.mnuOpenFileItemIKA, Me.mnuOpenFileItemFPA})
        Me.mnuOpenFile.Name = "mnuOpenFile"
        Me.mnuOpenFile.Size = New System.Drawing.Size(101, 20)
        Me.mnuOpenFile.Text = "'Ανοιγμα Αρχείου"
        '
        'mnuOpenFileItemSalary
        '
        Me.mnuOpenFileItemSalary.Name = "mnuOpenFileItemSalary"
        Me.mnuOpenFileItemSalary.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemSalary.Text = "Μισθοδοσίας"
        '
        'mnuOpenFileItemSuppliers
        '
        Me.mnuOpenFileItemSuppliers.Name = "mnuOpenFileItemSuppliers"
        Me.mnuOpenFileItemSuppliers.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemSuppliers.Text = "Πληρωμής προμηθευτών"
        '
        'mnuOpenFileItemOtherDirect
        '
        Me.mnuOpenFileItemOtherDirect.Name = "mnuOpenFileItemOtherDirect"
        Me.mnuOpenFileItemOtherDirect.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemOtherDirect.Text = "Λοιπών μεταφορών"
        '
        'mnuOpenFileItemSelectedDate
        '
        Me.mnuOpenFileItemSelectedDate.Name = "mnuOpenFileItemSelectedDate"
        Me.mnuOpenFileItemSelectedDate.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemSelectedDate.Text = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
        '
        'mnuOpenFileItemTEBE
        '
        Me.mnuOpenFileItemTEBE.Name = "mnuOpenFileItemTEBE"
        Me.mnuOpenFileItemTEBE.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemTEBE.Text = "Ο.Α.Ε.Ε. (Τ.Ε.Β.Ε. - Τ.Α.Ε. - Τ.Σ.Α.)"
        Me.mnuOpenFileItemTEBE.Visible = False
        '
        'mnuOpenFileItemIKA
        '
        Me.mnuOpenFileItemIKA.Name = "mnuOpenFileItemIKA"
        Me.mnuOpenFileItemIKA.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemIKA.Text = "IKA"
        Me.mnuOpenFileItemIKA.Visible = False
        '
        'mnuOpenFileItemFPA
        '
        Me.mnuOpenFileItemFPA.Name = "mnuOpenFileItemFPA"
        Me.mnuOpenFileItemFPA.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileItemFPA.Text = "ΦΠΑ"
        Me.mnuOpenFileItemFPA.Visible = False
        '
        'mnuconvertfile
        '
        Me.mnuconvertfile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileAlphaline, Me.mnuFileFtp})
        Me.mnuconvertfile.Name = "mnuconvertfile"
        Me.mnuconvertfile.Size = New System.Drawing.Size(93, 20)
        Me.mnuconvertfile.Text = "Μετατροπή από"
        '
        'mnuFileAlphaline
        '
        Me.mnuFileAlphaline.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenFileALPHALINEItemSalary, Me.mnuOpenFileALPHALINEItemSuppliers, Me.mnuOpenFileALPHALINEOtherDirect, Me.mnuOpenFileALPHALINEOtherSelectedDate})
        Me.mnuFileAlphaline.Name = "mnuFileAlphaline"
        Me.mnuFileAlphaline.Size = New System.Drawing.Size(234, 22)
        Me.mnuFileAlphaline.Text = "Αρχείο μεταφορών Alphaline..."
        '
        'mnuOpenFileALPHALINEItemSalary
        '
        Me.mnuOpenFileALPHALINEItemSalary.Name = "mnuOpenFileALPHALINEItemSalary"
        Me.mnuOpenFileALPHALINEItemSalary.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileALPHALINEItemSalary.Text = "Μισθοδοσίας"
        '
        'mnuOpenFileALPHALINEItemSuppliers
        '
        Me.mnuOpenFileALPHALINEItemSuppliers.Name = "mnuOpenFileALPHALINEItemSuppliers"
        Me.mnuOpenFileALPHALINEItemSuppliers.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileALPHALINEItemSuppliers.Text = "Πληρωμής προμηθευτών"
        '
        'mnuOpenFileALPHALINEOtherDirect
        '
        Me.mnuOpenFileALPHALINEOtherDirect.Name = "mnuOpenFileALPHALINEOtherDirect"
        Me.mnuOpenFileALPHALINEOtherDirect.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileALPHALINEOtherDirect.Text = "Λοιπών άμεσων μεταφορών"
        '
        'mnuOpenFileALPHALINEOtherSelectedDate
        '
        Me.mnuOpenFileALPHALINEOtherSelectedDate.Name = "mnuOpenFileALPHALINEOtherSelectedDate"
        Me.mnuOpenFileALPHALINEOtherSelectedDate.Size = New System.Drawing.Size(307, 22)
        Me.mnuOpenFileALPHALINEOtherSelectedDate.Text = "Λοιπών μεταφορών σε επιλεγμένη ημερομηνία"
        '
        'mnuFileFtp
        '
        Me.mnuFileFtp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenFileFTPItemSalary, Me.mnuOpenFileFTPItemSuppliers})
        Me.mnuFileFtp.Name = "mnuFileFtp"
        Me.mnuFileFtp.Size = New System.Drawing.Size(234, 22)
        Me.mnuFileFtp.Text = "Αρχείο δισκέτας..."
        '
        'mnuOpenFileFTPItemSalary
        '
        Me.mnuOpenFileFTPItemSalary.Name = "mnuOpenFileFTPItemSalary"
        Me.mnuOpenFileFTPItemSalary.Size = New System.Drawing.Size(204, 22)
        Me.mnuOpenFileFTPItemSalary.Text = "Μισθοδοσίας"
        '
        'mnuOpenFileFTPItemSuppliers
        '
        Me.mnuOpenFileFTPItemSuppliers.Name = "mnuOpenFileFTPItemSuppliers"
        Me.mnuOpenFileFTPItemSuppliers.Size = New System.Drawing.Size(204, 22)
        Me.mnuOpenFileFTPItemSuppliers.Text = "Πληρωμής προμηθευτών"
        '
        'mnuSaveFile
        '
        Me.mnuSaveFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSaveFileItem, Me.mnuSaveFileItemLike})
        Me.mnuSaveFile.Name = "mnuSaveFile"
        Me.mnuSaveFile.Size = New System.Drawing.Size(120, 20)
        Me.mnuSaveFile.Text = "Αποθήκευση Αρχείου"
        '
        'mnuSaveFileItem
        '
        Me.mnuSaveFileItem.Name = "mnuSaveFileItem"
        Me.mnuSaveFileItem.Size = New System.Drawing.Size(173, 22)
        Me.mnuSaveFileItem.Text = "Αποθήκευση"
        '
        'mnuSaveFileItemLike
        '
        Me.mnuSaveFileItemLike.Name = "mnuSaveFileItemLike"
        Me.mnuSaveFileItemLike.Size = New System.Drawing.Size(173, 22)
        Me.mnuSaveFileItemLike.Text = "Αποθήκευση ως..."
        '
        'mnuhelp
        '
        Me.mnuhelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpPdf, Me.mnuHelpedition})
        Me.mnuhelp.Name = "mnuhelp"
        Me.mnuhelp.Size = New System.Drawing.Size(56, 20)
        Me.mnuhelp.Text = "Βοήθεια"
        '
        'mnuHelpPdf
        '
        Me.mnuHelpPdf.Name = "mnuHelpPdf"
        Me.mnuHelpPdf.Size = New System.Drawing.Size(161, 22)
        Me.mnuHelpPdf.Text = "Οδηγίες χρήσης"
        '
        'mnuHelpedition
        '
        Me.mnuHelpedition.Name = "mnuHelpedition"
        Me.mnuHelpedition.Size = New System.Drawing.Size(161, 22)
        Me.mnuHelpedition.Text = "'Εκδοση"
        '
        'mnuExitChoose
        '
        Me.mnuExitChoose.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExitfile, Me.mnuExit})
        Me.mnuExitChoose.Name = "mnuExitChoose"
        Me.mnuExitChoose.Size = New System.Drawing.Size(55, 20)
        Me.mnuExitChoose.Text = "Έξοδος"
        '
        'mnuExitfile
        '
        Me.mnuExitfile.Name = "mnuExitfile"
        Me.mnuExitfile.Size = New System.Drawing.Size(214, 22)
        Me.mnuExitfile.Text = "Κλείσιμο αρχείου"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(214, 22)
        Me.mnuExit.Text = "Έξοδος από την εφαρμογή"
        '
        'ReasonFrom
        '
        Me.ReasonFrom.AcceptsReturn = True
        Me.ReasonFrom.BackColor = System.Drawing.SystemColors.Window
        Me.ReasonFrom.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ReasonFrom.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ReasonFrom.Location = New System.Drawing.Point(166, 237)
        Me.ReasonFrom.MaxLength = 20
        Me.ReasonFrom.Name = "ReasonFrom"
        Me.ReasonFrom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReasonFrom.Size = New System.Drawing.Size(204, 20)
        Me.ReasonFrom.TabIndex = 34
        Me.ReasonFrom.Tag = "hide"
        '
        'cmbperiod
        '
        Me.cmbperiod.BackColor = System.Drawing.SystemColors.Window
        Me.cmbperiod.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbperiod.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbperiod.Location = New System.Drawing.Point(378, 87)
        Me.cmbperiod.Name = "cmbperiod"
        Me.cmbperiod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbperiod.Size = New System.Drawing.Size(138, 21)
        Me.cmbperiod.TabIndex = 33
        Me.cmbperiod.Tag = ""
        Me.cmbperiod.Visible = False
        '
        'cmbyear
        '
        Me.cmbyear.BackColor = System.Drawing.SystemColors.Window
        Me.cmbyear.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbyear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbyear.Location = New System.Drawing.Point(517, 87)
        Me.cmbyear.Name = "cmbyear"
        Me.cmbyear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbyear.Size = New System.Drawing.Size(62, 21)
        Me.cmbyear.TabIndex = 32
        Me.cmbyear.Tag = ""
        Me.cmbyear.Visible = False
        '
        'AccountsFile
        '
        Me.AccountsFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AccountsFile.BackColor = System.Drawing.SystemColors.Window
        Me.AccountsFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.AccountsFile.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.AccountsFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.AccountsFile.HorizontalScrollbar = True
        Me.AccountsFile.ItemHeight = 15
        Me.AccountsFile.Location = New System.Drawing.Point(9, 365)
        Me.AccountsFile.Name = "AccountsFile"
        Me.AccountsFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccountsFile.Size = New System.Drawing.Size(858, 154)
        Me.AccountsFile.TabIndex = 21
        Me.AccountsFile.Tag = "hide"
        '
        'AddToFile
        '
        Me.AddToFile.BackColor = System.Drawing.SystemColors.Control
        Me.AddToFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AddToFile.Location = New System.Drawing.Point(497, 208)
        Me.AddToFile.Name = "AddToFile"
        Me.AddToFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AddToFile.Size = New System.Drawing.Size(73, 25)
        Me.AddToFile.TabIndex = 20
        Me.AddToFile.Tag = "hide"
        Me.AddToFile.Text = "Προσθήκη"
        Me.AddToFile.UseVisualStyleBackColor = False
        '
        'RemoveFromFile
        '
        Me.RemoveFromFile.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveFromFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RemoveFromFile.Location = New System.Drawing.Point(497, 232)
        Me.RemoveFromFile.Name = "RemoveFromFile"
        Me.RemoveFromFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RemoveFromFile.Size = New System.Drawing.Size(73, 25)
        Me.RemoveFromFile.TabIndex = 19
        Me.RemoveFromFile.TabStop = False
        Me.RemoveFromFile.Tag = "hide"
        Me.RemoveFromFile.Text = "Διαγραφή"
        Me.RemoveFromFile.UseVisualStyleBackColor = False
        '
        'Change
        '
        Me.Change.BackColor = System.Drawing.SystemColors.Control
        Me.Change.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Change.Location = New System.Drawing.Point(497, 256)
        Me.Change.Name = "Change"
        Me.Change.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Change.Size = New System.Drawing.Size(73, 25)
        Me.Change.TabIndex = 18
        Me.Change.TabStop = False
        Me.Change.Tag = "hide"
        Me.Change.Text = "Μεταβολή"
        Me.Change.UseVisualStyleBackColor = False
        '
        'cmdPrintText
        '
        Me.cmdPrintText.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPrintText.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmdPrintText.Image = CType(resources.GetObject("cmdPrintText.Image"), System.Drawing.Image)
        Me.cmdPrintText.Location = New System.Drawing.Point(497, 557)
        Me.cmdPrintText.Name = "cmdPrintText"
        Me.cmdPrintText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPrintText.Size = New System.Drawing.Size(73, 49)
        Me.cmdPrintText.TabIndex = 15
        Me.cmdPrintText.TabStop = False
        Me.cmdPrintText.Tag = "hide"
        '
        'Amounts
        '
        Me.Amounts.BackColor = System.Drawing.SystemColors.Window
        Me.Amounts.Cursor = System.Windows.Forms.Cursors.Default
        Me.Amounts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Amounts.Location = New System.Drawing.Point(752, 237)
        Me.Amounts.Name = "Amounts"
        Me.Amounts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Amounts.Size = New System.Drawing.Size(25, 121)
        Me.Amounts.TabIndex = 14
        Me.Amounts.Visible = False
        '
        'Amount
        '
        Me.Amount.AcceptsReturn = True
        Me.Amount.BackColor = System.Drawing.SystemColors.Window
        Me.Amount.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Amount.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Amount.Location = New System.Drawing.Point(166, 215)
        Me.Amount.MaxLength = 11
        Me.Amount.Name = "Amount"
        Me.Amount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Amount.Size = New System.Drawing.Size(105, 20)
        Me.Amount.TabIndex = 3
        Me.Amount.Tag = "hide"
        Me.Amount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ReasonTo
        '
        Me.ReasonTo.AcceptsReturn = True
        Me.ReasonTo.BackColor = System.Drawing.SystemColors.Window
        Me.ReasonTo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ReasonTo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ReasonTo.Location = New System.Drawing.Point(166, 259)
        Me.ReasonTo.MaxLength = 20
        Me.ReasonTo.Name = "ReasonTo"
        Me.ReasonTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReasonTo.Size = New System.Drawing.Size(204, 20)
        Me.ReasonTo.TabIndex = 4
        Me.ReasonTo.Tag = "hide"
        '
        'DebitAccount
        '
        Me.DebitAccount.AcceptsReturn = True
        Me.DebitAccount.BackColor = System.Drawing.SystemColors.Window
        Me.DebitAccount.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.DebitAccount.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DebitAccount.Location = New System.Drawing.Point(166, 193)
        Me.DebitAccount.MaxLength = 15
        Me.DebitAccount.Name = "DebitAccount"
        Me.DebitAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DebitAccount.Size = New System.Drawing.Size(185, 20)
        Me.DebitAccount.TabIndex = 2
        Me.DebitAccount.Tag = "hide"
        '
        'CreditAccount
        '
        Me.CreditAccount.AcceptsReturn = True
        Me.CreditAccount.BackColor = System.Drawing.SystemColors.Window
        Me.CreditAccount.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CreditAccount.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CreditAccount.Location = New System.Drawing.Point(166, 47)
        Me.CreditAccount.MaxLength = 27
        Me.CreditAccount.Name = "CreditAccount"
        Me.CreditAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CreditAccount.Size = New System.Drawing.Size(185, 20)
        Me.CreditAccount.TabIndex = 0
        Me.CreditAccount.Tag = "hide"
        '
        'Lbmisthper
        '
        Me.Lbmisthper.AutoSize = True
        Me.Lbmisthper.BackColor = System.Drawing.SystemColors.Control
        Me.Lbmisthper.Cursor = System.Windows.Forms.Cursors.Default
        Me.Lbmisthper.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Lbmisthper.Location = New System.Drawing.Point(286, 90)
        Me.Lbmisthper.Name = "Lbmisthper"
        Me.Lbmisthper.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Lbmisthper.Size = New System.Drawing.Size(86, 13)
        Me.Lbmisthper.TabIndex = 35
        Me.Lbmisthper.Tag = ""
        Me.Lbmisthper.Text = "Μισθ. Περίοδος:"
        Me.Lbmisthper.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Lbmisthper.Visible = False
        '
        'Labeltochange2
        '
        Me.Labeltochange2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Labeltochange2.BackColor = System.Drawing.SystemColors.Control
        Me.Labeltochange2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Labeltochange2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Labeltochange2.Location = New System.Drawing.Point(215, 267)
        Me.Labeltochange2.Name = "Labeltochange2"
        Me.Labeltochange2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Labeltochange2.Size = New System.Drawing.Size(76, 14)
        Me.Labeltochange2.TabIndex = 31
        Me.Labeltochange2.Tag = "hide"
        Me.Labeltochange2.Text = "και δικαιούχο:"
        Me.Labeltochange2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Labeltochange2.Visible = False
        '
        'Labeldate2
        '
        Me.Labeldate2.AutoSize = True
        Me.Labeldate2.BackColor = System.Drawing.SystemColors.Control
        Me.Labeldate2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Labeldate2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Labeldate2.Location = New System.Drawing.Point(83, 152)
        Me.Labeldate2.Name = "Labeldate2"
        Me.Labeldate2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Labeldate2.Size = New System.Drawing.Size(439, 13)
        Me.Labeldate2.TabIndex = 30
        Me.Labeldate2.Tag = "hide"
        Me.Labeldate2.Text = "οι μεταφορές/πληρωμές που περιέχει το αρχείο θα εκτελεστούν την ίδια ημερομηνία."
        '
        'Labeldate1
        '
        Me.Labeldate1.AutoSize = True
        Me.Labeldate1.BackColor = System.Drawing.SystemColors.Control
        Me.Labeldate1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Labeldate1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Labeldate1.Location = New System.Drawing.Point(56, 152)
        Me.Labeldate1.Name = "Labeldate1"
        Me.Labeldate1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Labeldate1.Size = New System.Drawing.Size(33, 13)
        Me.Labeldate1.TabIndex = 29
        Me.Labeldate1.Tag = "hide"
        Me.Labeldate1.Text = "'Ολες"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(279, 70)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label9.Size = New System.Drawing.Size(251, 13)
        Me.Label9.TabIndex = 28
        Me.Label9.Tag = "hide"
        Me.Label9.Text = "οι μεταφορές/πληρωμές που περιέχει το αρχείο."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(251, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(30, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Tag = "hide"
        Me.Label6.Text = "όλες"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(64, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(189, 13)
        Me.Label4.TabIndex = 26
        Me.Label4.Tag = "hide"
        Me.Label4.Text = "Από τον λογαριασμό αυτό θα γίνουν"
        '
        'Total
        '
        Me.Total.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Total.AutoSize = True
        Me.Total.BackColor = System.Drawing.SystemColors.Control
        Me.Total.Cursor = System.Windows.Forms.Cursors.Default
        Me.Total.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Total.Location = New System.Drawing.Point(414, 567)
        Me.Total.Name = "Total"
        Me.Total.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Total.Size = New System.Drawing.Size(13, 13)
        Me.Total.TabIndex = 25
        Me.Total.Tag = "hide"
        Me.Total.Text = "0"
        '
        'TotalAMount
        '
        Me.TotalAMount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TotalAMount.AutoSize = True
        Me.TotalAMount.BackColor = System.Drawing.SystemColors.Control
        Me.TotalAMount.Cursor = System.Windows.Forms.Cursors.Default
        Me.TotalAMount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TotalAMount.Location = New System.Drawing.Point(112, 567)
        Me.TotalAMount.Name = "TotalAMount"
        Me.TotalAMount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TotalAMount.Size = New System.Drawing.Size(13, 13)
        Me.TotalAMount.TabIndex = 24
        Me.TotalAMount.Tag = "hide"
        Me.TotalAMount.Text = "0"
        '
        'lblnumofrows
        '
        Me.lblnumofrows.AutoSize = True
        Me.lblnumofrows.BackColor = System.Drawing.SystemColors.Control
        Me.lblnumofrows.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblnumofrows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblnumofrows.Location = New System.Drawing.Point(490, 177)
        Me.lblnumofrows.Name = "lblnumofrows"
        Me.lblnumofrows.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblnumofrows.Size = New System.Drawing.Size(0, 13)
        Me.lblnumofrows.TabIndex = 23
        Me.lblnumofrows.Tag = "hide"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(371, 177)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 22
        Me.Label3.Tag = "hide"
        Me.Label3.Text = "Αριθμός εγγραφής:"
        '
        'LblFILENAME
        '
        Me.LblFILENAME.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblFILENAME.BackColor = System.Drawing.SystemColors.Control
        Me.LblFILENAME.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblFILENAME.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblFILENAME.Location = New System.Drawing.Point(9, 522)
        Me.LblFILENAME.Name = "LblFILENAME"
        Me.LblFILENAME.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblFILENAME.Size = New System.Drawing.Size(100, 17)
        Me.LblFILENAME.TabIndex = 17
        Me.LblFILENAME.Tag = "hide"
        Me.LblFILENAME.Text = "'Ονομα Αρχείου:"
        '
        'FileNameSaved
        '
        Me.FileNameSaved.BackColor = System.Drawing.SystemColors.Control
        Me.FileNameSaved.Cursor = System.Windows.Forms.Cursors.Default
        Me.FileNameSaved.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FileNameSaved.Location = New System.Drawing.Point(110, 522)
        Me.FileNameSaved.Name = "FileNameSaved"
        Me.FileNameSaved.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FileNameSaved.Size = New System.Drawing.Size(377, 43)
        Me.FileNameSaved.TabIndex = 16
        Me.FileNameSaved.Tag = "hide"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(295, 567)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(121, 17)
        Me.Label8.TabIndex = 13
        Me.Label8.Tag = "hide"
        Me.Label8.Text = "Σύνολο Εγγραφών:"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(9, 567)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(105, 17)
        Me.Label7.TabIndex = 12
        Me.Label7.Tag = "hide"
        Me.Label7.Text = "Συνολικό Ποσό:"
        '
        'tittle
        '
        Me.tittle.AutoSize = True
        Me.tittle.BackColor = System.Drawing.Color.Transparent
        Me.tittle.Cursor = System.Windows.Forms.Cursors.Default
        Me.tittle.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.tittle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tittle.Location = New System.Drawing.Point(12, 344)
        Me.tittle.Name = "tittle"
        Me.tittle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tittle.Size = New System.Drawing.Size(0, 14)
        Me.tittle.TabIndex = 11
        Me.tittle.Tag = "hide"
        '
        'Labeldate
        '
        Me.Labeldate.AutoSize = True
        Me.Labeldate.BackColor = System.Drawing.SystemColors.Control
        Me.Labeldate.Cursor = System.Windows.Forms.Cursors.Default
        Me.Labeldate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Labeldate.Location = New System.Drawing.Point(53, 90)
        Me.Labeldate.Name = "Labeldate"
        Me.Labeldate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Labeldate.Size = New System.Drawing.Size(107, 13)
        Me.Labeldate.TabIndex = 10
        Me.Labeldate.Tag = ""
        Me.Labeldate.Text = "Ημ/νία Μεταφοράς:"
        Me.Labeldate.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.Labeldate.Visible = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(124, 215)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(36, 17)
        Me.Label5.TabIndex = 9
        Me.Label5.Tag = "hide"
        Me.Label5.Text = "Πoσό:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Labeltohide
        '
        Me.Labeltohide.BackColor = System.Drawing.SystemColors.Control
        Me.Labeltohide.Cursor = System.Windows.Forms.Cursors.Default
        Me.Labeltohide.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Labeltohide.Location = New System.Drawing.Point(27, 262)
        Me.Labeltohide.Name = "Labeltohide"
        Me.Labeltohide.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Labeltohide.Size = New System.Drawing.Size(132, 13)
        Me.Labeltohide.TabIndex = 8
        Me.Labeltohide.Tag = "hide"
        Me.Labeltohide.Text = "Αιτιολογία για δικαιούχο:"
        Me.Labeltohide.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Labeltochange
        '
        Me.Labeltochange.BackColor = System.Drawing.SystemColors.Control
        Me.Labeltochange.Cursor = System.Windows.Forms.Cursors.Default
        Me.Labeltochange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Labeltochange.Location = New System.Drawing.Point(27, 237)
        Me.Labeltochange.Name = "Labeltochange"
        Me.Labeltochange.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Labeltochange.Size = New System.Drawing.Size(133, 13)
        Me.Labeltochange.TabIndex = 7
        Me.Labeltochange.Tag = "hide"
        Me.Labeltochange.Text = "Αιτιολογία για καταθέτη:"
        Me.Labeltochange.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelToAccount
        '
        Me.LabelToAccount.BackColor = System.Drawing.SystemColors.Control
        Me.LabelToAccount.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelToAccount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelToAccount.Location = New System.Drawing.Point(53, 196)
        Me.LabelToAccount.Name = "LabelToAccount"
        Me.LabelToAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelToAccount.Size = New System.Drawing.Size(108, 13)
        Me.LabelToAccount.TabIndex = 6
        Me.LabelToAccount.Tag = "hide"
        Me.LabelToAccount.Text = "Σε λογαριασμό:"
        Me.LabelToAccount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(69, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Tag = "hide"
        Me.Label1.Text = "Από λογαριασμό:"
        '
        'TransferDate
        '
        Me.TransferDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.TransferDate.Location = New System.Drawing.Point(165, 86)
        Me.TransferDate.MinDate = New Date(1999, 1, 1, 0, 0, 0, 0)
        Me.TransferDate.Name = "TransferDate"
        Me.TransferDate.Size = New System.Drawing.Size(115, 20)
        Me.TransferDate.TabIndex = 38
        Me.TransferDate.Tag = ""
        Me.TransferDate.Visible = False
        '
        'REMITTANCEtxt
        '
        Me.REMITTANCEtxt.Location = New System.Drawing.Point(165, 287)
        Me.REMITTANCEtxt.MaxLength = 140
        Me.REMITTANCEtxt.Multiline = True
        Me.REMITTANCEtxt.Name = "REMITTANCEtxt"
        Me.REMITTANCEtxt.Size = New System.Drawing.Size(567, 46)
        Me.REMITTANCEtxt.TabIndex = 39
        Me.REMITTANCEtxt.Tag = "hide"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(27, 287)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(132, 13)
        Me.Label2.TabIndex = 40
        Me.Label2.Tag = "hide"
        Me.Label2.Text = "Μήνυμα προς δικαιούχο :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PrintDocument1
        '
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Consolas", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(517, 529)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(197, 10)
        Me.TextBox1.TabIndex = 41
        Me.TextBox1.Text = ""
        Me.TextBox1.Visible = False
        '
        'ShowFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(874, 609)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.REMITTANCEtxt)
        Me.Controls.Add(Me.Labeltohide)
        Me.Controls.Add(Me.TransferDate)
        Me.Controls.Add(Me.ReasonFrom)
        Me.Controls.Add(Me.cmbperiod)
        Me.Controls.Add(Me.cmbyear)
        Me.Controls.Add(Me.AccountsFile)
        Me.Controls.Add(Me.AddToFile)
        Me.Controls.Add(Me.RemoveFromFile)
        Me.Controls.Add(Me.Change)
        Me.Controls.Add(Me.cmdPrintText)
        Me.Controls.Add(Me.Amounts)
        Me.Controls.Add(Me.Amount)
        Me.Controls.Add(Me.ReasonTo)
        Me.Controls.Add(Me.DebitAccount)
        Me.Controls.Add(Me.CreditAccount)
        Me.Controls.Add(Me.Lbmisthper)
        Me.Controls.Add(Me.Labeltochange2)
        Me.Controls.Add(Me.Labeldate2)
        Me.Controls.Add(Me.Labeldate1)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Total)
        Me.Controls.Add(Me.TotalAMount)
        Me.Controls.Add(Me.lblnumofrows)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LblFILENAME)
        Me.Controls.Add(Me.FileNameSaved)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.tittle)
        Me.Controls.Add(Me.Labeldate)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Labeltochange)
        Me.Controls.Add(Me.LabelToAccount)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MainMenu1)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, 30)
        Me.Name = "ShowFile"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ΔΗΜΙΟΥΡΓΙΑ ΑΡΧΕΙΟΥ"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        CType(Me.cmdPrintText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
