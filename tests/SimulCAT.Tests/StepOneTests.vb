''' <summary>
''' Drives the first tab of the main form through its buttons, menu items and private handlers to
''' check theta and item pool generation, appending, examinee and item file round trips, grid
''' editing, the plot dialog and clearing. Each test starts from a fresh form, either empty from
''' NewMainForm or seeded by NewRun with examinees, a 3PLM pool, an output file and a seed.
''' Dismissing closes any message boxes and returns their titles, so an empty list means no error
''' was shown. When a path is passed as its second argument, that path is the file the triggered
''' open or save uses, as the later reads of it show.
''' </summary>
Public Class StepOneTests
    Inherits WindowTest

    ''' <summary>
    ''' Fixes the count at 200, picks the distribution and its two parameters, then clicks generate
    ''' and returns the titles of any boxes shown.
    ''' </summary>
    Private Shared Function Generate(f As SimulCAT.form1, distribution As RadioButton, first As String, second As String) As List(Of String)
        f.TextBox_n.Text = "200"
        distribution.Checked = True
        f.TextBox9.Text = first : f.TextBox8.Text = second
        Return Dismissing(Sub() f.Button5.PerformClick())
    End Function

    <Fact>
    Sub GeneratesTrueScoresForEachDistribution()
        Dim f = NewMainForm()
        ' Each tuple holds a distribution button and its two parameters; RadioButton5 is the
        ' uniform choice that the reversed-range test below refuses.
        For Each setting In {(f.RadioButton6, "0", "1"), (f.RadioButton5, "-2", "2"), (f.RadioButton4, "2", "2")}
            Assert.Empty(Generate(f, setting.Item1, setting.Item2, setting.Item3))
            Assert.Equal(200, f.n)
            ' 201 rows are the 200 examinees plus the grid's blank new row.
            Assert.Equal(201, f.ThetaGrid.RowCount)
            Assert.Equal("N = 200", f.Label21.Text)
            Dim thetas = Enumerable.Range(0, 200).Select(Function(i) CDbl(f.ThetaGrid.Rows(i).Cells(1).Value)).ToList()
            Assert.Equal("Mean = " & thetas.Average().ToString("0.000"), f.Label35.Text)
            ' And binds tighter than Or, so every theta must lie within -3 to 3 unless the
            ' RadioButton6 case is being checked.
            Assert.True(thetas.Min() >= -3 And thetas.Max() <= 3 Or setting.Item1 Is f.RadioButton6)
        Next
    End Sub

    <Fact>
    Sub RefusesAReversedUniformRange()
        Dim f = NewMainForm()
        ' Bounds given as 2 then -2 must raise one Error box and leave no data rows.
        Assert.Equal({"Error"}, Generate(f, f.RadioButton5, "2", "-2"))
        Assert.Equal(0, f.ThetaGrid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        ' Counts too large for an Integer are refused as well.
        f.TextBox_n.Text = "5000000000"
        ' 5000000000 is beyond Integer range; this refusal is titled in upper case, and the tabs
        ' must be enabled again afterwards.
        Assert.Equal({"ERROR"}, Dismissing(Sub() f.Button5.PerformClick()))
        Assert.True(f.TabControl1.Enabled)
        f.TextBox_m.Text = "5000000000"
        Assert.Equal({"Error"}, Dismissing(Sub() f.RedButton()))
    End Sub

    <Fact>
    Sub NonParametricModelAsksForAFile()
        Dim f = NewMainForm()
        f.ComboBox1.Text = "2"
        ' The handler is called directly with the combo as sender, so the test does not rely on
        ' the combo raising the event.
        CallPrivate(f, "ComboBox1_SelectedIndexChanged", f.ComboBox1, EventArgs.Empty)
        f.ComboBox3.SelectedItem = "NON-parametric"
        Assert.Single(Dismissing(Sub() CallPrivate(f, "ComboBox3_SelectedIndexChanged", f.ComboBox3, EventArgs.Empty)))
        ' After the one message, TextBox1 and ComboBox5, which NewRun fills for the pool, must
        ' both be disabled.
        Assert.False(f.TextBox1.Enabled Or f.ComboBox5.Enabled)
    End Sub

    <Fact>
    Sub GeneratesAPoolAndAppendsToIt()
        Dim f = NewRun(5, 30)
        Assert.Equal(30, f.ItemBox.Items.Count)
        ' a is indexed from 1, so items 1 to 30 in column 1 give the mean that Label37 must start
        ' with.
        Dim meanA = Enumerable.Range(1, 30).Average(Function(i) f.a(i, 1))
        Assert.StartsWith("a: Mean=" & meanA.ToString("0.000"), f.Label37.Text)
        ' With CheckBox2 checked, RedButton appends to the pool instead of replacing it: 30 + 10 =
        ' 40 items.
        f.CheckBox2.Checked = True
        f.TextBox_m.Text = "10"
        f.RedButton()
        Assert.Equal(40, f.m)
        Assert.Equal(40, f.ItemBox.Items.Count)
        ' The new item comes from the same Uniform 0.5 to 1.5 setting, so its a must lie in [0.5,
        ' 1.5).
        Assert.True(f.a(40, 1) >= 0.5 And f.a(40, 1) < 1.5)
        ' Clearing TextBox13 makes RedButton show Error, keep m at 40 and re-enable the tabs.
        f.TextBox13.Text = ""
        Assert.Equal({"Error"}, Dismissing(Sub() f.RedButton()))
        Assert.Equal(40, f.m)
        Assert.True(f.TabControl1.Enabled)
    End Sub

    <Fact>
    Sub ExamineeFileRoundTrips()
        Dim f = NewRun(6, 5)
        Dim wge = Path.Combine(TempFolder(), "people.wge")
        Dismissing(Sub() f.ToolStripMenuItem10.PerformClick(), wge)
        Dim saved = File.ReadAllLines(wge)
        ' Six examinees must give exactly six saved lines.
        Assert.Equal(6, saved.Length)
        Dim g = NewMainForm()
        Dismissing(Sub() g.ToolStripMenuItem5.PerformClick(), wge)
        Assert.Equal(6, g.n)
        ' Row 5 holds the sixth examinee, whose theta must match the second tab-separated field of
        ' the sixth saved line.
        Assert.Equal(saved(5).Split(vbTab)(1), CStr(g.ThetaGrid.Rows(5).Cells(1).Value))
        Assert.Contains("6 examinees were loaded", g.TextBox100.Text)
    End Sub

    <Fact>
    Sub ItemFilesRoundTrip()
        Dim folder = TempFolder()
        Dim wgi = Path.Combine(folder, "pool.wgi")
        ' Fields are tab-separated: name, model, 2, then the parameters, with c given only for the
        ' 3PLM line.
        File.WriteAllLines(wgi, {"A" & vbTab & "3PLM" & vbTab & "2" & vbTab & "1.2" & vbTab & "-0.5" & vbTab & "0.2",
                                 "B" & vbTab & "2PLM" & vbTab & "2" & vbTab & "0.8" & vbTab & "1.5"})
        Dim wgix = Path.Combine(folder, "rasch.wgix")
        ' Each line has two leading columns before the model, a 2 and b; the second column is what
        ' later lands in cont.
        File.WriteAllLines(wgix, {"1" & vbTab & "2" & vbTab & "1PLM" & vbTab & "2" & vbTab & "-1.25",
                                  "2" & vbTab & "3" & vbTab & "1PLM" & vbTab & "2" & vbTab & "0.75"})
        Dim f = NewMainForm()
        Dismissing(Sub() f.ToolStripMenuItem6.PerformClick(), wgi)
        Assert.Equal(2, f.m)
        Assert.Equal({1.2F, -0.5F, 0.2F}, {f.a(1, 1), f.b(1, 1), f.c(1, 1)})
        ' The 2PLM line has no c, so c is read as 0.
        Assert.Equal({0.8F, 1.5F, 0F}, {f.a(2, 1), f.b(2, 1), f.c(2, 1)})

        Dismissing(Sub() f.ToolStripMenuItem6.PerformClick(), wgix)
        Dim saved = Path.Combine(folder, "saved.wgix")
        ' Saves the loaded 1PLM pool and loads it back, so the asserts below check the round trip.
        Dismissing(Sub() f.ToolStripMenuItem11.PerformClick(), saved)
        Dismissing(Sub() f.ToolStripMenuItem6.PerformClick(), saved)
        ' model and cont are indexed from 1, so Skip(1) drops the unused slot 0.
        Assert.Equal({"1PLM", "1PLM"}, f.model.Skip(1))
        Assert.Equal({"2", "3"}, f.cont.Skip(1))
        Assert.Equal({-1.25F, 0.75F}, {f.b(1, 1), f.b(2, 1)})
        ' The copy saved beside a run's output reloads the same way.
        f.TextBox4.Text = Path.Combine(folder, "study.SCA")
        ' saveItemParameters_syntax writes a .wgix file named after TextBox4's output, with the
        ' extension swapped.
        CallPrivate(f, "saveItemParameters_syntax")
        Assert.True(File.Exists(Path.Combine(folder, "study.wgix")))
        ' Zeroing b(1, 1) first shows the reload really restores -1.25.
        f.b(1, 1) = 0
        Dismissing(Sub() f.ToolStripMenuItem6.PerformClick(), Path.Combine(folder, "study.wgix"))
        Assert.Equal({-1.25F, 0.75F}, {f.b(1, 1), f.b(2, 1)})
    End Sub

    <Fact>
    Sub EditingAThetaCellRecomputesTheSummary()
        Dim f = NewRun(4, 5)
        ' Setting a cell's value runs the grid's edit handling, so the mean now includes 10.
        f.ThetaGrid.Rows(0).Cells(1).Value = "10"
        Dim thetas = Enumerable.Range(0, 4).Select(Function(i) CDbl(f.ThetaGrid.Rows(i).Cells(1).Value))
        Assert.Equal("Mean = " & thetas.Average().ToString("0.000"), f.Label35.Text)
        ' Text that is not a number raises a Warning! box and the cell is reset to 0.
        Dim shown = Dismissing(Sub() f.ThetaGrid.Rows(1).Cells(1).Value = "abc")
        Assert.Contains("Warning!", shown)
        Assert.Equal("0", f.ThetaGrid.Rows(1).Cells(1).Value)
        ' A right double-click removes the current row, and leaves the blank new row alone.
        Dim rightClick As New MouseEventArgs(MouseButtons.Right, 2, 0, 0, 0)
        ' With the current cell on the blank new row, the right double-click must leave n at 4.
        f.ThetaGrid.CurrentCell = f.ThetaGrid.Rows(f.ThetaGrid.NewRowIndex).Cells(1)
        CallPrivate(f, "Form1_MouseUp", f.ThetaGrid, rightClick)
        Assert.Equal(4, f.n)
        f.ThetaGrid.CurrentCell = f.ThetaGrid.Rows(0).Cells(1)
        CallPrivate(f, "Form1_MouseUp", f.ThetaGrid, rightClick)
        Assert.Equal(3, f.n)
    End Sub

    <Fact>
    Sub HistogramDrawsItsPlotsAndSavesThePicture()
        Dim folder = TempFolder()
        Dim wge = Path.Combine(folder, "two.wge")
        ' Fifty lines of id and two thetas, (i - 25) / 10 and (25 - i) / 12; for i = 1 that is
        ' -2.4 and 2.00, and the two columns give nDim = 2.
        File.WriteAllLines(wge, Enumerable.Range(1, 50).Select(Function(i) i & vbTab & ((i - 25) / 10.0).ToString("0.0") & vbTab & ((25 - i) / 12.0).ToString("0.00")))
        Dim f = NewMainForm()
        Dismissing(Sub() f.ToolStripMenuItem5.PerformClick(), wge)
        Assert.Equal(2, f.nDim)
        Assert.Equal({"SimulCAT - Plot Dialog"}, Dismissing(Sub() f.Button4.PerformClick()))
        Dim plot = SimulCAT.My.MyProject.Forms.Form2
        Dim histogram = plot.PictureBox1.Image
        Assert.NotNull(histogram)
        plot.RadioButton2.Checked = True
        Dim cumulative = plot.PictureBox1.Image
        ' Each radio choice must draw a new Image object, so they are compared by reference.
        Assert.NotSame(histogram, cumulative)
        Assert.True(plot.RadioButton3.Enabled)
        plot.RadioButton3.Checked = True
        Assert.NotSame(cumulative, plot.PictureBox1.Image)
        Dim jpg = Path.Combine(folder, "plot.jpg")
        Dismissing(Sub() CallPrivate(plot, "Button1_Click", plot, EventArgs.Empty), jpg)
        ' A JPEG file begins with byte 0xFF, so the first byte shows a JPEG was written to the
        ' given path.
        Assert.Equal(&HFF, File.ReadAllBytes(jpg)(0))
        ' Reversed or equal bounds and a count of intervals below one fall back to the defaults.
        plot.RadioButton1.Checked = True
        ' Reversed bounds, equal bounds and zero intervals must each show Error and restore -3, 3
        ' and 12.
        For Each entry In {("2", "-2", "12"), ("1", "1", "12"), ("-3", "3", "0")}
            plot.TextBox1.Text = entry.Item1 : plot.TextBox2.Text = entry.Item2 : plot.TextBox3.Text = entry.Item3
            Assert.Equal({"Error"}, Dismissing(Sub() CallPrivate(plot, "Input_TextChanged", plot.TextBox1, EventArgs.Empty)))
            Assert.StartsWith("# < -3.00", plot.Label5.Text)
            Assert.StartsWith("# >= 3.00", plot.Label6.Text)
            Assert.Equal("12", plot.TextBox3.Text)
        Next
    End Sub

    <Fact>
    Sub FileNewClearsTheTab()
        Dim f = NewRun(4, 5)
        ' File New must empty the pool, the theta grid and the item count box.
        f.ToolStripMenuItem3.PerformClick()
        Assert.Equal(0, f.ItemBox.Items.Count)
        Assert.Equal(0, f.ThetaGrid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Assert.Equal("", f.TextBox_m.Text)
        ' With nothing loaded, plotting is aborted and a run shows Error, yet the tabs and menu
        ' must be enabled again.
        Assert.Equal({"Plotting Aborted"}, Dismissing(Sub() f.Button4.PerformClick()))
        Assert.Equal({"Error"}, Run(f))
        Assert.True(f.TabControl1.Enabled And f.MenuStrip1.Enabled)
    End Sub

    <Fact>
    Sub AFaultyExamineeFileLeavesTheNextLoadAndRunWorking()
        Dim f = NewRun(5, 20)
        Dim folder = TempFolder()
        Dim bad = Path.Combine(folder, "bad.wge")
        ' The non-numeric third field must be reported as an abnormality in TextBox100 rather than
        ' stopping later loads.
        File.WriteAllLines(bad, {"1" & vbTab & "0.5" & vbTab & "x"})
        Dismissing(Sub() f.ToolStripMenuItem5.PerformClick(), bad)
        Assert.Contains("abnormalities in the examinee file", f.TextBox100.Text)
        Dim good = Path.Combine(folder, "good.wge")
        ' Four lines of id and theta 0.5 make a valid file to load after the faulty one.
        File.WriteAllLines(good, Enumerable.Range(1, 4).Select(Function(i) i & vbTab & "0.5"))
        Dismissing(Sub() f.ToolStripMenuItem5.PerformClick(), good)
        Assert.Equal(4, f.n)
        Assert.Empty(Run(f))
        ' The run's main output must hold four non-empty lines, matching the four reloaded
        ' examinees.
        Assert.Equal(4, File.ReadAllLines(f.TextBox4.Text).Count(Function(l) l <> ""))
    End Sub
End Class
