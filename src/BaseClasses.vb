''' <summary>
''' Stores one item's parameters as strings and parses them into numeric lists by model. SCRF is the
''' core: it gives the probability of one score category. IRF, ExpectedScoreFunction, GenerateResp
''' and IIF all build on SCRF, and the constructor must have filled a, b, c, d, km and Dscale first.
''' </summary>
Public Class Item
    Public Property id As String
    Public setID As String
    Public contString As String
    Public modelString As String
    Public Dscale As Single
    Public aString As String
    Public bString As String
    Public cString As String
    Public dString As String
    Public delta As Double
    Public a As New List(Of Double)
    Public b As New List(Of Double)
    Public c As New List(Of Double)
    Public d As New List(Of Double)
    Public model As String
    Public exposure As Integer
    Public customField1 As String
    Public ndim As Integer
    Public km As Integer
    Public cont As String()

    Public Sub New(in_id As String, _
                   Optional in_cont As String = "", _
                   Optional in_model As String = "", _
                   Optional in_Dscale As Single = -99.0, _
                   Optional in_a As String = "", _
                   Optional in_b As String = "", _
                   Optional in_c As String = "", _
                   Optional in_d As String = "", _
                   Optional in_delta As Double = -99.0, _
                   Optional in_customField1 As String = "")

        ' An id may carry a set after "@", so "Q7@S2" gives id "Q7" and setID "S2". With two or
        ' more "@" signs, neither field is assigned.
        Dim idData As String() = in_id.Split("@")
        If idData.Length = 1 Then
            id = idData(0)
        ElseIf idData.Length = 2 Then
            id = idData(0)
            setID = idData(1)
        End If
        customField1 = in_customField1

        contString = in_cont
        ' Each ";"-separated piece goes into cont in order. An empty input still yields one
        ' element, because splitting "" returns a single empty string.
        Dim sCont As String() = in_cont.Split(";")
        ReDim cont(sCont.Length - 1)
        For i As Integer = 1 To sCont.Length
            cont(i - 1) = sCont(i - 1)
        Next

        ' The model text is "NAME", "NAME;km" or "NAME;ndim;km". For example, "grm;4" becomes
        ' model GRM, ndim 1, km 4, and a bare name gets km 2. A non-numeric km or ndim makes CInt
        ' throw.
        modelString = in_model.ToUpper.Trim
        Dim sModel As String() = modelString.Split(";")
        If sModel.Length = 1 Then
            model = sModel(0)
            ndim = 1
            km = 2
        ElseIf sModel.Length = 2 Then
            model = sModel(0)
            ndim = 1
            km = CInt(sModel(1))
        ElseIf sModel.Length = 3 Then
            model = sModel(0)
            ndim = CInt(sModel(1))
            km = CInt(sModel(2))
        End If
        aString = in_a.Trim
        bString = in_b.Trim
        cString = in_c.Trim
        dString = in_d.Trim

        Dscale = in_Dscale

        ' How many values each list receives depends on the model and on km or ndim. If a ";" list
        ' has fewer pieces than the loop needs, indexing throws. Conversions use the current
        ' culture and throw on empty strings. Values converted with CSng keep only Single
        ' precision, even though the lists hold Double.
        Select Case model
            Case "1PLM"
                a.Add(1.0)
                b.Add(CDbl(bString))
            Case "2PLM", "NOM"
                a.Add(CSng(aString))
                b.Add(CSng(bString))
            Case "3PLM"
                a.Add(CDbl(aString))
                b.Add(CSng(bString))
                c.Add(CSng(cString))
            Case "4PLM"
                a.Add(CSng(aString))
                b.Add(CSng(bString))
                c.Add(CSng(cString))
                d.Add(CDbl(dString))
            ' NRM stores one slope and one intercept per category, so a and b each need km values.
            Case "NRM" 'a and b are vectors of size km
                Dim aa As String() = aString.Split(";")
                For i As Integer = 1 To km
                    a.Add(CSng(aa(i - 1)))
                Next
                Dim bb As String() = bString.Split(";")
                For i As Integer = 1 To km
                    b.Add(CSng(bb(i - 1)))
                Next
            ' PCM reads km step values, and SCRF uses all of them as step terms for categories 0
            ' to km-1.
            Case "PCM" 'b only parameter (a = 1)
                a.Add(1.0)
                Dim bb As String() = bString.Split(";")
                For i As Integer = 1 To km
                    b.Add(CSng(bb(i - 1)))
                Next
            ' For example, GPCM with km 4 expects b as "b1;b2;b3", while a is a single number.
            Case "GPCM", "GRM" 'a is a number and b is a vector with km-1 categories
                a.Add(CSng(aString))
                Dim bb As String() = bString.Split(";")
                For i As Integer = 1 To km - 1
                    b.Add(CSng(bb(i - 1)))
                Next
            Case "RSM" 'a and b have one number each and c is a vector with km-1 elements
                a.Add(CSng(aString))
                b.Add(CSng(bString))
                Dim cc As String() = in_c.Split(";")
                For i As Integer = 1 To km - 1
                    c.Add(CSng(cc(i - 1)))
                Next
            ' The unprimed forms read km-1 slopes. The primed forms below read ndim slopes
            ' instead.
            Case "MC3PLM", "MNC3PLM"
                Dim aa As String() = aString.Split(";")
                For i As Integer = 1 To km - 1
                    a.Add(CSng(aa(i - 1)))
                Next
                b.Add(CSng(bString))
                c.Add(CSng(cString))
            Case "MC3PLM'", "MNC3PLM'"
                Dim aa As String() = aString.Split(";")
                For i As Integer = 1 To ndim
                    a.Add(CSng(aa(i - 1)))
                Next
                b.Add(CSng(bString))
                c.Add(CSng(cString))
            Case "MGRM"
                Dim aa As String() = aString.Split(";")
                For i As Integer = 1 To ndim
                    a.Add(CSng(aa(i - 1)))
                Next
                Dim bb As String() = bString.Split(";")
                For i As Integer = 1 To km - 1
                    b.Add(CSng(bb(i - 1)))
                Next
            ' DRFM3 is the only case that assigns delta. For every other model delta stays 0,
            ' which matters for the Person score functions that weight by delta.
            Case "DRFM3"
                a.Add(CSng(aString))
                b.Add(CSng(bString))
                c.Add(CSng(cString))
                delta = in_delta
        End Select
    End Sub


    ''' <summary>
    ''' Computes p0·ln(p0/p1) + (1−p0)·ln((1−p0)/(1−p1)), where p0 and p1 are IRF at the two
    ''' abilities. Equal probabilities give 0. A probability of exactly 0 or 1 produces an infinite
    ''' or NaN result.
    ''' </summary>
    Public Function KLI(theta0 As Single, theta1 As Single, a As Single, b As Single, c As Single)
        Dim IRF_theta0 As Single = CSng(IRF(theta0))
        Dim IRF_theta1 As Single = CSng(IRF(theta1))
        Dim klDivergence As Single = IRF_theta0 * Math.Log(IRF_theta0 / IRF_theta1)
        klDivergence += (1 - IRF_theta0) * Math.Log((1 - IRF_theta0) / (1 - IRF_theta1))
        Return klDivergence
    End Function
    ''' <summary>
    ''' Calculates the Item Response Function (IRF)
    ''' </summary>
    Public Function IRF(theta As Single)
        ' Returns -999 for models outside the list below. Contains("PLM") admits any name that
        ' includes PLM.
        Dim p As Single = -999.0
        Dim chckmodel = model.ToUpper
        If chckmodel.Contains("PLM") Or chckmodel = "GRM" Or _
            chckmodel = "PCM" Or chckmodel = "GPCM" Or _
            chckmodel = "NRM" Or chckmodel = "NOM" Then
            Dim e As Single = 0
            ' Sums k·P(k) over categories 1 to km-1 and then divides by km-1, which rescales the
            ' expected score to 0..1. For example, with km 4 and P(1)=0.2, P(2)=0.3, P(3)=0.1, e
            ' is 1.1 and p is about 0.367. With km 2 the result is simply P(1).
            For kp As Integer = 1 To km - 1
                e += SCRF(theta, kp) * kp
            Next
            p = e / (km - 1)
        End If
        Return p
    End Function
    ''' <summary>
    ''' Calculates the Expected Score Function (ESF). IMPORTANT: ESF begins on 0.
    ''' </summary>
    Public Function ExpectedScoreFunction(theta As Single)
        ' This is the same sum as IRF without the division, so it ranges from 0 to km-1. NRM and
        ' NOM fall outside the condition and get -999.
        Dim esf As Single = -999.0
        Dim chckmodel = model.ToUpper
        If chckmodel.Contains("PLM") Or chckmodel = "GRM" Or _
            chckmodel = "PCM" Or chckmodel = "GPCM" Then
            Dim e As Single = 0
            For kp As Integer = 1 To km - 1
                e += SCRF(theta, kp) * kp
            Next
            esf = e
        End If
        Return esf
    End Function
    ''' <summary>
    ''' Draws a category by inverse-CDF sampling from a uniform Rnd value in [0,1). The first
    ''' category whose running probability reaches the draw wins. If none reaches it, resp stays 0,
    ''' so category 0 takes the remaining probability. For example, with P(1)=0.7, a draw of 0.4
    ''' gives 1 and a draw of 0.8 gives 0.
    ''' </summary>
    Public Function GenerateResp(theta As Single)
        'resp = 0 1 2 ... en scoring paramétrico y 1 2 ... en PCM
        Dim randomValue As Single = Rnd()
        Dim accumProb As Single = 0.0
        Dim resp As Integer = 0
        For i As Integer = 1 To km - 1
            accumProb += SCRF(theta, i)
            If accumProb >= randomValue Then
                resp = i
                Exit For
            End If
        Next i
        Return resp
    End Function

    Public Function GenerateRespDeltaCorrected(theta As Single)
        'resp = 0 1 2 ... en scoring paramétrico y 1 2 ... en PCM
        Dim randomValue As Single = Rnd()
        Dim accumProb As Single = 0.0
        Dim resp As Integer = 0
        For i As Integer = 1 To km - 1
            accumProb += SCRF(theta, i)
            ' This differs from GenerateResp only in capping the running sum at 1 before the
            ' comparison.
            If accumProb > 1 Then
                accumProb = 1
            End If
            If accumProb >= randomValue Then
                resp = i
                Exit For
            End If
        Next i
        Return resp
    End Function

    ''' <summary>
    ''' Fills a 1000-slot buffer indexed by category and returns the slot for k_input. CInt rounds
    ''' k_input half to even. Slots the model never sets return 0, and an index above 999 throws.
    ''' The Object return makes callers late-bound.
    ''' </summary>
    Public Function SCRF(theta As Single, k_input As Single) As Object
        Dim p(999) As Single
        Select Case model.ToUpper
            Case "4PLM"
                ' The curve is a logistic in Dscale·a·(θ−b), rescaled to run between c and d. For
                ' example, with Dscale 1.7, a 1, b 0, θ 0, c 0.2 and d 0.9, p(1) = 0.2 + 0.7·0.5 =
                ' 0.55.
                p(1) = c(0) + (d(0) - c(0)) * (Math.Exp(Dscale * a(0) * (theta - b(0))) / (1.0 + Math.Exp(Dscale * a(0) * (theta - b(0)))))
                p(0) = 1.0 - p(1)
            Case "3PLM"
                p(1) = c(0) + (1.0 - c(0)) * (Math.Exp(Dscale * a(0) * (theta - b(0))) / (1.0 + Math.Exp(Dscale * a(0) * (theta - b(0)))))
                p(0) = 1.0 - p(1)
            Case "2PLM"
                p(1) = Math.Exp(Dscale * a(0) * (theta - b(0))) / (1.0 + Math.Exp(Dscale * a(0) * (theta - b(0))))
                p(0) = 1.0 - p(1)
            Case "1PLM"
                p(1) = Math.Exp(Dscale * (theta - b(0))) / (1.0 + Math.Exp(Dscale * (theta - b(0))))
                p(0) = 1.0 - p(1)
            Case "DRFM3"
                ' This is a ratio form rather than a logistic. When θ equals b the ratio is 1, so
                ' p(1) = c + (1−c)/2.
                p(1) = c(0) + (1.0 - c(0)) / (1.0 + ((b(0) * (1.0 - theta)) / (theta * (1.0 - b(0)))) ^ a(0))
                p(0) = 1.0 - p(1)
            Case "NOM"
                ' This is a normal ogive: the standard normal CDF of a(θ−b), taken from the chart
                ' control's statistical formulas. Dscale is not applied, and a new Chart is
                ' created on each call.
                Dim Charting As New System.Web.UI.DataVisualization.Charting.Chart
                Dim z As Double = a(0) * (theta - b(0))
                p(1) = Charting.DataManipulator.Statistics.NormalDistribution(z)
                p(0) = 1.0 - p(1)
            ' Exponentials of b+aθ are normalised by their sum, so the km category probabilities
            ' add up to 1.
            Case "NRM"
                Dim sum As Single = 0
                For i = 1 To km
                    p(i - 1) = Math.Exp(b(i - 1) + a(i - 1) * theta)
                    sum += p(i - 1)
                Next
                For i = 1 To km
                    p(i - 1) = p(i - 1) / sum
                Next
            ' pPrime(i) is the boundary probability for reaching category i, with pPrime(0)=1.
            ' Each category takes the difference between adjacent boundaries, and the last
            ' category takes its own boundary. For example, with km 3 and boundaries 1, 0.8, 0.3,
            ' the probabilities are 0.2, 0.5, 0.3.
            Case "GRM"
                Dim pPrime(999) As Single
                For i As Integer = 0 To km - 1
                    If i = 0 Then
                        pPrime(i) = 1.0
                    Else
                        pPrime(i) = 1.0 / (1.0 + Math.Exp(-Dscale * a(0) * (theta - b(i - 1))))
                        p(i - 1) = pPrime(i - 1) - pPrime(i)
                    End If
                    If i = km - 1 Then
                        p(i) = pPrime(i)
                    End If
                Next
            Case "PCM", "GPCM"
                Dim sp As Single = 0
                Dim suma1, suma2 As Single
                ' GPCM keeps km-1 thresholds; a leading 0 takes the place of PCM's dummy first b,
                ' which cancels.
                Dim steps As List(Of Double) = If(model.ToUpper = "GPCM", New List(Of Double)({0.0}.Concat(b)), b)
                ' The numerator for category k sums k+1 step terms. The first term is shared by
                ' every category and so cancels against the denominator, which sums the same
                ' expressions for k = 1 to km. Only slot k_input is filled.
                For h = 1 To CInt(k_input + 1)
                    Dim a_ As Single = a(0)
                    Dim dat_ As Single = (Dscale * a_ * (theta - steps(h - 1)))
                    sp = sp + (dat_)
                Next h
                suma1 = CSng(Math.Exp(sp))
                suma2 = 0
                For k = 1 To km
                    sp = 0
                    For j = 1 To k
                        Dim a_ As Single = a(0)
                        Dim dat_ As Single = (Dscale * a_ * (theta - steps(j - 1)))
                        sp = sp + (dat_)
                    Next
                    suma2 = suma2 + Math.Exp(sp)
                Next
                p(CInt(k_input)) = suma1 / suma2
        End Select
        Return p(CInt(k_input))
    End Function

    Public Function SCIF(theta As Single, k_input As Integer) As Object
        ' Multiplies the category's probability by the item information at the same θ.
        Dim categoryInfo As Single = SCRF(theta, k_input) * IIF(theta)
        Return categoryInfo
    End Function

    Public Function IIF(theta As Single) As Object
        ' Models that match no block below return 0.
        Dim info As Single = 0.0
        If model.ToUpper = "1PLM" Then
            ' Uses the IRF value as P in D²P(1−P). For example, with Dscale 1.7 and P 0.5, the
            ' result is 0.7225.
            info = Dscale ^ 2 * IRF(theta) * (1 - IRF(theta))
        End If
        If model.ToUpper = "2PLM" Then
            Dim p As Object = IRF(theta)
            info = Dscale ^ 2 * p * (1 - p) * a(0) ^ 2
        End If
        If model.ToUpper = "3PLM" Then
            Dim p As Object = IRF(theta)
            ' p_ rescales P to remove the lower asymptote c, giving D²a²P(1−P)·((P−c)/((1−c)P))².
            Dim p_ As Object = (p - c(0)) / (1 - c(0))
            info = Dscale ^ 2 * a(0) ^ 2 * p * (1 - p) * (p_ / p) ^ 2
        End If
        If model.ToUpper = "4PLM" Then
            Dim p As Object = IRF(theta)
            info = (Dscale ^ 2 * a(0) ^ 2) * ((p - c(0)) ^ 2 / (d(0) - c(0)) ^ 2) * ((d(0) - p) ^ 2 / (p * (1 - p)))
        End If
        If model.ToUpper = "GPCM" Or model.ToUpper = "PCM" Or model.ToUpper = "GRM" Then
            Dim ExpectedScore As Single = 0.0
            Dim ExpectedSquareScore As Single = 0.0
            Dim Variance As Single = 0.0
            Dim DscaleSquareLambda As Single
            ' Information is D²a² times the score variance, with a=1 implied for PCM. Scores are
            ' weighted 1..km over categories 0..km-1, and this shift by one leaves the variance
            ' unchanged.
            For k As Single = 1 To km
                ExpectedSquareScore += k ^ 2 * SCRF(theta, k - 1)
                ExpectedScore += k * SCRF(theta, k - 1)
            Next
            Variance = ExpectedSquareScore - ExpectedScore ^ 2
            If model.ToUpper = "PCM" Then
                DscaleSquareLambda = Dscale ^ 2
            Else
                DscaleSquareLambda = Dscale ^ 2 * (a(0) ^ 2)
            End If
            info = DscaleSquareLambda * Variance
        End If
        If model.ToUpper = "NRM" Then
            ' G is the covariance matrix of the category indicators, with P(1−P) on the diagonal
            ' and −PiPj elsewhere. Row a times G times column a yields a 1×1 matrix whose single
            ' entry is the information.
            Dim GMatrix(km - 1, km - 1) As Double
            For i As Integer = 0 To km - 1
                For i2 As Integer = 0 To km - 1
                    If i = i2 Then
                        GMatrix(i, i2) = SCRF(theta, i) * (1 - SCRF(theta, i))
                    Else
                        GMatrix(i, i2) = -SCRF(theta, i) * SCRF(theta, i2)
                    End If
                Next
            Next
            Dim ARow(0, km - 1) As Double
            Dim Aprime(km - 1, 0) As Double
            For i As Integer = 0 To km - 1
                ARow(0, i) = a(i)
                Aprime(i, 0) = a(i)
            Next
            Dim Adouble As Double(,) = MatLib.Multiply(ARow, GMatrix)
            Dim AdoubleSquare As Double(,) = MatLib.Multiply(Adouble, Aprime)
            info = CSng(AdoubleSquare(0, 0))

        End If
        Return info
    End Function

End Class

''' <summary>
''' Holds one examinee's identifiers, ability lists, scores and administered items. The three score
''' functions work from dScore and a caller-supplied item list.
''' </summary>
Public Class Person
    Public Property id As String
    Public Property group As String
    Public theta As New List(Of Double)
    Public thetaEst As New List(Of Double)
    Public thetaEstSEE As New List(Of Double)
    Public trueThetaSEE As New List(Of Double)
    ''' <summary>
    ''' dScore is the ability value at which the score functions evaluate each item's category-1
    ''' probability.
    ''' </summary>
    Public dScore As Double = 0.0
    Public rawScore As Double = 0.0
    Public respVectorIndex As Integer
    Public MSTPath As String
    Public AdministeredItems As New List(Of Item)
    Public NOfAdministeredItems As Integer = 0
    Public Sub New(id_in As String, _
                   Optional group_in As String = "")
        id = id_in
        group = group_in
    End Sub

    ''' <summary>
    ''' Returns a delta-weighted mean of category-1 probabilities, Σ(P·delta)/Σdelta. For example,
    ''' with deltas 1 and 3 and probabilities 0.8 and 0.4, the result is (0.8+1.2)/4 = 0.5. A zero
    ''' delta sum gives a non-finite Double result.
    ''' </summary>
    Function Exp_Dscore(items As List(Of Item))
        'results from the MLE: 
        'ex: a transfered score of -0.5 would correspond to the latent trait 
        '(expected score of a transfered sample in the orinal scale) equal to -0.5
        'here only dichotomous items are considering as the RCM has been implemented for PLM scale
        Dim sumDisc As Double = 0
        Dim expectedTransScore As Double = 0
        'the item parameters should already be imported to the transfered scale
        For Each item As Item In items
            Dim myIRF As Double = item.SCRF(dScore, 1)
            expectedTransScore = expectedTransScore + myIRF * item.delta
            sumDisc = sumDisc + item.delta
        Next
        Exp_Dscore = expectedTransScore / sumDisc
    End Function

    ''' <summary>
    ''' Computes sqrt(Σ delta²·P(1−P)) / Σdelta. With the same two items, 0.16 + 9·0.24 = 2.32,
    ''' whose square root 1.523 divided by 4 gives about 0.381.
    ''' </summary>
    Function SE_Dscore(items As List(Of Item))
        'results from the MLE: 
        'ex: a transfered score of -0.5 would correspond to the latent trait 
        '(expected score of a transfered sample in the orinal scale) equal to -0.5
        'here only dichotomous items are considering as the RCM has been implemented for PLM scale
        Dim sumDisc As Double = 0
        Dim SEtransScore As Double = 0
        'the item parameters should already be imported to the transfered scale
        For Each item As Item In items
            Dim myIRF As Double = item.SCRF(dScore, 1)
            SEtransScore = SEtransScore + item.delta ^ 2 * myIRF * (1 - myIRF)
            sumDisc = sumDisc + item.delta
        Next
        SEtransScore = Math.Sqrt(SEtransScore)
        SE_Dscore = SEtransScore / sumDisc
    End Function

    Function SE_Dscore_Corrected(items As List(Of Item))
        'results from the MLE: 
        'ex: a transfered score of -0.5 would correspond to the latent trait 
        '(expected score of a transfered sample in the orinal scale) equal to -0.5
        'here only dichotomous items are considering as the RCM has been implemented for PLM scale
        Dim sumDisc As Double = 0
        Dim SEtransScore As Double = 0
        'the item parameters should already be imported to the transfered scale
        For Each item As Item In items
            Dim myIRF As Double = item.SCRF(dScore, 1)
            Dim myIRFCorrected As Object = myIRF
            ' Capping P at 0.999999 keeps each P(1−P) term from reaching zero or going negative
            ' when P is 1 or more.
            If myIRFCorrected >= 1 Then myIRFCorrected = 0.999999
            SEtransScore = SEtransScore + item.delta ^ 2 * myIRFCorrected * (1 - myIRFCorrected)
            sumDisc = sumDisc + item.delta
        Next
        SEtransScore = Math.Sqrt(SEtransScore)
        SE_Dscore_Corrected = SEtransScore / sumDisc
    End Function

End Class
