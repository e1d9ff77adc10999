Imports SimulCAT

''' <summary>The item response model and scoring classes, checked against hand computations.</summary>
Public Class ModelTests
    ''' <summary>
    ''' Plain logistic function with no scaling constant, used for the hand-computed expectations.
    ''' </summary>
    Private Shared Function Logistic(z As Double) As Double
        Return 1 / (1 + Math.Exp(-z))
    End Function

    <Fact>
    Sub ThreeParameterItem()
        ' The scale is 1.702 with values 1, 0 and 0.2: at theta 0 the logistic part is 0.5, so P =
        ' 0.2 + 0.8 * 0.5 = 0.6 and the wrong-answer category gets 0.4.
        Dim it As New Item("I1", "1", "3PLM", 1.702F, "1", "0", "0.2")
        Assert.Equal(0.6, CDbl(it.SCRF(0, 1)), 5)
        Assert.Equal(0.4, CDbl(it.SCRF(0, 0)), 5)
        Assert.Equal(0.6, CDbl(it.IRF(0)), 5)
        ' The 3PL information is D^2 a^2 P Q ((P - c) / ((1 - c) P))^2; here (0.6 - 0.2) / 0.8 =
        ' 0.5, and 0.5 over P gives the 0.5 / 0.6 factor.
        Assert.Equal(1.702 ^ 2 * 0.6 * 0.4 * (0.5 / 0.6) ^ 2, CDbl(it.IIF(0)), 4)
    End Sub

    <Fact>
    Sub GmatItemTakesItsModelAndCategories()
        ' The constructor takes the model and the count as separate arguments, and both are stored
        ' as given.
        Dim it As New GMATItem("X", 1, 2, "3PLM", 1, "0", 0.2, 1)
        Assert.Equal("3PLM", it.model)
        Assert.Equal(2, it.km)
        Assert.Equal(0.2, it.c(0), 6)
        ' With the scale set to 1 and values 1 and 0, the logistic part at theta 0 is 0.5, so P is
        ' again 0.2 + 0.8 * 0.5 = 0.6.
        it.Dscale = 1
        Assert.Equal(0.6, CDbl(it.SCRF(0, 1)), 5)
    End Sub

    <Fact>
    Sub GradedItem()
        ' GRM;3 gives three categories with thresholds -1 and 1. Each category probability is a
        ' difference of cumulative curves: at theta 0, P(at least 1) = Logistic(1) and P(at least
        ' 2) = Logistic(-1).
        Dim it As New Item("G", "1", "GRM;3", 1, "1", "-1;1")
        Dim upper = Logistic(1), lower = Logistic(-1)
        Dim p = {1 - upper, upper - lower, lower}
        For k = 0 To 2
            Assert.Equal(p(k), CDbl(it.SCRF(0, k)), 5)
        Next
        ' IRF is the expected score over the top score 2, that is (p1 + 2 p2) / 2.
        Assert.Equal((p(1) + 2 * p(2)) / 2, CDbl(it.IRF(0)), 5)
        ' With slope and scale both 1, information equals the score variance, E[k^2] - E[k]^2.
        Assert.Equal(p(1) + 4 * p(2) - (p(1) + 2 * p(2)) ^ 2, CDbl(it.IIF(0)), 4)
    End Sub

    <Fact>
    Sub GeneralizedPartialCreditItem()
        Dim it As New Item("P", "1", "GPCM;3", 1, "1.5", "-1;1")
        ' Category k: exp of the sum of a(theta - b_j) over the first k steps, at theta 0.5.
        Dim num = {1.0, Math.Exp(1.5 * 1.5), Math.Exp(1.5 * 1.5 + 1.5 * -0.5)}
        ' Each category probability is its numerator over this total.
        Dim total = num.Sum()
        For k = 0 To 2
            Assert.Equal(num(k) / total, CDbl(it.SCRF(0.5F, k)), 5)
        Next
        ' Information is a^2 times the variance of the category score: 2.25 * (E[k^2] - E[k]^2).
        Dim mean = (num(1) + 2 * num(2)) / total
        Assert.Equal(1.5 ^ 2 * ((num(1) + 4 * num(2)) / total - mean ^ 2), CDbl(it.IIF(0.5F)), 4)
    End Sub

    <Fact>
    Sub NominalItem()
        ' Slopes 1, 0 and -1 with zero intercepts: at theta 1 the numerators are e, 1 and 1/e.
        Dim it As New Item("N", "1", "NRM;3", 1, "1;0;-1", "0;0;0")
        Dim num = {Math.E, 1.0, 1 / Math.E}
        Dim p = num.Select(Function(x) x / num.Sum()).ToArray()
        For k = 0 To 2
            Assert.Equal(p(k), CDbl(it.SCRF(1, k)), 5)
        Next
        ' a'(diag(P) - PP')a: the variance of the slopes under P.
        Assert.Equal(p(0) + p(2) - (p(0) - p(2)) ^ 2, CDbl(it.IIF(1)), 4)
    End Sub

    <Fact>
    Sub NormalOgiveItem()
        ' Normal ogive with scale 1, values 2 and 0.5: P is the normal CDF of 2(theta - 0.5),
        ' giving 0.5 at 0.5, about 0.841345 at 1 and about 0.02275 at -0.5.
        Dim it As New Item("O", "1", "NOM", 1, "2", "0.5")
        Assert.Equal(0.5, CDbl(it.SCRF(0.5F, 1)), 6)
        Assert.Equal(0.841345, CDbl(it.SCRF(1, 1)), 5)
        Assert.Equal(0.022750, CDbl(it.SCRF(-0.5F, 1)), 5)
    End Sub

    <Fact>
    Sub PersonDScoreAndItsError()
        ' Two DRFM3 items with delta 1 and 3, so the total delta is 4.
        Dim items As New List(Of Item) From {
            New Item("D1", "1", "DRFM3", 1, "1", "0.5", "0", in_delta:=1),
            New Item("D2", "1", "DRFM3", 1, "1", "0.25", "0", in_delta:=3)}
        Dim p As New Person("P1") With {.dScore = 0.5}
        ' P is 0.5 and 0.75: the ratio term is 1 and 1/3.
        Assert.Equal((0.5 * 1 + 0.75 * 3) / 4, CDbl(p.Exp_Dscore(items)), 5)
        ' The error is the square root of the sum of delta^2 P(1 - P), over the total delta 4: 1 *
        ' 0.25 plus 9 * 0.75 * 0.25 = 9 * 0.1875.
        Assert.Equal(Math.Sqrt(0.25 + 9 * 0.1875) / 4, CDbl(p.SE_Dscore(items)), 5)
    End Sub

    <Fact>
    Sub ConditionalStatisticsTakeTheLowerBoundAndLeaveTheUpper()
        ' Each tuple is true theta, estimate, estimated SEE, true SEE and test length. With bounds
        ' 0 and 1, only the persons at true theta 0 and 0.5 count: their errors are 0.3 and -0.4,
        ' and the person at exactly 1 is left out.
        Dim persons = {(-1.0, -0.5, 0.3, 0.25, 10), (0.0, 0.3, 0.4, 0.3, 20), (0.5, 0.1, 0.2, 0.4, 30), (1.0, 2.0, 0.9, 0.5, 40)}.Select(
            Function(v, i)
                Dim p As New Person("P" & i) With {.NOfAdministeredItems = v.Item5}
                p.theta.Add(v.Item1) : p.thetaEst.Add(v.Item2) : p.thetaEstSEE.Add(v.Item3) : p.trueThetaSEE.Add(v.Item4)
                Return p
            End Function).ToList()
        Assert.Equal((0.3 + -0.4) / 2, CDbl(DorreNia.CBIAS(persons, 0, 0, 1)), 6)
        Assert.Equal((0.3 + 0.4) / 2, CDbl(DorreNia.CMAE(persons, 0, 0, 1)), 6)
        Assert.Equal(Math.Sqrt((0.09 + 0.16) / 2), CDbl(DorreNia.CRMSE(persons, 0, 0, 1)), 6)
        ' CSEE averages the estimated SEEs 0.4 and 0.2, CSEET the true ones 0.3 and 0.4.
        Assert.Equal((0.4 + 0.2) / 2, CDbl(DorreNia.CSEE(persons, 0, 0, 1)), 6)
        Assert.Equal((0.3 + 0.4) / 2, CDbl(DorreNia.CSEET(persons, 0, 0, 1)), 6)
        ' The mean length of 20 and 30 is 25. An interval holding nobody gives 0 rather than an
        ' error.
        Assert.Equal(25.0, CDbl(DorreNia.CTestLength(persons, 0, 0, 1)))
        Assert.Equal(0.0, CDbl(DorreNia.CTestLength(persons, 0, 5, 6)))
    End Sub

    <Fact>
    Sub TestCharacteristicInformationAndErrorCurves()
        ' Two identical 2PL items with scale 1 and values 2 and 0: at theta 0 each has P 0.5, so
        ' TCC is 1, TIF is 2 * 4 * 0.25 = 2 and the error is 1 / sqrt 2.
        Dim items As New List(Of Item) From {New Item("A", "1", "2PLM", 1, "2", "0"), New Item("B", "1", "2PLM", 1, "2", "0")}
        Assert.Equal(1.0, CDbl(DorreNia.TCC(items, 0)), 5)
        Assert.Equal(2 * 4 * 0.25, CDbl(DorreNia.TIF(items, 0)), 5)
        Assert.Equal(1 / Math.Sqrt(2.0), CDbl(DorreNia.CSEE(items, 0)), 5)
    End Sub

    <Fact>
    Sub ASummedScoreBelowTheGuessingFloorEndsTheSearch()
        ' Three items with c 0.2 never score below 0.6 in all, so a score of 0 (0.4 in the search)
        ' or 0.3 is never reached.
        Dim items = Enumerable.Range(1, 3).Select(Function(i) New Item("G" & i, "1", "3PLM", 1.702F, "1", "0", "0.2")).ToList()
        ' The searches run off the test thread with a 30-second wait, so a search that never ends
        ' fails the test instead of hanging it.
        Dim search = Threading.Tasks.Task.Run(Function() {CDbl(DorreNia.FindTheta4SummedScore_CSM(items, 0, 2)), CDbl(DorreNia.FindTheta4SummedScore_CT(items, 0.3F, 2))})
        Assert.True(search.Wait(30000))
        ' Both searches give up near -9 rather than returning a theta for a score that cannot be
        ' reached.
        Assert.All(search.Result, Sub(theta) Assert.InRange(theta, -9.1, -9))
    End Sub

    <Fact>
    Sub MaximumLikelihoodAndModalEstimates()
        Dim items = Enumerable.Range(1, 3).Select(Function(i) New Item("M" & i, "1", "3PLM", 1, "1", "0", "0")).ToList()
        ' Two of three equal items right: P = 2/3, so theta = ln 2 / D.
        Assert.Equal(Math.Log(2) / 1.702, CDbl(DorreNia.MLE(items, New List(Of String) From {"1", "1", "0"})), 3)
        ' The only filled row, row 1, gets the values 1, 0 and 0; row 0 stays zero.
        Dim itemPar(1, 2) As Single
        itemPar(1, 0) = 1 : itemPar(1, 1) = 0 : itemPar(1, 2) = 0
        ' One right answer under a standard normal prior, D = 1: theta = 1 - P(theta).
        Dim est = CDbl(DorreNia.MAP(New List(Of Resp) From {New Resp("1", 1, "P", "1")}, itemPar, 1))
        ' The posterior mode solves 1 - P(theta) - theta = 0, so the estimate is checked against
        ' that fixed point instead of a stored number.
        Assert.Equal(1 - Logistic(est), est, 3)
    End Sub

    <Fact>
    Sub TestModuleStatistics()
        Dim m As New TestModule("1")
        m.itemList.Add(New Item("A", "1", "DRFM3", 1, "1", "0.5", "0", in_delta:=1))
        m.itemList.Add(New Item("B", "1", "DRFM3", 1, "3", "0.25", "0", in_delta:=3))
        ' The a values 1 and 3 give mean 2 and SD 1, since each lies 1 from the mean; b values 0.5
        ' and 0.25 give 0.375, and the deltas 1 and 3 give mean 2, sum 4 and SD 1.
        Assert.Equal(2.0, CDbl(m.Mean_a()))
        Assert.Equal(1.0, CDbl(m.SD_a()))
        Assert.Equal(0.375, CDbl(m.Mean_b()))
        Assert.Equal(2.0, CDbl(m.Mean_delta()))
        Assert.Equal(4.0, CDbl(m.Sum_delta()))
        Assert.Equal(1.0, CDbl(m.SD_delta()))
        ' At 0.5, item A gives P 0.5 and item B 1 / (1 + (1/3)^3).
        Dim pB = 1 / (1 + (1 / 3.0) ^ 3)
        Assert.Equal((0.5 + pB) / 2, CDbl(m.Delta_P(0.5F)), 5)
        ' At 0.5 the error is the square root of 1 * 0.25 + 9 * pB(1 - pB), over the total delta
        ' 4.
        Assert.Equal(Math.Sqrt(0.25 + 9 * pB * (1 - pB)) / 4, CDbl(m.SE_DScore(0.5)), 5)
    End Sub

    <Fact>
    Sub TestFormInformationAndError()
        ' itemBlock starts as an empty list so AddItem and AddItems have a list to add to.
        Dim form As New TestForm("F") With {.itemBlock = New List(Of Item)}
        form.AddItem(New Item("A", "1", "2PLM", 1, "2", "0"))
        form.AddItems(New List(Of Item) From {New Item("B", "1", "2PLM", 1, "2", "0"), New Item("C", "1", "2PLM", 1, "2", "0")})
        ' Each item gives 4P(1 - P) with P = 1 / (1 + e^-1) at theta 0.5: about 0.786, not a whole number.
        Dim p = Logistic(1)
        Assert.Equal(3 * 4 * p * (1 - p), CDbl(form.InformationFunction(0.5F)), 5)
        Assert.Equal(1 / Math.Sqrt(3 * 4 * p * (1 - p)), CDbl(form.SEE(0.5F)), 5)
        ' A different Item object, sharing only its first two arguments with B, is enough to
        ' remove B.
        form.RemoveItem(New Item("B", "1", "1PLM", 1, "", "0"))
        Assert.Equal(2, CInt(form.ItemCount()))
        ' IsItemIn gives 0 for an item that is not in the form.
        Assert.Equal(0, CInt(form.IsItemIn(New Item("B", "1", "1PLM", 1, "", "0"))))
    End Sub

    <Fact>
    Sub TargetStringsGiveWeightPointsAndTargets()
        Dim mold As New Mold("M") With {.target_TIF = New List(Of Single), .target_TIF_EP = New List(Of Single), .target_TCC = New List(Of Single), .target_TCC_EP = New List(Of Single)}
        ' Each string is weight;point@target;...: "2;-1@5;0@8" gives weight 2, points -1 and 0,
        ' and targets 5 and 8.
        mold.SetTarget_TIF("2;-1@5;0@8")
        mold.SetTarget_TCC("3;1@4")
        Assert.Equal(2.0F, mold.weight_TIF)
        Assert.Equal({-1.0F, 0F}, mold.target_TIF_EP)
        Assert.Equal({5.0F, 8.0F}, mold.target_TIF)
        Assert.Equal({4.0F}, mold.target_TCC)
        ' Form_old must parse the same strings into the same weights, points and targets.
        Dim old As New Form_old(1)
        old.SetTarget_TIF("2;-1@5;0@8")
        old.SetTarget_TCC("3;1@4")
        Assert.Equal({-1.0F, 0F}, old.target_TIF_EP)
        Assert.Equal({5.0F, 8.0F}, old.target_TIF)
        Assert.Equal(3.0F, old.weight_TCC)
        Assert.Equal({1.0F}, old.target_TCC_EP)
    End Sub

    <Fact>
    Sub ConstraintOperatorCodes()
        ' Operators are padded with spaces. Codes: = is 1, <= is 2, < is 3, >= is 4, > is 5, and
        ' both <> and the unknown ~ give 0.
        Dim codes = {"=", "<>", "<=", "<", ">=", ">", "~"}.Select(Function(s) New Constraint("x", " " & s & " ", 1).operSimbolCode)
        Assert.Equal({1, 0, 2, 3, 4, 5, 0}, codes)
    End Sub
End Class
