Imports System.Math
Imports System.Data.OleDb

Partial Public Class form1
    Inherits System.Windows.Forms.Form

#Region "DetermineItemsForPocket_1 to 4, MW"

    ' Sub: DetermineItemsForPocket_1 to 4, MW. Determines item to be administered (or to be pocketed) for pocket 1 to 4
    Private Sub DetermineItemsForPocket1(ByVal admin As Object, ByRef IP As Object, ByVal i As Object, ByVal j As Object, ByVal trueTheta As Object, ByRef IP_turnover As Object)
        ' Converted on every call, so text that is not a whole number throws here. The first
        ' targetTestLength items go straight into the pocket.
        Dim targetTestLength As Integer = TextBox11.Text ' target length of adaptive test, nr of items to be presented to "student" (excluding 2 informative items @ start of test)
        Dim setting(1) As Single, k As Integer
        'new version (2015): if previous item not selected: select best available item for next pocket,
        'else keep item in same pocket
        setting(1) = 99999
        ' While j is within the target length the pocket is still filling. Each item added at this
        ' stage also counts as one turnover.
        If j <= targetTestLength Then
            IP(i, j) = 1
            IP_turnover(i) += 1
        Else
            ' Finds the pocketed item with the lowest b(,1). A tie keeps the earlier index. The
            ' 99999 start means an empty pocket leaves setting(1) unchanged, so no swap happens.
            For k = 1 To j - 1
                If IP(i, k) = 1 And (b(admin(0, i, k), 1) < setting(1)) Then setting(0) = k : setting(1) = b(admin(0, i, k), 1)
            Next
            ' The current item replaces that minimum only if its b(,1) is strictly higher, so the
            ' pocket size stays the same.
            If setting(1) < b(admin(0, i, j), 1) Then
                IP(i, setting(0)) = 0
                IP(i, j) = 1
                IP_turnover(i) += 1
            End If
        End If
    End Sub

    Private Sub DetermineItemsForPocket2(ByVal admin As Object, ByRef IP As Object, ByVal i As Object, ByVal j As Object, ByVal trueTheta As Object, ByRef IP_turnover As Object, ByRef IP_review As Object)
        Dim targetTestLength As Integer = TextBox11.Text ' target length of adaptive test, nr of items to be presented to "student" (excluding 2 informative items @ start of test)
        Dim setting(1) As Single, k As Integer, itemCounter As Integer = 0
        'new version (2015) : if previous item not selected: select best available item for next pocket,
        'else keep item in same pocket
        setting(1) = 99999
        For k = 1 To j - 1
            itemCounter += IP(i, k)
        Next
        ' Swaps keep the count at exactly targetTestLength once it is reached. Until then, only
        ' items with b(,1) above trueTheta + 0.5 are pocketed.
        If itemCounter = targetTestLength Then
            'item already in full
            If b(admin(0, i, j), 1) > (trueTheta + 0.5) Then
                For k = 1 To j - 1
                    If IP(i, k) = 1 Then
                        ' Review counts once per pocketed item examined, not once per swap.
                        IP_review(i) += 1
                        If b(admin(0, i, k), 1) < setting(1) Then setting(0) = k : setting(1) = b(admin(0, i, k), 1)
                    End If
                Next
                If setting(1) < b(admin(0, i, j), 1) Then
                    IP(i, setting(0)) = 0
                    IP(i, j) = 1
                    IP_turnover(i) += 1
                End If
            End If
        Else
            'item not in full
            If b(admin(0, i, j), 1) > (trueTheta + 0.5) Then
                IP_review(i) += 1
                IP(i, j) = 1
                IP_turnover(i) += 1
            End If
        End If
    End Sub

    Private Sub DetermineItemsForPocket4(ByVal admin As Object, ByRef IP As Object, ByVal i As Object, ByVal j As Object, ByVal trueTheta As Object, ByRef IP_turnover As Object, ByRef IP_review As Object)
        Dim targetTestLength As Integer = TextBox11.Text ' target length of adaptive test, nr of items to be presented to "student" (excluding 2 informative items @ start of test)
        Dim det_criterium_proc0 As Single = 0.5
        Dim det_criterium_proc1 As Single = 0.7
        Dim det_criterium_proc2 As Single = 1
        Dim k As Integer
        Dim setting(1) As Single
        setting(1) = 99999
        Dim itemCounter As Integer = 0
        'new version (2015) : if previous item not selected: select best available item for next pocket,
        'else keep item in same pocket
        For k = 1 To j - 1
            itemCounter += IP(i, k)
        Next
        If itemCounter = targetTestLength Then
            'item already in full
            Dim proc0 As Single = 0
            Dim checkRand0 As Single = Rnd()
            Dim invoke_review_proc0 As Boolean = False
            Dim invoke_review_proc1 As Boolean = False
            ' proc0 is 0.5 for b(,1) in (trueTheta+0.5, trueTheta+1], 0.7 above trueTheta+1, and 0
            ' otherwise. The second assignment overrides the first.
            If (b(admin(0, i, j), 1) > (trueTheta + 0.5) And b(admin(0, i, j), 1) <= (1 + trueTheta)) Then proc0 = det_criterium_proc0
            If (b(admin(0, i, j), 1) > (trueTheta + 1)) Then proc0 = det_criterium_proc1
            If checkRand0 < proc0 Then invoke_review_proc0 = True
            Dim checkRand1 As Single = Rnd()
            Dim proc1 As Single = det_criterium_proc2
            ' Rnd is below 1, so with proc1 = 1 this draw passes whenever invoke_review_proc0 is
            ' set.
            If invoke_review_proc0 = True And checkRand1 <= proc1 Then invoke_review_proc1 = True
            'search in pocket1 for item that deviates more than 0.5 on a standard normal scale.
            If invoke_review_proc1 = True Then
                For k = 1 To j - 1
                    If IP(i, k) = 1 Then
                        IP_review(i) += 1
                        ' The first pocketed item becomes the minimum for certain. A later one
                        ' becomes the new minimum with chance 0.5 if it lies within 0.5 of the
                        ' current minimum, otherwise with chance 0.7.
                        Dim diff_p As Single = b(admin(0, i, k), 1) - setting(1)
                        Dim proc2 As Single = 0
                        If setting(1) = 99999 Then proc2 = det_criterium_proc2
                        If setting(1) <> 99999 And Abs(diff_p) < 0.5 Then proc2 = det_criterium_proc0
                        If setting(1) <> 99999 And Abs(diff_p) >= 0.5 Then proc2 = det_criterium_proc1
                        Dim invoke_review_proc2 As Boolean = False
                        checkRand1 = Rnd()
                        If checkRand1 <= proc2 Then invoke_review_proc2 = True
                        If b(admin(0, i, k), 1) < setting(1) And invoke_review_proc2 = True Then setting(0) = k : setting(1) = b(admin(0, i, k), 1)
                    End If
                Next
                ' If no item was accepted, setting(1) stays at 99999 and the check below blocks
                ' the swap.
                Dim diff_c As Single = b(admin(0, i, j), 1) - setting(1)
                Dim proc3 As Single = 0
                If Abs(diff_c) < 0.5 Then proc3 = det_criterium_proc0
                If Abs(diff_c) >= 0.5 Then proc3 = det_criterium_proc1
                Dim invoke_review_proc3 As Boolean = False
                checkRand1 = Rnd()
                If checkRand1 <= proc3 Then invoke_review_proc3 = True
                If setting(1) < b(admin(0, i, j), 1) And invoke_review_proc3 = True Then
                    IP(i, setting(0)) = 0
                    IP(i, j) = 1
                    IP_turnover(i) += 1
                End If
            End If
        Else
            Dim proc0 As Single = 0
            Dim checkRand As Single = Rnd()
            Dim invoke_review As Boolean = False
            If (b(admin(0, i, j), 1) > (trueTheta + 0.5) And b(admin(0, i, j), 1) <= (1 + trueTheta)) Then proc0 = det_criterium_proc0
            If (b(admin(0, i, j), 1) > (trueTheta + 1)) Then proc0 = det_criterium_proc1
            If checkRand < proc0 Then invoke_review = True
            If invoke_review = True Then
                IP_review(i) += 1
                IP(i, j) = 1
                IP_turnover(i) += 1
            End If
        End If
    End Sub

    ' Sub: DetermineItemsForPocket_MW. Determines item to be administered (assigned to pocket 0) for pocket 1 (midway of test).
    Private Sub DetermineItemsForPocket_MW(ByVal admin As Object, ByRef IP As Object, ByVal i As Object, ByVal j As Object, ByVal trueTheta As Object, ByRef IP_turnover As Object)
        Dim targetTestLength As Integer = TextBox11.Text ' target length of adaptive test, nr of items to be presented to "student" (excluding 2 informative items @ start of test)
        If j <= targetTestLength Then
            IP(i, j) = 1
            IP_turnover(i) += 1
        Else
            ' Drops the item targetTestLength positions back, keeping a sliding window. With
            ' target 10 and j = 15, item 5 leaves. This assumes j - targetTestLength is at least
            ' 1.
            IP(i, j - targetTestLength) = 0
            IP(i, j) = 1
            IP_turnover(i) += 1
        End If
    End Sub

    Private Sub DetermineItemsForPocket2s(ByVal admin As Object, ByRef IP As Object, ByVal i As Object, ByVal j As Object, ByVal trueTheta As Object, ByRef IP_turnover As Object, ByRef IP_review As Object)
        Dim targetTestLength As Integer = TextBox11.Text ' target length of adaptive test, nr of items to be presented to "student" (excluding 2 informative items @ start of test)
        Dim k As Integer
        Dim setting(1) As Single
        setting(1) = 99999
        ' Rebuilds the pocket as the window from j - targetTestLength to j - 1. The lower bound is
        ' cleared and then set again, so the window holds targetTestLength items. With target 10
        ' and j = 15, items 5 to 14 are pocketed. While j is within the target, item 1 is always
        ' included.
        For k = 1 To Math.Max(1, j - targetTestLength)
            IP(i, k) = 0
        Next
        For k = Math.Max(1, j - targetTestLength) To Math.Max(1, j - 1)
            IP(i, k) = 1
        Next
        If b(admin(0, i, j), 1) > (trueTheta + 0.5) Then
            For k = 1 To j - 1
                If IP(i, k) = 1 Then
                    IP_review(i) += 1
                    If b(admin(0, i, k), 1) < setting(1) Then setting(0) = k : setting(1) = b(admin(0, i, k), 1)
                End If
            Next
            If setting(1) < b(admin(0, i, j), 1) Then
                IP(i, setting(0)) = 0
                IP(i, j) = 1
                IP_turnover(i) += 1
            End If
        End If
    End Sub

    Private Sub DetermineItemsForPocket3(ByVal admin As Object, ByRef IP As Object, ByVal i As Object, ByVal j As Object, ByVal trueTheta As Object, ByRef IP_turnover As Object)
        Dim targetTestLength As Integer = TextBox11.Text ' target length of adaptive test, nr of items to be presented to "student" (excluding 2 informative items @ start of test)
        Dim setting(1) As Single, k As Integer
        ' This mirrors Pocket1. The -99999 start makes any pocketed item the first maximum. The
        ' highest b(,1) is dropped when the current item is strictly lower.
        setting(1) = -99999
        If j <= targetTestLength Then
            IP(i, j) = 1
            IP_turnover(i) += 1
        Else
            For k = 1 To j - 1
                If IP(i, k) = 1 And (b(admin(0, i, k), 1) > setting(1)) Then setting(0) = k : setting(1) = b(admin(0, i, k), 1)
            Next
            If setting(1) > b(admin(0, i, j), 1) Then
                IP(i, setting(0)) = 0
                IP(i, j) = 1
                IP_turnover(i) += 1
            End If
        End If
    End Sub

#End Region

End Class
