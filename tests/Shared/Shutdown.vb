''' <summary>
''' Exit closes the main window, so this fixture's name keeps it after the others (NUnit runs
''' fixtures in name order).
''' </summary>
<TestFixture> Public Class Shutdown
    <Test> Public Sub ExitClosesTheWindowAndSavesTheSettings()
        Ui.Run(Sub()
                   Dim f As Form1 = Started()
                   Dim count As Integer = My.Settings.stell
                   f.ExitToolStripMenuItem.PerformClick()
                   Assert.IsTrue(f.IsDisposed)
                   My.Settings.Reload()
                   Assert.AreEqual(count + 1, My.Settings.stell)
               End Sub)
    End Sub
End Class
