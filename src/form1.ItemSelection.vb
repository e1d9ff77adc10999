' Picks the next item for one simulated examinee in an adaptive test, draws that examinee's scored
' response under the three-parameter logistic model, and estimates ability from the responses so
' far. SelectItem keeps every unadministered, unretired item in the right content area and scores
' it by one of ten criteria chosen by itemSelectionMethod. It blends each score with a random draw
' and then applies the exposure rule chosen by exposureControlMethod. GenResp turns a chosen item
' and a true theta into a 0 or 1 by comparing Rnd with the model probability. The EAP and MAP
' functions turn the item numbers and responses stored in itemSet back into a theta estimate. All
' of them share the form-level item parameter arrays a, b and c, the scaling constant D and the
' prior pMean and pSD, which this code only reads.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Data.OleDb
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Public Class form1
    Inherits System.Windows.Forms.Form

#Region "Item Selection Methods"

    ''' <summary>
    ''' Returns the pool index of the item to give examinee i as test item number j, or -99999 when
    ''' no item qualifies. It has no declared type, so the result comes back as Object. Each
    ''' qualifying item fills one column of UI: row 0 holds its index and row 1 its score, starting
    ''' at column 1. maxVal tracks the best score seen so far, and the Select Case after the loop
    ''' decides whether that best item or a random draw from the ranked list is returned.
    ''' </summary>
    Private Function SelectItem(ByVal i As Integer, ByVal j As Integer, ByVal currentContent As Integer, ByVal theta As Single, ByVal itemAdministered(,) As Boolean, ByVal itemExp As Integer(), ByVal admin As Integer(,,), ByVal examineeCount As Integer)


        Dim UI(1, m) As Single 'used for ranking items in descending order
        ' maxVal(0) holds the index of the best item so far and maxVal(1) holds its score.
        Dim maxVal(1) As Single
        maxVal(0) = 0
        ' -999 lies below any score, even one that progressive weighting past the projected
        ' length turns negative, so the first eligible item always replaces it.
        maxVal(1) = -999
        Dim countMI As Integer = 0 'store number of MI
        ' -99999 means "nothing chosen yet". The progressive exposure loops below test for it, and
        ' it is returned unchanged when no item qualifies.
        Dim currentInfoValue As Integer = -99999
        Dim exposureWeight As Single = 1.0
        ' Every score is (1 - exposureWeight) * random + exposureWeight * criterion. With method 6
        ' and a projected length of 20, item 5 gets weight 0.25, so the random part dominates
        ' early items and the criterion takes over as j grows.
        If exposureControlMethod = 6 Then exposureWeight = j / projectedLength
        ' Under method 7, with maxSEE 0.3 and a current SE of 0.6, the weight is 0.5. Once
        ' currentSE drops below maxSEE the weight passes 1.
        If exposureControlMethod = 7 Then exposureWeight = maxSEE / currentSE


        Select Case itemSelectionMethod
            Case 1      'Maximum Fisher Information	

                For h = 1 To m
                    ' Each criterion applies the same eligibility test. contentBalancingMethod 1
                    ' allows any content area, any other value allows only currentContent, and the
                    ' item must not already have been given to examinee i.
                    If (contentBalancingMethod = 1 Or cont(h) = currentContent) And itemAdministered(i, h) = False Then


                        ' The empty Then branch skips retired items. If retirement is switched on
                        ' with a criterion of 500, an item used 490 times before and 10 times in
                        ' this run is skipped. A criterion of 0 turns the check off.
                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(h) + itemExp(h)) Then
                        Else 'item not yet over-exposed


                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method (experimental)
                                ' This scales the score by how far the item's observed exposure
                                ' rate is below targetExp. With a target of 0.2 and 10 uses in 100
                                ' examinees, the factor is (0.2 - 0.1) / 0.2 = 0.5. Once the rate
                                ' reaches the target, a tiny positive floor keeps the item ranked
                                ' last rather than excluded.
                                exposureAdj = (targetExp - itemExp(h) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If

                            countMI = countMI + 1

                            ' This builds a one-item list for ComputeTIF, with the item in slot 1
                            ' and slot 0 left unused.
                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = h
                            Dim currentInfo As Single = ComputeTIF(dummyVariable, theta)
                            ' Each candidate consumes one Rnd draw even when exposureWeight is 1
                            ' and r is multiplied by zero, so adding or removing draws shifts the
                            ' random stream seen by later simulated examinees.
                            Dim r As Single = Rnd()

                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * currentInfo * exposureAdj
                            UI(0, countMI) = h

                            ' The strict > keeps the first item among ties.
                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = h

                            End If

                        End If
                    End If

                Next

            Case 2      'Discretized Maximum Fisher Information

                ' The projected length is split into nStrata equal blocks, and the block holding
                ' position j is used. With length 30 and 3 strata, each block has 10 items, so j =
                ' 11 gives stratum 2 and j = 31 gives 4, which is capped to 3. Only items whose
                ' stratum(h) matches are candidates.
                Dim itemPerStrata As Integer = Floor(projectedLength / nStrata)
                Dim currentStratum As Integer = Ceiling(j / itemPerStrata)
                If currentStratum > nStrata Then currentStratum = nStrata

                ' Both slots are reset so that the first candidate always replaces them.
                maxVal(0) = -999
                maxVal(1) = -999

                For h = 1 To m
                    If (contentBalancingMethod = 1 Or cont(h) = currentContent) And itemAdministered(i, h) = False And stratum(h) = currentStratum Then

                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(h) + itemExp(h)) Then
                        Else

                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(h) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.000000001
                            End If

                            countMI = countMI + 1

                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = h
                            ' The score is the fourth root of 1 / |b - theta|, so items whose
                            ' difficulty is closest to theta rank highest. A gap of 0.0625 scores
                            ' 16 ^ 0.25 = 2. The 0.0001 floor caps the score at 10 and avoids
                            ' division by zero.
                            Dim ptb As Single = Abs(b(h, 1) - theta)
                            If ptb <= 0.0001 Then ptb = 0.0001
                            Dim currentInfo As Single = (1 / ptb) ^ (1.0 / 4.0)
                            Dim r As Single = Rnd()
                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * currentInfo * exposureAdj
                            UI(0, countMI) = h

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = h
                            End If
                        End If

                    End If

                Next

            Case 3      'Bayesian Discretized Maximum Fisher Information
                maxVal(0) = -999
                maxVal(1) = -999

                For h = 1 To m
                    ' This uses the same difficulty-distance score as case 2, but without the
                    ' stratum filter, so every eligible item in the pool competes.
                    If (contentBalancingMethod = 1 Or cont(h) = currentContent) And itemAdministered(i, h) = False Then
                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(h) + itemExp(h)) Then
                        Else
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(h) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.000000001
                            End If

                            countMI = countMI + 1
                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = h
                            Dim ptb As Single = Abs(b(h, 1) - theta)
                            If ptb <= 0.0001 Then ptb = 0.0001
                            Dim currentInfo As Single = (1 / ptb) ^ (1.0 / 4.0)
                            Dim r As Single = Rnd()
                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * currentInfo * exposureAdj
                            UI(0, countMI) = h

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = h
                            End If
                        End If
                    End If
                Next

            Case 4      'Random
                For k = 1 To m
                    If (contentBalancingMethod = 1 Or cont(k) = currentContent) And itemAdministered(i, k) = False Then


                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(k) + itemExp(k)) Then
                        Else
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(k) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If


                            countMI = countMI + 1
                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = k
                            ' The criterion itself is a uniform draw, so the ranking is random
                            ' even when exposureWeight is 1.
                            Dim currentInfo As Single = Rnd()

                            Dim r As Single = Rnd()
                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * currentInfo * exposureAdj
                            UI(0, countMI) = k

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = k
                            End If

                        End If

                    End If

                Next

            Case 5      'Maximum Averaged Information
                Dim currentE = currentSE
                ' The averaging interval is theta ± 2 * SE, with SE capped at 1. For theta 0 and
                ' SE 0.5, the interval is -1 to 1.
                If currentSE > 1 Then currentE = 1
                Dim LB As Single = theta - (2 * currentE)
                Dim UB As Single = theta + (2 * currentE)

                For k = 1 To m
                    If (contentBalancingMethod = 1 Or cont(k) = currentContent) And itemAdministered(i, k) = False Then

                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(k) + itemExp(k)) Then
                        Else
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(k) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If

                            countMI = countMI + 1

                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = k
                            ' Ten steps give 11 equally spaced points, both ends included; with
                            ' the example above they are -1, -0.8, …, 1. The ComputeTIF values at
                            ' these points are averaged.
                            Dim step1 As Single = (UB - LB) / 10
                            Dim x As Single = 0.0

                            For q = 0 To 10
                                Dim newTheta As Single = LB + (step1 * q)
                                x = x + ComputeTIF(dummyVariable, newTheta)
                            Next

                            x = x / 11


                            Dim r As Single = Rnd()
                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * x * exposureAdj
                            UI(0, countMI) = k

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = k
                            End If

                        End If

                    End If

                Next

            Case 6      'Posterior-Weighted Information
                Dim LB As Single = theta - 3
                Dim UB As Single = theta + 3

                ' The grid has 20 points spaced 0.3 apart, running from theta - 3 to theta + 2.7,
                ' because xv starts one step below LB and is incremented before each use.
                Dim numPts As Integer = 20
                Dim step1 As Single = 6 / numPts

                Dim prob1(numPts) As Single
                Dim xv As Single = LB - step1

                For q = 1 To numPts
                    xv = xv + step1
                    ' Before any response exists (j = 1) every point gets weight 1. After that
                    ' each point is weighted by ComputeLH at that point, for examinee i with j - 1
                    ' and admin as arguments. These weights are computed once and reused for every
                    ' candidate.
                    If j = 1 Then
                        prob1(q) = 1
                    Else
                        prob1(q) = ComputeLH(xv, i, j - 1, admin)
                    End If
                Next


                For k = 1 To m
                    If (contentBalancingMethod = 1 Or cont(k) = currentContent) And itemAdministered(i, k) = False Then


                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(k) + itemExp(k)) Then
                        Else
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(k) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If

                            countMI = countMI + 1

                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = k

                            Dim sum As Single = 0

                            ' xv must be rewound for each candidate so that each one is evaluated
                            ' on the same grid as prob1.
                            xv = LB - step1
                            For q = 1 To numPts
                                xv = xv + step1

                                ' The weights are not normalized, so the size of sum depends on
                                ' their scale. That matters only when exposureWeight mixes the sum
                                ' with the random term.
                                sum = sum + prob1(q) * ComputeTIF(dummyVariable, xv)
                            Next

                            Dim r As Single = Rnd()

                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * (sum) * exposureAdj
                            UI(0, countMI) = k

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = k
                            End If

                        End If

                    End If

                Next

            Case 7      'K-L Information
                ' The window narrows as the test goes on. With c_KLI 3 and j = 9 it is 1, giving
                ' 11 points from theta - 1 to theta + 1 in steps of 0.2.
                Dim window As Single = c_KLI / Sqrt(j)

                For k = 1 To m
                    If (contentBalancingMethod = 1 Or cont(k) = currentContent) And itemAdministered(i, k) = False Then

                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(k) + itemExp(k)) Then
                        Else
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(k) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If

                            countMI = countMI + 1

                            Dim step1 As Single = (window * 2) / 10
                            Dim currentInfo As Single = 0.0

                            For w = 0 To 10

                                Dim theta_0k As Single
                                theta_0k = theta - window + (step1 * w)
                                ' The current estimate is passed as the reference point theta0,
                                ' and the divergence to each nearby point is averaged over the 11
                                ' points.
                                currentInfo = currentInfo + KL(theta, theta_0k, a(k, 1), b(k, 1), c(k, 1))

                            Next

                            currentInfo = currentInfo / 11


                            Dim r As Single = Rnd()
                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * (currentInfo) * exposureAdj
                            UI(0, countMI) = k

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = k
                            End If

                        End If

                    End If

                Next

            Case 8      'General Weighted Info
                For k = 1 To m

                    If (contentBalancingMethod = 1 Or cont(k) = currentContent) And itemAdministered(i, k) = False Then


                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(k) + itemExp(k)) Then
                        Else 'item not yet over-exposed
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(k) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If


                            countMI = countMI + 1
                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = k

                            Dim TI_current As Single = ComputeTIF(dummyVariable, theta)
                            ' tb is the theta at which a 3PL item's information peaks, b + ln((1 +
                            ' sqrt(1 + 8c)) / 2) / (D a). When c is 0 the log term is ln 1 = 0, so
                            ' tb equals b.
                            Dim tb As Single = b(k, 1) + ((1 / (D * a(k, 1))) * Math.Log((1 + (1 + 8 * c(k, 1)) ^ 0.5) / 2))
                            Dim TI_shadow As Single = ComputeTIF(dummyVariable, tb)
                            ' The length used is never less than j, so the weight below stays
                            ' defined after the projected length is passed.
                            Dim testLength As Integer = projectedLength
                            If projectedLength < j Then testLength = j
                            ' The weight moves from 1 / TI_shadow at j = 0, which scores
                            ' information relative to the item's peak, to exactly 1 at j =
                            ' testLength, which scores raw information. For length 20, j = 10 and
                            ' a peak of 0.5, the weight is (20 - 5) / (0.5 * 20) = 1.5.
                            Dim currentInfo As Single = TI_current * ((testLength - j * (1 - TI_shadow)) / (TI_shadow * testLength))
                            Dim r As Single = Rnd()

                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * currentInfo * exposureAdj
                            UI(0, countMI) = k

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = k
                            End If
                        End If
                    End If
                Next


            Case 9      'Efficiency Balanced Information

                Dim currentE = currentSE
                ' The interval half-width is ebi_s * SE ^ ebi_p, with SE capped at ebi_cap. So the
                ' interval shrinks as the estimate becomes more precise.
                If currentE > ebi_cap Then currentE = ebi_cap
                Dim LB As Single = theta - (ebi_s * (currentE ^ ebi_p))
                Dim UB As Single = theta + (ebi_s * (currentE ^ ebi_p))
                For k = 1 To m
                    If (contentBalancingMethod = 1 Or cont(k) = currentContent) And itemAdministered(i, k) = False Then


                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(k) + itemExp(k)) Then
                        Else
                            Dim exposureAdj As Single = 1.0
                            If exposureControlMethod = 5 Then 'Sympson-Hetter method
                                exposureAdj = (targetExp - itemExp(k) / examineeCount) / targetExp
                                If exposureAdj <= 0 Then exposureAdj = 0.00001
                            End If

                            countMI = countMI + 1

                            Dim dummyVariable(1) As Integer
                            dummyVariable(1) = k
                            Dim TI_current As Single = ComputeTIF(dummyVariable, theta)
                            Dim tb As Single = b(k, 1) + ((1 / (D * a(k, 1))) * Math.Log((1 + (1 + 8 * c(k, 1)) ^ 0.5) / 2))
                            Dim TI_shadow As Single = ComputeTIF(dummyVariable, tb)

                            ' Twenty steps give 21 equally spaced points from LB to UB.
                            Dim step1 As Single = (UB - LB) / 20

                            Dim a1 As Single = 0
                            Dim a2 As Single = 0

                            For qw = 0 To 20

                                Dim newTheta As Single = LB + (step1 * qw)
                                Dim TIF_Step As Single = ComputeTIF(dummyVariable, newTheta)

                                ' a2 sums the raw values and a1 sums the values divided by the
                                ' item's peak, and the score is their total.
                                a2 = a2 + TIF_Step
                                ' This local a hides the form's parameter array a inside the loop
                                ' body, so a(k, 1) cannot be read here.
                                Dim a As Single = TIF_Step / TI_shadow
                                a1 = a1 + a

                            Next

                            Dim currentInfo As Single = a1 + a2

                            Dim r As Single = Rnd()
                            UI(1, countMI) = (1 - exposureWeight) * r + exposureWeight * (currentInfo) * exposureAdj
                            UI(0, countMI) = k

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = k
                            End If
                        End If
                    End If
                Next

            Case 10     'Fixed Sequence

                ' Items go in pool order: an earlier item scores higher, so the first eligible
                ' item is chosen.
                For h = 1 To m
                    If (contentBalancingMethod = 1 Or cont(h) = currentContent) And itemAdministered(i, h) = False Then

                        If Me.CheckBox23.Checked = True And (retireCriterion <> 0 And retireCriterion <= prevItemUsage(h) + itemExp(h)) Then
                        Else
                            countMI = countMI + 1
                            ' The score m - h + 1 falls as h rises and is never zero or negative
                            ' for a pool index, so the first eligible item in pool order always
                            ' wins.
                            UI(1, countMI) = m - h + 1
                            UI(0, countMI) = h

                            If UI(1, countMI) > maxVal(1) Then
                                maxVal(1) = UI(1, countMI)
                                maxVal(0) = h
                            End If
                        End If
                    End If
                Next

        End Select

        'check to see there are eligible items. Otherwise, abort and post error message
        If countMI = 0 Then
            ' Returning -99999 here leaves the caller to detect that no item was chosen.
            MessageBox.Show("No Eligible Items Availble. Process Aborted")
            Return currentInfoValue
        End If


        'now, find the item that provides the maximum information 
        ReDim Preserve UI(1, countMI)

        ' UI has just been trimmed to countMI columns, so any sorting below sees only scored
        ' candidates.
        Select Case exposureControlMethod
            Case 0, 5, 6, 7
                ' These methods return the top scorer directly, because their exposure effect was
                ' already built into the scores through exposureAdj or exposureWeight.
                currentInfoValue = Round(maxVal(0))

            Case 1
                'select one of the top items (selected randomly)
                sortBestItems(UI)
                ' After sorting, this picks a rank from 1 to numCandidates (or to countMI, when
                ' fewer items are eligible) uniformly. A draw of 0 is mapped to 1 because
                ' Ceiling(0) would point at the unused column 0.
                Dim y As Single = Rnd() * Math.Min(numCandidates, countMI)
                If y = 0 Then y = 1
                Dim rc As Integer = Math.Ceiling(y)
                currentInfoValue = Round(UI(0, rc))

            Case 2      'conditional Progressive
                sortBestItems(UI)

                ' The sorted list is walked from the top, and item q is accepted when a fresh draw
                ' is at or below PAS(q). Full passes repeat until some item is accepted.
                While Not currentInfoValue > 0
                    For h = 1 To countMI
                        Dim q As Integer = Round(UI(0, h))
                        Dim s As Double = Rnd()
                        If s <= PAS(q) Then currentInfoValue = q : Exit For
                    Next
                End While

            Case 3      'Unconditional Progressive
                sortBestItems(UI)
                Dim sum As Single
                Dim p(countMI) As Single

                ' p(g) is the chance that the g-th ranked item is the first one accepted when
                ' items are tried in rank order. For PAS values 0.5 and 0.4, p is 0.5 and 0.5 *
                ' 0.6 ... that is, 0.5 * (1 - 0.5) * 0.4 = 0.2, and sum is 0.7.
                For g = 1 To countMI
                    Dim pdummy As Single = 1.0
                    For w As Integer = 1 To g - 1
                        Dim q As Integer = Round(UI(0, w))
                        pdummy = pdummy * (1 - PAS(q))
                    Next

                    Dim itemNo As Integer = Round(UI(0, g))

                    p(g) = pdummy * PAS(itemNo)
                    sum = sum + p(g)

                Next

                While currentInfoValue = -99999

                    ' A point is drawn in [0, sum), and the item whose slice of the running total
                    ' contains it is picked. With the example above, s = 0.6 falls in the second
                    ' slice (0.5 to 0.7). Because sum is rebuilt during the scan, a retry draws
                    ' from the same range.
                    Dim s As Single = Rnd() * sum
                    sum = 0

                    For g = 1 To countMI
                        sum = sum + p(g)
                        If (sum - p(g) <= s) And (sum >= s) Then
                            currentInfoValue = Round(UI(0, g))
                            Exit For
                        End If
                    Next

                End While

            Case 4
                sortBestItems(UI)

                Dim Q As Integer = -99999
                ' The theta scale is cut into numInterval_CMM equal bands, and values below or
                ' above the range go to the end bands. With bounds -3 and 3 and 6 bands, each band
                ' is 1 wide, so theta 0.4 lands in band 4.
                Dim ib As Single = (uBound_CMM - lBound_CMM) / numInterval_CMM
                If theta < lBound_CMM Then Q = 1
                If theta >= uBound_CMM Then Q = numInterval_CMM

                For w = 1 To numInterval_CMM
                    If (lBound_CMM + ib * (w - 1) <= theta) And (theta < lBound_CMM + ib * w) Then Q = w
                Next

                Dim p(countMI) As Single
                Dim sum As Single = 0.0

                ' This follows the same first-accepted calculation as case 3, but with acceptance
                ' probabilities taken from the column of PAS_CMM for band Q.
                For g = 1 To countMI
                    Dim pdummy As Single = 1.0
                    For w As Integer = 1 To g - 1
                        Dim prevItem As Integer = Round(UI(0, w))
                        pdummy = pdummy * (1 - PAS_CMM(prevItem, Q))
                    Next
                    Dim itemNo As Integer = Round(UI(0, g))

                    p(g) = pdummy * PAS_CMM(itemNo, Q)
                    sum = sum + p(g)

                Next

                While currentInfoValue = -99999
                    Dim s As Single = Rnd() * sum
                    sum = 0.0

                    For g = 1 To countMI
                        sum = sum + p(g)
                        If (sum - p(g) <= s) And (sum >= s) Then
                            currentInfoValue = Round(UI(0, g))
                            Exit For
                        End If
                    Next
                    If currentInfoValue = -99999 Then MessageBox.Show("")
                End While


        End Select

        ' Every exposure method except the no-eligible-item exit reaches this return.
        Return currentInfoValue


    End Function

#End Region

#Region "Generate Response"

    ''' <summary>
    ''' Simulates one response to item current at true ability theta and returns 1 or 0 as Object.
    ''' Item parameters come from a, b and c, or from dif_a, dif_b and dif_c when CheckBox4 is on.
    ''' </summary>
    Private Function GenResp(ByVal current As Integer, ByVal theta As Single, ByVal DIFexaminee As Boolean)

        Dim currentA As Single = a(current, 1)
        Dim currentB As Single = b(current, 1)
        Dim currentC As Single = c(current, 1)

        If Me.CheckBox4.Checked = True Then
            ' With CheckBox401 off, the alternate parameters apply to every examinee. With it on,
            ' they apply only when DIFexaminee is True.
            If Me.CheckBox401.Checked = False Or (Me.CheckBox401.Checked = True And DIFexaminee = True) Then
                currentA = dif_a(current, 1)
                currentB = dif_b(current, 1)
                currentC = dif_c(current, 1)
            End If
        End If

        Dim probability As Single
        ' This is the 3PL probability of a correct answer. For c 0.2, a 1 and theta equal to b,
        ' the logistic part is 0.5, so the probability is 0.2 + 0.8 * 0.5 = 0.6.
        probability = currentC + (1 - currentC) * (Math.Exp((D * currentA * (theta - currentB))) / (1.0 + Math.Exp((D * currentA * (theta - currentB)))))

        Dim co As Object
        ' Rnd is uniform on [0, 1), so the chance of a 1 equals the probability computed above.
        If Rnd() < probability Then co = 1 Else co = 0
        Return co

    End Function

#End Region

#Region "Compute Probability & Information"

    ''' <summary>
    ''' Computes the same 3PL probability as GenResp from explicit parameters, so it is unaffected
    ''' by the DIF settings. It has no declared return type, so the Double comes back as Object.
    ''' </summary>
    Private Function Prob3PLM(ByVal theta As Single, ByVal a As Single, ByVal b As Single, ByVal c As Single)

        Dim v As Double
        v = c + (1 - c) * (Math.Exp(D * a * (theta - b)) / (1.0 + Math.Exp(D * a * (theta - b))))
        Return v

    End Function

    ''' <summary>
    ''' Returns the Kullback–Leibler divergence between the item's correct/incorrect distributions
    ''' at theta0 and at theta. It is zero when the two abilities are equal and grows as they
    ''' separate.
    ''' </summary>
    Private Function KL(ByVal theta0 As Single, ByVal theta As Single, ByVal a As Single, ByVal b As Single, ByVal c As Single)

        Dim v As Double  'KL information
        ' The first line is the term for a correct response and the second the term for an
        ' incorrect one. A probability of exactly 0 or 1 would put a zero inside a logarithm.
        v = Prob3PLM(theta0, a, b, c) * Math.Log(Prob3PLM(theta0, a, b, c) / Prob3PLM(theta, a, b, c))
        v = v + (1 - Prob3PLM(theta0, a, b, c)) * Math.Log((1 - Prob3PLM(theta0, a, b, c)) / (1 - Prob3PLM(theta, a, b, c)))
        Return v

    End Function

