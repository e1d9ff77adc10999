Imports System.Web.UI.DataVisualization.Charting
Imports VB = Microsoft.VisualBasic
Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sorts elements 1 to v1 - 1 of row i of a, b or c ascending, in place. Column 0 is never
    ''' touched. Any v2 other than "a", "b" or "c" leaves every array unchanged.
    ''' </summary>
    Private Sub sort(ByVal v1 As Integer, ByVal v2 As String, ByVal i As Integer)
        Dim v5(v1 - 2) As Single
        Dim v4 As Integer

        For v4 = 0 To v1 - 2
            If v2 = "a" Then v5(v4) = a(i, v4 + 1)
            If v2 = "b" Then v5(v4) = b(i, v4 + 1)
            If v2 = "c" Then v5(v4) = c(i, v4 + 1)
        Next v4

        System.Array.Sort(v5)

        For v4 = 0 To v1 - 2
            If v2 = "a" Then a(i, v4 + 1) = v5(v4)
            If v2 = "b" Then b(i, v4 + 1) = v5(v4)
            If v2 = "c" Then c(i, v4 + 1) = v5(v4)
        Next v4

    End Sub

    ''' <summary>
    ''' Draws one response per person and item, writes one line per person to file 33, and fills x,
    ''' meanX, numberCorrectItem and pValue. A person is ThetaGrid row person - 1:
    ''' Cells(0) is the label and Cells(1) to Cells(nDim) are the abilities. Items and persons are
    ''' 1-based. PTM has 10 slots, so polytomous items need cate(k) of at most 10.
    ''' </summary>
    Private Sub genres()
        Dim PTM(9) As Single
        Dim Rnd1, cumulative As Single
        Dim weightSum As Double

        ReDim resp(m), pValue(m), ptbs(m)
        ReDim x(n), numberCorrectItem(m)
        pValue.Initialize()
        ptbs.Initialize()
        x.Initialize()
        meanX = 0
        numberCorrectItem.Initialize()
        ToolStripProgressBar3.Maximum = n


        Try
            'Designate with D = 1.0 in the normal ogive version and D = 1.7 in the logistic version
            If CheckBox5.Checked = True Then
                D = 1.702
            Else
                D = 1
            End If
        Catch ex As Exception

        End Try

        ToolStripProgressBar3.Minimum = 0
        ToolStripProgressBar3.Maximum = n
        For person = 1 To n
            resline = ""
            For k = 1 To m

                ' Cleared for every item so probabilities from the previous item never carry into
                ' this one.
                Array.Clear(PTM, 0, 10)
                ' Writes a = 1 and c = 0 into the shared a and c arrays, so after a run those
                ' items hold the forced values, not the loaded ones.
                If model(k) = "1PLM" Then
                    'Designate all variables for the simplest model
                    a(k, 1) = 1.0
                    c(k, 1) = 0         'Designate c(k;1) as 0.0, and make no allowances for the response probability
                    'for those with low abilities to rise with some probability.

                    'Calculate the response to each item from the formulas
                    PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1))) / (1 + Math.Exp(D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1)))))
                    Rnd1 = VB.Rnd()
                    ' Rnd is in [0, 1), so a 1 comes with probability PTM(1); with P = 0.7 about
                    ' 70% of draws score 1.
                    If Rnd1 < PTM(1) Then
                        resp(k) = 1
                    Else
                        resp(k) = 0
                    End If
                End If

                ' Overwrites c(k, 1) with 0 in the shared array as well.
                If model(k) = "2PLM" Then
                    'Designate all variables for a more complicated model
                    c(k, 1) = 0         'Designate c(k;1) as 0.0, and make no allowances for the response probability
                    'for those with low abilities to rise with some probability.
                    'Calculate the response to each item from the formulas
                    PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1))) / (1 + Math.Exp(D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1)))))
                    Rnd1 = VB.Rnd()
                    If Rnd1 < PTM(1) Then
                        resp(k) = 1
                    Else
                        resp(k) = 0
                    End If
                End If


                If model(k) = "3PLM" Then
                    ' For the model of Dichotomous item response theory
                    'Calculate the response to each item from the formulas
                    PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1))) / (1 + Math.Exp(D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1)))))

                    Rnd1 = VB.Rnd()
                    If Rnd1 < PTM(1) Then
                        resp(k) = 1
                    Else
                        resp(k) = 0
                    End If
                End If

                If model(k) = "MC3PLM" Then
                    Dim z As Single
                    Select Case nDim
                        Case 2
                            z = a(k, 1) * ThetaGrid.Rows(person - 1).Cells(1).Value + a(k, 2) * ThetaGrid.Rows(person - 1).Cells(2).Value
                            PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * (z - b(k, 1))) / (1 + Math.Exp(D * (z - b(k, 1)))))
                        Case 3
                            Dim z1 As Single
                            z1 = a(k, 1) * ThetaGrid.Rows(person - 1).Cells(1).Value + a(k, 2) * ThetaGrid.Rows(person - 1).Cells(2).Value + a(k, 3) * ThetaGrid.Rows(person - 1).Cells(3).Value
                            PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * (z1 - b(k, 1))) / (1 + Math.Exp(D * (z1 - b(k, 1)))))
                        Case 4
                            Dim z2 As Single
                            z2 = a(k, 1) * ThetaGrid.Rows(person - 1).Cells(1).Value + a(k, 2) * ThetaGrid.Rows(person - 1).Cells(2).Value + a(k, 3) * ThetaGrid.Rows(person - 1).Cells(3).Value + a(k, 4) * ThetaGrid.Rows(person - 1).Cells(4).Value
                            PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * (z2 - b(k, 1))) / (1 + Math.Exp(D * (z2 - b(k, 1)))))
                        Case 5
                            Dim z3 As Single
                            z3 = a(k, 1) * ThetaGrid.Rows(person - 1).Cells(1).Value + a(k, 2) * ThetaGrid.Rows(person - 1).Cells(2).Value + a(k, 3) * ThetaGrid.Rows(person - 1).Cells(3).Value + a(k, 4) * ThetaGrid.Rows(person - 1).Cells(4).Value + a(k, 5) * ThetaGrid.Rows(person - 1).Cells(5).Value
                            PTM(1) = c(k, 1) + (1 - c(k, 1)) * (Math.Exp(D * (z3 - b(k, 1))) / (1 + Math.Exp(D * (z3 - b(k, 1)))))
                        ' Only nDim 2 to 5 are handled. Any other value leaves mid-run: lines
                        ' already printed stay in file 33, the current person's line is lost, and
                        ' meanX and pValue are not computed.
                        Case Else
                            MessageBox.Show("Please check the number of dimensions of theta")
                            ErrorOn = 1
                            Exit Sub
                    End Select
                    Rnd1 = VB.Rnd()
                    If Rnd1 < PTM(1) Then
                        resp(k) = 1
                    Else
                        resp(k) = 0
                    End If
                End If

                If model(k) = "GRM" Then
                    'Categorical variables cate(k) specified, where the cate(k) > 2

                    'Calculate the response to each item from the formulas
                    For j = 1 To CInt(cate(k)) - 1
                        ' PTM(j) is the chance of scoring j or higher; Math.Exp(1.0) ^ x
                        ' equals e^x.
                        PTM(j) = Math.Exp(1.0) ^ (D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, j))) / (1 + Math.Exp(1.0) ^ (D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, j))))
                    Next j

                    Rnd1 = VB.Rnd()
                    resp(k) = 0
                    ' One draw is checked against every boundary and the highest one passed wins.
                    ' This picks the right category only while b(k, 1..) rises, so that PTM falls.
                    ' With PTM = 0.9, 0.6, 0.2 and Rnd1 = 0.5 the response is 2. Categories run 0
                    ' to cate(k) - 1.
                    For j = 1 To CInt(cate(k)) - 1
                        If Rnd1 < PTM(j) Then resp(k) = j
                    Next j
                End If


                If model(k) = "RSM" Then
                    'Rating Scale Model

                    'declare 3 arrays at 10.
                    Dim PP1(10) As Single
                    Dim PP2(10) As Single
                    Dim PP3(10) As Single
                    'prepare cumulative probability and loop variables
                    weightSum = 0
                    b(k, 0) = 0
                    ' Category 0 has logit 0, so its weight is e^0 = 1. Each other category adds
                    ' its step D * (theta - b - c) to the running sum, as in PCM and GPCM, with
                    ' the one location b(k, 1).
                    For I As Integer = 0 To CDbl(cate(k)) - 1
                        If (I = 0) Then
                            PP1(I) = 1
                            PP2(I) = 0
                        Else
                            PP1(I) = 1.0 / (1.0 + Math.Exp(-D * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, I) - c(k, I))))
                            PP2(I) = D * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, 1) - c(k, I)) + PP2(I - 1)
                        End If
                        PP3(I) = Math.Exp(PP2(I))
                        weightSum = weightSum + PP3(I)
                    Next I

                    'Calculate each probability by category
                    For I As Integer = 0 To CDbl(cate(k)) - 1
                        PTM(I) = PP3(I) / weightSum
                    Next I

                    'Evaluate with uniform random numbers using the calculated probabilities
                    Rnd1 = VB.Rnd()
                    resp(k) = 0

                    cumulative = 0

                    For I As Integer = 0 To CInt(cate(k)) - 1
                        cumulative = cumulative + PTM(I)
                        If ((cumulative - PTM(I) <= Rnd1) And (Rnd1 < cumulative)) Then resp(k) = I
                    Next I

                End If

                If model(k) = "PCM" Then
                    'Partial Credit Model

                    'declare 3 arrays at 10.
                    Dim PP1(10) As Single
                    Dim PP2(10) As Single
                    Dim PP3(10) As Single
                    'prepare cumulative probability and loop variables
                    weightSum = 0

                    b(k, 0) = 0
                    ' PP2 is a running sum of D * (theta - b). With D = 1, theta = 0, b1 = -1, b2
                    ' = 1: PP2 = 0, 1, 0; weights 1, 2.718, 1; probabilities 0.21, 0.58, 0.21.
                    For I As Integer = 0 To cate(k) - 1
                        If (I = 0) Then
                            PP1(I) = 1
                            PP2(I) = 0
                        Else
                            PP1(I) = 1.0 / (1.0 + Math.Exp(-D * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, I))))
                            PP2(I) = D * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, I)) + PP2(I - 1)
                        End If
                        PP3(I) = Math.Exp(PP2(I))
                        weightSum = weightSum + PP3(I)
                    Next I

                    'Calculate each probability by category
                    For I As Integer = 0 To cate(k) - 1
                        PTM(I) = PP3(I) / weightSum
                    Next I

                    'Evaluate with uniform random numbers using the calculated probabilities
                    Rnd1 = VB.Rnd()
                    resp(k) = 0
                    cumulative = 0

                    For I As Integer = 0 To CInt(cate(k)) - 1
                        cumulative = cumulative + PTM(I)
                        If ((cumulative - PTM(I) <= Rnd1) And (Rnd1 < cumulative)) Then resp(k) = I
                    Next I

                End If

                If model(k) = "GPCM" Then
                    'Generalized partial credit model

                    'declare 3 arrays at 10.
                    Dim PP1(10) As Single
                    Dim PP2(10) As Single
                    Dim PP3(10) As Single
                    'prepare cumulative probability and loop variables
                    weightSum = 0
                    b(k, 0) = 0
                    ' Same as PCM, with each step scaled by a(k, 1).
                    For I As Integer = 0 To cate(k) - 1
                        If (I = 0) Then
                            PP1(I) = 1
                            PP2(I) = 0
                        Else
                            PP1(I) = 1.0 / (1.0 + Math.Exp(-D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, I))))
                            PP2(I) = D * a(k, 1) * (ThetaGrid.Rows(person - 1).Cells(1).Value - b(k, I)) + PP2(I - 1)
                        End If
                        PP3(I) = Math.Exp(PP2(I))
                        weightSum = weightSum + PP3(I)
                    Next I

                    'Calculate each probability by category
                    For I As Integer = 0 To cate(k) - 1
                        PTM(I) = PP3(I) / weightSum
                    Next I

                    'Evaluate with uniform random numbers using the calculated probabilities
                    Rnd1 = VB.Rnd()
                    resp(k) = 0
                    cumulative = 0

                    For I As Integer = 0 To CInt(cate(k)) - 1
                        cumulative = cumulative + PTM(I)
                        If ((cumulative - PTM(I) <= Rnd1) And (Rnd1 < cumulative)) Then resp(k) = I
                    Next I

                End If

                ' Only NRM and NON are matched case-insensitively; the other model names must
                ' match exactly. NRM categories run 1 to cate(k), so its responses range 1 to
                ' cate(k) and expb(0) is unused.
                If model(k).ToUpper = "NRM" Then
                    'Nominal response model
                    Dim expb(CInt(cate(k))) As Single
                    Dim expSum As Single

                    b(k, 0) = 0

                    expSum = 0
                    ' Each weight exp(b + a * theta) divided by the total weight gives that
                    ' category's probability.
                    For z = 1 To CInt(cate(k))
                        expb(z) = Math.Exp(b(k, z) + a(k, z) * ThetaGrid.Rows(person - 1).Cells(1).Value)
                        expSum += expb(z)
                    Next z
                    For z = 1 To CInt(cate(k))
                        expb(z) = expb(z) / expSum
                    Next z
                    Rnd1 = VB.Rnd()
                    resp(k) = 0
                    Dim expSum2 As Single = 0
                    For z = 1 To CInt(cate(k))
                        expSum2 += expb(z)
                        If (((expSum2 - expb(z)) <= Rnd1) And (Rnd1 < expSum2)) Then resp(k) = z
                    Next z
                End If

                If model(k).ToUpper = "NON" Then
                    Dim NONval As Single

                    'nonparametric response model (NON)
                    'Specify a non-parametric response model as an array of arguments

                    'Determine the loop interval
                    'add 1 to the loop variable when you get to the next loop. Indicates the location of the array args
                    NONval = 6.0 / cate(k)
                    Dim args As Integer = 0

                    Dim NONerror As Single
                    Dim NONplus As Single
                    NONerror = 0

                    ' The range -3 to 3 is cut into cate(k) steps of NONval, and non(k, args) is
                    ' the correct-response probability at the args-th grid point from -3. With
                    ' cate(k) = 6 the step is 1, and theta = 0.5 lies halfway between non(k, 4) at
                    ' 0 and non(k, 5) at 1.
                    For NONtheta As Single = -3.0 To 3.0 Step NONval
                        args = args + 1
                        ' The grid has cate(k) + 1 points, so the cap makes the last point reuse
                        ' index cate(k).
                        If (args >= cate(k)) Then args = cate(k)
                        If (ThetaGrid.Rows(person - 1).Cells(1).Value = NONtheta) Then
                            PTM(1) = non(k, args)
                        End If

                        If (((ThetaGrid.Rows(person - 1).Cells(1).Value > NONtheta)) And (ThetaGrid.Rows(person - 1).Cells(1).Value < (NONtheta + NONval))) Then
                            NONerror = ThetaGrid.Rows(person - 1).Cells(1).Value - NONtheta
                            ' Dividing by NONval / NONerror multiplies by the fraction of the step
                            ' covered.
                            PTM(1) = non(k, args) + (non(k, args + 1) - non(k, args)) / (NONval / NONerror)
                        End If

                        ' Below -3 the first grid value is used.
                        If ThetaGrid.Rows(person - 1).Cells(1).Value < -3 Then
                            PTM(1) = non(k, 1)
                        End If

                        ' This runs on every pass, so for theta above 3 - NONval the last pass
                        ' wins and its value replaces any interpolation in the top step.
                        If ((ThetaGrid.Rows(person - 1).Cells(1).Value >= 3) Or ((ThetaGrid.Rows(person - 1).Cells(1).Value + NONval) > 3)) Then
                            PTM(1) = non(k, args)
                        End If
                    Next NONtheta
                    NONplus = VB.Rnd()
                    If NONplus < PTM(1) Then
                        resp(k) = 1
                    Else
                        resp(k) = 0
                    End If
                End If

                ' resline gives one digit per item only while every response is below 10.
                resline = resline & CInt(resp(k))
                x(person) += resp(k)
                numberCorrectItem(k) += resp(k)
            Next k
            Dim TH As String
            ' Labels of 8 or more characters are cut to 8 and followed by two spaces. Shorter
            ' labels get 9 - length spaces from the loop plus one more. Either way the responses
            ' start at column 11.
            If CStr(ThetaGrid.Rows(person - 1).Cells(0).Value).Length >= 8 Then
                TH = CStr(ThetaGrid.Rows(person - 1).Cells(0).Value).Substring(0, 8) + "  " & resline
            Else
                TH = CStr(ThetaGrid.Rows(person - 1).Cells(0).Value)
                For i = CStr(ThetaGrid.Rows(person - 1).Cells(0).Value).Length To 8
                    TH = TH + " "
                Next
                TH += " " & resline
            End If
            ' File number 33 must already be open for output when genres runs.
            PrintLine(33, TH)

            ToolStripProgressBar3.Value = person
            Application.DoEvents()
            If rep = 1 Then timing(person, n)
            Application.DoEvents()


            ' meanX is the mean raw score; with n = 0 it becomes NaN because 0 / 0 on Single does
            ' not throw.
            meanX += x(person)
        Next person
        meanX /= n

        For k = 1 To m
            ' Proportion of the maximum score cate - 1: n = 100, cate "3" and a total of 120 give
            ' 0.6. Dichotomous items need cate "2"; cate "1" divides by zero and gives NaN or
            ' Infinity rather than an error.
            pValue(k) = numberCorrectItem(k) / (n * (CInt(cate(k)) - 1))
        Next k

    End Sub

End Class
