Public Class FileMenuTests
    Inherits WindowTest
    <Fact>
    Sub BrowseNamesTheOutputThatTheRunWrites()
        Dim f = NewRun(5, 20)
        Dim target = Path.Combine(TempFolder(), "browsed.SCA")
        f.TabControl1.SelectedIndex = 2
        Dismissing(Sub() f.Button2.PerformClick(), target)
        Assert.Equal(target, f.TextBox4.Text)
        Run(f)
        Assert.Equal(5, File.ReadAllLines(target).Count(Function(l) l <> ""))
    End Sub

    <Fact>
    Sub SaveItemWritesThePool()
        Dim f = NewRun(5, 4)
        Dim target = Path.Combine(TempFolder(), "pool.wgix")
        Dismissing(Sub() f.ItemToolStripMenuItem1.PerformClick(), target)
        Dim lines = File.ReadAllLines(target)
        Assert.Equal(4, lines.Length)
        Assert.Equal(f.parlines(4), lines(3))
    End Sub

    ''' <summary>A PARSCALE .par file in the fixed columns ImportItem reads.</summary>
    Private Shared Function ParLine(id As String, categories As Integer, a As Double, b As Double, c As Double) As String
        Return id.PadRight(8) & categories.ToString().PadLeft(5) & "    " & a.ToString("0.00000").PadLeft(10) &
            New String(" "c, 10) & b.ToString("0.00000").PadLeft(10) & New String(" "c, 10) & c.ToString("0.00000").PadLeft(10)
    End Function

    <Fact>
    Sub ImportsParscaleItemsThatThenPlotAndRun()
        Dim f = NewRun(5, 10)
        Dim par = Path.Combine(TempFolder(), "items.par")
        File.WriteAllLines(par, {
            "PARSCALE", "", "        " & "    2" & "    4" & "    1",
            "    3    1", "",
            ParLine("ITEM0001", 2, 1.1, -0.5, 0.2), ParLine("ITEM0002", 2, 0.9, 0.3, 0.1), ParLine("ITEM0003", 2, 1.3, 1.0, 0.15), "", "",
            ParLine("POLY0001", 3, 1.0, 0.4, 0), "   0.50000   0.00000  -0.50000", ""})
        Dim shown = Dismissing(Sub() f.ToolStripMenuItem2.PerformClick(), par)
        Assert.Contains(f.ToolStripMenuItem2, f.FileToolStripMenuItem2.DropDownItems.Cast(Of ToolStripItem))
        Assert.Equal({"Open"}, shown)
        Assert.Equal(4, f.ItemBox.Items.Count)
        Assert.Equal({"3PLM", "3PLM", "3PLM", "GRM"}, f.model.Skip(1))
        Assert.Equal(-0.1F, f.b(4, 1), 4)
        Assert.All(f.cont.Skip(1), Sub(c) Assert.Equal("1", c))

        f.m = 3
        Dim plot = SimulCAT.My.MyProject.Forms.Form3
        plot.Show()
        Assert.Equal(3, plot.DomainUpDown1.Items.Count)
        plot.Close()
        f.TextBox51.Text = "2"
        Assert.Empty(Run(f))
        Assert.Equal(5, File.ReadAllLines(f.TextBox4.Text).Count(Function(l) l <> ""))
    End Sub
End Class
