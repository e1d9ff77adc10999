''' <summary>
''' The C-prefixed criteria use persons whose true theta on one dimension lies in [lowerBound,
''' upperBound), so adjacent ranges never count a person twice.
''' </summary>
Public Class DorreNia

    '//Evaluation Criteria
    Shared Function mean(ByVal x As List(Of Single))
        Return x.Average(Function(k) k)
    End Function

    ''' <summary>
    ''' Sample standard deviation dividing by n - 1; a single value gives 0 / 0, which is NaN.
    ''' </summary>
    Shared Function SD(ByVal x As List(Of Single))
        Dim mid = mean(x)
        Dim result As Single = 0
        For Each k As Single In x
            result += (k - mid) ^ 2
        Next k
        result /= x.Count - 1
        result = Math.Sqrt(result)
        Return result

    End Function

    ''' <summary>
    ''' Mean of estimate minus true theta, where positive means overestimation. An empty range
    ''' divides by a zero count and gives NaN.
    ''' </summary>
    Shared Function CBIAS(ByVal persons As List(Of Person), ByVal thetaDimension As Integer, lowerBound As Double, upperBound As Double)
        Dim selectedPersons = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound).ToList
        Dim biasList = New List(Of Double)
        For Each p In selectedPersons
            biasList.Add(p.thetaEst(thetaDimension) - p.theta(thetaDimension))
        Next
        Dim result = 0.0# 'bias
        For Each d In biasList
            result += d
        Next
        result /= biasList.Count

        Return result
    End Function

    ''' <summary>
    ''' Mean absolute error, so over- and under-estimates do not cancel as they do in CBIAS.
    ''' </summary>
    Shared Function CMAE(ByVal persons As List(Of Person), ByVal thetaDimension As Integer, lowerBound As Double, upperBound As Double)
        Dim deltaList As New List(Of Double)
        Dim selectedPersons = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound).ToList
        For Each person In selectedPersons
            deltaList.Add(person.thetaEst(thetaDimension) - person.theta(thetaDimension))
        Next
        Dim result = 0.0# 'MAE
        For Each i In deltaList
            result += Math.Abs(i)
        Next
        result /= deltaList.Count
        Return result
    End Function


    ''' <summary>
    ''' Average of the standard error at the true theta for persons in the range.
    ''' </summary>
    Shared Function CSEET(ByVal persons As List(Of Person), ByVal thetaDimension As Integer, lowerBound As Double, upperBound As Double)

        Dim deltaList As New List(Of Double)
        Dim selectedPersons = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound).ToList
        For Each person In selectedPersons
            deltaList.Add(person.trueThetaSEE(thetaDimension))
        Next
        Dim result = 0.0#
        For Each i In deltaList
            result += Math.Abs(i)
        Next
        result /= deltaList.Count
        Return result
    End Function


    Shared Function CSEE(ByVal persons As List(Of Person), ByVal thetaDimension As Integer, lowerBound As Double, upperBound As Double)

        Dim deltaList As New List(Of Double)
        Dim selectedPersons = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound).ToList
        For Each person In selectedPersons
            deltaList.Add(person.thetaEstSEE(thetaDimension))
        Next
        Dim result = 0.0#
        For Each i In deltaList
            result += Math.Abs(i)
        Next
        result /= deltaList.Count
        Return result
    End Function



    ''' <summary>
    ''' Root mean squared error; for example errors 0.3 and -0.4 give sqrt((0.09 + 0.16) / 2), about
    ''' 0.354.
    ''' </summary>
    Shared Function CRMSE(ByVal persons As List(Of Person), ByVal thetaDimension As Integer, lowerBound As Double, upperBound As Double)
        Dim deltaList As New List(Of Double)
        Dim selectedPersons = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound).ToList
        For Each person In selectedPersons
            deltaList.Add(person.thetaEst(thetaDimension) - person.theta(thetaDimension))
        Next
        Dim result = 0.0# 'MSE
        For Each i In deltaList
            result += i ^ 2
        Next
        result /= deltaList.Count
        result = Math.Sqrt(result)
        Return result
    End Function



    Shared Function CTestLength(ByVal persons As List(Of Person), ByVal thetaDimension As Integer, lowerBound As Double, upperBound As Double)
        Dim result As Double = 0.0#
        Dim selectedPersons = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound).ToList
        ' An empty range returns 0, since averaging an empty sequence would throw.
        If selectedPersons.count <> 0 Then
            Dim ss = persons.Where(Function(p) p.theta(thetaDimension) >= lowerBound And p.theta(thetaDimension) < upperBound)
            result = ss.Average(Function(p) p.NOfAdministeredItems)
        End If
        Return result
    End Function


    ''' <summary>
    ''' Maximum likelihood theta for responses given as numeric strings, matched to Items by
    ''' position. It returns a Single array holding the estimate and the iteration count.
    ''' </summary>
    Shared Function MLEF(ByVal Items As List(Of Item), ByVal keyedResponse As List(Of String), Optional ByVal D As Single = 1.702, Optional initialTheta As Single = 0) As Object
        ' input: item pool in use, the model used in each items,
        '       the paramenter set of each item,
        '       the response of the person to those items, number of items
        '       the contro parameters
        ' output: estimate of theta, number of iteration

        ' special cases: 1) unable to update theta, solution: theta(i) = theta(i-1)

        'Memo: I adopt the indexing convention from C, meaning that the indexing of arrays start from 0.
        '       That is, the first element of an array is 0, the second one is 1, and so on.
        '       As a reault, the upper bound of index of an array of length n is (n-1), not n.
        '       This indexing convention should be adopted for the remaining part of
        '       this program.

        ' LBnd and UBnd : bounds for theta
        ' delta is the initial constant in the large term of step size
        ' k is number of iterations

        Const Lbnd As Single = -10
        Const Ubnd As Single = 10
        Const delta As Single = 3
        'final change: no bounded bound
        Dim k = 10 'maximum iteration
        Const m As Single = 1    'maximum size of one step

        Dim itmNo As Integer = keyedResponse.Count

        Dim theta_0 As Single = initialTheta
        Dim step_i As Single = 0
        Dim i As Integer = 1
        Dim den As Single
        Dim P_i As Single
        Dim or1 As Single
        Dim or2 As Single
        Dim pl As Single ' probability of giving "1"

        Dim di As Single
        Dim bi As Single
        Dim wi As Single ' weight of a person, mostly 0 or 1
        Dim ui As Single
        For i = 1 To k
            ui = 0
            den = 0
            ' Positions itmNo + 1 and itmNo + 2 are fence items: a steep item at Lbnd answered
            ' correctly and one at Ubnd answered incorrectly, so all-correct or all-incorrect
            ' patterns still give a finite estimate.
            For ii = 1 To itmNo + 2
                If ii <= itmNo Then
                    di = Items(ii - 1).a(0)
                    bi = Items(ii - 1).b(0)
                    pl = Items(ii - 1).c(0)

                    wi = keyedResponse.Item(ii - 1) 'weight of the examinee ont items

                ElseIf ii = itmNo + 1 Then
                    di = delta
                    bi = Lbnd
                    pl = 0
                    wi = 1

                ElseIf ii = itmNo + 2 Then
                    di = delta
                    bi = Ubnd
                    pl = 0
                    wi = 0
                End If
                'change model from 1PL



                or1 = D * di * (theta_0 - bi)
                or2 = 1 / (1 + Math.Exp(-or1))
                P_i = pl + (1 - pl) * or2
                ' Clamping keeps or2 / P_i finite when the probability underflows or saturates.
                If P_i < 0.00001 Then P_i = 0.00001
                If P_i > 0.99999 Then P_i = 0.99999

                ' This is the score term of the three-parameter model; or2 is the logistic part
                ' without guessing.
                ui = ui + D * di * (wi - P_i) * ((or2) / (P_i))

                ' This is the expected information term; the step is score over information, as in
                ' Fisher scoring.
                den = den + (D ^ 2) * (di ^ 2) * ((1 - P_i) * P_i) * ((or2 / P_i) ^ 2)

            Next ii

            step_i = ui / den


            ' Steps are capped at m, so a raw step of 2.5 becomes 1.
            If Math.Abs(step_i) < m Then
            Else
                If step_i > 0 Then
                    step_i = m
                Else : step_i = -m
                End If
            End If

            theta_0 = theta_0 + step_i

            ' On convergence k becomes the iteration used; otherwise it stays at the maximum of
            ' 10.
            If Math.Abs(step_i) < 0.001 Then
                k = i
                Exit For
            End If

        Next i
        Dim result(1) As Single
        result(0) = theta_0
        result(1) = k
        Return result

    End Function

    ''' <summary>
    ''' For each stage, this takes Sum_delta of the module with the highest Mean_delta and returns
    ''' the running total after each stage, so entry s covers stages 0 to s. A stage with no modules
    ''' makes First throw.
    ''' </summary>
    Shared Function GetMaxSumOfDeltas(MSTStructure As List(Of TestStage)) As Object
        Dim sum_max_delta As Double = 0
        Dim alSum_max_delta As New List(Of Double)
        For tStgIdx = 0 To MSTStructure.Count - 1
            Dim moduleCol = MSTStructure(tStgIdx).moduleList


            Dim sum_maxst_delta = moduleCol.OrderByDescending(Function(m) m.Mean_delta).Select(Function(m) m.Sum_delta).ToList.First
            sum_max_delta += sum_maxst_delta
            alSum_max_delta.Add(sum_max_delta)
        Next
        Return alSum_max_delta
    End Function

    ''' <summary>
    ''' Finds the theta where the test characteristic curve equals the summed score, assuming TCC
    ''' rises with theta. The maximum score adds km - 1 per item. The search stays within -9 to 9,
    ''' so a score the curve never reaches, such as one below the sum of the c parameters, gives
    ''' -9 (or 9).
    ''' </summary>
    Shared Function FindTheta4SummedScore_CSM(ByVal Items As List(Of Item), ByVal SumScore As Single, ByVal decimalTarget As Integer)
        Dim totalScore As Integer = 0
        For Each Item In Items
            totalScore += Item.km - 1
        Next Item
        Dim result = 0.0#
        ' A score of 0 or the maximum is only approached as theta goes to infinity, so it is moved
        ' 0.4 inward to give the search a reachable target.
        If SumScore = 0 Then SumScore = 0.4
        If SumScore = totalScore Then SumScore = totalScore - 0.4
        If Items.Count = 0 Then
            Return result
        End If

        'do search iteration
        For iter As Integer = 0 To decimalTarget
            Dim step_length = CSng(0.1 ^ iter)
            If SumScore = TCC(Items, result) Then
                Exit For
            ElseIf SumScore > TCC(Items, result) Then
                Do While SumScore > TCC(Items, result) And result < 9
                    result += step_length
                Loop
            ElseIf SumScore < TCC(Items, result) Then
                Do While SumScore < TCC(Items, result) And result > -9
                    result -= step_length
                Loop
            End If
        Next

        Return result

    End Function


    ''' <summary>
    ''' Same search as the CSM version, but scores of 0 or the maximum map straight to -9 and 9, and
    ''' an empty item list shows a message box and returns 0.
    ''' </summary>
    Shared Function FindTheta4SummedScore_CT(ByVal Items As List(Of Item), ByVal SumScore As Single, ByVal decimalTarget As Integer) As Object
        Dim totalScore As Integer = 0
        For Each Item In Items
            totalScore += Item.km - 1
        Next
        Dim result = 0.0#
        If Items.Count = 0 Then
            MessageBox.Show("no items")
            Return result
        Else
            If SumScore = 0 Then
                result = -9
            ElseIf SumScore = totalScore Then
                result = 9
            Else
                'do search iteration
                For iter As Integer = 0 To decimalTarget
                    Dim step_length = CSng(0.1 ^ iter)
                    If SumScore = TCC(Items, result) Then
                        Exit For
                    ElseIf SumScore > TCC(Items, result) Then
                        Do While SumScore > TCC(Items, result) And result < 9
                            result += step_length
                        Loop
                    ElseIf SumScore < TCC(Items, result) Then
                        Do While SumScore < TCC(Items, result) And result > -9
                            result -= step_length
                        Loop
                    End If
                Next
            End If
            Return result
        End If
    End Function

    ''' <summary>
    ''' Scans theta upward from lb to ub in steps of 10^-decimalTarget and returns the first point
    ''' where the TIF of ItemCol1 is at most that of ItemCol2, or -999 if there is none.
    ''' </summary>
    Shared Function FindTIFCrossing(ByVal ItemCol1 As List(Of Item), ByVal ItemCol2 As List(Of Item), ByVal lb As Single, ByVal ub As Single, ByVal decimalTarget As Integer)
        'find when tif of a modsule exceed that of an easier module
        Dim searchStep As Single = 1
        Dim result As Single = -999
        Dim theta_i As Single = lb
        Dim ul As Single = ub
        Dim interval As Single = 0.1 ^ decimalTarget
        For theta_i = lb To ul Step interval
            If TIF(ItemCol1, theta_i) <= TIF(ItemCol2, theta_i) Then
                result = theta_i
                Exit For
            End If
        Next
        Return result
    End Function

    Shared Function TCC(ByVal Items As List(Of Item), ByVal theta As Single)
        Dim result As Single = 0
        For Each Item In Items
            result += Item.IRF(theta)
        Next Item
        Return result
    End Function

    Shared Function TIF(ByVal Items As List(Of Item), ByVal theta As Single)
        Dim result As Single = 0
        For Each Item In Items
            result += Item.IIF(theta)
        Next Item
        Return result
    End Function


    ''' <summary>
    ''' Standard error from test information; for example a TIF of 4 gives 0.5, and zero information
    ''' gives infinity.
    ''' </summary>
    Shared Function CSEE(ByVal Items As List(Of Item), ByVal theta As Single)
        Return 1 / Math.Sqrt(TIF(Items, theta))
    End Function


    ''' <summary>
    ''' Bayesian modal theta under a normal prior, found by Newton-Raphson in at most k_map
    ''' iterations. itemPar rows are indexed by itemID, with columns a, b and c.
    ''' </summary>
    Shared Function MAP(ByVal RespString As List(Of Resp), ByVal itemPar(,) As Single, Optional ByVal D As Single = 1.702, Optional ByVal pMean As Single = 0, Optional ByVal pSD As Single = 1) As Object

        'inputs: the response strings
        '        itemPar: a two-dimension matrix with three columns
        '                    #1: a, #2: b, #3: c
        '       D: a constant 2-PL or 3-PL model
        '       pMean: mean of the prior of theta
        '       pSD: SD of the prior of theta

        Dim itmNo As Integer = RespString.Count

        Dim MAPt_0 As Single = pMean
        Dim MAP_step_i As Single = 0
        Const MAP_m As Single = 1 ' scale the step size, so that we can avoid over-shoot
        Dim i_map = 1 ' index of iteration
        Const k_map = 10 ' upper bound of iteration

        Do

            'ordinary first and second derivatives of likelihood function
            Dim MAPdL_i As Single = 0
            Dim MAPddL_i As Single = 0

            For i = 0 To itmNo - 1
                Dim MAPdi = itemPar(RespString(i).itemID, 0)
                Dim MAPbi = itemPar(RespString(i).itemID, 1)
                Dim MAPci = itemPar(RespString(i).itemID, 2)
                Dim MAPuip1 = RespString(i).keyedResp


                Dim MAP_P_i As Single = Prob3PLM(MAPt_0, MAPdi, MAPbi, MAPci, D)
                Dim MAP_wi = (1 - MAP_P_i) / MAP_P_i
                Dim MAP_s_star_i = MAPuip1 - MAP_P_i

                MAPdL_i += D * MAPdi * MAP_s_star_i * ((MAP_P_i - MAPci) / (MAP_P_i * (1 - MAPci)))
                MAPddL_i += (D ^ 2) * (MAPdi ^ 2) * MAP_wi * (((MAP_P_i - MAPci) / (1 - MAPci)) ^ 2)
            Next i

            'considering the priors
            MAPdL_i -= (MAPt_0 - pMean) / (pSD ^ 2)
            ' The prior adds -(theta - pMean) / pSD^2 to the slope and -1 / pSD^2 to the
            ' curvature. MAPddL_i is negated information, so it is always negative, and
            ' subtracting the step below moves theta uphill on the posterior.
            MAPddL_i = -MAPddL_i - 1 / (pSD ^ 2)

            'calculate step size of updating theta
            MAP_step_i = MAPdL_i / MAPddL_i

            'handle over- or under-shooot of theta-updating
            If Math.Abs(MAP_step_i) < MAP_m Then
                'do nothing
            Else
                If MAP_step_i > 0 Then MAP_step_i = MAP_m Else MAP_step_i = -MAP_m
            End If

            'update the order-th estimate of theta
            MAPt_0 -= MAP_step_i

            'terminate this iteration
            If Math.Abs(MAP_step_i) < 0.001 Then
                Exit Do
            End If

            i_map += 1
        Loop While i_map <= k_map 'k_map iterations are maximum
        ' The last estimate is returned even when the iterations end without convergence.
        Return MAPt_0
    End Function

    ''' <summary>
    ''' Three-parameter logistic probability; for example theta = b with c = 0.2 gives 0.2 + 0.8 *
    ''' 0.5 = 0.6.
    ''' </summary>
    Shared Function Prob3PLM(ByVal theta As Single, ByVal a As Single, ByVal b As Single, ByVal c As Single, Optional ByVal D As Single = 1.702) As Object
        Dim P As Single
        P = c + (1 - c) * (Math.Exp(D * a * (theta - b)) / (1 + Math.Exp(D * a * (theta - b))))
        Return P
    End Function

    'Ev est
    Shared Function MLE(ByVal Items As List(Of Item), ByVal keyedResponse As List(Of String), Optional ByVal LBound As Single = -10, Optional ByVal UBound As Single = 10, Optional ByVal D As Single = 1.702, Optional initialTheta As Single = 0) As Object
        ' input: item pool in use, the model used in each items,
        '       the paramenter set of each item,
        '       the response of the person to those items, number of items
        '       the contro parameters
        ' output: estimate of theta

        ' special cases: 1) unable to update theta, solution: theta(i) = theta(i-1)
        '                2) solution converge to > upbound or < lowbound, solution: theta = upbound or lowbound

        'Memo: I adopt the indexing convention from C, meaning that the indexing of arrays start from 0.
        '       That is, the first element of an array is 0, the second one is 1, and so on.
        '       As a reault, the upper bound of index of an array of length n is (n-1), not n.
        '       This indexing convention should be adopted for the remaining part of
        '       this program.

        ' LBound and UBound : bounds for theta
        ' k is number of iterations

        'final change: no bounded bound
        Dim k = 100 'iteration
        ' MLE has no fence items, so a perfect or zero pattern moves theta by the full step each
        ' time until it is clamped to LBound or UBound, for up to 100 iterations.
        Dim m As Single = 1    'maximum size of one step

        Dim itmNo As Integer = keyedResponse.Count

        Dim theta_0 As Single = initialTheta
        Dim step_i As Single = 0
        Dim i As Integer = 1
        Dim den As Single
        Dim P_i As Single
        Dim or1 As Single
        Dim or2 As Single
        Dim pl As Single ' probability of giving "1"


        Dim di As Single 'also aj
        Dim bi As Single
        Dim wi As Single
        Dim ui As Single
        Dim u_i As Integer ' real response
        For i = 1 To k
            ui = 0
            den = 0
            For ii = 0 To itmNo - 1
                di = Items(ii).a(0)
                bi = Items(ii).b(0)
                pl = Items(ii).c(0)

                ' The string response is converted to Integer, so a non-numeric string throws.
                u_i = keyedResponse.Item(ii) 'weight of the examinee ont items

                'change model from 1PL
                or1 = D * di * (theta_0 - bi)
                or2 = 1 / (1 + Math.Exp(-or1))
                P_i = pl + (1 - pl) * or2
                If P_i < 0.00001 Then P_i = 0.00001
                If P_i > 0.99999 Then P_i = 0.99999
                wi = (1 - P_i) * P_i

                ui = ui + D * di * (u_i - P_i) * (((or2)) / (P_i))

                den = den + (D ^ 2) * (di ^ 2) * wi * ((or2 / P_i) ^ 2)


            Next ii
            step_i = ui / den
            If Math.Abs(step_i) < m Then
            Else
                If step_i > 0 Then
                    step_i = m
                Else : step_i = -m
                End If
            End If
            theta_0 = theta_0 + step_i

            If Math.Abs(step_i) < 0.001 Then
                k = i
                Exit For
            End If

            If theta_0 < LBound Then theta_0 = LBound
            If theta_0 > UBound Then theta_0 = UBound
        Next i

        Return theta_0
    End Function

    '----------------------------------------------------------
    'L_z statistic for person fit
    '----------------------------------------------------------
    Shared Function L0(ByVal RespString As List(Of Resp), ByVal itemPar(,) As Single, ByVal theta As Single) As Object
        ' Log-likelihood of the response pattern at theta using the default D. A probability of
        ' exactly 0 or 1 sends a Log term to negative infinity.
        Dim no_o_item As Integer = RespString.Count

        Dim result As Single = 0

        For i = 0 To no_o_item - 1
            Dim di = itemPar(RespString(i).itemID, 0)

            Dim bi = itemPar(RespString(i).itemID, 1)

            Dim ci = itemPar(RespString(i).itemID, 2)
            Dim uip1 = RespString(i).keyedResp


            Dim Pi As Single = Prob3PLM(theta, di, bi, ci)

            result += uip1 * Math.Log(Pi) + (1 - uip1) * Math.Log(1 - Pi)
        Next

        Return result
    End Function

    ''' <summary>
    ''' lz is (l0 - E) / sqrt(V). Large negative values mean the pattern is less likely than the
    ''' model expects at theta.
    ''' </summary>
    Shared Function Lz(ByVal RespString As List(Of Resp), ByVal itemPar(,) As Single, ByVal theta As Single) As Object
        Dim no_o_item As Integer = RespString.Count

        Dim L_0 As Single = L0(RespString, itemPar, theta)

        Dim EL_0 As Single = 0
        Dim VL_0 As Single = 0
        Dim L_z As Single

        For i = 0 To no_o_item - 1
            Dim di = itemPar(RespString(i).itemID, 0)

            Dim bi = itemPar(RespString(i).itemID, 1)

            Dim ci = itemPar(RespString(i).itemID, 2)
            Dim uip1 = RespString(i).keyedResp


            Dim Pi As Single = Prob3PLM(theta, di, bi, ci)

            EL_0 += Pi * Math.Log(Pi) + (1 - Pi) * (Math.Log(1 - Pi))

            ' An item with P of 0.5 adds no variance, so if every P is 0.5, V is 0 and the
            ' division gives a non-finite result.
            VL_0 += Pi * (1 - Pi) * (Math.Log(Pi / (1 - Pi))) ^ 2

        Next

        L_z = (L_0 - EL_0) / (VL_0 ^ 0.5)
        Return L_z

    End Function
End Class
