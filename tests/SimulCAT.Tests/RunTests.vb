''' <summary>Run Simulation (STEP3, MainRun) with its item selection, exposure and content options.</summary>
Public Class RunTests
    Inherits WindowTest

    ''' <summary>Rows of the main output, one per examinee.</summary>
    Private Shared Function Rows(f As SimulCAT.form1) As String()()
        Return File.ReadAllLines(f.TextBox4.Text).Where(Function(l) l <> "").Select(Function(l) l.Split(vbTab)).ToArray()
    End Function

    ''' <summary>Item usage counts from the .SCU file, by item number.</summary>
    Private Shared Function Usage(f As SimulCAT.form1) As Integer()
        Return Output(f, "SCU").Select(Function(l) CInt(l.Split(vbTab)(1))).ToArray()
    End Function

    ''' <summary>The items each examinee took, from the response strings (CheckBox91).</summary>
    Private Shared Function ItemsTaken(f As SimulCAT.form1) As Integer()()
        Return Rows(f).Select(Function(r) r(8).Split(","c).Select(Function(x) CInt(x)).ToArray()).ToArray()
    End Function

    Private Shared Function FixedLengthRun(examinees As Integer, items As Integer, length As Integer) As SimulCAT.form1
        Dim f = NewRun(examinees, items)
        f.TextBox51.Text = CStr(length)
        Return f
    End Function

    <Fact>
    Sub EverySelectionMethodRuns()
        Dim f = FixedLengthRun(12, 60, 6)
        For Each method In {f.RadioButton11, f.RadioButton13, f.RadioButton14, f.RadioButton15, f.RadioButton16, f.RadioButton17, f.RadioButton18, f.RadioButton19, f.RadioButton191, f.RadioButton151}
            method.Checked = True
            Assert.Empty(Run(f))
            Assert.Equal(12, Rows(f).Length)
            Assert.All(Rows(f), Sub(r) Assert.Equal("6", r(4)))
        Next
    End Sub

    <Fact>
    Sub VariableLengthStopsOnTheErrorRule()
        Dim f = NewRun(12, 80)
        f.RadioButton52.Checked = True
        f.CheckBox52.Checked = True : f.TextBox53.Text = "40"
        f.TextBox54.Text = "0.4"
        Assert.Empty(Run(f))
        Assert.All(Rows(f), Sub(r) Assert.True(CDbl(r(6)) <= 0.4 Or r(4) = "40"))
    End Sub

    <Fact>
    Sub FixedSequenceGivesItemsInPoolOrderWithinTheContentArea()
        Dim f = FixedLengthRun(6, 20, 4)
        f.RadioButton151.Checked = True
        f.CheckBox91.Checked = True
        For i = 1 To 20 : f.cont(i) = CStr(2 - i Mod 2) : Next
        Dim scc = Path.Combine(TempFolder(), "script.scc")
        File.WriteAllLines(scc, {"script", "1" & vbTab & "2", "2" & vbTab & "1"})
        CallPrivate(f, "ReadinContentBalancing", scc)
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal({2, 1, 4, 3}, taken))
    End Sub

    <Fact>
    Sub RetirementSkipsOnlyItemsAtTheCriterion()
        Dim f = FixedLengthRun(20, 40, 5)
        f.CheckBox23.Checked = True : f.TextBox21.Text = "4"
        Assert.Empty(Run(f))
        Assert.Equal(20, Rows(f).Length)
        Assert.True(Usage(f).Max() <= 4)
        Assert.Contains(Output(f, "SCU"), Function(l) l.Split(vbTab)(2) <> "0")
    End Sub

    <Fact>
    Sub NoEligibleItemStopsTheRunWithItsMessage()
        Dim f = FixedLengthRun(5, 3, 1)
        f.CheckBox23.Checked = True : f.TextBox21.Text = "1"
        Dim shown = Run(f)
        Assert.Equal(2, shown.Count)
        Assert.Contains("No eligible item available for 4th examinee", f.TextBox100.Text)
    End Sub

    <Fact>
    Sub RandomesqueDrawsAmongTheEligibleWhenFewerRemain()
        Dim f = FixedLengthRun(8, 6, 6)
        f.RadioButton21.Checked = True : f.TextBox211.Text = "5"
        f.CheckBox91.Checked = True
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal({1, 2, 3, 4, 5, 6}, taken.OrderBy(Function(x) x)))
    End Sub

    <Fact>
    Sub ExposureControlsRun()
        Dim f = FixedLengthRun(15, 60, 5)
        For Each method In {f.RadioButton20, f.RadioButton21, f.RadioButton201, f.RadioButton202}
            method.Checked = True
            Assert.Empty(Run(f))
            Assert.Equal(15, Rows(f).Length)
        Next
        f.RadioButton52.Checked = True
        f.CheckBox52.Checked = True : f.TextBox53.Text = "20"
        Assert.Empty(Run(f))
        Assert.Equal(15, Rows(f).Length)
    End Sub

    <Fact>
    Sub ProbabilisticMethodsDeriveAndLoadTheirParameters()
        Dim f = FixedLengthRun(30, 40, 8)
        f.RadioButton22.Checked = True
        f.TextBox22.Text = "3" : f.TextBox20.Text = "0.2"
        For Each method In {f.RadioButton23, f.RadioButton24, f.RadioButton25}
            method.Checked = True
            f.RadioButton222.Checked = True
            Assert.Empty(Run(f))
            Dim sce = Path.ChangeExtension(f.TextBox4.Text, "SCE")
            Dim parameters = File.ReadAllLines(sce).Skip(If(method Is f.RadioButton25, 1, 0)).SelectMany(Function(l) l.Split(vbTab).Skip(1)).Select(Function(x) CDbl(x))
            Assert.Contains(parameters, Function(p) p < 1)
            f.RadioButton221.Checked = True
            f.TextBox19.Text = Path.ChangeExtension(sce, "loaded.sce")
            File.Copy(sce, f.TextBox19.Text, True)
            Assert.Empty(Run(f))
            Assert.Equal(30, Rows(f).Length)
        Next
    End Sub

    <Fact>
    Sub DerivingParametersWithPreviousUsageAndAFinalMle()
        Dim f = NewRun(20, 40)
        Dim scu = Path.Combine(TempFolder(), "previous.scu")
        File.WriteAllLines(scu, Enumerable.Range(1, 40).Select(Function(i) i & vbTab & (i Mod 3) & vbTab & "0"))
        f.CheckBox6.Checked = True : f.TextBox17.Text = scu
        f.RadioButton22.Checked = True : f.RadioButton23.Checked = True : f.RadioButton222.Checked = True
        f.TextBox22.Text = "2"
        f.RadioButton52.Checked = True
        f.CheckBox52.Checked = True : f.TextBox53.Text = "10"
        f.CheckBox43.Checked = True
        Assert.Empty(Run(f))
        Assert.Equal(20, Rows(f).Length)
        Assert.Contains("previous item usage information", f.TextBox100.Text)
    End Sub

    <Fact>
    Sub ContentBalancingByScriptAndByWeight()
        Dim f = FixedLengthRun(10, 40, 6)
        f.CheckBox91.Checked = True
        For i = 1 To 40 : f.cont(i) = CStr(1 + (i Mod 2)) : Next
        Dim folder = TempFolder()
        Dim script = Path.Combine(folder, "script.scc")
        File.WriteAllLines(script, {"script", "1" & vbTab & "1", "2" & vbTab & "1", "3" & vbTab & "2"})
        CallPrivate(f, "ReadinContentBalancing", script)
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal({"1", "1", "2", "1", "1", "2"}, taken.Select(Function(i) f.cont(i))))

        Dim weight = Path.Combine(folder, "weight.scc")
        File.WriteAllLines(weight, {"weight", "1" & vbTab & "50", "2" & vbTab & "50"})
        CallPrivate(f, "ReadinContentBalancing", weight)
        Assert.True(f.RadioButton33.Checked)
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal(3, taken.Count(Function(i) f.cont(i) = "1")))
    End Sub
End Class
