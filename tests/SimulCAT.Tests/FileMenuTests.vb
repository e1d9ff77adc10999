''' <summary>
''' Tests drive the form's File menu and Browse button the way a user would, then check the files
''' written and the form state that results. Each test builds a form with NewRun or NewMainForm and
''' clicks a control inside Dismissing, which answers any file dialog with the given path. The
''' strings Dismissing returns are compared with the captions the code is expected to show.
''' SyntaxFolder writes the examinee file, pool and syntax file that the syntax and cue tests then
''' load.
''' </summary>
Public Class FileMenuTests
    Inherits WindowTest
    <Fact>
    Sub BrowseNamesTheOutputThatTheRunWrites()
        Dim f = NewRun(5, 20)
        Dim target = Path.Combine(TempFolder(), "browsed.SCA")
        f.TabControl1.SelectedIndex = 2
        ' Browse only fills TextBox4 with the chosen path. The run then writes its output there.
        Dismissing(Sub() f.Button2.PerformClick(), target)
        Assert.Equal(target, f.TextBox4.Text)
        Run(f)
        ' The run writes one non-empty output line per examinee, so NewRun(5, 20) gives 5 lines.
        Assert.Equal(5, File.ReadAllLines(target).Count(Function(l) l <> ""))
    End Sub

    <Fact>
    Sub SaveItemWritesThePool()
        Dim f = NewRun(5, 4)
        Dim target = Path.Combine(TempFolder(), "pool.wgix")
        Dismissing(Sub() f.ItemToolStripMenuItem1.PerformClick(), target)
        Dim lines = File.ReadAllLines(target)
        Assert.Equal(4, lines.Length)
        ' parlines is read from index 1, so item 4 of the pool is written as line index 3.
        Assert.Equal(f.parlines(4), lines(3))
    End Sub

    ''' <summary>A PARSCALE .par file in the fixed columns ImportItem reads.</summary>
    Private Shared Function ParLine(id As String, categories As Integer, a As Double, b As Double, c As Double) As String
        ' The fields fall in fixed columns: id in 0–7, category count in 8–12, a in 17–26, b in
        ' 37–46 and c in 57–66, with five decimals.
        Return id.PadRight(8) & categories.ToString().PadLeft(5) & "    " & a.ToString("0.00000").PadLeft(10) &
            New String(" "c, 10) & b.ToString("0.00000").PadLeft(10) & New String(" "c, 10) & c.ToString("0.00000").PadLeft(10)
    End Function

    <Fact>
    Sub ImportsParscaleItemsThatThenPlotAndRun()
        Dim f = NewRun(5, 10)
        ' A file whose counts do not parse is refused and leaves the next import working.
        Dim broken = Path.Combine(TempFolder(), "broken.par")
        File.WriteAllLines(broken, {"PARSCALE", "", "        " & "    x"})
        ' A failed import must show only the Open and ERROR captions, and it must not break the
        ' import that follows.
        Assert.Equal({"Open", "ERROR"}, Dismissing(Sub() f.ToolStripMenuItem2.PerformClick(), broken))
        Dim par = Path.Combine(TempFolder(), "items.par")
        File.WriteAllLines(par, {
            "PARSCALE", "", "        " & "    2" & "    4" & "    1",
            "    3    1", "",
            ParLine("ITEM0001", 2, 1.1, -0.5, 0.2), ParLine("ITEM0002", 2, 0.9, 0.3, 0.1), ParLine("ITEM0003", 2, 1.3, 1.0, 0.15), "", "",
            ParLine("POLY0001", 3, 1.0, 0.4, 0), "   0.50000   0.00000  -0.50000", ""})
        Dim shown = Dismissing(Sub() f.ToolStripMenuItem2.PerformClick(), par)
        ' The entry belongs to the visible File menu alone.
        Assert.Equal({f.FileToolStripMenuItem2}, {f.FileToolStripMenuItem1, f.FileToolStripMenuItem2}.Where(Function(menu) menu.DropDownItems.Contains(f.ToolStripMenuItem2)))
        Assert.Equal({"Open"}, shown)
        Assert.Equal(4, f.ItemBox.Items.Count)
        Assert.Equal({"3PLM", "3PLM", "3PLM", "GRM"}, f.model.Skip(1))
        ' The expected -0.1 is the GRM item's location 0.4 minus its first step value 0.5,
        ' compared to four decimals.
        Assert.Equal(-0.1F, f.b(4, 1), 4)
        ' The per-item arrays are read from index 1 up, so Skip(1) passes over the unused slot 0.
        Assert.All(f.cont.Skip(1), Sub(c) Assert.Equal("1", c))

        Dim dichotomous = Path.ChangeExtension(par, "3pl.par")
        File.WriteAllLines(dichotomous, File.ReadAllLines(par).Take(10).Select(Function(l, i) If(i = 2, "            1    3    1", If(i = 3, "    3", l))))
        Dismissing(Sub() f.ToolStripMenuItem2.PerformClick(), dichotomous)
        Assert.Equal(3, f.ItemBox.Items.Count)
        Assert.StartsWith("a: Mean=1.100", f.Label37.Text)
        Assert.StartsWith("c: Mean=0.150", f.Label39.Text)
        Dim plot = SimulCAT.My.MyProject.Forms.Form3
        plot.Show()
        ' The plot form offers one entry per loaded item, so 3 after the dichotomous import.
        Assert.Equal(3, plot.DomainUpDown1.Items.Count)
        plot.Close()
        f.TextBox51.Text = "2"
        Assert.Empty(Run(f))
        Assert.Equal(5, File.ReadAllLines(f.TextBox4.Text).Count(Function(l) l <> ""))
    End Sub
    ''' <summary>A folder with an examinee file, a pool and a syntax file naming them and the output.</summary>
    Private Shared Function SyntaxFolder(output As String, ParamArray options() As String) As String
        Dim folder = TempFolder()
        Dim source = NewRun(12, 60)
        ' Saving the generated 12 examinees and 60 items gives the syntax file real data files to
        ' name by relative path.
        Dismissing(Sub() source.ToolStripMenuItem10.PerformClick(), Path.Combine(folder, "people.wge"))
        Dismissing(Sub() source.ToolStripMenuItem11.PerformClick(), Path.Combine(folder, "pool.wgix"))
        File.WriteAllLines(Path.Combine(folder, output & ".scs"),
            {"examinee=people.wge", "item=pool.wgix", "TextBox4=" & Path.Combine(folder, output & ".SCA")}.Concat(options))
        Return folder
    End Function

    <Fact>
    Sub OpenSyntaxSetsTheOptionsAndLoadsTheData()
        ' The empty string puts a blank line into the syntax file, which must not set syntaxError.
        Dim folder = SyntaxFolder("map", "RadioButton44=True", "RadioButton52=True", "CheckBox53=True", "TextBox54=0.45",
                                  "CheckBox52=True", "TextBox53=25", "", "RadioButton21=True", "TextBox211=3")
        Dim f = NewMainForm()
        Assert.Equal({"Open"}, Dismissing(Sub() f.ToolStripMenuItem7.PerformClick(), Path.Combine(folder, "map.scs")))
        Assert.False(f.syntaxError)
        Assert.True(f.RadioButton44.Checked And f.RadioButton52.Checked And f.RadioButton21.Checked)
        Assert.Equal("0.45", f.TextBox54.Text)
        Assert.Equal(12, f.n)
        Assert.Equal(60, f.m)
        Assert.Contains("Examinee file, '" & Path.Combine(folder, "people.wge"), f.TextBox100.Text)
        Assert.Contains("60 items were loaded", f.TextBox100.Text)
        Assert.Contains("Syntax file, '" & Path.Combine(folder, "map.scs") & "'  has been loaded", f.TextBox100.Text)
        f.TabControl1.SelectedIndex = 2
        ' With the run tab selected, Button1 must finish without any dialog and write one line per
        ' examinee to map.SCA.
        Assert.Empty(Dismissing(Sub() f.Button1.PerformClick()))
        Assert.Equal(12, File.ReadAllLines(Path.Combine(folder, "map.SCA")).Count(Function(l) l <> ""))
    End Sub

    <Fact>
    Sub CueFileRunsEachSyntaxFile()
        Dim folder = SyntaxFolder("first", "TextBox51=4")
        File.Copy(Path.Combine(folder, "first.scs"), Path.Combine(folder, "second.scs"))
        ' Appending a second TextBox4 line means the later value decides where second.scs writes
        ' its output.
        File.AppendAllLines(Path.Combine(folder, "second.scs"), {"TextBox4=" & Path.Combine(folder, "second.SCA"), "RadioButton45=True"})
        File.WriteAllLines(Path.Combine(folder, "both.cue"), {"first.scs", "second.scs"})
        Dim f = NewMainForm()
        ' Only the first caption, for picking the cue file, is allowed. Both syntax runs must then
        ' finish silently.
        Assert.Empty(Dismissing(Sub() f.ToolStripMenuItem8.PerformClick(), Path.Combine(folder, "both.cue")).Skip(1))
        For Each name In {"first.SCA", "second.SCA"}
            ' Field 4 of each tab-separated output line carries the TextBox51 value of 4 that both
            ' syntax files set.
            Assert.All(File.ReadAllLines(Path.Combine(folder, name)).Where(Function(l) l <> ""), Sub(l) Assert.Equal("4", l.Split(vbTab)(4)))
        Next
        Assert.Equal("Run Simulation", f.Button1.Text)
    End Sub

    <Fact>
    Sub ACueFileWithAMissingEntryLeavesTheNextCueWorking()
        Dim folder = SyntaxFolder("first", "TextBox51=4")
        File.WriteAllLines(Path.Combine(folder, "missing.cue"), {"none.scs"})
        File.WriteAllLines(Path.Combine(folder, "good.cue"), {"first.scs"})
        Dim f = NewMainForm()
        Assert.Contains("Error", Dismissing(Sub() f.ToolStripMenuItem8.PerformClick(), Path.Combine(folder, "missing.cue")))
        Dismissing(Sub() f.ToolStripMenuItem8.PerformClick(), Path.Combine(folder, "good.cue"))
        Assert.Equal(12, File.ReadAllLines(Path.Combine(folder, "first.SCA")).Count(Function(l) l <> ""))
        ' After the failed cue the form must be usable again, so the second cue can run and the
        ' tabs end up enabled.
        Assert.True(f.TabControl1.Enabled)
    End Sub

    <Fact>
    Sub SyntaxWithAnUnknownNameIsReportedAsAbnormal()
        Dim folder = SyntaxFolder("bad", "NoSuchControl=1")
        Dim f = NewMainForm()
        Dim shown = Dismissing(Sub() f.ToolStripMenuItem7.PerformClick(), Path.Combine(folder, "bad.scs"))
        ' An unknown control name gives a SimulCAT-captioned message after the Open dialog, where
        ' a clean load shows only Open.
        Assert.Equal({"Open", "SimulCAT"}, shown)
        Assert.True(f.syntaxError)
        Assert.Contains("abnormalities in the syntax file", f.TextBox100.Text)
    End Sub
End Class
