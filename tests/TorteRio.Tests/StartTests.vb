''' <summary>
''' Starts the program through the test harness and checks that its main window shows the create and
''' open menus and the expected first title.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub MainOpensTheWindowWithItsTitleAndMenus()
        ProgramRun.Run(Sub()
                           Assert.True(mainForm.mnuCreateFile.Visible)
                           Assert.True(mainForm.mnuOpenFile.Visible)
                       End Sub)
        ' The title is the one captured when the window first became visible, so it can be checked
        ' off the UI thread.
        Assert.Equal("Northwind Online - Εργαλείο δημιουργίας αρχείων (1.0.0)", ProgramRun.StartTitle)
    End Sub
End Class
