Imports System.Threading

' The program is one window with module-wide state: its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program as its user starts it (Module1.Main on a UI thread) and hands the steps of
''' a test to that thread. The program's message boxes are answered and their text kept.
''' </summary>
Public Class ProgramRun
    Public Shared ReadOnly Messages As New List(Of String)
    Private Shared mThread As Thread
    Private Shared ReadOnly mReady As New ManualResetEvent(False)
    Public Shared Answer As DialogResult = DialogResult.Yes
    ''' <summary>The name the next open or save dialog is given; Nothing cancels it.</summary>
    Public Shared NextFile As String
    ''' <summary>The button the print dialog is answered with.</summary>
    Public Shared PrintButton As String = "OK"
    ''' <summary>The window's title when it first came up.</summary>
    Public Shared StartTitle As String

    Private Shared Sub Start()
        If mThread IsNot Nothing Then
            Assert.True(mReady.WaitOne(60000), "the main window did not come up")
            Return
        End If
        mThread = New Thread(
            Sub()
                Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        If mainForm IsNot Nothing AndAlso mainForm.Visible AndAlso StartTitle Is Nothing Then
                            StartTitle = mainForm.Text
                            mReady.Set()
                        End If
                        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                            If f IsNot mainForm AndAlso f.Modal AndAlso f.GetType().Name.Contains("MessageBox") Then
                                Messages.Add(f.Text & ": " & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                f.DialogResult = If(f.Controls.Cast(Of Control)().Any(Function(c) c.Text = "No" OrElse c.Text = "&No"), Answer, DialogResult.OK)
                            ElseIf f IsNot mainForm AndAlso f.Modal AndAlso f.GetType().Name = "DialogForm" AndAlso f.Text = "Print" Then
                                f.Controls.OfType(Of Button)().First(Function(b) b.Text = PrintButton).PerformClick()
                            ElseIf f IsNot mainForm AndAlso f.Modal AndAlso f.GetType().Name = "DialogForm" Then
                                Dim name As ComboBox = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                If NextFile Is Nothing OrElse name Is Nothing Then
                                    f.DialogResult = DialogResult.Cancel
                                Else
                                    name.Text = NextFile
                                    NextFile = Nothing
                                    f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                                End If
                            End If
                        Next
                    End Sub
                timer.Start()
                Module1.Main()
            End Sub)
        mThread.SetApartmentState(ApartmentState.STA)
        mThread.IsBackground = True
        mThread.Start()
        Assert.True(mReady.WaitOne(60000), "the main window did not come up")
    End Sub

    ''' <summary>Runs a step on the program's thread and waits for it.</summary>
    Public Shared Sub Run(ByVal steps As Action)
        Start()
        Dim failure As Exception = Nothing
        mainForm.Invoke(Sub()
                            Try
                                steps()
                            Catch ex As Exception
                                failure = ex
                            End Try
                        End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub
End Class
