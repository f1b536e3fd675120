Public Class StartTests
    <Fact>
    Public Sub MainOpensTheWindowWithItsTitleAndMenus()
        ProgramRun.Run(Sub()
                           Assert.Equal(getversion(1), mainForm.Text)
                           Assert.StartsWith("Northwind Online - Εργαλείο δημιουργίας αρχείων (", mainForm.Text)
                           Assert.True(mainForm.mnuCreateFile.Visible)
                           Assert.True(mainForm.mnuOpenFile.Visible)
                       End Sub)
    End Sub
End Class
