Imports System.Web.UI.DataVisualization.Charting
Imports System.Math
Imports System.Windows.Forms.ColumnStyle

Partial Public Class form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills stratum(1..m) from a(j,1) and b(j,1), all indexed by item number 1..m; stratum values
    ''' run 1..nStrata.
    ''' </summary>
    Public Sub StratifyItems()

        ' Unchecked: strata by a alone. Checked: group by b first, then split each b-group by a so
        ' every stratum draws from each b-group.
        If Not CheckBox12.Checked Then
            'prepare stratification
            Dim aPar(m - 1) As Single
            For j As Integer = 1 To m
                aPar(j - 1) = a(j, 1)
            Next

            ' RankOrder also sorts aPar itself; rank(k) is the 0-based position of the k-th
            ' smallest a.
            Dim rank() As Integer = RankOrder(aPar) 'order items according to a-parameter 

            'EqualInterval (can also be used to group equally distributed scores)
            Dim eqn As Integer = Ceiling(m / nStrata) 'able to take care of "empty" intervals 

            ' Each stratum takes eqn items in rank order, e.g. m=10, nStrata=4 gives eqn=3 and
            ' sizes 3,3,3,1; m=5, nStrata=4 leaves stratum 4 empty.
            Dim count As Integer = 0
            Dim currGrp As Integer = 0
            Do
                currGrp += 1
                If currGrp > nStrata Then currGrp = nStrata 'final grp gets remainder of assignments
                For j As Integer = 1 To eqn  'this works for m and nStrata are integers
                    count += 1
                    If count > m Then Exit For
                    ' Ranks are 0-based, item numbers start at 1.
                    Dim theObs As Integer = rank(count - 1) + 1
                    stratum(theObs) = currGrp
                Next
            Loop Until count >= m

        Else
            'prepare stratification
            Dim bPar(m - 1) As Single
            For j As Integer = 1 To m
                bPar(j - 1) = b(j, 1)
            Next

            Dim rank() As Integer = RankOrder(bPar) 'order items according to b-parameter 

            'EqualInterval (can also be used to group equally distributed scores)
            Dim eqn As Integer = Ceiling(m / nStrata) 'able to take care of "empty" intervals 

            Dim count As Integer = 0
            Dim currGrp As Integer = 0

            ' Index 0 is unused; tstratum holds each item's b-group.
            Dim tstratum(m) As Integer
            Do
                currGrp += 1
                If currGrp > nStrata Then currGrp = nStrata 'final grp gets remainder of assignments
                For j As Integer = 1 To eqn  'this works for m and nStrata are integers
                    count += 1
                    If count > m Then Exit For
                    Dim theObs As Integer = rank(count - 1) + 1
                    tstratum(theObs) = currGrp
                Next
            Loop Until count >= m

            For k = 1 To nStrata
                'select items in b-stratum 
                Dim ssc(0) As Integer 'array containing the elements in stratum k
                Dim currssc As Integer = 0
                For i = 1 To m
                    If tstratum(i) = k Then
                        currssc += 1
                        ReDim Preserve ssc(currssc - 1)
                        ssc(currssc - 1) = i
                    End If
                Next

                'Now rank subgroups within ssc. First make new array within increasing 'a' 
                Dim sscA(ssc.Length - 1) As Single
                For j As Integer = 0 To ssc.Length - 1
                    sscA(j) = a(ssc(j), 1)
                Next

                Dim sscRank() As Integer = RankOrder(sscA) 'order items of the stratum according to a-parameter 

                Dim sscsort(ssc.Length - 1) As Integer

                For j As Integer = 0 To ssc.Length - 1
                    ' sscsort lists this b-group's item numbers in increasing a.
                    sscsort(j) = ssc(sscRank(j))
                Next


                ' E.g. a b-group of 4 with nStrata=3 gives sscEqn=2, so only strata 1 and 2
                ' receive items from it.
                Dim sscEqn As Integer = Ceiling(ssc.Length / nStrata) 'able to take care of "empty" intervals 

                count = 0
                Dim sscGrp As Integer = 0
                Do
                    sscGrp += 1
                    If sscGrp > nStrata Then sscGrp = nStrata 'final grp gets remainder of assignments
                    For j As Integer = 1 To sscEqn  'this works for m and nStrata are integers
                        count += 1
                        ' The assignment comes before the end test, so the test must stay after
                        ' it.
                        stratum(sscsort(count - 1)) = sscGrp
                        If count > sscsort.Length - 1 Then Exit For
                    Next

                Loop Until count >= ssc.Length
            Next
        End If
    End Sub

    ''' <summary>
    ''' Bubble sort that reorders arr in the caller's array, since only the reference is passed by
    ''' value; returns irank(k) = original index of the k-th smallest.
    ''' </summary>
    Function RankOrder(ByVal arr() As Single)
        ' Bubble

        Dim irank(UBound(arr)) As Integer
        Dim a As Single, ip As Single, i As Long, lbnd As Long, ubnd As Long, lastSwap As Long
        Dim n As Integer

        For x As Integer = 0 To UBound(arr)
            irank(x) = x
        Next

        n = UBound(arr)
        lbnd = LBound(arr)
        lastSwap = n
        Do
            ubnd = lastSwap - 1
            lastSwap = 0
            For i = lbnd To ubnd
                a = arr(i)
                ip = irank(i)
                ' Strict comparison keeps equal values in input order.
                If a > arr(i + 1) Then
                    arr(i) = arr(i + 1)
                    irank(i) = irank(i + 1)
                    arr(i + 1) = a
                    irank(i + 1) = ip
                    lastSwap = i
                End If
            Next
        Loop While lastSwap <> 0
        Return irank
    End Function


    ''' <summary>
    ''' Sorts a copy, so inputArr is unchanged. Returns each element's 0-based rank, e.g. {3,1,2}
    ''' gives {2,0,1}.
    ''' </summary>
    Function GetRank(ByVal inputArr() As Single)

        Dim irank(UBound(inputArr)) As Integer
        Dim arr(UBound(inputArr)) As Single
        Dim a As Single, ip As Single, i As Long, lbnd As Long, ubnd As Long, lastSwap As Long
        Dim n As Integer

        For x As Integer = 0 To UBound(arr)
            irank(x) = x
            arr(x) = inputArr(x)
        Next

        n = UBound(arr)
        lbnd = LBound(arr)
        lastSwap = n
        Do
            ubnd = lastSwap - 1
            lastSwap = 0
            For i = lbnd To ubnd
                a = arr(i)
                ip = irank(i)
                If a > arr(i + 1) Then
                    arr(i) = arr(i + 1)
                    irank(i) = irank(i + 1)
                    arr(i + 1) = a
                    irank(i + 1) = ip
                    lastSwap = i
                End If
            Next
        Loop While lastSwap <> 0


        Dim Rnk(UBound(arr)) As Integer

        For j As Integer = 0 To UBound(arr)
            ' Inverts the permutation: irank maps position to index, Rnk maps index to position.
            Rnk(irank(j)) = j
        Next

        Return Rnk

    End Function

    Private Sub Button1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        MainRun()
    End Sub


End Class
