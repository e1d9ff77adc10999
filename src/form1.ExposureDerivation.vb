' Derives item exposure parameters by simulating the whole examinee population through adaptive
' tests again and again, then reducing the parameter of every item used more often than the target
' rate. DeriveExpParam drives the run: it starts every parameter at 1.0 and optionally loads
' earlier usage counts. Each iteration then passes examinees through days and time slots; for each
' administration it selects an item, generates a response at the true theta and updates the
' examinee's theta estimate. After each iteration it rewrites the parameter file and a log. RunCue
' feeds a list of syntax files one by one through readinSyntax and MainRun, and the remaining
' members toggle the form between its busy and ready states or react to controls.
Imports System.Math
Imports System.IO

Partial Public Class form1
    Inherits System.Windows.Forms.Form

    Dim ErrorOn As Integer = 0
    Dim seed(2) As Double
    Dim freq(5, 39), CDF(5, 39) As Integer
    Public itemID(m), preItemID(m), examineeID(n) As String
    Public a(m, 10), c(m, 10), b(m, 10), non(m, 1000) As Single
    Dim stratum(m) As Integer
    Dim dif_a(m, 10), dif_c(m, 10), dif_b(m, 10) As Single
    Dim preA(m, 10), preC(m, 10), preB(m, 10) As Single
    Dim preModel(m), preCate(m), PreCont(m) As String
    Dim resp(m) As SByte
    Public model(m), cate(m), cont(m) As String
    Dim dif_model(m), dif_cate(m) As String
    Dim contentScript(1, 1000) As Integer
    Dim contentPercent(1, 1000) As Single
    Public parlines(m), preParlines(preM) As Object
    Dim difabc(2, m), pValue(m), ptbs(m) As Single
    Dim x(n) As Integer
    Dim numberCorrectItem(m) As Integer
    Dim initialThetaFromFile(n) As Single
    ''' <summary>
    ''' Exposure parameter for each item when exposure is not split by theta interval;
    ''' DeriveExpParam resets it to 1.0, multiplies it down for overexposed items after each
    ''' iteration, and writes it next to the item ID.
    ''' </summary>
    Dim PAS(m) As Double
    ''' <summary>
    ''' Exposure parameter for each item in each theta interval 1 to numInterval_CMM, used when
    ''' RadioButton25 is checked; the loops here never touch interval 0.
    ''' </summary>
    Dim PAS_CMM(m, numInterval_CMM) As Double
    ''' <summary>
    ''' Usage counts per item loaded from the optional usage file and added to the current counts
    ''' for the retirement check; all zero when no file is loaded, because DeriveExpParam
    ''' re-dimensions the array first.
    ''' </summary>
    Dim prevItemUsage(m) As Integer
    ''' <summary>
    ''' With RadioButton84, responses to items 1 to ipsize are held at 0 until the examinee's last
    ''' item, when they are generated.
    ''' </summary>
    Dim ipsize As Integer = 0
    Dim finalItemNum(n) As Integer
    ''' <summary>
    ''' Number of optional stopping rules that must all hold at once for a variable-length test to
    ''' end early.
    ''' </summary>
    Dim numTerminationRules As Integer = 0
    ''' <summary>
    ''' Target exposure as a fraction of examinees; an item is overexposed when its count exceeds n
    ''' * targetExp (or numPerInterval * targetExp within a theta interval).
    ''' </summary>
    Dim targetExp As Single = 0
    ''' <summary>
    ''' With CheckBox401 checked, only examinees numbered up to nDIFgroup are passed True as the
    ''' last argument of GenResp.
    ''' </summary>
    Dim nDIFgroup As Integer = 0

    Dim ebi_p As Single = 0.5
    Dim ebi_s As Single = 2.0
    Dim ebi_cap As Single = 2.0

    ''' <summary>
    ''' wgs is the path of the exposure parameter file; it is rewritten after every iteration, so it
    ''' ends up holding the parameters from the last iteration. An error loading usage data or
    ''' finding no eligible item sets getVariableError, restores the UI and leaves at once.
    ''' </summary>
    Private Sub DeriveExpParam(ByVal wgs As String)
        'Determine the initial value of item exposure parameters

        ReDim PAS(m)

        ' ReDim clears both arrays, so the array not chosen by RadioButton25 stays all zero.
        ReDim PAS_CMM(m, numInterval_CMM)

        ' numPerInterval counts examinees whose true theta falls in each interval; it is the
        ' denominator for the interval exposure rates. examineeInterval remembers each examinee's
        ' interval so that administrations can be credited later.
        Dim numPerInterval(numInterval_CMM) As Integer
        Dim examineeInterval(n) As Integer

        ' Only the array matching the current mode starts at 1.0; the parameters are only
        ' multiplied down after that.
        For i As Integer = 1 To m

            If RadioButton25.Checked Then
                For k As Integer = 1 To numInterval_CMM
                    PAS_CMM(i, k) = 1.0
                Next
            Else
                PAS(i) = 1.0
            End If


        Next

        ' Intervals come from the true thetas in ThetaGrid and are fixed for the whole run,
        ' because the thetas do not change across iterations.
        If exposureControlMethod = 4 Then

            Dim isTheta As Integer = -99999
            ' Equal-width intervals between the bounds. Example: lBound_CMM -3, uBound_CMM 3 and 6
            ' intervals give width 1; theta 0.5 satisfies 0 <= 0.5 < 1 at j = 4, so it goes in
            ' interval 4.
            Dim sectionValue As Single = (uBound_CMM - lBound_CMM) / numInterval_CMM
            For i As Integer = 1 To n
                Dim theta As Single = ThetaGrid.Rows(i - 1).Cells(1).Value
                ' Thetas below the lower bound go in interval 1 and thetas at or above the upper
                ' bound go in the last interval; the loop below only matches values inside the
                ' range.
                If theta < lBound_CMM Then isTheta = 1
                If theta >= uBound_CMM Then isTheta = numInterval_CMM
                For j As Integer = 1 To numInterval_CMM
                    If lBound_CMM + sectionValue * (j - 1) <= theta And theta < lBound_CMM + sectionValue * j Then
                        isTheta = j
                    End If
                Next

                numPerInterval(isTheta) += 1
                examineeInterval(i) = isTheta
            Next
        End If

        ' Cleared before the optional load so that a run without the file uses zero prior usage.
        ReDim prevItemUsage(m)

        If CheckBox6.Checked = True Then

            Try
                FileOpen(31, TextBox17.Text, OpenMode.Input)

                Dim temp As String

                ' The file is read as one line per item in bank order; the second tab-separated
                ' field is the usage count and an empty field counts as 0. The first field is not
                ' checked against itemID.
                For i As Integer = 1 To m
                    temp = LineInput(31)
                    Dim temp_word() As String = temp.Split(vbTab)

                    If temp_word(1) = "" Then
                        temp_word(1) = "0"
                    End If
                    prevItemUsage(i) = CInt(temp_word(1))

                Next
                FileClose(31)
                TextBox100.AppendText("[" & DateTime.Now & "] previous item usage information from, '" & TextBox17.Text & "' has been loaded." & vbCrLf)

            Catch ex As Exception

                ' Closes every file number the run may hold open and returns the form to its ready
                ' state before aborting.
                getVariableError = True
                MessageBox.Show("Errors occured during loading the previous item usage data. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                FileClose(1)
                FileClose(2)
                FileClose(31)
                ProcessingModeOff()
                Exit Sub

            End Try

        End If

        ' Each iteration reruns the full population with the parameters as the previous iteration
        ' left them; the counts below start from zero each time.
        For mI As Integer = 1 To maxIteration

            ToolStripStatusLabel16.Text = "Iteration " & mI & " / " & maxIteration
            ToolStripStatusLabel8.Image = My.Resources.blue_clock

            ' countItemUsage grows with every administration. countItemUsage_Intentional is a copy
            ' taken after each time slot and countExceed a copy taken after each day.
            ' RadioButton26, 27 or 28 chooses which of them SelectItem sees, so selection works
            ' from live, per-slot or per-day usage.
            Dim countItemUsage(m) As Integer
            Dim countItemUsage_Intentional(m) As Integer
            Dim countExceed(m) As Integer
            Dim countRetired(m) As Integer
            ' Administrations of each item in each true-theta interval, compared with
            ' numPerInterval when the interval method runs.
            Dim areaExam(m, numInterval_CMM) As Single

            If itemSelectionMethod = 2 Then StratifyItems()

            Dim nSubtotal, timeSlot, numAdministeredExaminee, nItemPresentation, numItemPresentation As Integer

            numItemPresentation = 0
            nItemPresentation = 0
            nSubtotal = 0
            timeSlot = 0
            numAdministeredExaminee = 0

            ' A slot size of 0 puts the whole population in one slot; the value is also written
            ' back to its text box.
            If nPerSlot = 0 Then
                nPerSlot = n
                TextBox61.Text = n
            End If

            If numSlotPerDay = 0 Then
                numSlotPerDay = 1
                TextBox62.Text = numSlotPerDay
            End If

            ' Each pass of this loop is one day (numAdministeredExaminee counts days) made of
            ' numSlotPerDay slots; it ends once every examinee has started a test.
            While nSubtotal < n

                ' nUpToDate is refreshed once per day here, once per slot below with
                ' RadioButton27, or before every administration with RadioButton26.
                If RadioButton28.Checked = True Then nUpToDate = nSubtotal
                numAdministeredExaminee += 1

                For t As Integer = 1 To numSlotPerDay

                    If RadioButton27.Checked = True Then nUpToDate = nSubtotal
                    timeSlot += 1


                    ' nItemPresentation bounds q and sizes the per-slot arrays: the fixed length,
                    ' else maxLength, else m.
                    If RadioButton51.Checked = True Then
                        nItemPresentation = fixedLength
                    Else

                        If maxLength > 0 Then
                            nItemPresentation = maxLength
                        Else
                            nItemPresentation = m 'Updated 5/22/14
                        End If

                    End If

                    Dim uptodateresp(1, nPerSlot, nItemPresentation) As Integer '1st dim = item (0) or resp (1), 2nd dim = examinee, 3rd = item order

                    Dim areaExam_nq(nPerSlot, nItemPresentation) As Integer
                    Dim currentAdmin(nPerSlot), currentAdmin_lv(nPerSlot) As Integer
                    ' Column 0 holds the starting theta and an SE of 9.999; column q holds the
                    ' values after the q-th item.
                    Dim uptodatethetaintP(nPerSlot, nItemPresentation), uptodateSEEintP(nPerSlot, nItemPresentation) As Single
                    Dim uptodatenumericintP(nPerSlot, nItemPresentation) As Integer
                    Dim uptodateSEEintP_cur(nPerSlot, nItemPresentation), uptodateSEEintP_tru(nPerSlot, nItemPresentation) As Single
                    Dim uptodateTIFintP(nPerSlot, nItemPresentation) As Single

                    ' Marks items already given to each examinee in the slot; SelectItem receives
                    ' it so an item is not repeated within a test.
                    Dim itemAdministered(nPerSlot, m) As Boolean
                    ' 0 while an examinee is still testing; set to the final q when the test ends,
                    ' after which the examinee is skipped.
                    Dim lastItemIndicator(nPerSlot) As Integer
                    lastItemIndicator.Initialize()

                    ' The last slot may be partial. Example: n = 1000 and nPerSlot = 300 give
                    ' slots of 300, 300, 300, then 100.
                    Dim examineesLeft As Integer = n - nSubtotal
                    Dim examineePerSlot As Integer = 0

                    If examineesLeft < nPerSlot Then
                        examineePerSlot = examineesLeft
                    Else
                        examineePerSlot = nPerSlot
                    End If

                    'Init theta estimation for all examinees
                    For q As Integer = 1 To nItemPresentation
                        ' Item-major order: every examinee in the slot gets item q before anyone
                        ' gets item q + 1, so usage counts change between examinees within a
                        ' round.
                        For t2 As Integer = 1 To examineePerSlot

                            Dim examineeNum As Integer = 0

                            ' On q = 1, nSubtotal has not yet been incremented for this examinee,
                            ' hence +1. Later it already covers the whole slot. Example: second
                            ' slot of 300, nSubtotal = 600, t2 = 5 gives examinee 305.
                            If q = 1 Then
                                examineeNum = nSubtotal + 1
                            Else
                                examineeNum = nSubtotal - examineePerSlot + t2
                            End If

                            Dim contentArea As Integer = DetermineContentArea(itemAdministered, t2, q)

                            If RadioButton26.Checked = True Then nUpToDate = nSubtotal


                            If lastItemIndicator(t2) <= 0 Then

                                ' nSubtotal grows only on the first item, so after that pass it
                                ' equals the number of examinees started and indexes the current
                                ' one.
                                If q = 1 Then
                                    nSubtotal += 1

                                    ' Starting theta is the fixed value, a uniform draw between
                                    ' the bounds, or the value read for this examinee; SE 9.999
                                    ' marks no information yet.
                                    If RadioButton41.Checked = True Then
                                        uptodatethetaintP(t2, 0) = initialTheta
                                        uptodateSEEintP(t2, 0) = 9.999
                                    ElseIf RadioButton42.Checked = True Then
                                        Dim ran_init As Single = initialThetaLower + (initialThetaUpper - initialThetaLower) * Rnd()
                                        uptodatethetaintP(t2, 0) = ran_init
                                        uptodateSEEintP(t2, 0) = 9.999
                                    ElseIf RadioButton47.Checked = True Then
                                        uptodatethetaintP(t2, 0) = initialThetaFromFile(nSubtotal)
                                        uptodateSEEintP(t2, 0) = 9.999
                                    End If

                                End If

                                ' currentSE is shared state that item selection reads; it holds
                                ' the SE after the previous item.
                                currentSE = uptodateSEEintP(t2, q - 1)

                                'Select item
                                Dim itembank_presented As Integer

                                If RadioButton26.Checked = True Then
                                    '### full bank ###
                                    itembank_presented = SelectItem(t2, q, contentArea, uptodatethetaintP(t2, q - 1), itemAdministered, countItemUsage, uptodateresp, nSubtotal)

                                ElseIf RadioButton27.Checked = True Then
                                    '### at least once ###
                                    itembank_presented = SelectItem(t2, q, contentArea, uptodatethetaintP(t2, q - 1), itemAdministered, countItemUsage_Intentional, uptodateresp, nSubtotal)

                                ElseIf RadioButton28.Checked = True Then
                                    '### all previous day ###
                                    itembank_presented = SelectItem(t2, q, contentArea, uptodatethetaintP(t2, q - 1), itemAdministered, countExceed, uptodateresp, nSubtotal)

                                End If

                                ' -99999 means SelectItem found no eligible item. The whole run
                                ' stops here, including any remaining iterations, and no parameter
                                ' file is written for this iteration.
                                If itembank_presented = -99999 Then

                                    Dim message As String = "No eligible item available for " & examineeNum & "th examinee" _
                                                            & " at " & q & "th item administration. SimulCAT stopped processing."

                                    MessageBox.Show(message)

                                    TextBox100.AppendText("[" & DateTime.Now & "] No eligible item available for " & examineeNum & "th examinee" _
                                                          & " at " & q & "th item administration. SimulCAT stopped processing." &
                                                          "No items available in the content area " & contentArea & "." & vbCrLf)
                                    FileClose(1)
                                    FileClose(2)
                                    getVariableError = True

                                    ProcessingModeOff()
                                    Exit Sub
                                End If

                                ' Marked before the response is generated so the item counts as
                                ' used even if the test ends on it.
                                itemAdministered(t2, itembank_presented) = True
                                countItemUsage(itembank_presented) += 1
                                ' A retireCriterion of 0 turns retirement off. Otherwise
                                ' countRetired records the day number (numAdministeredExaminee) on
                                ' which previous plus current usage reached the criterion.
                                If retireCriterion <> 0.0 And retireCriterion <= prevItemUsage(itembank_presented) + countItemUsage(itembank_presented) Then countRetired(itembank_presented) = numAdministeredExaminee
                                ' Row 0 stores the item, row 1 the response, both at position q.
                                uptodateresp(0, t2, q) = itembank_presented


                                Dim pastTheta As Single = -999999

                                Dim do_Est As Boolean = False

                                ' do_Est is True only with CheckBox4 checked, and with CheckBox401
                                ' also checked only for examinees numbered up to nDIFgroup.
                                If CheckBox4.Checked And CheckBox401.Checked = False Then do_Est = True
                                If CheckBox4.Checked And CheckBox401.Checked = True Then
                                    If nDIFgroup >= examineeNum Then do_Est = True
                                End If

                                ' The true theta comes from ThetaGrid, whose rows are zero-based,
                                ' hence examineeNum - 1; responses are simulated from it.
                                pastTheta = ThetaGrid.Rows(examineeNum - 1).Cells(1).Value
                                ' CMM counts the administration in the interval of the examinee's
                                ' true theta, as numPerInterval counts the examinees.
                                If exposureControlMethod = 4 Then areaExam(itembank_presented, examineeInterval(examineeNum)) += 1

                                If do_Est = False Then do_Est = False

                                uptodateresp(1, t2, q) = GenResp(itembank_presented, pastTheta, do_Est)

                                If RadioButton82.Checked = True Then
                                    '### per 1 item ###
                                    DetermineItemsForPocket4(uptodateresp, areaExam_nq, t2, q, pastTheta, currentAdmin, currentAdmin_lv)
                                End If

                                If RadioButton83.Checked = True Then
                                    '### cell as a whole ###
                                    DetermineItemsForPocket_MW(uptodateresp, areaExam_nq, t2, q, pastTheta, currentAdmin)
                                End If

                                ' Anticipatory mode stores 0 for each of the first ipsize items
                                ' when given. On the examinee's last item, all of those responses
                                ' are generated at the true theta.
                                If RadioButton84.Checked = True Then
                                    '### cell as a whole (anticipatory) ###
                                    If q <= ipsize Then uptodateresp(1, t2, q) = 0
                                    If q = nItemPresentation Then
                                        For i As Integer = 1 To ipsize
                                            uptodateresp(1, t2, i) = GenResp(uptodateresp(0, t2, i), pastTheta, do_Est)
                                        Next
                                    End If
                                End If

                                Dim p_theta As Single = -999999
                                Dim p_sem As Integer = -999999

                                ' The estimator that uses only uptodateresp runs in full pocket
                                ' mode, in anticipatory mode and on the last item. Otherwise the
                                ' _IP variant also receives areaExam_nq. Each one starts from
                                ' column 0 and returns the theta in element 0 and a second value
                                ' in element 1.
                                If RadioButton81.Checked = True Or RadioButton84.Checked = True Or nItemPresentation = q Then
                                    '### estimation in the full pocket cell or partial pocket cell + last item of the examinee
                                    Select Case estimationMethod
                                        Case EST_METHOD.ML
                                            Dim pests() As Single
                                            pests = MLE(uptodateresp, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                        Case EST_METHOD.MLF
                                            Dim pests() As Single
                                            pests = MLEF(uptodateresp, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                        Case EST_METHOD.MAP
                                            Dim pests() As Single
                                            pests = MAP(uptodateresp, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                        Case EST_METHOD.EAP
                                            Dim pests() As Single
                                            pests = EAP(uptodateresp, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                    End Select
                                Else
                                    '### above + examinee's last item
                                    Select Case estimationMethod
                                        Case EST_METHOD.ML
                                            Dim pests() As Single
                                            pests = MLE_IP(uptodateresp, areaExam_nq, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                        Case EST_METHOD.MLF
                                            Dim pests() As Single
                                            pests = MLEF_IP(uptodateresp, areaExam_nq, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                        Case EST_METHOD.MAP
                                            Dim pests() As Single
                                            pests = MAP_IP(uptodateresp, areaExam_nq, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                        Case EST_METHOD.EAP
                                            Dim pests() As Single
                                            pests = EAP_IP(uptodateresp, areaExam_nq, t2, q, uptodatethetaintP(t2, 0))
                                            p_theta = pests(0)
                                            p_sem = pests(1)
                                    End Select

                                End If

                                ' Limits the change per item while q <= estimateJumpEnd. Example:
                                ' previous 0.0, new estimate 1.7 and estimateJump 1.0 store 1.0;
                                ' -0.4 is stored as is.
                                If CheckBox42.Checked = True And q <= estimateJumpEnd Then
                                    If uptodatethetaintP(t2, q - 1) - p_theta >= estimateJump Then
                                        uptodatethetaintP(t2, q) = uptodatethetaintP(t2, q - 1) - estimateJump
                                    ElseIf uptodatethetaintP(t2, q - 1) - p_theta <= -1.0 * estimateJump Then
                                        uptodatethetaintP(t2, q) = uptodatethetaintP(t2, q - 1) + estimateJump
                                    Else
                                        uptodatethetaintP(t2, q) = p_theta
                                    End If

                                Else
                                    uptodatethetaintP(t2, q) = p_theta
                                End If

                                ' Element 1 of the estimator result is kept here, separate from
                                ' the SE computed below.
                                uptodatenumericintP(t2, q) = p_sem

                                ' Clamping happens after the jump limit, so the stored value
                                ' always lies within the bounds when CheckBox41 is checked.
                                If CheckBox41.Checked = True Then
                                    If uptodatethetaintP(t2, q) > thetaUpperBound Then uptodatethetaintP(t2, q) = thetaUpperBound
                                    If uptodatethetaintP(t2, q) < thetaLowerBound Then uptodatethetaintP(t2, q) = thetaLowerBound
                                End If

                                ' Element 0 of ComputeTIF_SEE is stored as TIF and element 1 as
                                ' SE; an SE above 10 is stored as 9.999, the same value used
                                ' before any items.
                                Dim anotherEstimate As Single() = ComputeTIF_SEE(uptodateresp, t2, q, uptodatethetaintP(t2, q))
                                uptodateTIFintP(t2, q) = anotherEstimate(0)

                                If anotherEstimate(1) > 10.0 Then
                                    uptodateSEEintP(t2, q) = 9.999
                                Else
                                    uptodateSEEintP(t2, q) = anotherEstimate(1)
                                End If

                                ' With CheckBox95 checked, both values are recomputed at the true
                                ' theta; the information goes to uptodateSEEintP_tru and the SE
                                ' replaces the one just stored.
                                If CheckBox95.Checked = True Then
                                    Dim tmpse As Single() = ComputeTIF_SEE(uptodateresp, t2, q, pastTheta)
                                    uptodateSEEintP_tru(t2, q) = tmpse(0)
                                    If tmpse(1) > 10.0 Then
                                        uptodateSEEintP(t2, q) = 9.999
                                    Else
                                        uptodateSEEintP(t2, q) = tmpse(1)
                                    End If
                                End If

                                '## Lv.3 ##
                                If RadioButton51.Checked = True And q = fixedLength Or q = m Then lastItemIndicator(t2) = q

                                '## Lv.2 ##
                                If RadioButton52.Checked = True Then

                                    ' Counts satisfied optional rules; the test ends when the
                                    ' count equals numTerminationRules, or at maxLength, or at m.
                                    Dim willStop As Integer = 0

                                    If CheckBox51.Checked = True And q >= minLength Then willStop += 1
                                    If CheckBox52.Checked = True And q <= maxLength Then willStop += 1
                                    If CheckBox53.Checked = True And uptodateSEEintP(t2, q) <= maxSEE Then willStop += 1

                                    If CheckBox54.Checked = True And q >= numLastItems Then
                                        Dim passed As Boolean = True

                                        ' Theta stability: the current estimate must lie within
                                        ' limitForThetaChange of each of the previous numLastItems
                                        ' - 1 estimates. Example: numLastItems 3 at q = 10
                                        ' compares estimate 10 with estimates 9 and 8.
                                        For j2 As Integer = 2 To numLastItems
                                            If Abs(uptodatethetaintP(t2, q) - uptodatethetaintP(t2, q - j2 + 1)) > limitForThetaChange Then
                                                passed = False
                                            End If
                                        Next

                                        If passed = True Then willStop += 1
                                    End If

                                    If willStop = numTerminationRules Or q = maxLength Or q = m Then
                                        lastItemIndicator(t2) = q
                                    End If

                                    ' With CheckBox43 checked, a finished test is re-estimated by
                                    ' MLE, clamped again, and its TIF and SE recomputed; here the
                                    ' SE is stored without the 9.999 cap.
                                    If lastItemIndicator(t2) = q And CheckBox43.Checked = True Then

                                        '###########  MLE  ##############
                                        p_theta = MLE(uptodateresp, t2, q, uptodatethetaintP(t2, 0))(0)
                                        uptodatethetaintP(t2, q) = p_theta

                                        If CheckBox41.Checked = True Then
                                            If uptodatethetaintP(t2, q) > thetaUpperBound Then uptodatethetaintP(t2, q) = thetaUpperBound
                                            If uptodatethetaintP(t2, q) < thetaLowerBound Then uptodatethetaintP(t2, q) = thetaLowerBound
                                        End If

                                        Dim anotherEstimate_temp() As Single = ComputeTIF_SEE(uptodateresp, t2, q, uptodatethetaintP(t2, q))
                                        uptodateTIFintP(t2, q) = anotherEstimate_temp(0)
                                        uptodateSEEintP(t2, q) = anotherEstimate_temp(1)
                                        If CheckBox95.Checked Then
                                            Dim tmpse() As Single = ComputeTIF_SEE(uptodateresp, t2, q, pastTheta)
                                            uptodateSEEintP_tru(t2, q) = tmpse(0)
                                            uptodateSEEintP_cur(t2, q) = tmpse(1)
                                        End If


                                        '########################################
                                    End If

                                End If

                            End If '### lastItemIdicator(t2 <= 0

                            '### Show timing ###
                        Next

                        ' Runs once per item round, after all examinees in the slot; DoEvents
                        ' keeps the form responsive during long runs.
                        Call timing(q, n)
                        Application.DoEvents()
                    Next

                    TextBox100.AppendText("[" & DateTime.Now & "] Day " & numAdministeredExaminee & ", time slot " & timeSlot & " (" & nSubtotal & " out of " & n & ") administered." & vbCrLf)

                    Application.DoEvents()
                    ' Copy taken after the slot ends, so selection with RadioButton27 sees usage
                    ' only as of the end of the previous slot.
                    countItemUsage_Intentional = countItemUsage.Clone()

                Next t


                ' Copy taken after each day, so selection with RadioButton28 sees usage only up to
                ' the previous day.
                countExceed = countItemUsage.Clone()

                ToolStripProgressBar3.Maximum = n
                ToolStripProgressBar3.Value = nSubtotal

            End While


            Application.DoEvents()
            Dim nExceed As Integer = 0

            ' Methods 2 and 3 update one parameter per item from total usage; method 4 updates one
            ' parameter per item per interval from usage within that interval.
            Select Case exposureControlMethod

                Case 2, 3

                    '## Sympson & Hetter's method
                    Dim k_addition As Integer = 0
                    Dim over As Single = 0.0
                    Dim up_max As Single = 0.0
                    Dim max_none As Single = 0
                    Dim item_max As Integer = 0

                    For item_index As Integer = 1 To m
                        ' Example: n = 1000 and targetExp 0.2 give a limit of 200. An item used
                        ' 250 times gets pp = 200 / 250 * 0.9 = 0.72, so its parameter is
                        ' multiplied by 0.72. Items within the limit keep their parameter; nothing
                        ' is ever raised.
                        If countItemUsage(item_index) > n * targetExp Then
                            k_addition += 1
                            over += countItemUsage(item_index) - n * targetExp
                            Dim pp As Single = CSng(n * targetExp / countItemUsage(item_index) * 0.9)
                            PAS(item_index) = PAS(item_index) * pp
                        End If

                        If up_max < PAS(item_index) Then
                            up_max = PAS(item_index)
                        End If

                        ' Tracks the highest observed exposure rate and its item for the log; on
                        ' ties the first item keeps the place.
                        If max_none < countItemUsage(item_index) / n Then
                            max_none = countItemUsage(item_index) / n
                            item_max = item_index
                        End If
                    Next

                    nExceed += k_addition

                    ' Turns the summed excess into the mean excess relative to the limit. Example:
                    ' two items 50 and 30 over a limit of 200 give 80 / 400 = 0.2, logged as 20%.
                    over = over / (k_addition * (n * targetExp))

                    TextBox100.AppendText("[" & DateTime.Now & "] After iteration " & mI &
                                          ", " & k_addition & " items exceeded the target exposure by " &
                                          Format(over * 100, "0") &
                                          "% on average). Maximum observed exposure rate was " & Format(max_none, "0.000") &
                                          " (Item " & item_max & ")." & vbCrLf)


                    'Write updated item exposure parameter file
                    FileOpen(70, wgs, OpenMode.Output)

                    ' One line per item: ID, tab, parameter, in bank order.
                    For item_index As Integer = 1 To m

                        Dim basic_line As String = itemID(item_index) & vbTab & PAS(item_index)
                        PrintLine(70, basic_line)
                    Next

                    FileClose(70)

                    TextBox100.AppendText("[" & DateTime.Now & "] Item exposure parameter file has been saved (updated) (" & wgs & ")." & vbCrLf)

                Case 4

                    '### Target by location ###
                    TextBox100.AppendText("[" & DateTime.Now & "] After iteration " & mI & ", " & vbCrLf)

                    Dim itemOverexposed As Integer() = New Integer(numInterval_CMM) {}

                    Dim itemOverOver As Single() = New Single(numInterval_CMM) {}

                    Dim max_item_res As Single() = New Single(numInterval_CMM) {}

                    Dim max_item_index As Integer() = New Integer(numInterval_CMM) {}

                    For interval As Integer = 1 To numInterval_CMM

                        For itemIndex As Integer = 1 To m

                            ' Same rule as the global method, but the limit is
                            ' numPerInterval(interval) * targetExp and usage is what was given to
                            ' examinees in that interval.
                            If areaExam(itemIndex, interval) > numPerInterval(interval) * targetExp Then

                                itemOverexposed(interval) += 1
                                itemOverOver(interval) += (areaExam(itemIndex, interval) - numPerInterval(interval) * targetExp)
                                Dim pp As Single = CSng(numPerInterval(interval) * targetExp / areaExam(itemIndex, interval) * 0.9)
                                PAS_CMM(itemIndex, interval) = PAS_CMM(itemIndex, interval) * pp
                            End If

                            If max_item_res(interval) < areaExam(itemIndex, interval) / numPerInterval(interval) Then
                                max_item_res(interval) = areaExam(itemIndex, interval) / numPerInterval(interval)
                                max_item_index(interval) = itemIndex
                            End If

                        Next

                        nExceed += itemOverexposed(interval)


                        itemOverOver(interval) = itemOverOver(interval) / (itemOverexposed(interval) * (numPerInterval(interval) * targetExp))
                        TextBox100.AppendText("(Interval " & interval & ") " & itemOverexposed(interval) & " items exceeded the target exposure by " & Format(itemOverOver(interval) * 100, "0") & "% in average. Maximum observed exposure rate was " & Format(max_item_res(interval), "0.000") & " (Item " & max_item_index(interval) & ")." & vbCrLf)

                    Next

                    FileOpen(70, wgs, OpenMode.Output)

                    ' Header of three comma-joined text box values, followed by one line per item:
                    ' ID then each interval's parameter, tab-separated.
                    Dim head_linA As String = TextBox251.Text & "," & TextBox252.Text & "," & TextBox253.Text
                    PrintLine(70, head_linA)

                    For itemIndex As Integer = 1 To m
                        Dim basic_line As String = itemID(itemIndex)

                        For interval As Integer = 1 To numInterval_CMM
                            basic_line = basic_line & vbTab & PAS_CMM(itemIndex, interval)
                        Next

                        PrintLine(70, basic_line)
                    Next

                    FileClose(70)

                    TextBox100.AppendText("[" & DateTime.Now & "] Item exposure parameter file has been saved (updated) (" & wgs & ")." & vbCrLf)

            End Select


            'Log file
            Dim log_file As String = System.IO.Path.GetDirectoryName(TextBox4.Text) & "\" & System.IO.Path.GetFileNameWithoutExtension(TextBox4.Text) & ".LOG"
            ' Writes the log beside the TextBox4 path with a .LOG extension; it is overwritten
            ' each iteration with the whole TextBox100 text.
            FileOpen(94, log_file, OpenMode.Output)
            PrintLine(94, TextBox100.Text)
            FileClose(94)

        Next

    End Sub

    ''' <summary>
    ''' Each line of the cue file names a syntax file; each one is applied and a full run started in
    ''' turn. A missing file stops the remaining lines. TextBox100 is cleared per entry, so each
    ''' run's log holds only that run.
    ''' </summary>
    Private Sub RunCue(ByVal cue As String)

        FileOpen(85, cue, OpenMode.Input)
        TabControl1.SelectTab(2)

        Dim count As Integer = 0

        While EOF(85) = False

            TextBox100.Clear()
            count += 1
            Dim basic_line As String = LineInput(85)
            Dim dirName As String = System.IO.Path.GetDirectoryName(basic_line.Trim)
            Dim pName As String = System.IO.Path.GetFileName(basic_line.Trim)

            ' Only a bare file name is resolved against the cue file's folder; a line with a
            ' directory is used as written.
            If dirName = "" Then
                dirName = System.IO.Path.GetDirectoryName(cue)
            End If

            pName = dirName & "\" & pName

            If File.Exists(pName) Then

                readinSyntax(pName)

                TextBox100.AppendText("[" & DateTime.Now & "] Syntax file, '" & basic_line & "' " & " has been loaded." & vbCrLf)

                Button1.Text = "'" & System.IO.Path.GetFileName(pName) & "' is being processed"
                Call MainRun()

            Else

                Dim message As String = basic_line & " does not exist. Process aborted."
                MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                Button1.Text = "Run Simulation"
                FileClose(85)
                Exit Sub
            End If

        End While

        Button1.Text = "Run Simulation"

        FileClose(85)

    End Sub


    ''' <summary>
    ''' Reads a syntax file (.scs): one name=value a line, blank lines skipped. The names examinee,
    ''' item, content and pretest load that data file through the program's own loaders; any other
    ''' name is a control's Name: a TextBox takes the value as its Text, a CheckBox or RadioButton
    ''' True or False. A relative path is taken from the syntax file's folder. An unknown name, a
    ''' bad value or an unreadable file sets syntaxError.
    ''' </summary>
    Private Sub readinSyntax(ByVal scs As String)
        ' Path.Combine returns value unchanged when it is already rooted, so absolute paths pass
        ' through and relative ones resolve against this folder.
        Dim folder As String = System.IO.Path.GetDirectoryName(scs)
        Try
            For Each syntaxLine As String In File.ReadAllLines(scs)
                If syntaxLine.Trim = "" Then Continue For
                ' A non-blank line without "=" makes IndexOf return -1 and Substring throw, so the
                ' catch sets syntaxError and the rest of the file is skipped.
                Dim sep As Integer = syntaxLine.IndexOf("=")
                Dim name As String = syntaxLine.Substring(0, sep).Trim
                Dim value As String = syntaxLine.Substring(sep + 1).Trim
                Select Case name.ToLower
                    Case "examinee"
                        Dim wge As String = System.IO.Path.Combine(folder, value)
                        readinability(wge)
                        TextBox100.AppendText("[" & DateTime.Now & "] Examinee file, '" & wge & "' has been loaded." & vbNewLine)
                    Case "item"
                        readinitem(System.IO.Path.Combine(folder, value))
                    Case "content"
                        ReadinContentBalancing(System.IO.Path.Combine(folder, value))
                    Case "pretest"
                        ReadinPreitem(System.IO.Path.Combine(folder, value))
                    Case Else
                        ' Controls.Find with True searches nested containers, so controls inside
                        ' tabs and group boxes are reached. An unmatched name throws on index 0
                        ' and, like any exception, ends the read at that line. CBool accepts
                        ' "True", "False" and numeric text.
                        Dim target As Control = Me.Controls.Find(name, True)(0)
                        If TypeOf target Is TextBox Then
                            target.Text = value
                        ElseIf TypeOf target Is CheckBox Then
                            CType(target, CheckBox).Checked = CBool(value)
                        ElseIf TypeOf target Is RadioButton Then
                            CType(target, RadioButton).Checked = CBool(value)
                        Else
                            syntaxError = True
                        End If
                End Select
            Next
        Catch ex As Exception
            FileClose(1)
            syntaxError = True
        End Try
    End Sub

    ''' <summary>
    ''' Paired with ProcessingModeOff: a run disables the tab control and menu, and every exit path
    ''' of DeriveExpParam shown here calls ProcessingModeOff to re-enable them.
    ''' </summary>
    Public Sub ProcessingModeOn()
        TabControl1.Enabled = False
        ToolStripStatusLabel15.Text = "Processing"
        TabControl1.Enabled = False
        MenuStrip1.Enabled = False

    End Sub

    ''' <summary>
    ''' Also resets the progress bar and status label, so it can be called after a normal finish or
    ''' an abort.
    ''' </summary>
    Public Sub ProcessingModeOff()

        TabControl1.Enabled = True
        ToolStripProgressBar3.Value = 0
        ToolStripStatusLabel18.Image = My.Resources.blank
        ToolStripStatusLabel15.Text = "Ready"
        TabControl1.Enabled = True
        MenuStrip1.Enabled = True
        TabControl1.Enabled = True
        MenuStrip1.Enabled = True
        Label27.Enabled = True
        TextBox100.Enabled = True

    End Sub

    ''' <summary>
    ''' One handler serves all four radio buttons, so the inputs are re-enabled whichever of them
    ''' changes; RadioButton44 and RadioButton45 share the final branch.
    ''' </summary>
    Private Sub RadioButton43_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton43.CheckedChanged, RadioButton45.CheckedChanged, RadioButton44.CheckedChanged, RadioButton46.CheckedChanged

        If RadioButton43.Checked = True Then
            'Fixed theta
            Label30.Enabled = False
            Label31.Enabled = False
            TextBox43.Enabled = False
            TextBox44.Enabled = False
            Label24.Enabled = False
            Label25.Enabled = False

            TextBox461.Enabled = False
            TextBox462.Enabled = False

            ' Choosing a fixed theta also turns on CheckBox41, so estimates are clamped to the
            ' theta bounds.
            CheckBox41.Checked = True

        ElseIf RadioButton46.Checked = True Then
            '### Simulated esteems ###
            Label30.Enabled = False
            Label31.Enabled = False
            TextBox43.Enabled = False
            TextBox44.Enabled = False
            Label24.Enabled = True
            Label25.Enabled = True

            TextBox461.Enabled = True
            TextBox462.Enabled = True

        Else
            Label30.Enabled = True
            Label31.Enabled = True
            TextBox43.Enabled = True
            TextBox44.Enabled = True
            Label24.Enabled = False
            Label25.Enabled = False

            TextBox461.Enabled = False
            TextBox462.Enabled = False

        End If

    End Sub


    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' FileName is cleared so no earlier choice is shown. The chosen content file is loaded by
    ''' ReadinContentBalancing, the same loader the "content" syntax entry uses.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click

        OpenFileDialog8.Filter = "SimulCAT Content Files (*.scc)|*.scc|All Files (*.*)|*.*"
        OpenFileDialog8.FileName = ""
        If OpenFileDialog8.ShowDialog() = Windows.Forms.DialogResult.OK Then

            If OpenFileDialog8.FileName.Length > 0 Then ReadinContentBalancing(OpenFileDialog8.FileName)

        End If

    End Sub
End Class