#End Region

#Region "Ability Estimation"

    ''' <summary>
    ''' Returns a two-slot array whose slot 0 is the posterior mean of theta for examinee i over the
    ''' first k positions, counting only positions where ip(i, m) is 0. itemSet(0, i, m) holds the
    ''' pool index and itemSet(1, i, m) the 0/1 response. initialTheta is not read.
    ''' </summary>
    Private Function EAP_IP(ByVal itemSet(,,) As Integer, ByVal ip(,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)

        Dim qd = k


        Dim numQuadPts As Integer = 20
        ' Twenty points spaced 0.4 * pSD apart run from pMean - 4 * pSD to pMean + 3.6 * pSD. With
        ' pMean 0 and pSD 1, that is -4, -3.6, …, 3.6.
        Dim step1 As Single = Abs((4 * pSD) / (numQuadPts / 2))

        Dim ordinates(numQuadPts - 1) As Single

        Dim total As Single

        For q = 0 To numQuadPts - 1
            Dim xv As Single = pMean - (4 * pSD) + (q * step1)
            ' These are normal prior densities at each grid point. Dividing by total below makes
            ' them sum to 1, so the constant factor in front cancels.
            ordinates(q) = (1 / Sqrt(2 * Math.PI * (pSD ^ 2))) * Math.Exp(-(((xv - pMean) ^ 2) / (2 * (pSD ^ 2))))
            total = total + ordinates(q)
        Next

        Dim likelihood(numQuadPts - 1) As Single

        For q = 0 To numQuadPts - 1
            ordinates(q) = ordinates(q) / total
            likelihood(q) = 1
        Next

        For q = 0 To numQuadPts - 1
            Dim theta As Single = pMean - (4 * pSD) + (q * step1)

            ' This local m hides the form-level m inside the loop and counts response positions,
            ' not pool items.
            For m As Integer = 1 To qd


                If ip(i, m) = 0 Then
                    Dim ai As Single = a(itemSet(0, i, m), 1)
                    Dim bi As Single = b(itemSet(0, i, m), 1)
                    Dim ci As Single = c(itemSet(0, i, m), 1)
                    Dim ti As Integer = itemSet(1, i, m)

                    Dim prob As Single = Prob3PLM(theta, ai, bi, ci)
                    ' The power form selects prob when ti is 1 and 1 - prob when ti is 0.
                    Dim likelihoodAdj As Single = (prob ^ ti) * ((1 - prob) ^ (1 - ti))
                    likelihood(q) *= likelihoodAdj

                End If

            Next

        Next

        Dim normPost As Single
        Dim weightedPk As Single
        Dim sumPk As Single
        Dim sumWeightedPk As Single

        For q = 0 To numQuadPts - 1
            Dim theta As Single = pMean - (4 * pSD) + (q * step1)
            ' The posterior mean is the prior-times-likelihood weighted average of the grid
            ' points. Because the sum is divided by sumPk, the posterior never needs normalizing
            ' on its own.
            normPost = likelihood(q) * ordinates(q)
            weightedPk = normPost * theta

            sumWeightedPk += weightedPk
            sumPk += normPost

        Next

        Dim bm As Single = sumWeightedPk / sumPk

        Dim r2(1) As Single
        r2(0) = bm
        ' Slot 1 is always 0 here, whereas MAP_IP stores its iteration count there.
        r2(1) = 0

        Return r2


    End Function


    ''' <summary>
    ''' Works like EAP_IP but counts all k positions, with no ip filter, on a finer grid.
    ''' initialTheta is not read.
    ''' </summary>
    Private Function EAP(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)

        Dim qd = k

        Dim numQuadPts As Integer = 40
        ' Forty points spaced 0.2 * pSD apart run from pMean - 4 * pSD to pMean + 3.8 * pSD.
        Dim step1 As Single = Abs((4 * pSD) / (numQuadPts / 2))

        Dim ordinates(numQuadPts - 1) As Single

        Dim total As Single

        For q = 0 To numQuadPts - 1
            Dim xv As Single = pMean - (4 * pSD) + (q * step1)
            ordinates(q) = (1 / Sqrt(2 * Math.PI * (pSD ^ 2))) * Math.Exp(-(((xv - pMean) ^ 2) / (2 * (pSD ^ 2))))
            total = total + ordinates(q)
        Next

        Dim likelihood(numQuadPts - 1) As Single

        For q = 0 To numQuadPts - 1
            ordinates(q) = ordinates(q) / total
            likelihood(q) = 1
        Next


        For q = 0 To numQuadPts - 1
            Dim theta As Single = pMean - (4 * pSD) + (q * step1)

            For m As Integer = 1 To qd

                Dim ai As Single = a(itemSet(0, i, m), 1)
                Dim bi As Single = b(itemSet(0, i, m), 1)
                Dim ci As Single = c(itemSet(0, i, m), 1)
                Dim ti As Integer = itemSet(1, i, m)

                Dim prob As Single = Prob3PLM(theta, ai, bi, ci)
                Dim likelihoodAdj As Single = (prob ^ ti) * ((1 - prob) ^ (1 - ti))
                likelihood(q) *= likelihoodAdj

            Next

        Next

        Dim normPost As Single
        Dim weightedPk As Single
        Dim sumPk As Single
        Dim sumWeightedPk As Single

        For q = 0 To numQuadPts - 1
            Dim theta As Single = pMean - (4 * pSD) + (q * step1)
            normPost = likelihood(q) * ordinates(q)
            weightedPk = normPost * theta

            sumWeightedPk += weightedPk
            sumPk += normPost

        Next

        Dim bm As Single = sumWeightedPk / sumPk

        Dim r2(1) As Single
        r2(0) = bm
        r2(1) = 0

        Return r2


    End Function

    ''' <summary>
    ''' Matches EAP except that responses are read from row 2 of itemSet rather than row 1.
    ''' </summary>
    Private Function EAP_EoT(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim qd = k

        Dim numQuadPts As Integer = 40
        Dim step1 As Single = Abs((4 * pSD) / (numQuadPts / 2))

        Dim ordinates(numQuadPts - 1) As Single

        Dim total As Single

        For q = 0 To numQuadPts - 1
            Dim xv As Single = pMean - (4 * pSD) + (q * step1)
            ordinates(q) = (1 / Sqrt(2 * Math.PI * (pSD ^ 2))) * Math.Exp(-(((xv - pMean) ^ 2) / (2 * (pSD ^ 2))))
            total = total + ordinates(q)
        Next

        Dim likelihood(numQuadPts - 1) As Single

        For q = 0 To numQuadPts - 1
            ordinates(q) = ordinates(q) / total
            likelihood(q) = 1
        Next


        For q = 0 To numQuadPts - 1
            Dim theta As Single = pMean - (4 * pSD) + (q * step1)

            For m As Integer = 1 To qd

                Dim ai As Single = a(itemSet(0, i, m), 1)
                Dim bi As Single = b(itemSet(0, i, m), 1)
                Dim ci As Single = c(itemSet(0, i, m), 1)
                Dim ti As Integer = itemSet(2, i, m)

                Dim prob As Single = Prob3PLM(theta, ai, bi, ci)
                Dim likelihoodAdj As Single = (prob ^ ti) * ((1 - prob) ^ (1 - ti))
                likelihood(q) *= likelihoodAdj

            Next

        Next

        Dim normPost As Single
        Dim weightedPk As Single
        Dim sumPk As Single
        Dim sumWeightedPk As Single

        For q = 0 To numQuadPts - 1
            Dim theta As Single = pMean - (4 * pSD) + (q * step1)
            normPost = likelihood(q) * ordinates(q)
            weightedPk = normPost * theta

            sumWeightedPk += weightedPk
            sumPk += normPost

        Next

        Dim bm As Single = sumWeightedPk / sumPk

        Dim r2(1) As Single
        r2(0) = bm
        r2(1) = 0

        Return r2

    End Function

    ''' <summary>
    ''' Finds the posterior mode of theta for examinee i, starting at pMean, by Newton-type steps
    ''' over positions 1 to k where ip(i, m) is 0. It returns the estimate in slot 0 and the
    ''' iteration count in slot 1. initialTheta is not read.
    ''' </summary>
    Private Function MAP_IP(ByVal itemSet(,,) As Integer, ByVal ip(,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)

        Dim qd = k

        Dim maxIter As Integer = 20


        Dim tr As Single = pMean
        Dim adj As Single = 0.0
        Dim fn As Single
        Dim maxAdj As Single = 1

        For iteration1 = 1 To maxIter

            fn = 0
            Dim SecondDerivative As Single = 0


            For m As Integer = 1 To qd
                If ip(i, m) = 0 Then
                    Dim ai As Single = a(itemSet(0, i, m), 1)
                    Dim bi As Single = b(itemSet(0, i, m), 1)
                    Dim ci As Single = c(itemSet(0, i, m), 1)
                    Dim ti As Integer = itemSet(1, i, m)

                    Dim ProbY0 As Single = Prob3PLM(tr, ai, bi, ci)
                    Dim ProbY1 As Single = ((1 - ProbY0) / ProbY0)
                    Dim ProbY As Single = ti - ProbY0


                    ' fn accumulates the slope of the 3PL log-likelihood at tr. SecondDerivative
                    ' accumulates D² a² ((1 - P) / P) ((P - c) / (1 - c))², the item's expected
                    ' information, so each update is a Fisher-scoring step.
                    fn = fn + (D * ai * ProbY * ((ProbY0 - ci) / (ProbY0 * (1 - ci))))
                    SecondDerivative = SecondDerivative + ((D ^ 2) * (ai ^ 2) * ProbY1 * (((ProbY0 - ci) / (1 - ci)) ^ 2))

                End If

            Next

            ' The normal prior adds -(tr - pMean) / pSD² to the slope and -1 / pSD² to the
            ' curvature. That keeps the denominator negative and nonzero.
            fn = fn - ((tr - pMean) / (pSD ^ 2))
            SecondDerivative = -SecondDerivative - (1 / (pSD ^ 2))
            adj = (fn) / SecondDerivative

            ' The step is clipped to ±maxAdj, so an adjustment of 2.5 moves the estimate by only
            ' 1.
            If System.Math.Abs(adj) < maxAdj Then
            Else
                If adj > 0 Then
                    adj = maxAdj
                Else
                    adj = -maxAdj
                End If

            End If


            ' With a negative denominator, a positive slope makes adj negative, so subtracting it
            ' raises tr toward the mode.
            tr = tr - adj

            ' Steps under 0.001 end the search, and maxIter is overwritten with the number of
            ' iterations used. Without convergence, slot 1 reports 20.
            If System.Math.Abs(adj) < 0.001 Then
                maxIter = iteration1
                Exit For
            End If


        Next

        Dim r(1) As Single
        r(0) = tr
        r(1) = maxIter

        Return r

    End Function


#End Region


End Class
