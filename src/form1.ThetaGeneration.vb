' Generates simulated examinee abilities (theta) into a grid, loads per-item parameter files, and
' supplies the statistics and random-number helpers they use. Generating starts at Button5_Click,
' which wraps GenTheta and ComputeDescriptTheta between ProcessingModeOn and ProcessingModeOff.
' GenTheta validates the examinee count and two distribution parameters typed into TextBox9 and
' TextBox8, draws one value per examinee from uniform, normal (random_norm) or beta (random_beta)
' draws, and adds one grid row each. The radio-button and combo-box handlers relabel and clear
' those inputs to match the chosen distribution or model. Form-level state shared across these
' methods includes n, m, nDim, model, D, the dif_ arrays and time_started, which timing reads.
Imports System.io

Partial Public Class form1
    Inherits System.Windows.Forms.Form

#Region "Global Constant variables and  declearation"

    'timing

#End Region

    ''' <summary>
    ''' Reads exactly m lines from the file and fills dif_model, dif_cate and column 1 of dif_a,
    ''' dif_b and dif_c for items 1 to m. m and model(i) must already be set. Which parameter fields
    ''' are read depends on model(i), not on the model text read from the file. Rows whose model is
    ''' not 1PLM, 2PLM or 3PLM get no parameters.
    ''' </summary>
    Private Sub ReadInDIF(ByVal wgi As String)
        Dim Temp(m) As String
        Dim key As Boolean

        key = False

        ' Only trailing spaces are removed, and the path must be at least four characters long for
        ' the Substring call. Because the text is lower-cased, "items.WGIX" yields "wgix" and sets
        ' key, while "items.wgi" yields ".wgi" and leaves key False.
        wgi = wgi.TrimEnd(" ")
        Dim sChk As String = wgi.ToLower.Substring(wgi.Length - 4, 4)
        Select Case sChk
            Case "wgix" : key = True
        End Select

        Dim i As Integer
        ' File number 2 is fixed. If the file has fewer than m lines, LineInput fails at end of
        ' file.
        FileOpen(2, wgi, OpenMode.Input)
        For i = 1 To m
            ' The two extra tabs make Split produce trailing empty fields, so short lines still
            ' have indexes a little past their last real value.
            Temp(i) = LineInput(2) + vbTab + vbTab
        Next i
        FileClose(2)

        ' ReDim discards any previously loaded values. Index 0 of the first dimension stays unused
        ' because the loops start at 1.
        ReDim dif_b(m, 10), dif_a(m, 10), dif_c(m, 10), dif_model(m), dif_cate(m)

        For i = 1 To m
            Dim MyData() As String
            MyData = Temp(i).Split(vbTab)
            ' A wgix line has one extra leading field, so every field index is one higher than in
            ' the plain layout. Model and category are fields 2 and 3 instead of 1 and 2.
            If key Then
                dif_model(i) = MyData(2).ToUpper
                dif_cate(i) = MyData(3).ToUpper
            Else
                dif_model(i) = MyData(1).ToUpper
                dif_cate(i) = MyData(2).ToUpper
            End If

            ' For 1PLM, a is fixed at 1 and c at 0, and only b is read. For example, the plain
            ' line "7<TAB>1PLM<TAB>X<TAB>0.5" gives b = 0.5 from field 3.
            If model(i).ToUpper = "1PLM" Then
                If key Then
                    dif_a(i, 1) = 1
                    dif_b(i, 1) = MyData(4)
                    dif_c(i, 1) = 0
                Else
                    dif_a(i, 1) = 1
                    dif_b(i, 1) = MyData(3)
                    dif_c(i, 1) = 0
                End If
            End If

            If model(i).ToUpper = "2PLM" Then
                If key Then
                    dif_a(i, 1) = MyData(4)
                    dif_b(i, 1) = MyData(5)
                    dif_c(i, 1) = 0
                Else
                    dif_a(i, 1) = MyData(3)
                    dif_b(i, 1) = MyData(4)
                    dif_c(i, 1) = 0
                End If
            End If

            ' For 3PLM all three values are read from consecutive fields: 3, 4 and 5 in the plain
            ' layout, or 4, 5 and 6 for wgix.
            If model(i).ToUpper = "3PLM" Then
                If key Then
                    dif_a(i, 1) = MyData(4)
                    dif_b(i, 1) = MyData(5)
                    dif_c(i, 1) = MyData(6)
                Else
                    dif_a(i, 1) = MyData(3)
                    dif_b(i, 1) = MyData(4)
                    dif_c(i, 1) = MyData(5)
                End If
            End If

        Next i

        TextBox100.AppendText("[" & (Date.Now) & "] DIF/drift item data file, '" & wgi & "' has been loaded." & vbCrLf)
        TextBox100.AppendText("[" & (Date.Now) & "] " & m & " DIF/drift items were loaded." & vbCrLf)

        ' The summary runs only after every row has been parsed, so it sees the complete set of
        ' arrays.
        ComputeItemSummary()

    End Sub


    Private Sub form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "[Vm~] SimulCAT "


        ' D takes 1.702 or 1 from the checkbox state at load time only.
        If CheckBox5.Checked Then D = 1.702 Else D = 1


        Me.Font = New System.Drawing.Font(Me.Font.FontFamily, 8.25F)


        ToolTip1.SetToolTip(TextBox_n, "Enter between 1 and 1,000,000,000.")
        ToolTip2.SetToolTip(ThetaGrid, "To delete a examinee (row), select a row and double click the right mouse button")

        GroupBox16.Enabled = True

    End Sub

    ''' <summary>
    ''' Each of the three distribution radio buttons relabels the two shared inputs and clears them.
    ''' GenTheta reads TextBox9 as the first parameter and TextBox8 as the second, so a value typed
    ''' for one distribution is never silently reused as a parameter of another.
    ''' </summary>
    Private Sub RadioButton6_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton6.CheckedChanged
        If RadioButton6.Checked Then
            Label13.Text = "Mean"
            Label12.Text = "SD"
            TextBox9.Text = ""
            TextBox8.Text = ""
        End If
    End Sub

    Private Sub RadioButton5_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton5.CheckedChanged
        If RadioButton5.Checked Then
            Label13.Text = "Min"
            Label12.Text = "Max"
            TextBox9.Text = ""
            TextBox8.Text = ""
        End If
    End Sub

    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
        If RadioButton4.Checked Then
            Label13.Text = "a"
            Label12.Text = "b"
            TextBox9.Text = ""
            TextBox8.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' GenTheta can return early on invalid input, but ComputeDescriptTheta and ProcessingModeOff
    ''' still run afterwards, which restores the processing state.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ProcessingModeOn()
        GenTheta()
        ComputeDescriptTheta()
        ProcessingModeOff()
    End Sub

    ''' <summary>
    ''' fLowerBound(j) and fUpperBound(j) hold the first and second parameter of dimension j. Only
    ''' slot 1 is filled here, and index 0 is unused.
    ''' </summary>
    Sub GenTheta()
        Dim range As Single
        Dim fLowerBound(5) As Single
        Dim fUpperBound(5) As Single

        Dim aryDist As Boolean
        Dim aryStr(3) As String

        Try
            ' Accepted range is 1 to 99,999,999. The upper bound is checked as a Double first, so
            ' a count too large for an Integer is refused here rather than overflowing. Error 13,
            ' a type mismatch from non-numeric text, is caught as "not specified".
            If CDbl(TextBox_n.Text) > 99999999 OrElse CInt(TextBox_n.Text) <= 0 Then
                MessageBox.Show("The number of examinees should be between 1 and 99,999,999", "ERROR")
                Exit Sub
            End If
            n = CInt(TextBox_n.Text)
        Catch ex As Exception When Err.Number = 13
            MessageBox.Show("Please specify the number of examinees first", "Error")
            Exit Sub
        End Try

        ' With nDim fixed at 1, the extra-dimension loop below does not run, and the multi-column
        ' layout has just ID and θ1.
        nDim = 1

        Try

        Catch ex As Exception
            MessageBox.Show("The system resource on your machine is not sufficient to process the number of examinees/items. Please reduce the number of examinees/items or try to run the process on another machine with more available system resource.", "WARNING")
            TabControl1.Enabled = True
            Exit Sub
        End Try

        ' For the uniform choice the inputs are min and max. A negative range is rejected, but a
        ' zero range is accepted and gives every examinee the same value.
        If RadioButton5.Checked Then
            Try
                fLowerBound(1) = CSng(TextBox9.Text)
                fUpperBound(1) = CSng(TextBox8.Text)
                range = fUpperBound(1) - fLowerBound(1)
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("Please check minimum and maximum of the range", "Error")
                Exit Sub
            End Try

            If range < 0 Then
                MessageBox.Show("Check the minimum and maximum of the range", "Error")
                Exit Sub
            End If
        End If

        If RadioButton6.Checked Then
            Try
                fLowerBound(1) = CSng(TextBox9.Text)
                fUpperBound(1) = CSng(TextBox8.Text)
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("Please check the mean and the standard deviation", "Error")
                Exit Sub
            End Try
        End If

        ' For the beta choice both shape parameters must be strictly positive before sampling.
        If RadioButton4.Checked Then
            Try
                fLowerBound(1) = CSng(TextBox9.Text)
                fUpperBound(1) = CSng(TextBox8.Text)
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("Please check the shape parameters; a and b", "Error")
                Exit Sub
            End Try

            If fLowerBound(1) <= 0 Or fUpperBound(1) <= 0 Then
                MessageBox.Show("Shape parameters, a and b, must be greater than ZERO", "Error")
                Exit Sub
            End If
        End If

        MenuStrip1.Enabled = False
        ThetaGrid.Enabled = True

        ' time_started is the reference point that timing subtracts from to show elapsed time.
        time_started = Now

        ToolStripStatusLabel18.Image = My.Resources.Resources.green_spoide
        ToolStripStatusLabel15.Text = "Processing"
        ToolStripProgressBar3.Minimum = 0
        ' The progress bar runs from 0 to n, but it is only advanced every 5000 rows.
        ToolStripProgressBar3.Maximum = n

        ThetaGrid.Columns.Clear()
        ThetaGrid.Columns.Add("ID", "ID")

        If CheckBox41.Checked Then
            For i As Integer = 1 To nDim
                Dim sID As String = "theta_" & i
                Dim sTHETA As String = ChrW(&H3B8).ToString & i
                ThetaGrid.Columns.Add(sID, sTHETA)
            Next
            ThetaGrid.AutoResizeColumns()
        Else
            ' The single theta column is headed by the Greek letter theta and takes all grid width
            ' left after the 80-pixel ID column.
            ThetaGrid.Columns.Add("theta_1", ChrW(&H3B8).ToString)
            ThetaGrid.Columns(0).Width = 80
            ThetaGrid.Columns(1).Width = ThetaGrid.Width - ThetaGrid.Columns(0).Width
        End If
        ThetaGrid.RowHeadersVisible = False

        For i As Integer = 1 To n

            ' The row array holds the ID at index 0 and theta at index 1. With CheckBox41 checked,
            ' ReDim resizes it to nDim + 1 slots, which is the same size while nDim is 1.
            Dim aryT() As String = New String(1) {}
            If CheckBox41.Checked Then
                ReDim aryT(nDim)
            End If

            If RadioButton5.Checked Then
                aryT(0) = CStr(i)
                ' Rnd returns a value in [0, 1), so results fall in [min, max). With min -3 and
                ' max 3, range is 6, and a draw of 0.25 gives -1.5, stored as "-1.500".
                aryT(1) = Format((range * Rnd() + fLowerBound(1)), "0.000")
            End If

            If RadioButton6.Checked Then
                aryT(0) = CStr(i)
                ' A standard normal draw is scaled by the SD in TextBox8 and shifted by the mean
                ' in TextBox9. With mean 0.5, SD 2 and a draw of -1, the result is -1.500.
                aryT(1) = Format((random_norm() * fUpperBound(1) + fLowerBound(1)), "0.000")
            End If

            If RadioButton4.Checked Then
                ' Passing True makes random_beta recompute its static setup from the current a and
                ' b on every call. The flag is then reset.
                aryDist = True
                aryT(0) = CStr(i)
                ' The beta draw lies between 0 and 1 and is mapped onto -3 to 3 by multiplying by
                ' 6 and subtracting 3. For example, 0.5 becomes 0.000 and 0.25 becomes -1.500.
                aryT(1) = Format(random_beta(fLowerBound(1), fUpperBound(1), aryDist) * 6 - 3, "0.000")
                aryDist = False
            End If

            ' This loop runs only when nDim is above 1. aryStr(j - 2) picks the distribution for
            ' dimension j. "Correlated" draws a normal value around the first dimension's theta
            ' shifted by fLowerBound(j), with spread fUpperBound(j).
            If CheckBox41.Checked Then
                aryDist = True
                For j As Integer = 2 To nDim
                    If aryStr(j - 2) = "Normal" Then aryT(j) = Format(random_norm() * fUpperBound(j) + fLowerBound(j), "0.000")
                    If aryStr(j - 2) = "Uniform" Then aryT(j) = Format(Rnd() * (fUpperBound(j) - fLowerBound(j)) + fLowerBound(j), "0.000")
                    If aryStr(j - 2) = "Beta" Then aryT(j) = Format(random_beta(fLowerBound(j), fUpperBound(j), aryDist) * 6 - 3, "0.000")
                    If aryStr(j - 2) = "Correlated" Then aryT(j) = Format(random_norm() * fUpperBound(j) + (CSng(aryT(1)) - fLowerBound(j)), "0.000")
                Next j
                aryDist = False
            End If


            If i = n Then ProcessingModeOff()

            ThetaGrid.Rows.Add(aryT)

            ' This test is true only when i is a multiple of 5000. For example, i = 10000 gives 2
            ' = 2, while i = 10001 fails. Runs with fewer than 5000 examinees therefore never move
            ' the bar. DoEvents keeps the window responsive during long runs.
            If i / 5000 = CInt(i / 5000) Then
                ToolStripProgressBar3.Value = i
                Application.DoEvents()
                timing(i, n)
            End If
        Next

        ComputeDescriptTheta()

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shows the time since time_started as days:hh:mm:ss. For example, 1 hour, 2 minutes and 5
    ''' seconds appears as "0:01:02:05".
    ''' </summary>
    Sub timing(ByVal cur As Integer, ByVal gol As Integer)
        '--
        '-- Timing the execution
        '--
        time_now = Now()
        time_elapsed = time_now.Subtract(time_started)
        ToolStripStatusLabel19.Text = Format(time_elapsed.Days, "0") + ":" + Format(time_elapsed.Hours, "00") + ":" + Format(time_elapsed.Minutes, "00") + ":" + Format(time_elapsed.Seconds, "00")
    End Sub

    ''' <summary>
    ''' Computes a weighted Pearson correlation between two columns of a two-dimensional Single
    ''' array. It needs at least two columns and an upper row bound above 1 (three or more rows);
    ''' otherwise it returns 99 as a marker value.
    ''' </summary>
    Public Function Correlation(MyArray(,) As Single, Optional asX As Integer = -1, Optional asY As Integer = -1, Optional asWeight As Integer = 0) As Single
        ' Purpose   : Returns the CorrelationCoefficient between
        '             two sets in a array.
        ' Inputs    : MyArray - array with the data
        '             asX - column with the X data (Optional)
        '             asY - column with the Y data (Optional)
        '             asWeight - Weight values (0-4) 0=None(Optional)

        On Error GoTo ErrHandler
        If ((MultiDimensional(MyArray) = True) And (UBound(MyArray, 1) > 1)) Then

            Dim i As Integer
            Dim SumX As Single = 0
            Dim SumXX As Single = 0
            Dim SumY As Single = 0
            Dim SumYY As Single = 0
            Dim SumXY As Single = 0
            Dim W As Single
            Dim SumW As Single = 0

            ' Weight codes outside 0 to 4 fall back to no weighting. Out-of-range column indexes
            ' fall back to column 0 for X and column 1 for Y.
            If asWeight < 0 Then asWeight = 0
            If asWeight > 4 Then asWeight = 0

            If asX < 0 Then asX = 0
            If asX > UBound(MyArray, 2) Then asX = 0

            If asY < 0 Then asY = 1
            If asY > UBound(MyArray, 2) Then asY = 1

            For i = 0 To UBound(MyArray, 1)

                ' Each weighting guards against a zero denominator by using weight 1 for that row
                ' instead of dividing by zero.
                Select Case asWeight
                    Case 0  'No Weight
                        W = 1
                    Case 1  'Weight 1/X
                        If MyArray(i, asX) = 0 Then
                            W = 1
                        Else
                            W = Math.Abs(1 / MyArray(i, asX))
                        End If
                    Case 2  'Weight 1/X^2
                        If (MyArray(i, asX) * MyArray(i, asX)) = 0 Then
                            W = 1
                        Else
                            W = Math.Abs(1 / (MyArray(i, asX) * MyArray(i, asX)))
                        End If
                    Case 3  'Weight 1/Y
                        If MyArray(i, asY) = 0 Then
                            W = 1
                        Else
                            W = Math.Abs(1 / MyArray(i, asY))
                        End If
                    Case 4  'Weight 1/Y^2
                        If (MyArray(i, asY) * MyArray(i, asY)) = 0 Then
                            W = 1
                        Else
                            W = Math.Abs(1 / (MyArray(i, asY) * MyArray(i, asY)))
                        End If
                    Case Else
                End Select

                SumX = SumX + (MyArray(i, asX) * W)
                SumXX = SumXX + ((MyArray(i, asX) * MyArray(i, asX)) * W)
                SumY = SumY + (MyArray(i, asY) * W)
                SumYY = SumYY + ((MyArray(i, asY) * MyArray(i, asY)) * W)
                SumXY = SumXY + ((MyArray(i, asX) * MyArray(i, asY)) * W)
                SumW = SumW + W
            Next i

            Dim DblTemp As Single

            ' Handles nonzero-mean data.
            Dim cov As Single
            Dim Sdx As Single
            Dim Sdy As Single

            ' Cov, Sdx and Sdy are unnormalised sums, but the common factor cancels in the ratio.
            ' For X = 1, 2, 3 and Y = 2, 4, 6 with weight 1, cov = 28 - 6*12/3 = 4, Sdx = √2 and
            ' Sdy = √8, giving r = 4/4 = 1.
            cov = SumXY - SumX * SumY / SumW
            Sdx = Math.Sqrt(SumXX - SumX * SumX / SumW)
            Sdy = Math.Sqrt(SumYY - SumY * SumY / SumW)

            ' Not binds more loosely than =, so this reads as Sdx ≠ 0 and Sdy ≠ 0.
            If Not Sdx = 0 And Not Sdy = 0 Then
                DblTemp = cov / (Sdx * Sdy)
            Else
                DblTemp = 1.0 ' No correlation can be computed in this case, use 1.0 instead.
            End If

            Return DblTemp

        Else
            Return 99
        End If

        Exit Function

' After the message box the function falls through without assigning a result, so it returns 0.
ErrHandler:
        MsgBox("Error in module CorrelationCoefficient!", 0 & 48, "Attention!")

    End Function

    ''' <summary>
    ''' Returns True only when the second dimension has an upper bound above 0, which means at least
    ''' two columns. Any error while reading the bound yields False.
    ''' </summary>
    Private Function MultiDimensional(CheckArray(,) As Single) As Boolean
        On Error GoTo ErrHandler
        If UBound(CheckArray, 2) > 0 Then
            MultiDimensional = True
        End If
        Exit Function

ErrHandler:
        Return False
    End Function

    ''' <summary>
    ''' Each Single is added into a Decimal total before dividing. For example, {1, 2, 4} gives 7 /
    ''' 3.
    ''' </summary>
    Private Function Mean(ByVal SingleArray() As Single) As Decimal
        ' Purpose   :   Returns the mean of the values passed
        '               in an single array.
        ' Inputs    :   SingleArray, single array to be evaluated
        ' Returns   :   meanValue

        Dim i As Integer = 0
        Dim value As Decimal
        Dim total As Decimal
        ' Find out how many elementsXample are there in the array.
        value = CDec(SingleArray.GetLength(0))
        ' If the length is zero, return 0.
        ' nothing to go through
        If value = 0 Then
            Mean = 0
            Exit Function
        End If
        ' Add all the elementsXample from the array.
        Do Until i > SingleArray.GetUpperBound(0)
            total = total + SingleArray(i)
            i = i + 1
        Loop
        ' Keep the found value in the functions name itself.
        Mean = total / value
    End Function

    ''' <summary>
    ''' Array.Sort reorders the very array the caller passed in, so the caller sees its values
    ''' sorted afterwards. For {3, 1, 4, 2}, sorting gives {1, 2, 3, 4}, and the even count returns
    ''' (2 + 3) / 2 = 2.5. For {5, 1, 3}, the odd count returns sorted element 1, which is 3.
    ''' </summary>
    Private Function Median(ByVal SingleArray() As Single) As Decimal
        ' Purpose   :   Returns the median from a single array.
        ' Inputs    :   SingleArray, single array to be evaluated
        ' Returns   :   medianValue
        Dim count As Integer

        ' Find out the amount of array elementsXample.
        count = SingleArray.GetLength(0)
        ' If the length is 0, return 0, no point of sorting
        ' and going through nothing.
        If count = 0 Then
            Median = 0
            Exit Function
        End If
        ' Sort the array values using builtin array sort function.
        Array.Sort(SingleArray)
        ' Check whether the length is a multiply of 2.
        If count Mod 2 = 0 Then
            Median = CDec((SingleArray(count / 2 - 1) + SingleArray(count / 2)) / 2)
        Else
            Median = CDec(SingleArray(count \ 2))
        End If
    End Function

    ''' <summary>
    ''' Draws a standard normal value by rejection and returns y / x, using two uniform draws per
    ''' attempt. q is a quick bound: below rs_a5 the pair is accepted at once, above rs_a6 it is
    ''' rejected, and between them the exact test y² &lt; -4·ln(x)·x² decides.
    ''' </summary>
    Private Function random_norm() As Single
        Const rs_a1 As Single = 0.449871
        Const rs_a2 As Single = -0.386595
        Const rs_a3 As Single = 0.196
        Const rs_a4 As Single = 0.25472
        Const rs_a5 As Single = 0.027846
        Const rs_a6 As Single = 0.27846
        Dim x As Single
        Dim y As Single

        Dim q As Single

        Do

            x = Rnd()
            y = Rnd()

            y = (1.7156) * (y - 0.5)

            q = (x - rs_a1) ^ 2 + (Math.Abs(y) - rs_a2) * (rs_a3 * (Math.Abs(y) - rs_a2) - rs_a4 * (x - rs_a1))
            If (q < rs_a5) Then Exit Do
            If (q > rs_a6) Then
                ' Too far out, try again
            ElseIf (y ^ 2 < -4 * Math.Log(x) * x ^ 2) Then
                Exit Do
            End If

        Loop
        ' Success ! return pseudo-random sample element
        Return (y / x)

    End Function
    ' =================================================================================
    Private Function random_beta(ByVal aa As Single, ByVal bb As Single, ByVal first As Boolean) As Object
        '**********************************************************************
        '              ALGORITHM BB
        ' Cheng, R.C.H (1978).  Generating beta variates with nonintegral
        ' shape parameters.  Communications of the ACM, 21:317-322.
        '**********************************************************************

        ' .. Local Scalars ..

        Const aln4 As Single = 1.3862944
        'LOCAL variables
        Dim a, b, g, h, c, dd, q As Single
        ' Static variables
        Static _swap As Boolean
        Static _alpha, _beta, _gamma, ads, e As Single
        Dim _low As Single = Single.MinValue
        Dim _high As Single = Single.MaxValue

        If (first) Then

            ' INITIALIZATIONS -- Exists at function entry for $name calls

            a = aa
            b = bb

            ' Algorithm requires a to be the smaller

            _swap = (b > a)
            ' After this exchange a is the larger parameter and b the smaller. The result is
            ' mirrored as 1 - x at the end whenever an exchange took place.
            If (_swap) Then
                h = b
                b = a
                a = h
            End If

            _alpha = a / b
            _beta = a + b

            ' With b above 1, ads is 1. Otherwise, since _high is Single.MaxValue, the term raised
            ' to the power b is tiny and ads lies just below 1.
            If (b > 1.0) Then
                _gamma = Math.Sqrt((2 * a * b - _beta) / (_beta - 2))
                ads = 1.0
            Else
                _gamma = b
                ads = 1 / (1 + (a / (_high * b)) ^ b)
            End If

            e = a + _gamma

            ' Our first try 

        End If ' of initializations

        Do

            '              STEP 1: 
            ' Get x val from u(0,1) 

            c = Rnd()
            g = Rnd()
            dd = c * c * g

            ' Rnd values are never below _low, so the only rejection here is dd ≤ 0, which happens
            ' when either uniform draw is 0.
            If ((c < _low) Or (dd <= 0)) Then
                'reject this x
            ElseIf (c < ads) Then
                ' STEP 2: Accepted x is in range,  now try y and check 

                g = Math.Log(c / (1 - c)) / _gamma
                h = _alpha * Math.Exp(g)
                q = e * g + _beta * Math.Log((1 + _alpha) / (1 + h)) - aln4

                If ((dd - 1) > q) Then
                    If ((dd - dd * q) > 1) Then GoTo continueLike
                    If (Math.Log(dd) > q) Then GoTo continueLike
                End If

                random_beta = h / (1 + h)
                Exit Do
            Else
                ' When c is at or above ads, the candidate is the upper end, 1, and the power test
                ' decides whether to keep it.
                If ((4 * dd) > (1 + 1 / _alpha) ^ _beta) Then GoTo continueLike

                random_beta = 1
                Exit Do
            End If
continueLike:
            ' follow to here means we are rejecting the x 

        Loop

        If (_swap) Then
            random_beta = 1 - random_beta
        End If

    End Function

    ''' <summary>
    ''' Computes a likelihood as the product, over the first n entries administered to examinee i,
    ''' of P^u·(1 - P)^(1 - u). Here admin(0, i, k) is the item index into column 1 of a, b and c,
    ''' and admin(1, i, k) is the 0/1 response u. For example, with P = 0.7, a response of 1
    ''' contributes 0.7 and a response of 0 contributes 0.3. The parameter n hides the form-level n.
    ''' </summary>
    Private Function ComputeLH(ByVal theta As Single, ByVal i As Integer, ByVal n As Integer, ByVal admin(,,) As Integer) As Object

        'This function computes the likelihood estimation of ability given the parameters of items and the item pool being administered
        'Called by : computeML
        'Calls     : Prob3PLM

        Dim k As Integer '
        Dim ca, cb, cc, P, Q As Single '
        Dim LH As Single

        LH = 1 '
        For k = 1 To n
            ca = a(admin(0, i, k), 1) '
            cb = b(admin(0, i, k), 1) '
            cc = c(admin(0, i, k), 1) '
            P = Prob3PLM(theta, ca, cb, cc) ^ admin(1, i, k)
            Q = (1 - Prob3PLM(theta, ca, cb, cc)) ^ (1 - admin(1, i, k))
            LH = LH * (P * Q)
        Next k

        Return LH

    End Function

    ''' <summary>
    ''' Rebuilds the model list from the category count: "2" lists the dichotomous models, and 3 or
    ''' more lists the polytomous ones. "1" leaves the list empty. Non-numeric text makes CInt
    ''' throw.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs)

        ComboBox3.Items.Clear()
        ComboBox3.Text = ""

        If ComboBox1.Text = "2" Then
            ComboBox3.Items.Add("1PLM")
            ComboBox3.Items.Add("2PLM")
            ComboBox3.Items.Add("3PLM")
            ComboBox3.Items.Add("NON-parametric")
        End If
        If CInt(ComboBox1.Text) >= 3 Then
            ComboBox3.Items.Add("GRM")
            ComboBox3.Items.Add("PCM")
            ComboBox3.Items.Add("RSM")
            ComboBox3.Items.Add("GPCM")
            ComboBox3.Items.Add("NRM")
        End If


    End Sub

    ''' <summary>
    ''' Enables the parameter inputs each model name uses. Names compare exactly, except
    ''' NON-parametric, which is matched case-insensitively. A name outside these groups leaves
    ''' every control's state unchanged.
    ''' </summary>
    Private Sub ComboBox3_SelectedIndexChanged(sender As Object, e As EventArgs)
        If ComboBox3.Text = "1PLM" Or ComboBox3.Text = "PCM" Then
            TextBox1.Enabled = False
            TextBox5.Enabled = False
            TextBox7.Enabled = False
            TextBox6.Enabled = False
            ComboBox2.Enabled = False
            ComboBox5.Enabled = False
        End If
        If ComboBox3.Text = "2PLM" Or ComboBox3.Text = "GRM" Or ComboBox3.Text = "GPCM" Or ComboBox3.Text = "NRM" Then
            TextBox7.Enabled = False
            TextBox6.Enabled = False
            TextBox1.Enabled = True
            TextBox5.Enabled = True
            ComboBox5.Enabled = False
            ComboBox2.Enabled = True
            TextBox7.Enabled = False
            TextBox6.Enabled = False
        End If
        If ComboBox3.Text = "3PLM" Then
            TextBox7.Enabled = True
            TextBox6.Enabled = True
            TextBox1.Enabled = True
            TextBox5.Enabled = True
            TextBox10.Enabled = True
            TextBox2.Enabled = True
            ComboBox2.Enabled = True
            ComboBox4.Enabled = True
            ComboBox5.Enabled = True
        End If
        If ComboBox3.Text = "RSM" Then
            TextBox7.Enabled = True
            TextBox6.Enabled = True
            TextBox1.Enabled = False
            TextBox5.Enabled = False
            TextBox10.Enabled = True
            TextBox2.Enabled = True
            ComboBox2.Enabled = False
            ComboBox4.Enabled = True
            ComboBox5.Enabled = True
        End If
        If ComboBox3.Text.ToUpper = "NON-PARAMETRIC" Then
            TextBox7.Enabled = False
            TextBox6.Enabled = False
            TextBox1.Enabled = False
            TextBox5.Enabled = False
            TextBox10.Enabled = False
            TextBox2.Enabled = False
            ComboBox2.Enabled = False
            ComboBox4.Enabled = False
            ComboBox5.Enabled = False
            MessageBox.Show("Please use file input for non-paramatic model")
        End If

    End Sub

    ''' <summary>
    ''' Relabels the two parameter fields for the chosen distribution. Any other choice keeps the
    ''' previous labels.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox2.SelectedIndexChanged

        If ComboBox2.Text = "Uniform" Then
            Label8.Text = "Min"
            Label9.Text = "Max"
        End If
        If ComboBox2.Text = "Normal" Then
            Label8.Text = "Mean"
            Label9.Text = "SD"
        End If
        If ComboBox2.Text = "Lognormal" Then
            Label8.Text = "Mean"
            Label9.Text = "SD"
        End If

    End Sub

    Private Sub ComboBox4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox4.SelectedIndexChanged

        If ComboBox4.Text = "Uniform" Then
            Label10.Text = "Min"
            Label11.Text = "Max"
        End If
        If ComboBox4.Text = "Normal" Then
            Label10.Text = "Mean"
            Label11.Text = "SD"
        End If
        If ComboBox4.Text = "Beta" Then
            Label10.Text = "a"
            Label11.Text = "b"
        End If

    End Sub

    Private Sub ComboBox5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox5.SelectedIndexChanged

        If ComboBox5.Text = "Uniform" Then
            Label14.Text = "Min"
            Label18.Text = "Max"
        End If
        If ComboBox5.Text = "Normal" Then
            Label14.Text = "Mean"
            Label18.Text = "SD"
        End If
        If ComboBox5.Text = "Beta" Then
            Label14.Text = "a"
            Label18.Text = "b"
        End If

    End Sub

    ''' <summary>
    ''' Delegates the whole click to RedButton.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        RedButton()
    End Sub

End Class
