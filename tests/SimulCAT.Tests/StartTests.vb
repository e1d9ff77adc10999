''' <summary>
''' Checks that the main window opens visible with three tabs, D equal to 1.702 and a Ready status,
''' and that About shows one box.
''' </summary>
Public Class StartTests
    Inherits WindowTest
    <Fact>
    Sub MainWindowLoadsWithItsTabsAndMenus()
        Dim f = NewMainForm()
        Assert.True(f.Visible)
        Assert.Equal(3, f.TabControl1.TabPages.Count)
        Assert.Equal(1.702F, f.D)
        Assert.Equal("Ready", f.ToolStripStatusLabel15.Text)
        Assert.StartsWith("About ", Assert.Single(Dismissing(Sub() f.AboutToolStripMenuItem2.PerformClick())))
    End Sub
End Class
