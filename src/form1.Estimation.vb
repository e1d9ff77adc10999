Imports System.Math

Partial Public Class form1
    Inherits System.Windows.Forms.Form

#Region "estimation BLOCK"
    ''' <summary>
    ''' Newton scoring on the 3PL responses in itemSet(1, i, 1..k), with a normal prior (pMean,
    ''' pSD). Returns a Single array of {estimate, iteration at which the step fell below 0.001}, or
    ''' 20 if the step never did.
    ''' </summary>
    Private Function MAP(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 20     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Integer
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single

        ' Starting at the prior mean means that with k = 0 the first step is 0, so the result is
        ' {pMean, 1}.
        est = pMean 'initial value
        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk
                na = a(itemSet(0, i, j), 1)
                da = b(itemSet(0, i, j), 1)
                dp = c(itemSet(0, i, j), 1)
                nd = itemSet(1, i, j)

                'Here I use form1_read...m_add_c.vb 3PLM
                Prob = Prob3PLM(est, na, da, dp)

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) / Prob
                ni = nd - Prob
                ' Score of one 3PL item: D*a*(u - P)*(P - c)/(P*(1 - c)).
                numer = numer + D * na * ni * ((Prob - dp) / (Prob * (1 - dp)))
                ' Expected 3PL information, D^2*a^2*(1-P)/P*((P-c)/(1-c))^2. It needs P > 0 and c
                ' < 1.
                denom = denom + (D ^ 2) * (na ^ 2) * dl * ((Prob - dp) / (1 - dp)) ^ 2
            Next

            ' The prior adds -(theta - mean)/SD^2 to the slope. For example, est = 1, pMean = 0
            ' and pSD = 1 subtract 1.
            numer = numer - (est - pMean) / pSD ^ 2   '*
            ' denom is made negative (minus information, minus prior precision), so est -
            ' numer/denom moves est in the direction of numer's sign. For example, numer = 0.5 and
            ' denom = -2 give incDec = -0.25, and est rises by 0.25.
            denom = -denom - 1 / pSD ^ 2     '*
            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                ' Steps are capped at plus or minus maxD so an early Newton step cannot throw est
                ' far out. For example, 2.5 becomes 1 and -0.4 is kept. A NaN step fails both
                ' tests and becomes -maxD.
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est - incDec
            If Abs(incDec) < 0.001 Then
                ' maxIteration is reused to report the iteration count. It is overwritten only on
                ' convergence.
                maxIteration = i1
                Exit For
            End If
        Next i1

        ' The result is an array of Singles. The function declares no return type, so callers
        ' receive it as Object.
        Return {est, maxIteration}

    End Function
    ''' <summary>
    ''' Same as MAP, except the responses are read from itemSet(2, i, j).
    ''' </summary>
    Private Function MAP_EoT(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 20     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Integer
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single

        est = pMean 'initial value
        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk
                na = a(itemSet(0, i, j), 1)
                da = b(itemSet(0, i, j), 1)
                dp = c(itemSet(0, i, j), 1)
                nd = itemSet(2, i, j)

                'Here I use form1_read...m_add_c.vb 3PLM
                Prob = Prob3PLM(est, na, da, dp)

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) / Prob
                ni = nd - Prob
                numer = numer + D * na * ni * ((Prob - dp) / (Prob * (1 - dp)))
                denom = denom + (D ^ 2) * (na ^ 2) * dl * ((Prob - dp) / (1 - dp)) ^ 2
            Next

            numer = numer - (est - pMean) / pSD ^ 2   '*
            denom = -denom - 1 / pSD ^ 2     '*
            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est - incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}

    End Function

    ''' <summary>
    ''' Maximum likelihood without a prior, over only the items with IP(i, j) = 0. est starts at 0,
    ''' the default of Single.
    ''' </summary>
    Private Function MLE_IP(ByVal itemSet(,,) As Integer, IP(,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 20     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Integer
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single

        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk
                If IP(i, j) = 0 Then
                    na = a(itemSet(0, i, j), 1)
                    da = b(itemSet(0, i, j), 1)
                    dp = c(itemSet(0, i, j), 1)
                    nd = itemSet(1, i, j)

                    'Here I use form1_read...m_add_c.vb 3PLM
                    Prob = Prob3PLM(est, na, da, dp)

                    'dl is DL function of theta mark (Theory part 2-Estim..)
                    dl = (1 - Prob) * Prob   'dl is P'
                    ni = nd - Prob
                    numer = numer + D * na * ni * ((Prob - dp) / (Prob * (1 - dp)))
                    denom = denom + (D ^ 2) * (na ^ 2) * dl * ((Prob - dp) / (Prob * (1 - dp))) ^ 2
                End If
            Next

            ' With no prior, the step is added to est, so a positive numer raises the estimate.
            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}
    End Function

    ''' <summary>
    ''' Fisher scoring for the 3PL likelihood without a prior, starting from est = 0. An all-correct
    ''' or all-wrong pattern has no finite maximum, so its result is set by the step cap and the
    ''' 20-round limit.
    ''' </summary>
    Private Function MLE(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 20     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Integer
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single
        Dim L As Single      'v11.2.0.5


        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk
                na = a(itemSet(0, i, j), 1)
                da = b(itemSet(0, i, j), 1)
                dp = c(itemSet(0, i, j), 1)
                nd = itemSet(1, i, j)

                ' Logit D*a*(theta - b). For example, D*a = 5 and theta - b = 1 give L = 5 and num
                ' ≈ 0.9933.
                L = D * na * (est - da)                     'v11.2.0.5
                ' num is the logistic part without guessing. For a very negative L, Exp overflows
                ' to infinity and num becomes 0.
                Dim num As Single = 1 / (1 + Math.Exp(-L))  'v11.2.0.5

                ' With c = 0.2, the example above gives Prob = 0.2 + 0.8*0.9933 ≈ 0.9946.
                Prob = dp + (1 - dp) * num                  'v11.2.0.5

                ' The clamp keeps num/Prob finite and (1 - Prob)*Prob above 0 when c = 0 and theta
                ' is far from b. num itself is not clamped.
                If Prob < 0.00001 Then      '03/02/2011
                    Prob = 0.00001
                End If
                If Prob > 0.99999 Then      '03/02/2011
                    Prob = 0.99999
                End If

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) * Prob          'dl is P'
                ni = nd - Prob
                ' num/Prob equals (P - c)/((1 - c)*P), so this is the same 3PL score as in MAP.
                numer = numer + D * na * ni * (num / Prob) 'v9
                ' P(1-P)*(num/P)^2 reduces to (1-P)/P*((P-c)/(1-c))^2, the 3PL information. So
                ' denom stays positive and the step is score divided by information.
                denom = denom + (D ^ 2) * (na ^ 2) * dl * (num / Prob) ^ 2  'v9

            Next

            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}
    End Function
    ''' <summary>
    ''' Same as MLE, except the responses come from itemSet(2, i, j).
    ''' </summary>
    Private Function MLE_EoT(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 20     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Integer
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single
        Dim L As Single      'v11.2.0.5


        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk
                na = a(itemSet(0, i, j), 1)
                da = b(itemSet(0, i, j), 1)
                dp = c(itemSet(0, i, j), 1)
                nd = itemSet(2, i, j)

                L = D * na * (est - da)                     'v11.2.0.5
                Dim num As Single = 1 / (1 + Math.Exp(-L))  'v11.2.0.5

                Prob = dp + (1 - dp) * num                  'v11.2.0.5

                If Prob < 0.00001 Then      '03/02/2011
                    Prob = 0.00001
                End If
                If Prob > 0.99999 Then      '03/02/2011
                    Prob = 0.99999
                End If

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) * Prob          'dl is P'
                ni = nd - Prob
                numer = numer + D * na * ni * (num / Prob) 'v9
                denom = denom + (D ^ 2) * (na ^ 2) * dl * (num / Prob) ^ 2  'v9

            Next

            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}
    End Function
    ''' <summary>
    ''' MLE with two fence pseudo-items appended after the k real ones, so every pattern has a
    ''' finite maximum, including all correct and all wrong. It runs at most 10 iterations, and 10
    ''' is returned if it never converges.
    ''' </summary>
    Private Function MLEF(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 10     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Single
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single
        Dim L As Single     '11.2.0.5

        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            ' j runs to kk + 2: position kk + 1 is the lower fence and kk + 2 the upper fence.
            For j = 1 To kk + 2
                If j <= kk Then
                    na = a(itemSet(0, i, j), 1)
                    da = b(itemSet(0, i, j), 1)
                    dp = c(itemSet(0, i, j), 1)
                    nd = itemSet(1, i, j)
                ElseIf j = kk + 1 Then
                    ' Lower fence: a = 3, c = 0, difficulty fence_low, scored correct. The
                    ' likelihood drops as est falls well below fence_low.
                    na = 3
                    da = fence_low
                    dp = 0
                    nd = 1
                ElseIf j = kk + 2 Then
                    ' Upper fence: scored wrong at fence_up, so it pulls est down once est rises
                    ' well above fence_up.
                    na = 3
                    da = fence_up
                    dp = 0
                    nd = 0
                End If

                L = D * na * (est - da)                     'v11.2.0.5
                Dim num As Single = 1 / (1 + Math.Exp(-L))  'v11.2.0.5

                Prob = dp + (1 - dp) * num                  'v11.2.0.5

                If Prob < 0.00001 Then      '03/02/2011
                    Prob = 0.00001
                End If
                If Prob > 0.99999 Then      '03/02/2011
                    Prob = 0.99999
                End If

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) * Prob          'dl is P'
                ni = nd - Prob
                numer = numer + D * na * ni * (num / Prob)                              'v9 1degree
                denom = denom + (D ^ 2) * (na ^ 2) * dl * (num / Prob) ^ 2              'v9 1degree
            Next

            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}
    End Function
    ''' <summary>
    ''' Same as MLEF, except the responses come from itemSet(2, i, j).
    ''' </summary>
    Private Function MLEF_EoT(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 10     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Single
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single
        Dim L As Single     '11.2.0.5

        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk + 2
                If j <= kk Then
                    na = a(itemSet(0, i, j), 1)
                    da = b(itemSet(0, i, j), 1)
                    dp = c(itemSet(0, i, j), 1)
                    nd = itemSet(2, i, j)
                ElseIf j = kk + 1 Then
                    na = 3
                    da = fence_low
                    dp = 0
                    nd = 1
                ElseIf j = kk + 2 Then
                    na = 3
                    da = fence_up
                    dp = 0
                    nd = 0
                End If

                L = D * na * (est - da)                     'v11.2.0.5
                Dim num As Single = 1 / (1 + Math.Exp(-L))  'v11.2.0.5

                Prob = dp + (1 - dp) * num                  'v11.2.0.5

                If Prob < 0.00001 Then      '03/02/2011
                    Prob = 0.00001
                End If
                If Prob > 0.99999 Then      '03/02/2011
                    Prob = 0.99999
                End If

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) * Prob          'dl is P'
                ni = nd - Prob
                numer = numer + D * na * ni * (num / Prob)                              'v9 1degree
                denom = denom + (D ^ 2) * (na ^ 2) * dl * (num / Prob) ^ 2              'v9 1degree
            Next

            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}
    End Function

    ''' <summary>
    ''' Fenced MLE over itemSet row 1. Only the items with IP(i, j) = 0 enter, and both fences are
    ''' always appended.
    ''' </summary>
    Private Function MLEF_IP(ByVal itemSet(,,) As Integer, IP(,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        '    itemSet = multiple_sita_inte
        ' itemSet(0,i ,j) = item id
        ' itemSet(1,i ,j)= item result
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        Dim maxIteration As Integer = 20     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Single
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single
        Dim L As Single     '11.2.0.5

        incDec = 0
        maxD = 1.0
        For i1 = 1 To maxIteration
            numer = 0
            denom = 0
            For j = 1 To kk + 2
                If j <= kk Then
                    If IP(i, j) = 0 Then
                        na = a(itemSet(0, i, j), 1)
                        da = b(itemSet(0, i, j), 1)
                        dp = c(itemSet(0, i, j), 1)
                        nd = itemSet(1, i, j)
                    Else
                        Continue For
                    End If
                ElseIf j = kk + 1 Then
                    na = 3
                    da = fence_low
                    dp = 0
                    nd = 1
                ElseIf j = kk + 2 Then
                    na = 3
                    da = fence_up
                    dp = 0
                    nd = 0
                End If

                L = D * na * (est - da)                     'v11.2.0.5
                Dim num As Single = 1 / (1 + Math.Exp(-L))  'v11.2.0.5

                Prob = dp + (1 - dp) * num                  'v11.2.0.5

                If Prob < 0.00001 Then      '03/02/2011
                    Prob = 0.00001
                End If
                If Prob > 0.99999 Then      '03/02/2011
                    Prob = 0.99999
                End If

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) * Prob          'dl is P'
                ni = nd - Prob
                numer = numer + D * na * ni * (num / Prob)                              'v9 1degree
                denom = denom + (D ^ 2) * (na ^ 2) * dl * (num / Prob) ^ 2              'v9 1degree
            Next

            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}
    End Function
    ''' <summary>
    ''' Adds a single fence only when a pattern needs one: a lower fence scored correct when every
    ''' response is wrong, and an upper fence scored wrong when every response is correct. Mixed
    ''' patterns are estimated by plain MLE.
    ''' </summary>
    Private Function MLEIF(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal initialTheta As Single)
        Dim kk As Integer = k
        Dim est As Single
        Dim numer As Single
        Dim denom As Single
        ' maxIteration starts at 0 and is not the loop bound. It is set only on convergence, so a
        ' 0 in the result means the step did not fall below 0.001 within 20 rounds.
        Dim maxIteration As Integer = 0     'max iteration of estimation
        Dim incDec As Single
        Dim Prob As Single
        Dim nd As Single
        Dim dl As Single
        Dim ni As Single
        Dim na As Single
        Dim da As Single
        Dim dp As Single
        Dim maxD As Single
        Dim L As Single     '11.2.0.5

        Dim j As Integer
        Dim addFence As Integer
        Dim sum_resp As Integer

        incDec = 0
        maxD = 1.0

        sum_resp = 0
        ' sum_resp counts correct responses. The totals 0 and k are the two patterns whose plain
        ' likelihood has no finite maximum.
        For j = 0 To k
            sum_resp = sum_resp + itemSet(1, i, j)
        Next j

        If sum_resp = 0 Or sum_resp = k Then
            ' addFence extends the item loop by one position, and only for those two patterns.
            addFence = k + 1
        Else
            addFence = k
        End If
        ' The fixed bound of 20 keeps the loop independent of maxIteration, which is used only to
        ' report convergence.
        For i1 = 1 To 20         'v8.1
            numer = 0
            denom = 0
            For j = 1 To addFence
                If j <= k Then
                    na = a(itemSet(0, i, j), 1)
                    da = b(itemSet(0, i, j), 1)
                    dp = c(itemSet(0, i, j), 1)
                    nd = itemSet(1, i, j)
                ElseIf j = k + 1 Then
                    If sum_resp = 0 Then
                        na = 3
                        da = fence_low
                        dp = 0
                        nd = 1
                    ElseIf sum_resp = k Then
                        na = 3
                        da = fence_up
                        dp = 0
                        nd = 0
                    End If
                End If

                L = D * na * (est - da)                     'v11.2.0.5
                Dim num As Single = 1 / (1 + Math.Exp(-L))  'v11.2.0.5

                Prob = dp + (1 - dp) * num                  'v11.2.0.5

                If Prob < 0.00001 Then      '03/02/2011
                    Prob = 0.00001
                End If
                If Prob > 0.99999 Then      '03/02/2011
                    Prob = 0.99999
                End If

                'dl is DL function of theta mark (Theory part 2-Estim..)
                dl = (1 - Prob) * Prob          'dl is P'
                ni = nd - Prob
                numer = numer + D * na * ni * (num / Prob)                              'v9 1degree
                denom = denom + (D ^ 2) * (na ^ 2) * dl * (num / Prob) ^ 2              'v9 1degree
            Next

            incDec = numer / denom  'differential of theta, if incDec > 0 then real theta will increase.
            'If increment or decrement of theta > maxD then limit maximum increment/decrement.
            If Abs(incDec) < maxD Then
            Else
                If incDec > 0 Then
                    incDec = maxD
                Else
                    incDec = -maxD
                End If
            End If
            est = est + incDec
            If Abs(incDec) < 0.001 Then
                maxIteration = i1
                Exit For
            End If
        Next i1

        Return {est, maxIteration}

    End Function
#End Region

End Class
