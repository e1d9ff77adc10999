''' <summary>
''' Drives the item-plotting window (the Form3 default instance) over a pool built by NewRun,
''' checking its picture, its item list, its parameter editor and its refusal of a bad theta range.
''' PoolAndPlot sets the default instance to Nothing before reading it, so each test gets a new
''' window created and shown for the pool just built, not one left by an earlier test. Pictures are
''' compared byte for byte as PNG. Modal dialogs go through Dismissing, which answers file dialogs
''' with given paths and closes any other modal window.
''' </summary>
Public Class Form3Tests
    Inherits WindowTest
    Private Shared Function PoolAndPlot(items As Integer) As SimulCAT.Form3
        NewRun(1, items)
        ' Setting the default instance to Nothing makes the next read create a new Form3, so Show
        ' loads it against the pool NewRun just made.
        SimulCAT.My.MyProject.Forms.Form3 = Nothing
        Dim plot = SimulCAT.My.MyProject.Forms.Form3
        plot.Show()
        Return plot
    End Function

    <Fact>
    Sub OpensAndPlotsItemAndPoolCurvesWithAxesInside()
        Dim plot = PoolAndPlot(5)
        Assert.Equal(5, plot.DomainUpDown1.Items.Count)
        Dim img = CType(plot.PictureBox1.Image, Drawing.Bitmap)
        Assert.NotNull(img)
        ' The x axis runs along resizeH(400), inside the picture above the labels.
        Dim axisY As Integer = img.Height - 40
        ' A black pixel at mid-width on that row shows the axis was drawn inside the bitmap and
        ' not clipped off its bottom edge.
        Assert.Equal(Drawing.Color.Black.ToArgb(), img.GetPixel(img.Width \ 2, axisY).ToArgb())
        plot.CheckBox2.Checked = True
        plot.RadioButton2.Checked = True
        ' Changing the options must redraw into a new bitmap, not draw over the one captured
        ' above.
        Assert.NotSame(img, plot.PictureBox1.Image)
        ' Calling the load handler a second time must not add the pool's items to the up-down list
        ' again.
        CallPrivate(plot, "Form3_Load", plot, EventArgs.Empty)
        Assert.Equal(5, plot.DomainUpDown1.Items.Count)
        Dim jpg = Path.Combine(TempFolder(), "plot.jpg")
        ' The save dialog is answered with the jpg path; a JPEG file begins with the byte 0xFF,
        ' which the next assertion reads.
        Dismissing(Sub() plot.Button1.PerformClick(), jpg)
        Assert.Equal(&HFF, File.ReadAllBytes(jpg)(0))
        ' An axis top is the next step at the maximum's order of magnitude.
        Assert.Equal({300, 500, 1000}, {270, 420, 950}.Select(Function(x) CInt(plot.ComputeMaxYaxis(x))))
    End Sub

    ''' <summary>
    ''' Encodes the shown image as PNG bytes so two drawings can be compared exactly.
    ''' </summary>
    Private Shared Function Picture(plot As SimulCAT.Form3) As Byte()
        Using stream As New MemoryStream()
            plot.PictureBox1.Image.Save(stream, Drawing.Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function

    <Fact>
    Sub PartialCreditInformationMatchesTheGeneralizedItemWithSlopeOne()
        Dim plot = PoolAndPlot(2)
        Dim f = SimulCAT.My.MyProject.Forms.form1
        ' Item 2 differs from item 1 only in its model name and the value 1 in its first a entry;
        ' both get three categories and the same two b values.
        f.model(1) = "PCM" : f.model(2) = "GPCM" : f.a(2, 1) = 1
        For i = 1 To 2
            f.cate(i) = "3" : f.b(i, 1) = -1 : f.b(i, 2) = 1
        Next
        ' Options are set once before switching items, so both pictures are drawn under the same
        ' settings.
        plot.CheckBox3.Checked = False
        plot.RadioButton2.Checked = True
        ' Index 1 shows the second item and index 0 the first; each selection redraws the picture.
        plot.DomainUpDown1.SelectedIndex = 1
        Dim generalized = Picture(plot)
        plot.DomainUpDown1.SelectedIndex = 0
        ' Equal PNG bytes mean the two items' curves were drawn identically.
        Assert.Equal(generalized, Picture(plot))
    End Sub

    <Fact>
    Sub NonParametricAndMultidimensionalItemsOpenInTheEditor()
        Dim f = NewRun(1, 3)
        Dim wgi = Path.Combine(TempFolder(), "kinds.wgi")
        ' Three tab-separated item lines of different kinds, loaded through the menu item's open
        ' dialog with this path.
        File.WriteAllLines(wgi, {"1" & vbTab & "3PLM" & vbTab & "2" & vbTab & "1" & vbTab & "0" & vbTab & "0.2", "2" & vbTab & "NON" & vbTab & "3", "3" & vbTab & "MC3PLM" & vbTab & "2"})
        Dismissing(Sub() f.ToolStripMenuItem6.PerformClick(), wgi)
        ' Values are assigned after the load so the editor text can be checked against known
        ' numbers.
        f.non(2, 1) = 0.2 : f.non(2, 2) = 0.5 : f.non(2, 3) = 0.8
        f.a(3, 1) = 1.25 : f.b(3, 1) = 0.5 : f.c(3, 1) = 0.1
        Dim plot = SimulCAT.My.MyProject.Forms.Form3
        plot.Show()
        plot.DomainUpDown1.SelectedIndex = 1
        Assert.Equal("NON-parametric", plot.ComboBox1.Text)
        ' The editor shows the values with three decimals, joined by commas.
        Assert.Equal("0.200,0.500,0.800", plot.TextBox5.Text)
        plot.TextBox5.Text = "0.1,0.5,0.9"
        ' Button4 writes the edited text back into the form1 arrays, which the next assertion
        ' reads.
        plot.Button4.PerformClick()
        Assert.Equal({0.1F, 0.5F, 0.9F}, {f.non(2, 1), f.non(2, 2), f.non(2, 3)})
        plot.DomainUpDown1.SelectedIndex = 2
        Assert.Equal("MC3PLM", plot.ComboBox1.Text)
        Assert.Equal({"1.250", "0.500", "0.100"}, {plot.TextBox3.Text, plot.TextBox4.Text, plot.TextBox5.Text})
        plot.TextBox4.Text = "-0.5"
        plot.Button4.PerformClick()
        Assert.Equal(-0.5F, f.b(3, 1))
    End Sub

    <Fact>
    Sub ThetaRangeNarrowerThanOneIsRefused()
        Dim plot = PoolAndPlot(3)
        Dim before = plot.PictureBox1.Image
        ' A range from 0 to 0.5 spans less than 1, so plotting is refused.
        plot.TextBox1.Text = "0" : plot.TextBox2.Text = "0.5"
        ' Exactly one modal window, titled Error, must appear, and the picture must remain the
        ' same object.
        Dim shown = Dismissing(Sub() CallPrivate(plot, "plot"))
        Assert.Equal({"Error"}, shown)
        Assert.Same(before, plot.PictureBox1.Image)
    End Sub

    <Fact>
    Sub PreviewWithoutApplyLeavesTheItem()
        Dim plot = PoolAndPlot(3)
        Dim f = SimulCAT.My.MyProject.Forms.form1
        Dim a1 = f.a(1, 1), b1 = f.b(1, 1)
        plot.ComboBox1.SelectedItem = "GRM"
        plot.TextBox3.Text = "1.2" : plot.TextBox4.Text = "-1,0,1"
        ' Button3 only previews: item 1 keeps its model, its category count and its values.
        plot.Button3.PerformClick()
        Assert.Equal("3PLM", f.model(1))
        Assert.Equal(2, CInt(f.cate(1)))
        Assert.Equal(a1, f.a(1, 1))
        Assert.Equal(b1, f.b(1, 1))
    End Sub

    <Fact>
    Sub ApplyReachesTheSavedLine()
        Dim plot = PoolAndPlot(3)
        Dim f = SimulCAT.My.MyProject.Forms.form1
        plot.ComboBox1.SelectedItem = "GRM"
        plot.TextBox3.Text = "1.2" : plot.TextBox4.Text = "-1,0,1"
        ' Button4 applies: three thresholds give 4 categories, and the saved line lists number,
        ' model, count, then each value with three decimals, each followed by a tab.
        plot.Button4.PerformClick()
        Assert.Equal("GRM", f.model(1))
        Assert.Equal(4, CInt(f.cate(1)))
        Assert.Equal("1" & vbTab & "GRM" & vbTab & "4" & vbTab & "1.200" & vbTab & "-1.000" & vbTab & "0.000" & vbTab & "1.000" & vbTab, f.parlines(1))
    End Sub
End Class
