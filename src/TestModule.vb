''' <summary>
''' Holds the items of one module and computes summaries over them: information, an averaged SCRF
''' value, means and standard deviations of item parameters, and a standard error for a
''' delta-weighted score. The item list is created empty in the constructor and filled directly by
''' callers. Parameters a, b and c are pooled over every value each item holds, while delta counts
''' once per item.
''' </summary>
Public Class TestModule
    'Holds a module for an item within a stage of a module/stage based multsage test
    'Updated 11/13/2014

    Public Property moduleIndex As Integer
    Public itemList As List(Of Item)
    Sub New(in_moduleID As String)
        itemList = New List(Of Item)
        Me.moduleIndex = in_moduleID
    End Sub

    ''' <summary>
    ''' Same as SE_DScore, except that each p above 1 is capped at 0.999999 before use, which keeps
    ''' p(1-p) from going negative.
    ''' </summary>
    Public Function SE_DScore_Corrected(dscore As Double)

        Dim IIFsum As Double = 0
        Dim delta_sum As Double = 0

        For Each it As Item In Me.itemList
            Dim p = it.SCRF(dscore, 1)
            If p > 1 Then p = 0.999999
            IIFsum += it.delta ^ 2 * p * (1 - p)
            delta_sum += it.delta
        Next
        IIFsum = IIFsum ^ 0.5
        SE_DScore_Corrected = IIFsum / delta_sum
    End Function

    ''' <summary>
    ''' Takes the square root of the sum of delta² p(1-p) and divides it by the sum of delta; two
    ''' items with delta 1 and p 0.5 give sqrt(0.5)/2 ≈ 0.354.
    ''' </summary>
    Public Function SE_DScore(dscore As Double)

        Dim IIFsum As Double = 0
        Dim delta_sum As Double = 0

        For Each it As Item In Me.itemList
            Dim p = it.SCRF(dscore, 1)
            IIFsum += it.delta ^ 2 * p * (1 - p)
            delta_sum += it.delta
        Next
        IIFsum = IIFsum ^ 0.5
        SE_DScore = IIFsum / delta_sum
    End Function

    Public Function MIF(theta As Double)

        MIF = 0
        For Each it As Item In Me.itemList
            MIF += it.IIF(theta)
        Next
    End Function

    ''' <summary>
    ''' Averages SCRF at theta over the items, so the result is a per-item mean rather than a total.
    ''' </summary>
    Public Function Delta_P(theta As Single)

        Delta_P = 0
        For Each it As Item In itemList
            Delta_P += it.SCRF(theta, 1)
        Next
        Delta_P = Delta_P / itemList.Count
    End Function

    Public Function Mean_b()
        Dim total As Double = 0
        Dim n As Integer = 0
        For Each i As Item In itemList
            total += i.b.Sum
            n += i.b.Count
        Next
        Mean_b = total / n
    End Function

    Public Function Mean_a()
        Dim total As Double = 0
        Dim n As Integer = 0
        For Each i As Item In itemList
            total += i.a.Sum
            n += i.a.Count
        Next
        Mean_a = total / n
    End Function

    Public Function Mean_c()
        Dim total As Double = 0
        Dim n As Integer = 0
        For Each i As Item In itemList
            total += i.c.Sum
            n += i.c.Count
        Next
        Mean_c = total / n
    End Function

    Public Function Mean_delta()
        Dim total As Double = 0
        Dim n As Integer = 0
        For Each i As Item In itemList
            Dim d = i.delta
            n += 1
            total += d
        Next
        Mean_delta = total / n
    End Function

    Public Function Sum_delta()
        Dim total As Double = 0

        For Each i As Item In itemList
            Dim d = i.delta
            total += d
        Next
        Sum_delta = total
    End Function


    ''' <summary>
    ''' Population standard deviation of all a values across items, dividing by the pooled count n;
    ''' Mean_a is recomputed for every value.
    ''' </summary>
    Public Function SD_a()
        Dim sdSum As Double = 0
        Dim n As Integer = 0

        For Each i As Item In Me.itemList
            For ind As Integer = 0 To i.a.Count - 1
                sdSum += (i.a(ind) - Mean_a()) ^ 2
                n += 1
            Next
        Next
        sdSum /= n
        sdSum = sdSum ^ 0.5
        SD_a = sdSum
    End Function

    Public Function SD_b()
        Dim sdSum As Double = 0
        Dim n As Integer = 0

        For Each i As Item In Me.itemList
            For ind As Integer = 0 To i.b.Count - 1
                sdSum += (i.b(ind) - Mean_b()) ^ 2
                n += 1
            Next
        Next
        sdSum /= n
        sdSum = sdSum ^ 0.5
        SD_b = sdSum
    End Function

    ''' <summary>
    ''' Takes one delta per item and divides by the item count, matching Mean_delta.
    ''' </summary>
    Public Function SD_delta()
        Dim sdSum As Double = 0
        Dim n As Integer = 0

        For Each i As Item In Me.itemList
            sdSum += (i.delta - Mean_delta()) ^ 2
            n += 1
        Next
        sdSum /= n
        sdSum = sdSum ^ 0.5
        SD_delta = sdSum
    End Function


End Class
