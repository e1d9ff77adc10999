Public Class Form3Tests
    Inherits WindowTest
    Private Shared Function PoolAndPlot(items As Integer) As SimulCAT.Form3
        NewRun(1, items)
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
        Assert.Equal(Drawing.Color.Black.ToArgb(), img.GetPixel(img.Width \ 2, axisY).ToArgb())
        plot.CheckBox2.Checked = True
        plot.RadioButton2.Checked = True
        Assert.NotSame(img, plot.PictureBox1.Image)
        CallPrivate(plot, "Form3_Load", plot, EventArgs.Empty)
        Assert.Equal(5, plot.DomainUpDown1.Items.Count)
        Dim jpg = Path.Combine(TempFolder(), "plot.jpg")
        Dismissing(Sub() plot.Button1.PerformClick(), jpg)
        Assert.Equal(&HFF, File.ReadAllBytes(jpg)(0))
    End Sub

    <Fact>
    Sub ThetaRangeNarrowerThanOneIsRefused()
        Dim plot = PoolAndPlot(3)
        Dim before = plot.PictureBox1.Image
        plot.TextBox1.Text = "0" : plot.TextBox2.Text = "0.5"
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
        plot.Button4.PerformClick()
        Assert.Equal("GRM", f.model(1))
        Assert.Equal(4, CInt(f.cate(1)))
        Assert.Equal("1" & vbTab & "GRM" & vbTab & "4" & vbTab & "1.200" & vbTab & "-1.000" & vbTab & "0.000" & vbTab & "1.000" & vbTab, f.parlines(1))
    End Sub
End Class
