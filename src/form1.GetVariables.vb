' Copies the settings on the simulation window into shared fields that a run reads, and picks a
' content area for the next item under content balancing. GetVariables reads the controls in a
' fixed order: test design, exposure control, item-use update, content balancing, starting theta,
' estimation, test length, administration, replications, DIF data, seed and item pocket size. Most
' bad inputs set getVariableError, show a message box and leave at once, so fields after that
' point keep their old values. ReadInInitialTheta and ReadInExpParam fill arrays from files on the
' file numbers that the caller's Catch blocks close. DetermineContentArea relies on
' contentBalancingMethod having been set here first.
Imports System.Math
Imports System.IO
Imports System.Media
Imports System.Web.UI.DataVisualization.Charting
Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the content code for the next item given by examinee i, where j is a count of items
    ''' used for that examinee; it returns 0 unless contentBalancingMethod is 2 or 3.
    ''' </summary>
    Private Function DetermineContentArea(ByVal itemadministered As Boolean(,), ByVal i As Integer, ByVal j As Integer)
        Dim selectedContent As Integer = 0

        Select Case contentBalancingMethod

            Case 2 '  **************^^^^^^^^^^^^^^Content-Specific CAT^^^^^^^^^^^^^^^^^^^^^^^^^

                ' contentScript has two rows, so for columns 0..N its Length is 2*(N+1) and this
                ' gives N, the number of scripted positions, for example 4 when declared (1, 4).
                Dim ncontent As Integer = (contentScript.Length - 2) / 2
                Dim k As Integer = 0
                ' Cycles through the script by the remainder of j divided by ncontent: with 4
                ' positions, j = 6 gives k = 2 and j = 8 gives k = 0.
                Math.DivRem(j, ncontent, k)

                ' A remainder of 0 means j is a multiple of ncontent, which maps to the final
                ' column because the script columns start at 1.
                If k = 0 Then    'the last item in the content screen
                    k = ncontent
                End If

                ' Row 1 of contentScript holds the content code to give at each scripted position.
                selectedContent = contentScript(1, k)

            Case 3  ' **************^^^^^^^^^^^^^^^^^^^^^^^^^Content-Spefitic Blueprint^^^^^^^^^^^^^^^^^^^^^^^^^^^^
                ' look for a content area whose share of administered items is still below the blueprint
                Dim propContentBoard(1, contentPercent.Length / 2 - 1) As Single
                Dim totalprop As Single = 0
                Dim isContentFound As Boolean

                ' Sums the blueprint weights in row 1 over columns 1..K, where K is
                ' contentPercent.Length / 2 - 1, the number of content areas.
                For itemIndex As Integer = 1 To contentPercent.Length / 2 - 1
                    totalprop += contentPercent(1, itemIndex)
                Next

                ' Turns the weights into shares of 1, so weights 30, 50, 20 become 0.3, 0.5, 0.2
                ' no matter what scale they were entered on.
                For itemIndex As Integer = 1 To contentPercent.Length / 2 - 1
                    propContentBoard(1, itemIndex) = contentPercent(1, itemIndex) / totalprop
                Next

                Dim itemAdministedContent(contentPercent.Length / 2 - 1) ' record the # of items already administered belonging to each content area

                ' identifier the number of administered items for each content area
                For adminIndex As Integer = 1 To M
                    ' Counts only items this examinee has already taken. Each one is credited to
                    ' the first area whose code in row 0 matches its content code
                    ' cont(adminIndex).
                    If itemadministered(i, adminIndex) = True Then
                        For itemIndex As Integer = 1 To contentPercent.Length / 2 - 1
                            If contentPercent(0, itemIndex) = cont(adminIndex) Then
                                itemAdministedContent(itemIndex) += 1
                                Exit For
                            End If
                        Next

                    End If
                Next

                ' Needs to determine a content area to administer next.
                isContentFound = False
                ' Keeps drawing areas at random until one is found whose share of the j items so
                ' far is below its blueprint share.
                While isContentFound = False
                    'First pick a target content area at random
                    Dim TargetContentAreaNum As Integer = Math.Ceiling(Rnd() * (contentPercent.Length / 2 - 1))
                    If TargetContentAreaNum = 0 Then
                        TargetContentAreaNum = 1
                    End If
                    'determinte whether the proportion of already-administered items in this target content area deviates from the blueprint. If yes, this is the content area to be used
                    Dim adminProp As Single = itemAdministedContent(TargetContentAreaNum) / j
                    If adminProp < propContentBoard(1, TargetContentAreaNum) Then
                        ' Returns the area's content code from row 0, not its column index.
                        selectedContent = contentPercent(0, TargetContentAreaNum)
                        isContentFound = True
                    End If

                End While
        End Select

        Return selectedContent

    End Function

    'this function "loads" the file content for the global variables
    Sub GetVariables()
        ' Starts cleared so that callers can tell whether this pass failed. Every failure below
        ' sets it to True.
        getVariableError = False        'set a global flag for errors during loading the variables

        ' Names are not case-sensitive in VB, so n and m are the same fields as N and M used
        ' elsewhere, the examinee and item counts.
        If n <= 0 Or m <= 0 Then
            getVariableError = True
            MessageBox.Show("The number of Examinees/Items must be more than 1. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If CheckBox5.Checked = True Then
            ' 1.702 is the usual scaling constant that makes the logistic curve close to the
            ' normal ogive; 1 leaves the logistic metric unscaled.
            D = 1.702
        Else
            D = 1
        End If

        'test design principle
        itemSelectionMethod = 0
        ' Each checked option overwrites itemSelectionMethod, so if more than one were checked,
        ' the one tested last would win.
        If RadioButton11.Checked = True Then itemSelectionMethod = 1
        If RadioButton13.Checked = True Then
            itemSelectionMethod = 2

            ' The strata count is read only for method 2. A bad value stops the whole load.
            Try
                nStrata = CType(TextBox14.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input (# of strata). Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

        End If
        If RadioButton14.Checked = True Then itemSelectionMethod = 3
        If RadioButton15.Checked = True Then itemSelectionMethod = 4
        If RadioButton16.Checked = True Then itemSelectionMethod = 5
        If RadioButton17.Checked = True Then itemSelectionMethod = 6
        If RadioButton18.Checked = True Then
            ' The KLI constant is parsed before method 7 is set, so a parse failure leaves
            ' itemSelectionMethod at its earlier value.
            Try
                c_KLI = CType(TextBox15.Text, Single)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input (KLI constant). Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
            itemSelectionMethod = 7
        End If

        If RadioButton19.Checked = True Then itemSelectionMethod = 8
        If RadioButton191.Checked = True Then
            itemSelectionMethod = 9

            ' Unlike the other inputs, bad EBI values do not abort the load. Each is reset to its
            ' default of 0.5, 1 or 2 and written back into the box so that the window shows the
            ' value actually used.
            If IsNumeric(TextBox24.Text) = True Then
                ebi_p = CType(TextBox24.Text, Single)
            Else
                TextBox24.Text = 0.5
                ebi_p = CType(TextBox24.Text, Single)
                MessageBox.Show("Invalid input for EBI parameters! Changed to the default value.")
            End If

            If IsNumeric(TextBox25.Text) = True Then
                ebi_s = CType(TextBox25.Text, Single)
            Else
                TextBox25.Text = 1
                ebi_s = CType(TextBox25.Text, Single)
                MessageBox.Show("Invalid input for EBI parameters! Changed to the default value.")
            End If

            If IsNumeric(TextBox26.Text) = True Then
                ebi_cap = CType(TextBox26.Text, Single)
            Else
                TextBox26.Text = 2
                ebi_cap = CType(TextBox26.Text, Single)
                MessageBox.Show("Invalid input for EBI parameters! Changed to the default value.")
            End If

        End If
        If RadioButton151.Checked = True Then itemSelectionMethod = 10

        'exposure control
        exposureControlMethod = 0
        If RadioButton21.Checked = True Then
            exposureControlMethod = 1

            ' Defaults to one candidate before parsing, although a parse failure aborts the load
            ' anyway.
            numCandidates = 1
            Try
                numCandidates = CType(TextBox211.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

        End If

        ' Methods 2 to 4 need both RadioButton22 and one of its sub-options, 23, 24 or 25. The CMM
        ' choice, 25, also decides the file layout in ReadInExpParam.
        If RadioButton22.Checked = True And RadioButton23.Checked = True Then exposureControlMethod = 2
        If RadioButton22.Checked = True And RadioButton24.Checked = True Then exposureControlMethod = 3
        If RadioButton22.Checked = True And RadioButton25.Checked = True Then exposureControlMethod = 4       ' CMM Method

        If RadioButton201.Checked = True Then
            Try
                exposureControlMethod = 5
                targetExp = CType(TextBox23.Text, Single)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        ' Methods 6 and 7 pair RadioButton202 with the test-length choice that is read later,
        ' fixed length (51) or variable length (52).
        If RadioButton202.Checked = True And RadioButton51.Checked = True Then exposureControlMethod = 6
        If RadioButton202.Checked = True And RadioButton52.Checked = True Then exposureControlMethod = 7


        ' For methods 2 to 4, the exposure parameters either come from a file (RadioButton221) or
        ' from the iteration count and target rate read in the Else branch.
        If exposureControlMethod = 2 Or exposureControlMethod = 3 Or exposureControlMethod = 4 Then

            If RadioButton221.Checked = True Then

                Try
                    ReadInExpParam(TextBox19.Text)
                Catch ex As Exception
                    ' Closes file number 28 in case ReadInExpParam failed after opening it, so the
                    ' number is free for the next attempt.
                    FileClose(28)
                    getVariableError = True
                    MessageBox.Show("Invalid Item Exposure Parameter Input (or issues with the data file). Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

            Else

                Try
                    maxIteration = CType(TextBox22.Text, Integer)
                    targetExp = CType(TextBox20.Text, Single)

                    ' The interval count and bounds are read from the boxes only when they are not
                    ' taken from the first line of a file.
                    If RadioButton25.Checked = True Then
                        numInterval_CMM = CType(TextBox251.Text, Integer)
                        lBound_CMM = CType(TextBox252.Text, Single)
                        uBound_CMM = CType(TextBox253.Text, Single)
                    End If

                Catch ex As Exception
                    getVariableError = True
                    MessageBox.Show("Invalid Item Exposure Parameter Input (or issues with the data file). Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

            End If

        End If

        'item use information update method
        itemUseUpdateType = 0
        If RadioButton26.Checked = True Then itemUseUpdateType = 1
        If RadioButton27.Checked = True Then itemUseUpdateType = 2
        If RadioButton28.Checked = True Then itemUseUpdateType = 3

        Try
            ' A value of 0 leaves item retirement off unless CheckBox23 supplies a criterion.
            retireCriterion = 0
            If CheckBox23.Checked = True Then retireCriterion = CType(TextBox21.Text, Single)

        Catch ex As Exception
            getVariableError = True
            MessageBox.Show("Invalid input. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        contentBalancingMethod = 0  ' 0 = no balancing, 1 = minimize, 2 = content-specific, 3 = content-blueprint
        If RadioButton31.Checked = True Then contentBalancingMethod = 1
        If RadioButton32.Checked = True Then
            contentBalancingMethod = 2
        End If
        If RadioButton33.Checked = True Then
            contentBalancingMethod = 3
        End If

        'starting theta information
        If RadioButton41.Checked = True Then

            Try
                ' Each setting is zeroed before parsing, so on failure it holds 0 rather than a
                ' value from an earlier run.
                initialTheta = 0
                initialTheta = CType(TextBox40.Text, Single)

            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the fixed initial theta value. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If RadioButton42.Checked = True Then

            Try
                initialTheta = 0
                initialThetaLower = 0
                initialThetaUpper = 0
                ' For a range start, only the two bounds are stored; initialTheta stays 0.
                initialThetaLower = CType(TextBox41.Text, Single)
                initialThetaUpper = CType(TextBox42.Text, Single)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the initial theta range. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If RadioButton47.Checked = True Then ' read in from a file
            Try
                ' A successful read is logged with a timestamp in the run log box TextBox100.
                ReadInInitialTheta(TextBox49.Text)

                TextBox100.AppendText("[" & DateTime.Now & "] Initial theta value has been loaded from " + TextBox49.Text & ".")

            Catch ex As Exception
                ' Closes file number 2 in case ReadInInitialTheta failed partway, for example on a
                ' file with fewer than n lines.
                FileClose(2)
                getVariableError = True
                MessageBox.Show("Errors occured during loading the initial theta data from the file. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        'theta estimation method
        estimationMethod = 0
        ' estimationMethod is also tested against the raw value 12 below, in addition to the named
        ' methods.
        If RadioButton43.Checked = True Then estimationMethod = EST_METHOD.ML
        If RadioButton46.Checked = True Then estimationMethod = EST_METHOD.MLF
        If RadioButton44.Checked = True Then estimationMethod = EST_METHOD.MAP
        If RadioButton45.Checked = True Then estimationMethod = EST_METHOD.EAP

        If estimationMethod = EST_METHOD.MLF Or estimationMethod = 12 Then
            Try
                ' The fences start at -3.5 and 3.5, but a parse failure aborts, so these values
                ' only last until the boxes are read.
                fence_low = -3.5
                fence_up = 3.5
                fence_low = CType(TextBox461.Text, Single)
                fence_up = CType(TextBox462.Text, Single)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the upper and/or lower fences. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try

        End If

        If estimationMethod = EST_METHOD.MAP Or estimationMethod = EST_METHOD.EAP Then
            Try
                ' The mean and SD of the normal distribution are used by both MAP and EAP. They
                ' default to 0 and 1 before parsing.
                pMean = 0
                pSD = 1
                pMean = CType(TextBox43.Text, Single)
                pSD = CType(TextBox44.Text, Single)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the posterior mean/SD. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If CheckBox41.Checked = True Then
            Try
                thetaLowerBound = 0
                thetaUpperBound = 0
                thetaLowerBound = CType(TextBox45.Text, Single)
                thetaUpperBound = CType(TextBox46.Text, Single)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the bound of the theta estimates. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If CheckBox42.Checked = True Then
            Try
                estimateJump = 0
                estimateJump = CType(TextBox47.Text, Single)
                ' estimateJumpEnd is left unchanged when parsing estimateJump fails first.
                estimateJumpEnd = CType(TextBox48.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the limit in theta estimate jump. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If RadioButton2.Checked = True Then
            Try
                preLength = 0
                preLength = CType(TextBox12.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the number of precalibrated items to administer. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If RadioButton51.Checked = True Then
            Try
                fixedLength = 0
                fixedLength = CType(TextBox51.Text, Integer)
                ' With a fixed length, projectedLength is simply that length.
                projectedLength = fixedLength
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the fixed test length. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If RadioButton52.Checked = True Then
            Try
                maxLength = 0
                minLength = 0
                maxSEE = 0
                numLastItems = 0
                limitForThetaChange = 0
                ' A rule that is not checked keeps 0. numTerminationRules counts how many stopping
                ' rules are active.
                numTerminationRules = 0
                If CheckBox51.Checked = True Then
                    minLength = CType(TextBox52.Text, Integer)
                    numTerminationRules += 1
                End If
                If CheckBox52.Checked = True Then
                    maxLength = CType(TextBox53.Text, Integer)
                    numTerminationRules += 1
                End If
                If CheckBox53.Checked = True Then
                    maxSEE = CType(TextBox54.Text, Single)
                    numTerminationRules += 1
                End If
                If CheckBox54.Checked = True Then
                    limitForThetaChange = CType(TextBox55.Text, Single)
                    numLastItems = CType(TextBox56.Text, Integer)
                    numTerminationRules += 1
                End If
                ' A separate projected length is read only when item selection method 2 (strata,
                ' RadioButton13) or 8 (RadioButton19) is chosen.
                If RadioButton13.Checked = True Or RadioButton19.Checked = True Then projectedLength = CType(TextBox57.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the test length options. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        Try
            nPerSlot = 0
            numSlotPerDay = 0
            ' Blank boxes are filled with 0 per slot and 1 slot per day and written back before
            ' parsing.
            If TextBox61.Text = "" Then TextBox61.Text = "0"
            If TextBox62.Text = "" Then TextBox62.Text = "1"

            nPerSlot = CType(TextBox61.Text, Integer)
            numSlotPerDay = CType(TextBox62.Text, Integer)

        Catch ex As Exception
            getVariableError = True
            MessageBox.Show("Invalid input for the test administation options. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If CheckBox3.Checked = True Then
            Try
                numReps = 0
                numReps = CType(TextBox3.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input for the replication options. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If CheckBox4.Checked = True Then
            Try
                ' ReadInDIF runs first. The DIF group count is read only if the file loads.
                ReadInDIF(TextBox16.Text)

                If CheckBox401.Checked = True Then
                    nDIFgroup = CType(TextBox401.Text, Integer)
                End If

            Catch ex As Exception
                FileClose(2)
                getVariableError = True
                MessageBox.Show("Errors occured during loading the DIF/drift item data. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

        If RadioButton2.Checked = True Then
            ' This check sets the flag but, unlike the others, does not leave the Sub, so the seed
            ' and pocket size are still read afterward.
            If preLength < 1 Or preM < 1 Then
                getVariableError = True
                MessageBox.Show("Invalid input for precalibrated item administration. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If


        If CheckBox7.Checked = True Then
            Try
                seedValue = CType(TextBox18.Text, Double)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Incorrect SEED value. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        Else
            ' With no seed given, one is made from the clock and Rnd() and written back to
            ' TextBox18, so a run can be repeated by checking CheckBox7 with that value.
            seedValue = CInt(DateTime.Now.Ticks Mod Integer.MaxValue)
            seedValue = Math.Ceiling(seedValue * Rnd() * 1000)
            TextBox18.Text = seedValue
        End If

        ' Gives one stratum entry per item, indexes 1..M, with index 0 unused, cleared on every
        ' load.
        ReDim stratum(M)

        If RadioButton81.Checked = False Then
            Try
                ' The pocket size is read whenever RadioButton81 is not the selected option.
                ipsize = CType(TextBox11.Text, Integer)
            Catch ex As Exception
                getVariableError = True
                MessageBox.Show("Invalid input (item pocket size). Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Reads one tab-separated line per examinee, keeping the second field as that examinee's
    ''' starting theta and ignoring the first.
    ''' </summary>
    Private Sub ReadInInitialTheta(ByVal wge As String)
        ' Sized n so that examinees can be indexed 1..n.
        ReDim initialThetaFromFile(n)
        FileOpen(2, wge, OpenMode.Input)

        For analysisIndex = 1 To n
            ' LineInput raises an error past the end of the file. The caller then closes file 2
            ' and aborts.
            Dim origline As String = LineInput(2)
            'Split the line
            Dim splitLine As String() = origline.Split(vbTab)
            initialThetaFromFile(analysisIndex) = splitLine(1)
        Next

        FileClose(2)

    End Sub

    ''' <summary>
    ''' Fills the exposure parameters from file number 28, the same number the caller closes when an
    ''' error occurs.
    ''' </summary>
    Private Sub ReadInExpParam(ByVal SCE As String)
        If RadioButton25.Checked = True Then
            FileOpen(28, SCE, OpenMode.Input)
            'CMM Item Exposure Control Method - read in parameters
            Dim origline As String = LineInput(28)
            Dim splitLine As String() = origline.Split(",")
            numInterval_CMM = CType(splitLine(0), Integer)
            lBound_CMM = CType(splitLine(1), Single)
            uBound_CMM = CType(splitLine(2), Single)

            ' Sized from the header so that items 1..M and intervals 1..numInterval_CMM can be
            ' indexed directly.
            ReDim PAS_CMM(M, numInterval_CMM)

            For itemIndex = 1 To m
                Dim origlineItem As String = LineInput(28)
                Dim splitLineItem As String() = origlineItem.Split(vbTab)
                For intervalIndex = 1 To numInterval_CMM
                    ' Field 0 of each item line is skipped; fields 1..numInterval_CMM hold that
                    ' item's per-interval values.
                    PAS_CMM(itemIndex, intervalIndex) = CType(splitLineItem(intervalIndex), Single)
                Next
            Next
            FileClose(28)
        Else
            'fixed item exposure parameter
            ReDim PAS(M)
            FileOpen(28, SCE, OpenMode.Input)

            For analysisIndex = 1 To M
                Dim origline As String = LineInput(28)
                'Split the line
                Dim splitLine As String() = origline.Split(vbTab)
                ' In the fixed layout, each of the M lines carries one value in its second
                ' tab-separated field.
                PAS(analysisIndex) = CType(splitLine(1), Single)
            Next

            FileClose(28)
        End If

    End Sub


End Class
