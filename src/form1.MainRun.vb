' Runs one complete adaptive-testing simulation from the form's settings. It reads and checks the
' settings, seeds the random generator and opens the output files. It can also load or derive item
' exposure parameters and load previous item usage. Each replication gives items to simulated
' examinees in batches, grouped into days and time slots. Within a slot, every active examinee
' gets an item from SelectItem, a response from GenResp and a new theta estimate and SE, until a
' stopping rule sets terminate(pid). Per-examinee lines are written after each slot, and item
' usage, error statistics and the log after each replication.
Imports System.IO
Partial Public Class form1
    Inherits System.Windows.Forms.Form

    Private Sub MainRun()

        ProcessingModeOn()

        GetVariables()

        ' Calling Rnd with a negative argument just before Randomize with a seed makes the random
        ' sequence repeat for the same seedValue, so a run can be reproduced.
        Rnd(-1)
        Randomize(seedValue)

        Dim fname As String
        Dim aa As Integer

        ' GetVariables is checked before any file is opened, so this exit has nothing to close.
        If getVariableError Then
            ProcessingModeOff()
            Exit Sub
        End If

        ' File 1 receives one result line per examinee and file 2 the .SCU item usage lines. Both
        ' stay open across all replications and are closed only after the replication loop.
        FileOpen(1, TextBox4.Text, OpenMode.Output)
        If CheckBox94.Checked Then
            fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".SCU"
            FileOpen(2, fname, OpenMode.Output)
        End If

        ' With replications off the loop below runs once. File names and output lines then carry
        ' no replication number.
        If Not CheckBox3.Checked Then
            numReps = 1
        End If

        'record time processing started
        time_started = Now

        'if we are going to derive all item exposure parameters first, then do that here
        If RadioButton22.Checked Then
            ' Exposure parameters are either read from a file or derived by a preliminary series
            ' of simulations written to a .SCE file next to the main output.
            If RadioButton221.Checked Then
                Try
                    ReadInExpParam(TextBox19.Text)
                    TextBox100.AppendText("[" & DateTime.Now & "] item exposure parameters from, '" & TextBox19.Text & "' have been loaded." & vbCrLf)
                Catch ex As Exception
                    getVariableError = True
                    MessageBox.Show("Errors occured during loading the item paramter data. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    TextBox100.AppendText("[" & DateTime.Now & "] Errors occured during loading the item paramter data. Process aborted." & vbCrLf)
                    FileClose(1)
                    FileClose(2)
                    FileClose(28)
                    ProcessingModeOff()
                    Exit Sub
                End Try
            ElseIf RadioButton222.Checked Then
                TextBox100.AppendText("[" & DateTime.Now & "] A series of simulations to derive item exposure parameter have started." & vbCrLf)
                DeriveExpParam(Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".SCE")
                If getVariableError Then Exit Sub
                TextBox100.AppendText("[" & DateTime.Now & "] A series of simulations to derive item exposure parameter have been completed." & vbCrLf)
            End If
        End If

        ' Indices 1 to m are used. When no usage file is loaded the counts stay 0, so retirement
        ' below depends only on usage within the current replication.
        ReDim prevItemUsage(m)
        If CheckBox6.Checked Then
            Try
                FileOpen(31, TextBox17.Text, OpenMode.Input)

                Dim line() As String
                ' The file must supply at least m lines, with the usage count in the second
                ' tab-separated column and a blank counted as 0. A short file or a line without a
                ' tab raises an exception, and the Catch aborts the run.
                For aa = 1 To m
                    line = LineInput(31).Split(ControlChars.Tab)
                    If line(1) = "" Then
                        line(1) = "0"
                    End If
                    prevItemUsage(aa) = CInt(line(1))
                Next
                FileClose(31)
                TextBox100.AppendText("[" & DateTime.Now & "] previous item usage information from, '" & TextBox17.Text & "' has been loaded." & vbCrLf)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Errors occured during loading the previous item usage data. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                TextBox100.AppendText("[" & DateTime.Now & "] Errors occured during loading the previous item usage data. Process aborted." & vbCrLf)
                FileClose(1)
                FileClose(2)
                FileClose(31)
                ProcessingModeOff()
                Exit Sub
            End Try
        End If

        Dim r As Integer
        ' Arrays declared with bounds inside this loop are allocated afresh each pass, so usage
        ' counts, retirement days and persons start from zero in every replication.
        For r = 1 To numReps

            ' The .DAT full response matrix uses file 100 and is reopened for every replication,
            ' with the suffix _r when replications are on.
            If CheckBox96.Checked Then
                If CheckBox3.Checked Then
                    fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & "_" & r & ".DAT"
                Else
                    fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".DAT"
                End If
                FileOpen(100, fname, OpenMode.Output)
            End If

            ' The pretest administration output uses file 8, opened per replication in the same
            ' way as the .DAT file.
            If RadioButton2.Checked Then
                If CheckBox3.Checked Then
                    fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & "_" & r & ".SCP"
                Else
                    fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".SCP"
                End If
                FileOpen(8, fname, OpenMode.Output)
            End If

            ToolStripStatusLabel8.Image = My.Resources.blue_clock

            ' itu is the running usage count per item, itp is a copy taken after each slot, ite is
            ' a copy taken after each day, and itr holds the day an item was retired. SelectItem
            ' receives itu, itp or ite, depending on whether usage is treated as updated per item,
            ' per slot or per day.
            Dim itu(m), itp(m), ite(m), itr(m) As Integer

            If r = 1 Then TextBox100.AppendText("[" & DateTime.Now & "] SEED value of " & seedValue & " was used." & vbCrLf)

            If CheckBox3.Checked Then
                ToolStripStatusLabel16.Text = "Replication " & r & " / " & numReps
            End If

            Dim ip As Integer

            'if itemSelectionMethod = 2 (strata items), then stratify items
            If itemSelectionMethod = 2 Then
                ' Items are stratified again at the start of every replication, before any
                ' examinee is tested.
                StratifyItems()
            End If

            ' n_exam counts examinees who have started. It rises as each examinee receives
            ' position 1, so after the first position of a slot it already includes the whole
            ' batch.
            Dim n_IP, m_adm, n_exam As Integer
            n_IP = 0
            m_adm = 0
            n_exam = 0

            'first level: time slot - irrespective of one-at-a-time or day-by-day administration of items
            Dim totalTimeSlots As Integer

            Dim k As Integer
            Dim slotTime As Integer

            slotTime = 0
            totalTimeSlots = 0

            ' A zero batch size means all n examinees form one slot, and zero slots per day means
            ' one slot per day. The text boxes are updated to show the values actually used.
            If nPerSlot = 0 Then
                nPerSlot = n
                TextBox61.Text = n
            End If
            If numSlotPerDay = 0 Then
                numSlotPerDay = 1
                TextBox62.Text = numSlotPerDay
            End If

            'second level: length - fixed length v.s. maximum length v.s. length based on termination rule(s)

            Dim pid As Integer
            Dim position As Integer

            Dim persons As New List(Of Person)

            ' Each pass of this loop is one day, counted by totalTimeSlots, while slotTime counts
            ' slots across all days. Once all n examinees have started, any remaining slots of
            ' that day get an itemAdm of 0 and administer nothing.
            While n_exam < n

                ' Under per-day updating nUpToDate is fixed at the start of the day. Per-slot
                ' updating refreshes it at each slot and per-item updating before each item.
                If RadioButton28.Checked Then
                    nUpToDate = n_exam
                End If

                totalTimeSlots += 1

                For k = 1 To numSlotPerDay

                    If RadioButton27.Checked Then
                        nUpToDate = n_exam
                    End If

                    slotTime += 1

                    ' m_adm is the most positions any examinee can reach in this slot, and the
                    ' per-slot arrays are sized by it. It is the fixed length, or otherwise
                    ' maxLength when positive, or otherwise the pool size m.
                    If RadioButton51.Checked Then
                        m_adm = fixedLength
                    Else
                        If maxLength > 0 Then
                            m_adm = maxLength
                        Else
                            m_adm = m
                        End If
                    End If

                    ' These arrays are indexed by examinee within the batch and by position, with
                    ' position 0 holding the initial theta and SE. data(0,…) is the item number,
                    ' data(1,…) the response used for scoring and data(2,…) the response as
                    ' generated. They are recreated for each slot, so nothing carries over between
                    ' batches.
                    Dim data(2, nPerSlot, m_adm) As Integer
                    Dim exposebychance(nPerSlot, m_adm) As Boolean
                    Dim pocketItems(nPerSlot, m_adm) As Integer
                    Dim pocketItemCount(nPerSlot), pocketItemPrev(nPerSlot) As Integer
                    Dim theta(nPerSlot, m_adm), se(nPerSlot, m_adm) As Single
                    Dim nq(nPerSlot, m_adm) As Integer
                    Dim trueThetaSEE(nPerSlot, m_adm), trueTif_y(nPerSlot, m_adm), tif(nPerSlot, m_adm) As Single
                    Dim itemAdministered(nPerSlot, m) As Boolean
                    ' A terminate value of 0 means the examinee is still testing. Otherwise it
                    ' holds the final position reached, which later serves as the test length and
                    ' as the index of the final estimates.
                    Dim terminate(nPerSlot) As Integer
                    Dim temp As Integer

                    terminate.Initialize()

                    'mark items as exposed by chance
                    If RadioButton84.Checked Then
                        ' Positions are drawn at random until exactly ipsize distinct positions
                        ' are marked for the examinee. A draw that hits a position already marked
                        ' leaves the count unchanged, so the loop ends only when ipsize lies
                        ' between 1 and m_adm.
                        For ip = 1 To nPerSlot
                            Dim chanceDone As Boolean = False
                            Do While Not chanceDone
                                Dim initChoice As Integer
                                Dim tempNumItem As Integer

                                ' Rnd returns values in [0, 1), so Ceiling gives 1 to m_adm except
                                ' when Rnd is exactly 0, which is mapped to 1. Example: m_adm = 20
                                ' and Rnd = 0.43 give 8.6, which becomes position 9.
                                initChoice = CInt(Math.Ceiling(Rnd() * m_adm))
                                If initChoice = 0 Then initChoice = 1

                                exposebychance(ip, initChoice) = True
                                tempNumItem = 0
                                For temp = 1 To m_adm
                                    If exposebychance(ip, temp) Then
                                        tempNumItem += 1
                                    End If
                                Next

                                If tempNumItem = ipsize Then
                                    chanceDone = True
                                End If
                            Loop
                        Next
                    End If

                    Dim numItemAdm, itemAdm As Integer
                    ' The batch holds nPerSlot examinees or whatever remains, if that is fewer.
                    ' Example: n = 1000 and nPerSlot = 300 give batches of 300, 300, 300, then 100
                    ' once n_exam is 900.
                    numItemAdm = n - n_exam
                    itemAdm = 0
                    If numItemAdm >= nPerSlot Then
                        itemAdm = nPerSlot
                    Else
                        itemAdm = numItemAdm
                    End If

                    ' Position is the outer loop, so every examinee in the batch receives position
                    ' 1 before anyone receives position 2. Usage counts from one examinee's choice
                    ' therefore affect the next examinee's selection at the same position.
                    For position = 1 To m_adm
                        For pid = 1 To itemAdm
                            Dim examineeNum As Integer

                            examineeNum = 0
                            ' At position 1 n_exam has been raised only for earlier examinees, so
                            ' n_exam + 1 is this examinee. At later positions it already includes
                            ' the whole batch. Example: 300 done before the slot and itemAdm = 100
                            ' give number 305 for pid 5 both at position 1 (304 + 1) and later
                            ' (400 - 100 + 5).
                            If position = 1 Then
                                examineeNum = n_exam + 1
                            Else
                                examineeNum = n_exam - itemAdm + pid
                            End If

                            '' get current content area information
                            Dim currentContentArea As Integer
                            Dim itemSeq As Integer
                            currentContentArea = DetermineContentArea(itemAdministered, pid, position)

                            If RadioButton26.Checked Then
                                nUpToDate = n_exam
                            End If

                            ' Examinees who have stopped are skipped for the remaining positions,
                            ' and their array entries past terminate(pid) stay 0.
                            If terminate(pid) <= 0 Then

                                ''get the initial theta estimate
                                If position = 1 Then
                                    ' The starting theta is a fixed value, a uniform draw between
                                    ' the bounds or the value read from file for this examinee
                                    ' number. For example, bounds -1 and 1 with Rnd = 0.25 give
                                    ' -0.5. SE 9.999 marks that no responses exist yet.
                                    n_exam += 1
                                    If RadioButton41.Checked Then
                                        theta(pid, 0) = initialTheta
                                        se(pid, 0) = 9.999
                                    ElseIf RadioButton42.Checked Then
                                        Dim initialThetaGen As Single
                                        initialThetaGen = initialThetaLower + (initialThetaUpper - initialThetaLower) * Rnd()
                                        theta(pid, 0) = initialThetaGen
                                        se(pid, 0) = 9.999
                                    ElseIf RadioButton47.Checked Then
                                        theta(pid, 0) = initialThetaFromFile(n_exam)
                                        se(pid, 0) = 9.999
                                    End If
                                End If

                                '' SELECT ITEMS
                                currentSE = se(pid, position - 1)
                                ' Selection works from the previous position's estimate.
                                ' currentSE, set just above from the previous SE, is a shared
                                ' field and not an argument.
                                If RadioButton26.Checked Then
                                    itemSeq = SelectItem(pid, position, currentContentArea, theta(pid, position - 1), itemAdministered, itu, data, n_exam)
                                ElseIf RadioButton27.Checked Then
                                    itemSeq = SelectItem(pid, position, currentContentArea, theta(pid, position - 1), itemAdministered, itp, data, n_exam)
                                ElseIf RadioButton28.Checked Then
                                    itemSeq = SelectItem(pid, position, currentContentArea, theta(pid, position - 1), itemAdministered, ite, data, n_exam)
                                End If

                                ' -99999 means nothing eligible remains; the whole run stops here.
                                If itemSeq = -99999 Then '' if no further items are available for selection
                                    Dim errMess As String
                                    errMess = "No eligible item available for " & examineeNum & "th examinee at " & position & "th item administration. SimulCAT stopped processing."
                                    MessageBox.Show(errMess)
                                    TextBox100.AppendText("[" & DateTime.Now & "] No eligible item available for " & examineeNum & "th examinee at " & position & "th item administration. SimulCAT stopped processing.No items available in the content area " & currentContentArea & "." & vbCrLf)
                                    FileClose(1)
                                    FileClose(2)
                                    FileClose(100)
                                    FileClose(8)
                                    ProcessingModeOff()
                                    Exit Sub
                                End If

                                ' The running count itu rises at once even when selection reads
                                ' the itp or ite snapshot, so snapshots lag behind actual usage
                                ' until their next refresh.
                                itemAdministered(pid, itemSeq) = True
                                itu(itemSeq) += 1
                                ' A retireCriterion of 0 turns retirement off. When previous plus
                                ' current usage reaches the criterion, itr gets the current day;
                                ' items never reaching it keep 0.
                                If retireCriterion <> 0 And retireCriterion <= prevItemUsage(itemSeq) + itu(itemSeq) Then
                                    'retire the item
                                    itr(itemSeq) = totalTimeSlots
                                End If
                                data(0, pid, position) = itemSeq

                                Dim currentThetaValue As Single
                                Dim use_particulardifgroup As Boolean

                                currentThetaValue = -999999
                                use_particulardifgroup = False
                                ' DIF-group responses apply to every examinee when CheckBox4 alone
                                ' is checked. With CheckBox401 also checked they apply only to
                                ' examinees numbered up to nDIFgroup.
                                If CheckBox4.Checked And Not CheckBox401.Checked Then
                                    use_particulardifgroup = True
                                End If
                                If CheckBox4.Checked And CheckBox401.Checked Then
                                    If nDIFgroup >= examineeNum Then
                                        use_particulardifgroup = True
                                    End If
                                End If

                                ' Grid rows are zero-based, so examinee k's true theta is in row k
                                ' - 1, column 1. This value drives response generation and the
                                ' true-SEE calculation.
                                currentThetaValue = ThetaGrid.Rows(examineeNum - 1).Cells(1).Value

                                If use_particulardifgroup = False Then
                                    use_particulardifgroup = False
                                End If

                                ' Pocket items are worked out from the item just placed in data,
                                ' before its response is generated.
                                If RadioButton82.Checked Then
                                    DetermineItemsForPocket3(data, pocketItems, pid, position, currentThetaValue, pocketItemCount)
                                End If
                                If RadioButton83.Checked Then
                                    DetermineItemsForPocket_MW(data, pocketItems, pid, position, currentThetaValue, pocketItemCount)
                                End If

                                ''''SIMULATE RESPONSEDATA
                                data(1, pid, position) = GenResp(itemSeq, currentThetaValue, use_particulardifgroup)

                                ' data(2) keeps the generated response. For positions marked as
                                ' exposed by chance, data(1) is then set to 0, so estimation and
                                ' the .DAT matrix see 0 while the response string in the main file
                                ' shows the generated value.
                                data(2, pid, position) = data(1, pid, position)

                                If RadioButton84.Checked And exposebychance(pid, position) Then
                                    data(1, pid, position) = 0
                                End If

                                Dim currentThetaEst As Single
                                Dim currentNQ As Integer
                                currentThetaEst = -999999
                                currentNQ = -999999

                                ' Full-response estimators are used under RadioButton81 or
                                ' RadioButton84, or at the last possible position. Otherwise the
                                ' _IP variants also take pocketItems. Each estimator returns the
                                ' estimate in element 0 and a count stored in nq in element 1, and
                                ' starts from the initial theta.
                                If RadioButton81.Checked Or RadioButton84.Checked Or m_adm = position Then
                                    Select Case estimationMethod
                                        Case EST_METHOD.ML
                                            Dim thetaest As Single()
                                            thetaest = MLE(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.MLF
                                            Dim thetaest As Single()
                                            thetaest = MLEF(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.MAP
                                            Dim thetaest As Single()
                                            thetaest = MAP(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.EAP
                                            Dim thetaest As Single()
                                            thetaest = EAP(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                    End Select 'EST_METHOD
                                Else
                                    Select Case estimationMethod
                                        Case EST_METHOD.ML
                                            Dim thetaest As Single()
                                            thetaest = MLE_IP(data, pocketItems, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.MLF
                                            Dim thetaest As Single()
                                            thetaest = MLEF_IP(data, pocketItems, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.MAP
                                            Dim thetaest As Single()
                                            thetaest = MAP_IP(data, pocketItems, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.EAP
                                            Dim thetaest As Single()
                                            thetaest = EAP_IP(data, pocketItems, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                    End Select
                                End If

                                ' Up to position estimateJumpEnd, the estimate may move at most
                                ' estimateJump from the previous one. Example: previous 0.0, new
                                ' estimate 1.7 and a jump of 1.0 give a difference of -1.7, which
                                ' is at most -1.0, so theta becomes 1.0.
                                If CheckBox42.Checked And position <= estimateJumpEnd Then
                                    If theta(pid, position - 1) - currentThetaEst >= estimateJump Then
                                        theta(pid, position) = theta(pid, position - 1) - estimateJump
                                    ElseIf theta(pid, position - 1) - currentThetaEst <= -1 * estimateJump Then
                                        theta(pid, position) = theta(pid, position - 1) + estimateJump
                                    Else
                                        theta(pid, position) = currentThetaEst
                                    End If
                                Else
                                    theta(pid, position) = currentThetaEst
                                End If

                                nq(pid, position) = currentNQ
                                If CheckBox41.Checked Then '' truncate the initial and final theta estimate 
                                    If theta(pid, position) > thetaUpperBound Then
                                        theta(pid, position) = thetaUpperBound
                                    End If

                                    If theta(pid, position) < thetaLowerBound Then
                                        theta(pid, position) = thetaLowerBound
                                    End If
                                End If

                                'compute obs TIF and SEE
                                Dim tif_see() As Single
                                ' ComputeTIF_SEE returns information in element 0 and SE in
                                ' element 1, evaluated at the estimate. During testing an SE above
                                ' 10 is stored as 9.999, but the final re-estimations below store
                                ' the SE as returned.
                                tif_see = ComputeTIF_SEE(data, pid, position, theta(pid, position))
                                tif(pid, position) = tif_see(0)
                                If tif_see(1) > 10 Then
                                    se(pid, position) = 9.999
                                Else
                                    se(pid, position) = tif_see(1)
                                End If

                                ''updated stopping rules: the stopping rules may have multiple levels and is computed based on the examinee's responses

                                If (RadioButton51.Checked And position = fixedLength) Or position = m Then
                                    ' The test ends at the fixed length, or at position m once
                                    ' every pool item has been given.
                                    terminate(pid) = position
                                End If

                                ' Each checked rule that holds at this position adds one. Testing
                                ' stops when the count equals numTerminationRules, or when
                                ' maxLength or m is reached, whichever comes first.
                                If RadioButton52.Checked Then ''If terminating rules are associated with minimum length, maximum length, maximum SEE, and numLastItems, or maximum length
                                    Dim allTermRules As Integer
                                    allTermRules = 0
                                    If CheckBox51.Checked And position >= minLength Then
                                        allTermRules += 1
                                    End If
                                    If CheckBox52.Checked And position <= maxLength Then
                                        allTermRules += 1
                                    End If
                                    If CheckBox53.Checked And se(pid, position) <= maxSEE Then
                                        allTermRules += 1
                                    End If
                                    ' Needs at least numLastItems estimates. Example: numLastItems
                                    ' = 3 at position = 5 compares theta 5 with thetas 4 and 3. The position
                                    ' >= numLastItems guard keeps the initial estimate, index 0,
                                    ' out of the comparison.
                                    If CheckBox54.Checked And position >= numLastItems Then
                                        Dim i_th As Integer
                                        Dim withinCI As Boolean
                                        withinCI = True
                                        For i_th = 2 To numLastItems
                                            ' A single earlier estimate differing from the current
                                            ' one by more than limitForThetaChange fails the whole
                                            ' rule.
                                            If Math.Abs(theta(pid, position) - theta(pid, position - i_th + 1)) > limitForThetaChange Then
                                                withinCI = False
                                            End If
                                        Next
                                        If withinCI Then
                                            allTermRules += 1
                                        End If
                                    End If

                                    If allTermRules = numTerminationRules Or position = maxLength Or position = m Then
                                        terminate(pid) = position
                                    End If

                                End If

                                ' With CheckBox43, the final position is re-estimated by MLE
                                ' whatever the chosen method. The result is truncated as before,
                                ' and TIF and SE are recomputed at the new value.
                                If terminate(pid) = position And CheckBox43.Checked Then
                                    Dim finalEst As Single()
                                    finalEst = MLE(data, pid, position, theta(pid, 0))
                                    currentThetaEst = finalEst(0)

                                    theta(pid, position) = currentThetaEst

                                    If CheckBox41.Checked Then '' truncate the initial and final theta estimate 
                                        If theta(pid, position) > thetaUpperBound Then
                                            theta(pid, position) = thetaUpperBound
                                        End If

                                        If theta(pid, position) < thetaLowerBound Then
                                            theta(pid, position) = thetaLowerBound
                                        End If
                                    End If

                                    'compute obs TIF and SEE
                                    tif_see = ComputeTIF_SEE(data, pid, position, theta(pid, position))
                                    tif(pid, position) = tif_see(0)
                                    se(pid, position) = tif_see(1)
                                End If

                                ' This block runs after the CheckBox43 block above. When both
                                ' apply, the _EoT result, or MLE_EoT when CheckBox43 is checked,
                                ' replaces the earlier final estimate.
                                If terminate(pid) = position And RadioButton84.Checked Then
                                    Select Case estimationMethod
                                        Case EST_METHOD.ML
                                            Dim thetaest As Single()
                                            thetaest = MLE_EoT(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.MLF
                                            Dim thetaest As Single()
                                            thetaest = MLEF_EoT(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.MAP
                                            Dim thetaest As Single()
                                            thetaest = MAP_EoT(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                        Case EST_METHOD.EAP
                                            Dim thetaest As Single()
                                            thetaest = EAP_EoT(data, pid, position, theta(pid, 0))
                                            currentThetaEst = thetaest(0)
                                            currentNQ = thetaest(1)
                                    End Select

                                    If CheckBox43.Checked Then
                                        Dim thetaest As Single()
                                        thetaest = MLE_EoT(data, pid, position, theta(pid, 0))
                                        currentThetaEst = thetaest(0)
                                        currentNQ = thetaest(1)
                                    End If

                                    theta(pid, position) = currentThetaEst

                                    If CheckBox41.Checked Then '' truncate the initial and final theta estimate 
                                        If theta(pid, position) > thetaUpperBound Then
                                            theta(pid, position) = thetaUpperBound
                                        End If

                                        If theta(pid, position) < thetaLowerBound Then
                                            theta(pid, position) = thetaLowerBound
                                        End If
                                    End If

                                    'compute obs TIF and SEE
                                    tif_see = ComputeTIF_SEE(data, pid, position, theta(pid, position))
                                    tif(pid, position) = tif_see(0)
                                    se(pid, position) = tif_see(1)
                                End If

                                ''true TIF, SEE
                                Dim true_tif_see() As Single
                                ' The same routine evaluated at the true theta gives the true
                                ' information and SE, which are kept separately for the outputs.
                                true_tif_see = ComputeTIF_SEE(data, pid, position, currentThetaValue)
                                trueTif_y(pid, position) = true_tif_see(0)
                                trueThetaSEE(pid, position) = true_tif_see(1)

                            End If

                        Next

                        timing(position, n)

                        ' DoEvents after each position lets the progress bar and log redraw during
                        ' long slots.
                        ToolStripProgressBar3.Maximum = m_adm
                        ToolStripProgressBar3.Value = position
                        Application.DoEvents()

                    Next

                    TextBox100.AppendText("[" & DateTime.Now & "] Day " & totalTimeSlots & ", time slot " & slotTime & " (" & n_exam & " out of " & n & ") administered." & vbCrLf)
                    Application.DoEvents()

                    ' Clone gives itp its own array, so later increments of itu do not change it
                    ' until the next slot ends.
                    itp = itu.Clone()

                    'output files

                    Dim k_th As Integer
                    ' Writes one tab-separated line per examinee in the finished batch. The fields
                    ' are replication (optional), day, cumulative slot, examinee number, true
                    ' theta, test length, pocket counts (unless RadioButton81), final theta and
                    ' final SE, followed by the optional blocks below.
                    For k_th = 1 To itemAdm
                        Dim s As String = ""
                        If CheckBox3.Checked Then s = CStr(r) & vbTab
                        s = s & CStr(totalTimeSlots) & vbTab
                        s = s & CStr(slotTime) & vbTab
                        s = s & CStr(n_exam - itemAdm + k_th) & vbTab

                        ' persons gathers each examinee's true theta, final estimate, SE, true SEE
                        ' and test length for the error statistics after the replication.
                        persons.Add(New Person(CStr(n_exam - itemAdm + k_th), ""))
                        With persons(persons.Count - 1)
                            .theta.Add(CDbl(ThetaGrid.Rows(n_exam - itemAdm + k_th - 1).Cells(1).Value))
                        End With

                        persons(persons.Count - 1).NOfAdministeredItems = terminate(k_th)
                        persons(persons.Count - 1).thetaEst.Add(theta(k_th, terminate(k_th)))
                        persons(persons.Count - 1).thetaEstSEE.Add(se(k_th, terminate(k_th)))
                        persons(persons.Count - 1).trueThetaSEE.Add(trueThetaSEE(k_th, terminate(k_th)))

                        s = s & String.Format("{0,6}", Format(CDbl(ThetaGrid.Rows(n_exam - itemAdm + k_th - 1).Cells(1).Value), "0.000")) & vbTab
                        s = s & CStr(terminate(k_th)) & vbTab
                        If Not RadioButton81.Checked Then
                            s = s & CStr(pocketItemCount(k_th)) & vbTab
                            s = s & CStr(pocketItemPrev(k_th)) & vbTab
                        End If
                        s = s & String.Format("{0,6}", Format(theta(k_th, terminate(k_th)), "0.000")) & vbTab
                        s = s & String.Format("{0,6}", Format(se(k_th, terminate(k_th)), "0.000")) & vbTab

                        ' Responses come from data(2) and are joined with no separator. The
                        ' administered item numbers follow as a comma-separated list, with TrimEnd
                        ' removing the trailing comma.
                        If CheckBox91.Checked Then
                            Dim k_th_resp As Integer
                            For k_th_resp = 1 To terminate(k_th)
                                If k_th_resp <= terminate(k_th) Then
                                    s = s & CStr(data(2, k_th, k_th_resp))
                                Else
                                    s = s & " "
                                End If
                            Next
                            s = s & vbTab

                            Dim k_th_item As Integer
                            For k_th_item = 1 To terminate(k_th)
                                If k_th_item <= terminate(k_th) Then
                                    s = s & CStr(data(0, k_th, k_th_item)) & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next

                            s = s.TrimEnd(Chr(44))
                        End If

                        If CheckBox96.Checked Then
                            ' The examinee number is padded and cut to 8 characters, then two
                            ' spaces follow. Example: "37" becomes "37" plus six spaces. After
                            ' that comes one character per pool item in pool order: its scored
                            ' response if administered, otherwise a space.
                            Dim responseLine As String = (CStr(n_exam - itemAdm + k_th) & "         ").Substring(0, 8) + "  "

                            Dim i_item, j_resp As Integer
                            For i_item = 1 To m
                                If itemAdministered(k_th, i_item) Then
                                    For j_resp = 1 To terminate(k_th)
                                        If data(0, k_th, j_resp) = i_item Then
                                            responseLine = responseLine + CStr(data(1, k_th, j_resp))
                                            Exit For
                                        End If
                                    Next
                                Else
                                    responseLine += " "
                                End If
                            Next

                            PrintLine(100, responseLine)
                        End If

                        If RadioButton2.Checked Then
                            Dim pretestInfo As String

                            pretestInfo = AdministerPreItems(String.Format("{0,6}", Format(ThetaGrid.Rows(n_exam - itemAdm + k_th - 1).Cells(1).Value, ""), "0.000") & vbTab)

                            Dim pretestline As String
                            pretestline = ""
                            ' Line layout is the 8-character examinee number, then the true theta
                            ' and the final estimate, each formatted to five decimals and cut to 6
                            ' characters, then the pretest text. Example: 0.5 becomes "0.5000".
                            pretestline = pretestline + (CStr(n_exam - itemAdm + k_th) & "         ").Substring(0, 8) + "  "
                            pretestline = pretestline + String.Format("{0,6}", Format(CDbl(ThetaGrid.Rows(n_exam - itemAdm + k_th - 1).Cells(1).Value), "0.00000")).Substring(0, 6) + "  "
                            pretestline = pretestline + String.Format("{0,6}", Format(theta(k_th, terminate(k_th)), "0.00000")).Substring(0, 6) + "  "
                            pretestline = pretestline & pretestInfo

                            PrintLine(8, pretestline)
                        End If

                        ''record theta estimate from each test length

                        If CheckBox92.Checked Then
                            ' The theta history starts at position 0, so the initial value comes
                            ' before each estimate up to the final position.
                            s = s & vbTab

                            Dim k_th_theta As Integer
                            For k_th_theta = 0 To terminate(k_th)
                                If k_th_theta <= terminate(k_th) Then
                                    s = s & String.Format("{0,6}", Format(theta(k_th, k_th_theta), "0.000")) & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next

                            s = s.TrimEnd(Chr(44))
                        End If

                        If CheckBox93.Checked Then
                            ' The SE history is followed by the information history, each running
                            ' from position 1 to the test length.
                            s = s & vbTab

                            Dim k_th_se As Integer
                            For k_th_se = 1 To terminate(k_th)
                                If k_th_se <= terminate(k_th) Then
                                    s = s & String.Format("{0,6}", Format(se(k_th, k_th_se), "0.000")) & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next
                            s = s.TrimEnd(Chr(44))

                            s = s & vbTab

                            Dim k_th_tif As Integer
                            For k_th_tif = 1 To terminate(k_th)
                                If k_th_tif <= terminate(k_th) Then
                                    s = s & String.Format("{0,6}", Format(tif(k_th, k_th_tif), "0.000")) & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next
                            s = s.TrimEnd(Chr(44))
                        End If

                        If CheckBox95.Checked Then
                            ' The true SEE history, then the true information history, each
                            ' computed at the true theta for every position.
                            s = s & vbTab

                            Dim k_th_sec As Integer
                            For k_th_sec = 1 To terminate(k_th)
                                If k_th_sec <= terminate(k_th) Then
                                    s = s & String.Format("{0,6}", Format(trueThetaSEE(k_th, k_th_sec), "0.000")) & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next
                            s = s.TrimEnd(Chr(44))

                            s = s & vbTab

                            Dim k_th_sec2 As Integer
                            For k_th_sec2 = 1 To terminate(k_th)
                                If k_th_sec2 <= terminate(k_th) Then
                                    s = s & String.Format("{0,6}", Format(trueTif_y(k_th, k_th_sec2), "0.000")) & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next
                            s = s.TrimEnd(Chr(44))
                        End If

                        If CheckBox97.Checked Then
                            s = s & vbTab

                            Dim k_th_minf As Integer
                            For k_th_minf = 1 To terminate(k_th)
                                If k_th_minf <= terminate(k_th) Then
                                    ' The format string here is the number's own text, so each nq
                                    ' value appears as its plain integer.
                                    s = s & String.Format(CStr(nq(k_th, k_th_minf)), "0") & Chr(44)
                                Else
                                    s = s & Chr(44)
                                End If
                            Next

                            s = s.TrimEnd(Chr(44))
                        End If

                        PrintLine(1, s)
                    Next
                Next
                ' The day-level snapshot is taken only after all slots of the day, so day-based
                ' selection sees usage as of the previous day.
                ite = itu.Clone()
            End While

            ' One line per pool item gives its ID, usage count in this replication and retirement
            ' day, where 0 means not retired. File 2 stays open, so with replications the lines of
            ' all replications follow each other, each prefixed by its number.
            If CheckBox94.Checked Then
                ''3) OUTPUT EXPOSURE RATE
                Dim k_th As Integer
                For k_th = 1 To m
                    Dim itemExpRateLine As String
                    itemExpRateLine = ""
                    If CheckBox3.Checked Then
                        itemExpRateLine = r & vbTab
                    End If
                    itemExpRateLine = itemExpRateLine & itemID(k_th) & vbTab & CStr(itu(k_th)) & vbTab & CStr(itr(k_th))
                    PrintLine(2, itemExpRateLine)
                Next
            End If

            ' The file name has no replication suffix, so each replication overwrites it. persons is
            ' rebuilt per replication, so the file holds the last replication's statistics.
            If CheckBox99.Checked Then 'summarize error stats
                fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & "_ErrStats.txt"
                FileOpen(3, fname, OpenMode.Output)
                ' The overall statistics cover every examinee, since the range runs from the
                ' smallest true theta to positive infinity.
                Dim minTheta, maxTheta As Object
                minTheta = (From p In persons Select (p.theta.Item(0))).Min
                maxTheta = (From p In persons Select (p.theta.Item(0))).Max
                Dim cbias_ As Double = DorreNia.CBIAS(persons, 0, minTheta, Double.PositiveInfinity)
                Dim crmse_ As Double = DorreNia.CRMSE(persons, 0, minTheta, Double.PositiveInfinity)
                Dim cmae_ As Double = DorreNia.CMAE(persons, 0, minTheta, Double.PositiveInfinity)
                Dim cSEET_ As Double = DorreNia.CSEET(persons, 0, minTheta, Double.PositiveInfinity)
                PrintLine(3, "N         = " & persons.Count)
                PrintLine(3, "BIAS      = " & Format(cbias_, "0.00000"))
                PrintLine(3, "RMSE      = " & Format(crmse_, "0.00000"))
                PrintLine(3, "MAE       = " & Format(cmae_, "0.00000"))
                PrintLine(3, "SEE(true) = " & Format(cSEET_, "0.00000"))
                PrintLine(3)
                Dim Theta_temp As String = ""
                Dim Total_temp As String = ""
                Dim CBIAS_temp As String = ""
                Dim CRMSE_temp As String = ""
                Dim CSEE_temp As String = ""
                Dim CMAE_temp As String = ""
                Dim CTL_temp As String = ""
                ' The bins are half-open intervals [cm, cm + 0.5) labelled by their midpoint, from
                ' -9.0 to 9.0, which makes 37 bins. A step of 0.5 is exact in binary, so cm does
                ' not drift. The first bin is widened down to the smallest true theta when that is
                ' -9 or below; for example, -9.6 falls into it.
                Dim cm As Single = -9.25
                Do
                    Dim specMinTheta As Double = cm
                    Dim specMaxTheta As Double = cm + 0.5
                    If cm <= -9 And minTheta <= -9 Then
                        specMinTheta = minTheta
                    End If
                    If cm >= 9 And maxTheta >= 9 Then
                        specMaxTheta = maxTheta
                    End If
                    Dim numCases As Integer = (From p In persons Where p.theta(0) >= specMinTheta AndAlso p.theta(0) < specMaxTheta).Count
                    Dim cbias As Double = DorreNia.CBIAS(persons, 0, specMinTheta, specMaxTheta)
                    Dim crmse As Double = DorreNia.CRMSE(persons, 0, specMinTheta, specMaxTheta)
                    Dim cmae As Double = DorreNia.CMAE(persons, 0, specMinTheta, specMaxTheta)
                    Dim cSEET As Double = DorreNia.CSEET(persons, 0, specMinTheta, specMaxTheta)
                    Dim cTL As Double = DorreNia.CTestLength(persons, 0, specMinTheta, specMaxTheta)
                    Theta_temp = Theta_temp & Format((cm + 0.25), "0.0") & vbTab
                    Total_temp = Total_temp & CStr(numCases) & vbTab
                    CBIAS_temp = CBIAS_temp & Format(cbias, "0.000") & vbTab
                    CMAE_temp = CMAE_temp & Format(cmae, "0.000") & vbTab
                    CRMSE_temp = CRMSE_temp & Format(crmse, "0.000") & vbTab
                    CSEE_temp = CSEE_temp & Format(cSEET, "0.000") & vbTab
                    CTL_temp = CTL_temp & Format(cTL, "0") & vbTab
                    cm += 0.5
                Loop While cm <= 8.75
                ' Each row gives one statistic, with one tab-separated value per bin, in the order
                ' the bins were computed.
                PrintLine(3, "Theta Area " & vbTab & Theta_temp)
                PrintLine(3, "# of Cases " & vbTab & Total_temp)
                PrintLine(3, "Test Length" & vbTab & CTL_temp)
                PrintLine(3, "CBias      " & vbTab & CBIAS_temp)
                PrintLine(3, "CRMSE      " & vbTab & CRMSE_temp)
                PrintLine(3, "CMAE       " & vbTab & CMAE_temp)
                PrintLine(3, "CSEE(true) " & vbTab & CSEE_temp)
                FileClose(3)
            End If

            ' The per-replication files are closed here so the next replication can reopen the
            ' same file numbers under new names.
            If CheckBox96.Checked Then
                FileClose(100)
                TextBox100.AppendText("[" & DateTime.Now & "] Full response maxtrix for replication " & r & " has been saved." & vbCrLf)
                Application.DoEvents()
            End If

            If RadioButton2.Checked Then
                FileClose(8)
                TextBox100.AppendText("[" & DateTime.Now & "] Pretest item adaministration data for replication " & r & " has been saved." & vbCrLf)
            End If

            ' The log file is rewritten in full from the text box after each replication, so it
            ' always holds the whole log up to that point.
            fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".LOG"
            FileOpen(94, fname, OpenMode.Output)
            PrintLine(94, TextBox100.Text)
            FileClose(94)
            TextBox100.AppendText("[" & DateTime.Now & "] Log file has been saved (updated) (" & fname & ")." & vbCrLf)
        Next

        ' The usage file was opened before the replication loop and is closed only after all
        ' replications have written to it.
        If CheckBox94.Checked Then
            FileClose(2)
            fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".SCU"
            TextBox100.AppendText("[" & DateTime.Now & "] Item usage file has been saved (" & fname & ")." & vbCrLf)
        End If

        FileClose(1)

        fname = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".SCA"
        TextBox100.AppendText("[" & DateTime.Now & "] Simulation completed (" & fname & ")." & vbCrLf)
        ProcessingModeOff()

    End Sub

End Class
