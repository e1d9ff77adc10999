''' <summary>Run Simulation (STEP3, MainRun) with its item selection, exposure and content options.</summary>
Public Class RunTests
    Inherits WindowTest

    ''' <summary>Rows of the main output, one per examinee.</summary>
    Private Shared Function Rows(f As SimulCAT.form1) As String()()
        ' Splits each nonblank line of the main output file named in TextBox4 on tabs; the tests
        ' below read columns by position.
        Return File.ReadAllLines(f.TextBox4.Text).Where(Function(l) l <> "").Select(Function(l) l.Split(vbTab)).ToArray()
    End Function

    ''' <summary>Item usage counts from the .SCU file, by item number.</summary>
    Private Shared Function Usage(f As SimulCAT.form1) As Integer()
        ' Column 1 of each .SCU line is the use count, kept in file order.
        Return Output(f, ".SCU").Select(Function(l) CInt(l.Split(vbTab)(1))).ToArray()
    End Function

    ''' <summary>The items each examinee took, from the response strings (CheckBox91).</summary>
    Private Shared Function ItemsTaken(f As SimulCAT.form1) As Integer()()
        ' Column 8 holds the comma-separated numbers of the items taken.
        Return Rows(f).Select(Function(r) r(8).Split(","c).Select(Function(x) CInt(x)).ToArray()).ToArray()
    End Function

    ''' <summary>A .wgix file of pretest items.</summary>
    Private Shared Function PretestFile(items As Integer) As String
        Dim pretest = Path.Combine(TempFolder(), "pretest.wgix")
        ' Each line is number, 1, model, 2, 1.0, i / 2 - 1 and 0.2, so the lines differ only in
        ' their sixth field: -0.5 for item 1 and 1 for item 4.
        File.WriteAllLines(pretest, Enumerable.Range(1, items).Select(Function(i) i & vbTab & "1" & vbTab & "3PLM" & vbTab & "2" & vbTab & "1.0" & vbTab & (i / 2 - 1) & vbTab & "0.2"))
        Return pretest
    End Function

    Private Shared Function FixedLengthRun(examinees As Integer, items As Integer, length As Integer) As SimulCAT.form1
        Dim f = NewRun(examinees, items)
        f.TextBox51.Text = CStr(length)
        Return f
    End Function

    <Fact>
    Sub EverySelectionMethodRuns()
        Dim f = FixedLengthRun(12, 60, 6)
        ' Each selection option runs twice: at fixed length 6, then at variable length capped at
        ' 15.
        For Each method In {f.RadioButton11, f.RadioButton13, f.RadioButton14, f.RadioButton15, f.RadioButton16, f.RadioButton17, f.RadioButton18, f.RadioButton19, f.RadioButton191, f.RadioButton151}
            method.Checked = True
            f.RadioButton51.Checked = True
            Assert.Empty(Run(f))
            Assert.Equal(12, Rows(f).Length)
            ' Column 4 is the number of items given, so a fixed length of 6 shows as "6".
            Assert.All(Rows(f), Sub(r) Assert.Equal("6", r(4)))
            f.RadioButton52.Checked = True
            f.CheckBox52.Checked = True : f.TextBox53.Text = "15" : f.TextBox57.Text = "15"
            Assert.Empty(Run(f))
            ' Under variable length, each row either reached an error of at most 0.35 in column 6
            ' or stopped at the cap of 15.
            Assert.All(Rows(f), Sub(r) Assert.True(CDbl(r(6)) <= 0.35 Or r(4) = "15"))
        Next
    End Sub

    <Fact>
    Sub VariableLengthStopsOnTheErrorRule()
        Dim f = NewRun(12, 80)
        f.RadioButton52.Checked = True
        ' A cap of 40 items and an error target of 0.4: each examinee stops at whichever comes
        ' first.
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
        ' 2 - i Mod 2 puts odd items in area 1 and even items in area 2: item 1 gives 1, item 2
        ' gives 2.
        For i = 1 To 20 : f.cont(i) = CStr(2 - i Mod 2) : Next
        Dim scc = Path.Combine(TempFolder(), "script.scc")
        ' The script asks for area 2, then area 1. Over 4 items, taking the first unused item of
        ' each area in pool order gives 2, 1, 4, 3 for everyone.
        File.WriteAllLines(scc, {"script", "1" & vbTab & "2", "2" & vbTab & "1"})
        CallPrivate(f, "ReadinContentBalancing", scc)
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal({2, 1, 4, 3}, taken))
    End Sub

    <Fact>
    Sub RetirementSkipsOnlyItemsAtTheCriterion()
        Dim f = FixedLengthRun(20, 40, 5)
        ' At a criterion of 4, no item may be used more than 4 times, and column 2 of the usage
        ' file is nonzero for at least one item.
        f.CheckBox23.Checked = True : f.TextBox21.Text = "4"
        Assert.Empty(Run(f))
        Assert.Equal(20, Rows(f).Length)
        Assert.True(Usage(f).Max() <= 4)
        Assert.Contains(Output(f, ".SCU"), Function(l) l.Split(vbTab)(2) <> "0")
    End Sub

    <Fact>
    Sub NoEligibleItemStopsTheRunWithItsMessage()
        ' Three items, one per test, each retired after one use: three examinees use up the pool,
        ' so the 4th of 5 is left with no item.
        Dim f = FixedLengthRun(5, 3, 1)
        f.CheckBox23.Checked = True : f.TextBox21.Text = "1"
        f.CheckBox96.Checked = True
        f.RadioButton2.Checked = True : f.TextBox12.Text = "1"
        CallPrivate(f, "ReadinPreitem", PretestFile(2))
        Dim shown = Run(f)
        ' The stopped run must show two modal windows.
        Assert.Equal(2, shown.Count)
        Assert.Contains("No eligible item available for 4th examinee", f.TextBox100.Text)
        ' The stop closes every output, so the next run writes them all.
        f.TextBox21.Text = "2"
        Assert.Empty(Run(f))
        ' At 2 uses the pool lasts (3 items × 2 uses ≥ 5 tests), and the .DAT and .SCP outputs
        ' hold all five examinees.
        Assert.Equal(5, Output(f, ".DAT").Length)
        Assert.Equal(5, Output(f, ".SCP").Count(Function(l) l <> ""))
    End Sub

    <Fact>
    Sub RandomesqueDrawsAmongTheEligibleWhenFewerRemain()
        Dim f = FixedLengthRun(8, 6, 6)
        ' Randomesque draws from the best 5, but in 6-item tests from a 6-item pool fewer than 5
        ' remain near the end; each examinee must still take all six items once.
        f.RadioButton21.Checked = True : f.TextBox211.Text = "5"
        f.CheckBox91.Checked = True
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal({1, 2, 3, 4, 5, 6}, taken.OrderBy(Function(x) x)))
    End Sub

    <Fact>
    Sub ExposureControlsRun()
        Dim f = FixedLengthRun(15, 60, 5)
        ' Four exposure options at fixed length, then the last one again at variable length capped
        ' at 20.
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
            ' Each line's first field is skipped, and so is the first line for RadioButton25. At
            ' least one value must be below 1.
            Dim parameters = File.ReadAllLines(sce).Skip(If(method Is f.RadioButton25, 1, 0)).SelectMany(Function(l) l.Split(vbTab).Skip(1)).Select(Function(x) CDbl(x))
            Assert.Contains(parameters, Function(p) p < 1)
            ' The derived file is then copied and loaded through TextBox19, and the run must
            ' accept it.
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
        ' Item i has i Mod 3 previous uses, so item 3 has 0 and item 4 has 1.
        File.WriteAllLines(scu, Enumerable.Range(1, 40).Select(Function(i) i & vbTab & (i Mod 3) & vbTab & "0"))
        f.CheckBox6.Checked = True : f.TextBox17.Text = scu
        f.RadioButton22.Checked = True : f.RadioButton23.Checked = True : f.RadioButton222.Checked = True
        f.TextBox22.Text = "2"
        f.RadioButton52.Checked = True
        f.CheckBox52.Checked = True : f.TextBox53.Text = "10"
        f.CheckBox43.Checked = True
        Assert.Empty(Run(f))
        Assert.Equal(20, Rows(f).Length)
        ' The log box must report that the previous usage file was read.
        Assert.Contains("previous item usage information", f.TextBox100.Text)
    End Sub

    ''' <summary>A previous usage file giving every item the same count.</summary>
    Private Shared Function UsageFile(items As Integer, uses As Integer) As String
        Dim scu = Path.Combine(TempFolder(), "previous.scu")
        ' Each line is the item number, the count, then 0.
        File.WriteAllLines(scu, Enumerable.Range(1, items).Select(Function(i) i & vbTab & uses & vbTab & "0"))
        Return scu
    End Function

    <Fact>
    Sub AnUnreadableKliConstantOrPocketSizeEndsTheRun()
        Dim f = FixedLengthRun(6, 20, 3)
        ' A non-numeric value for the KLI method, then a non-numeric pocket size; each must end
        ' the run with one Error box and leave the tab control and menu enabled.
        f.RadioButton18.Checked = True : f.TextBox15.Text = "x"
        Assert.Equal({"Error"}, Run(f))
        f.RadioButton11.Checked = True
        f.RadioButton82.Checked = True : f.TextBox11.Text = "x"
        Assert.Equal({"Error"}, Run(f))
        Assert.True(f.TabControl1.Enabled And f.MenuStrip1.Enabled)
    End Sub

    <Fact>
    Sub AMissingUsageFileEndsTheRunAndTheNextRunWorks()
        Dim f = FixedLengthRun(6, 20, 3)
        ' A path in a new empty folder, so the file cannot exist.
        f.CheckBox6.Checked = True : f.TextBox17.Text = Path.Combine(TempFolder(), "none.scu")
        Assert.Equal({"Error"}, Run(f))
        Assert.True(f.TabControl1.Enabled And f.MenuStrip1.Enabled)
        f.TextBox17.Text = UsageFile(20, 0)
        Assert.Empty(Run(f))
        Assert.Equal(6, Rows(f).Length)
    End Sub

    ''' <summary>
    ''' Runs with a file one line long in the box, which the run refuses, then with the sound file
    ''' of the same name, which must load.
    ''' </summary>
    Private Shared Sub AShortFileThenTheSoundOne(f As SimulCAT.form1, box As TextBox, name As String, sound As IEnumerable(Of String))
        box.Text = Path.Combine(TempFolder(), name)
        ' Only the first line is written, so the file is too short for the run. The second write
        ' goes to a new folder under the same name.
        File.WriteAllLines(box.Text, sound.Take(1))
        Assert.Equal({"Error"}, Run(f))
        box.Text = Path.Combine(TempFolder(), name)
        File.WriteAllLines(box.Text, sound)
        Assert.Empty(Run(f))
        Assert.Equal(6, Rows(f).Length)
    End Sub

    <Fact>
    Sub AShortExposureParameterFileDoesNotBlockTheNextLoad()
        Dim f = FixedLengthRun(6, 20, 3)
        f.RadioButton22.Checked = True : f.RadioButton23.Checked = True : f.RadioButton221.Checked = True
        ' Twenty lines, one per pool item, each with 0.5.
        AShortFileThenTheSoundOne(f, f.TextBox19, "run.sce", Enumerable.Range(1, 20).Select(Function(i) i & vbTab & "0.5"))
    End Sub

    <Fact>
    Sub AShortInitialThetaFileDoesNotBlockTheNextLoad()
        Dim f = FixedLengthRun(6, 20, 3)
        f.RadioButton47.Checked = True
        ' Six lines, one per examinee.
        AShortFileThenTheSoundOne(f, f.TextBox49, "start.wge", Enumerable.Range(1, 6).Select(Function(i) i & vbTab & "0.5"))
    End Sub

    <Fact>
    Sub AShortDifFileDoesNotBlockTheNextLoad()
        Dim f = FixedLengthRun(6, 20, 3)
        f.CheckBox4.Checked = True
        ' Twenty item lines in the pretest layout, each with 0 in the sixth field.
        AShortFileThenTheSoundOne(f, f.TextBox16, "dif.wgix", Enumerable.Range(1, 20).Select(Function(i) i & vbTab & "1" & vbTab & "3PLM" & vbTab & "2" & vbTab & "1.0" & vbTab & "0" & vbTab & "0"))
    End Sub

    <Fact>
    Sub AStopInsideTheDerivationEndsTheRun()
        Dim f = FixedLengthRun(5, 3, 1)
        f.RadioButton22.Checked = True : f.RadioButton23.Checked = True : f.RadioButton222.Checked = True
        f.TextBox22.Text = "2"
        ' A usage file shorter than the pool: its message once, then the window usable.
        f.CheckBox6.Checked = True : f.TextBox17.Text = UsageFile(2, 0)
        Assert.Equal({"Error"}, Run(f))
        Assert.True(f.TabControl1.Enabled And f.MenuStrip1.Enabled)
        ' A sound one, and a retirement at one use that leaves the 4th examinee no item.
        f.TextBox17.Text = UsageFile(3, 0)
        f.CheckBox23.Checked = True : f.TextBox21.Text = "1"
        Run(f)
        ' Exactly one line of the log box reports the stop, and no completion message appears.
        Assert.Single(f.TextBox100.Lines, Function(l) l.Contains("stopped processing"))
        Assert.True(f.TabControl1.Enabled And f.MenuStrip1.Enabled)
        Assert.DoesNotContain("have been completed", f.TextBox100.Text)
        f.CheckBox23.Checked = False
        ' With retirement off, the same settings finish for all 5 examinees.
        Assert.Empty(Run(f))
        Assert.Equal(5, Rows(f).Length)
    End Sub

    <Fact>
    Sub PreviousUsageCountsTowardTheRetirementDay()
        ' Two previous uses and a criterion of 3: an item retires at its first use in this run.
        Dim f = FixedLengthRun(10, 40, 3)
        ' Every item starts with 2 uses, so with criterion 3 each retires at its first use here:
        ' 10 examinees × 3 items use 30 distinct items once each, and each shows a nonzero column
        ' 2.
        f.CheckBox6.Checked = True : f.TextBox17.Text = UsageFile(40, 2)
        f.CheckBox23.Checked = True : f.TextBox21.Text = "3"
        Assert.Empty(Run(f))
        Dim used = Output(f, ".SCU").Select(Function(l) l.Split(vbTab)).Where(Function(u) u(1) <> "0").ToList()
        Assert.Equal(30, used.Count)
        Assert.All(used, Sub(u) Assert.NotEqual("0", u(2)))
    End Sub

    ''' <summary>
    ''' The 3PL maximum likelihood estimate by Fisher scoring from 0, steps capped at 1, done when a
    ''' step is under 0.001 within 20 rounds (else NaN). P is kept within [0.00001, 0.99999], as the
    ''' fenced estimators keep it.
    ''' </summary>
    Private Shared Function Mle(items As IEnumerable(Of (a As Double, b As Double, c As Double, u As Integer))) As Double
        Dim theta = 0.0
        For round = 1 To 20
            Dim score = 0.0, information = 0.0
            For Each it In items
                ' 1.702 is the logistic scaling constant also used for the expected estimates
                ' above.
                Dim logistic = 1 / (1 + Math.Exp(-1.702 * it.a * (theta - it.b)))
                Dim p = Math.Min(0.99999, Math.Max(0.00001, it.c + (1 - it.c) * logistic))
                ' The score and information of the 3PL item: (P - c) / (1 - c) is the logistic part.
                score += 1.702 * it.a * (it.u - p) * logistic / p
                information += (1.702 * it.a) ^ 2 * (1 - p) * p * (logistic / p) ^ 2
            Next
            ' A Fisher scoring step is score over information, clamped to [-1, 1] so that no
            ' single step moves theta by more than 1.
            Dim change = Math.Max(-1, Math.Min(1, score / information))
            theta += change
            ' Converging returns theta after the small step is added.
            If Math.Abs(change) < 0.001 Then Return theta
        Next
        ' Without convergence in 20 rounds the result is NaN, which the caller skips.
        Return Double.NaN
    End Function

    <Fact>
    Sub PocketEstimatesUseOnlyTheResponsesOutsideThePocket()
        ' A moving window of 3: at the jth item the pocket holds the last three, so items 1 to
        ' j - 3 are estimated on.
        Dim f = FixedLengthRun(30, 60, 10)
        ' Pocket size 3 with RadioButton83. Columns 9, 10 and 11 of each row then hold the
        ' responses, the items and the interim estimates.
        f.RadioButton83.Checked = True : f.TextBox11.Text = "3"
        f.CheckBox91.Checked = True : f.CheckBox92.Checked = True
        For Each fenced In {False, True}
            If fenced Then f.RadioButton46.Checked = True Else f.RadioButton43.Checked = True
            Assert.Empty(Run(f))
            Dim compared = 0
            For Each r In Rows(f)
                Dim taken = r(10).Split(","c).Select(Function(x) CInt(x)).ToArray()
                Dim interim = r(11).Split(","c).Select(Function(x) CDbl(x)).ToArray()
                For j = 4 To 9
                    ' For each of the first j - 3 items taken, gathers its three values from the
                    ' form and its scored response, the p-th character of column 9.
                    Dim outside = Enumerable.Range(0, j - 3).Select(Function(p) (CDbl(f.a(taken(p), 1)), CDbl(f.b(taken(p), 1)), CDbl(f.c(taken(p), 1)), CInt(CStr(r(9)(p))))).ToList()
                    ' The fences are items with a = 3 and c = 0, right at -3.5 and wrong at 3.5.
                    If fenced Then outside.AddRange({(3.0, -3.5, 0.0, 1), (3.0, 3.5, 0.0, 0)})
                    ' Choosing MLE also turned on the truncation of estimates to [-3, 3].
                    Dim expected = Math.Max(-3, Math.Min(3, Mle(outside)))
                    ' Where the reference finds no finite estimate, as with all right or all wrong
                    ' and no fences, nothing is compared.
                    If Double.IsNaN(expected) Then Continue For
                    Assert.InRange(interim(j), expected - 0.01, expected + 0.01)
                    compared += 1
                Next
            Next
            ' More than 30 comparisons over 30 examinees and 6 positions each, so skipped cases
            ' cannot leave the check empty.
            Assert.True(compared > 30)
        Next
    End Sub

    <Fact>
    Sub ContentBalancingByScriptAndByWeight()
        Dim f = FixedLengthRun(10, 40, 6)
        f.CheckBox91.Checked = True
        ' 1 + i Mod 2 puts odd items in area 2 and even items in area 1.
        For i = 1 To 40 : f.cont(i) = CStr(1 + (i Mod 2)) : Next
        Dim folder = TempFolder()
        Dim script = Path.Combine(folder, "script.scc")
        ' A three-step script of areas 1, 1, 2, repeated to fill 6 items, gives 1, 1, 2, 1, 1, 2.
        File.WriteAllLines(script, {"script", "1" & vbTab & "1", "2" & vbTab & "1", "3" & vbTab & "2"})
        CallPrivate(f, "ReadinContentBalancing", script)
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal({"1", "1", "2", "1", "1", "2"}, taken.Select(Function(i) f.cont(i))))

        Dim weight = Path.Combine(folder, "weight.scc")
        File.WriteAllLines(weight, {"weight", "1" & vbTab & "50", "2" & vbTab & "50"})
        ' Loading a weight file selects RadioButton33. Equal weights of 50 give 3 of the 6 items
        ' from area 1.
        CallPrivate(f, "ReadinContentBalancing", weight)
        Assert.True(f.RadioButton33.Checked)
        Assert.Empty(Run(f))
        Assert.All(ItemsTaken(f), Sub(taken) Assert.Equal(3, taken.Count(Function(i) f.cont(i) = "1")))
    End Sub
    <Fact>
    Sub EachResponseComesFromTheExamineesOwnTheta()
        Dim f = FixedLengthRun(8, 30, 4)
        Dim wge = Path.Combine(TempFolder(), "extremes.wge")
        ' Examinees 1-3 and 7-8 are at 6, and the rest at -6.
        File.WriteAllLines(wge, Enumerable.Range(1, 8).Select(Function(i) i & vbTab & If(i <= 3 Or i >= 7, "6.000", "-6.000")))
        CallPrivate(f, "readinability", wge)
        ' Every item gets the same values 2, 0 and 0, so responses depend only on each examinee's
        ' theta; at ±6 the test expects all right or all wrong.
        For i = 1 To 30 : f.a(i, 1) = 2 : f.b(i, 1) = 0 : f.c(i, 1) = 0 : Next
        f.TextBox61.Text = "3" : f.TextBox62.Text = "2"
        f.CheckBox91.Checked = True
        Assert.Empty(Run(f))
        Dim thetas = File.ReadAllLines(wge).Select(Function(l) l.Split(vbTab)(1)).ToArray()
        For Each r In Rows(f)
            ' Column 2 is the examinee number and column 3 the true theta, which must match that
            ' examinee's line in the file.
            Assert.Equal(thetas(CInt(r(2)) - 1), r(3).Trim())
            Assert.Equal(If(r(3).Trim() = "6.000", "1111", "0000"), r(7))
        Next
    End Sub

    <Fact>
    Sub UsageUpdateModesKeepTheirOwnSnapshots()
        ' Everyone starts at theta 0 and takes one item, so all want the same best item; it retires
        ' at 2 uses as soon as the usage that the mode updates says so.
        Dim f = FixedLengthRun(16, 30, 1)
        f.RadioButton41.Checked = True : f.TextBox40.Text = "0"
        f.CheckBox23.Checked = True : f.TextBox21.Text = "2"
        f.TextBox61.Text = "4" : f.TextBox62.Text = "2"
        ' Each update mode is paired with the usage counts expected for the items used; every list
        ' sums to 16, one use per examinee.
        For Each setting In {(f.RadioButton26, {2, 2, 2, 2, 2, 2, 2, 2}), (f.RadioButton27, {4, 4, 4, 4}), (f.RadioButton28, {8, 8})}
            setting.Item1.Checked = True
            Assert.Empty(Run(f))
            Assert.Equal(setting.Item2, Usage(f).Where(Function(u) u > 0))
        Next
    End Sub

    <Fact>
    Sub ErrorStatisticsGiveTheErrorAtTheTrueTheta()
        Dim f = FixedLengthRun(30, 60, 8)
        f.CheckBox95.Checked = True : f.CheckBox99.Checked = True : f.CheckBox96.Checked = True
        Assert.Empty(Run(f))
        Dim results = Rows(f)
        ' The overall rows cover every examinee, the one with the largest true theta included.
        Dim overall = Output(f, "_ErrStats.txt").Where(Function(l) l.Contains("=")).ToDictionary(Function(l) l.Split("="c)(0).Trim(), Function(l) CDbl(l.Split("="c)(1)))
        Assert.Equal(30, overall("N"))
        ' Bias is the estimate (column 5) minus the true theta (column 3), averaged over every
        ' row.
        Dim bias = results.Average(Function(r) CDbl(r(5)) - CDbl(r(3)))
        Assert.InRange(overall("BIAS"), bias - 0.001, bias + 0.001)
        ' The last comma entry of column 8 is averaged and compared with SEE(true).
        Dim trueSee = results.Average(Function(r) CDbl(r(8).Split(","c).Last()))
        Assert.InRange(overall("SEE(true)"), trueSee - 0.001, trueSee + 0.001)
        Assert.Equal(30, Output(f, ".DAT").Length)
        Assert.Contains(Output(f, ".LOG"), Function(l) l.Contains("Full response maxtrix for replication 1 has been saved"))
    End Sub
    <Fact>
    Sub ReplicationsWithASeedRepeatThemselves()
        Dim f = FixedLengthRun(10, 40, 5)
        ' Two replications give 20 rows with 1 and 2 in column 0, and a second run must write the
        ' same file text.
        f.CheckBox3.Checked = True : f.TextBox3.Text = "2"
        Assert.Empty(Run(f))
        Dim first = File.ReadAllText(f.TextBox4.Text)
        Assert.Equal(20, Rows(f).Length)
        Assert.Equal({"1", "2"}, Rows(f).Select(Function(r) r(0)).Distinct())
        Assert.Empty(Run(f))
        Assert.Equal(first, File.ReadAllText(f.TextBox4.Text))
    End Sub

    <Fact>
    Sub EveryEstimatorRuns()
        Dim f = FixedLengthRun(10, 40, 6)
        For Each method In {f.RadioButton43, f.RadioButton46, f.RadioButton44, f.RadioButton45}
            method.Checked = True
            Assert.Empty(Run(f))
            Assert.Equal(10, Rows(f).Length)
            ' Each estimator must finish and put every estimate in column 5 within [-10, 10].
            Assert.All(Rows(f), Sub(r) Assert.InRange(CDbl(r(5)), -10.0, 10.0))
        Next
    End Sub

    <Fact>
    Sub InitialThetaFixedRandomOrFromAFile()
        Dim f = FixedLengthRun(6, 30, 3)
        f.CheckBox92.Checked = True
        Dim wge = Path.Combine(TempFolder(), "start.wge")
        File.WriteAllLines(wge, Enumerable.Range(1, 6).Select(Function(i) i & vbTab & "-1.5"))
        f.TextBox49.Text = wge
        ' Fixed start 0.5 shown with three decimals, a random start within [-0.5, 0.5], or -1.5
        ' read from the file; the first entry of column 8 is checked.
        For Each setting In {(f.RadioButton41, "0.500"), (f.RadioButton42, Nothing), (f.RadioButton47, "-1.500")}
            setting.Item1.Checked = True
            f.TextBox40.Text = "0.5"
            Assert.Empty(Run(f))
            Dim starts = Rows(f).Select(Function(r) r(8).Split(","c)(0).Trim()).ToList()
            If setting.Item2 Is Nothing Then
                Assert.All(starts, Sub(t) Assert.InRange(CDbl(t), -0.5, 0.5))
            Else
                Assert.All(starts, Sub(t) Assert.Equal(setting.Item2, t))
            End If
        Next
    End Sub

    <Fact>
    Sub ItemReviewOptionsRun()
        Dim f = FixedLengthRun(8, 40, 6)
        ' Review size 2, used by each of the three review options.
        f.TextBox11.Text = "2"
        For Each review In {f.RadioButton82, f.RadioButton83, f.RadioButton84}
            review.Checked = True
            Assert.Empty(Run(f))
            Assert.Equal(8, Rows(f).Length)
        Next
        ' Variable Length, whatever was chosen before, leaves the review options usable.
        f.RadioButton52.Checked = True : f.RadioButton51.Checked = True : f.RadioButton52.Checked = True
        ' After switching to variable length, the review group stays enabled.
        Assert.True(f.GroupBox16.Enabled)
        f.RadioButton84.Checked = True
        f.CheckBox52.Checked = True : f.TextBox53.Text = "10"
        Assert.Empty(Run(f))
        Assert.Equal(8, Rows(f).Length)
    End Sub

    <Fact>
    Sub PretestItemsAreAdministeredAndSaved()
        Dim f = FixedLengthRun(8, 40, 5)
        CallPrivate(f, "ReadinPreitem", PretestFile(4))
        f.RadioButton2.Checked = True : f.TextBox12.Text = "2"
        Assert.Empty(Run(f))
        ' The .SCP output must have one nonblank line per examinee, 8 in all.
        Assert.Equal(8, Output(f, ".SCP").Count(Function(l) l <> ""))
    End Sub

    <Fact>
    Sub DifItemsAnswerInsteadOfThePool()
        Dim f = FixedLengthRun(8, 20, 4)
        f.CheckBox91.Checked = True
        Dim dif = Path.Combine(TempFolder(), "dif.wgix")
        ' All 20 DIF lines carry -20 in the sixth field. Every response must come out right, so
        ' these values, not the pool's, produce the answers.
        File.WriteAllLines(dif, Enumerable.Range(1, 20).Select(Function(i) i & vbTab & "1" & vbTab & "3PLM" & vbTab & "2" & vbTab & "1.0" & vbTab & "-20" & vbTab & "0"))
        f.CheckBox4.Checked = True : f.TextBox16.Text = dif
        Assert.Empty(Run(f))
        Assert.Contains("DIF/drift item data file", f.TextBox100.Text)
        Assert.All(Rows(f), Sub(r) Assert.Equal("1111", r(7)))
    End Sub
End Class
