' Declares the designer half of the ShowFile window, which holds create-file and open-file menu
' commands for Salary, Suppliers, OtherDirect, selected transfers or date, TEBE, IKA, FPA and
' ALPHALINE entries, plus open, save and print dialogs, a date picker, text boxes and a print
' document. The constructor builds these controls through InitializeComponent, and Dispose frees
' the component container before the base form cleans up.
Imports Microsoft.VisualBasic.PowerPacks
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ShowFile
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Declared WithEvents so that handlers marked with Handles attach automatically when
    ''' InitializeComponent assigns each item.
    ''' </summary>
    Public WithEvents mnuCreateFileItemSalary As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFileItemSuppliers As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFileItemOtherDirect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFileItemSelectedTransfers As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFileItemTEBE As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFileItemIKA As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFileItemFPA As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuCreateFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemSalary As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemSuppliers As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemOtherDirect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemSelectedDate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemTEBE As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemIKA As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileItemFPA As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileALPHALINEItemSalary As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileALPHALINEItemSuppliers As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOpenFileALPHALINEOtherDirect As System.Windows.Forms.ToolStripMenuItem
    Public CommonDialog2Print As System.Windows.Forms.PrintDialog
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TransferDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents REMITTANCEtxt As System.Windows.Forms.TextBox
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents TextBox1 As System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' Public fields with no control behind them, so any code holding the form can read or change
    ''' them.
    ''' </summary>
    Public howmany As Integer
    Public StringToPrint As String
    Public Total_Amount As Double
    ''' <summary>
    ''' The alias selects the ANSI entry point, so string arguments are marshalled as ANSI text, and
    ''' the window handle is passed as a 32-bit Integer.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' InitializeComponent must run before any control is used, because every control field stays
    ''' Nothing until it is assigned.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call, so the container is never touched
        ' from the finalizer, while MyBase.Dispose always runs.
        If Disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

End Class
