Partial Public Class form1
    Inherits System.Windows.Forms.Form

    Private Sub textbox18_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Index 0 and -1 both mean no item is chosen.
        If ListBox1.SelectedIndex = 0 Or ListBox1.SelectedIndex = -1 Then
            MsgBox("Select an item that is to be with DIF first")
        Else
        End If
    End Sub


    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox1.SelectedIndex = 0 Then
            TextBox211.Text = ""
            TextBox43.Text = ""
            TextBox52.Text = ""
        Else
            If ListBox1.SelectedIndex <> -1 Then
                ' The selected line must have at least four tab-separated fields.
                Dim x() As String = ListBox1.Items(ListBox1.SelectedIndex).split(vbTab)
                TextBox211.Text = x(1)
                ' When an offset is entered, the shifted value is shown; for example, 0.5 plus 0.2
                ' gives 0.7.
                If TextBox22.Text = "" Then
                Else : TextBox21.Text = CSng(TextBox211.Text) + CSng(TextBox22.Text)
                End If
                TextBox43.Text = x(2)
                If TextBox46.Text = "" Then
                Else : TextBox47.Text = CSng(TextBox43.Text) + CSng(TextBox46.Text)
                End If
                TextBox52.Text = x(3)
                If TextBox44.Text = "" Then
                Else : TextBox51.Text = CSng(TextBox52.Text) + CSng(TextBox44.Text)
                End If
            End If
        End If
    End Sub

    Private Sub Button7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If ItemBox.Items.Count < 1 Then
            MessageBox.Show("There is no item to plot.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Form3.ShowDialog()
        End If
        Exit Sub
    End Sub

    Private Sub NewToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem1.Click
        TextBox4.Text = ""
        TextBox_n.Text = ""
        TextBox8.Text = ""
        TextBox9.Text = ""
        TextBox_m.Text = ""
        ComboBox1.Text = ""
        ComboBox3.Text = ""
        ComboBox2.Text = ""
        ComboBox4.Text = ""
        ComboBox5.Text = ""

        CheckBox3.Checked = False
        TextBox3.Text = ""
        ThetaGrid.Rows.Clear()
        ItemBox.Items.Clear()
        ListBox1.Items.Clear()
        TextBox211.Text = ""
        TextBox21.Text = ""
        TextBox22.Text = ""
        TextBox46.Text = ""
        TextBox47.Text = ""
        TextBox43.Text = ""
        TextBox44.Text = ""
        TextBox51.Text = ""
        TextBox52.Text = ""
        RadioButton11.Checked = True

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            ' CheckBox3 always mirrors CheckBox1.
            CheckBox3.Checked = True
        Else
            CheckBox3.Checked = False
        End If
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        ' Clearing the name keeps the previous choice from being offered again.
        OpenFileDialog7.FileName = ""
        OpenFileDialog7.Filter = "PARSCALE item parameter files (*.par)|*.par|All Files (*.*)|*.*"
        If OpenFileDialog7.ShowDialog() = Windows.Forms.DialogResult.OK _
                AndAlso OpenFileDialog7.FileName.Length > 0 Then
            Try
                ImportItem(OpenFileDialog7.FileName)
            Catch ex As Exception
                ' A line that does not parse stops the import; file 71 is released for the next.
                FileClose(71)
                MessageBox.Show("Incorrect data or format in the line", "ERROR")
            End Try
        End If
    End Sub

    Private Sub ImportItem(ByVal parname)

        ' Number 71 must not already be open. It is released by the FileClose at the end of this
        ' routine, or by the caller's Catch when a line does not parse.
        FileOpen(71, parname, OpenMode.Input, OpenAccess.Default)

        LineInput(71)
        LineInput(71)
        Dim y As String = LineInput(71)
        ' The third line carries three 5-character fields starting at columns 8, 13 and 18.
        Dim q As Integer = CInt(y.Substring(8, 5)) 'q is the number of modality
        m = CInt(y.Substring(13, 5)) 'm is the number of items
        Dim w As Integer = CInt(y.Substring(18, 5)) 'w is the dimensionality
        ' Items are 1-based, so index 0 of each item dimension is unused. b keeps 21 columns
        ' because column 0 holds the location and columns 1.. hold thresholds.
        ReDim itemID(m), cate(m), a(m, 20), b(m, 20), c(m, 10), model(m), difabc(2, m), cont(m)
        ItemBox.Items.Clear()

        'IMPORTANT NOTICE!
        'The following scheme of importing a PARSCALE(.par) file is tested ONLY with 1-dimensional files.
        '(2) STEP 1 : check # of items per dimension
        Dim itemCounts(q) As Integer
        Dim h As Integer
        ' One count line holds up to 30 fields, so q = 45 reads two lines: 30 counts, then 15. For
        ' q = 30 the last pass gets g = 0 and stores nothing from the line it reads.
        For h = 1 To CInt(Int(q / 30) + 1) 'We want to store the number of items for each dimension.
            'for this loop, we repeat the loop for Int(q/30) + 1 times because PARSCALE can read item information for max of 30 items in 1 line!
            y = LineInput(71)
            Dim g As Integer 'g is an integer that denotes the rows of the info of # of categories. 
            If Int(q / 30) + 1 = h Then
                'For the last line which may not contain 30 itmes 
                g = q - 30 * (h - 1)
            Else
                g = 30
                'Int(q/30) + 1 : formula to get exact number of item - only if PARSCALE is used.
            End If
            Dim n As Integer
            For n = 1 To g
                ' Field n is 5 characters wide at offset n*5-5. The second line's first field
                ' lands in itemCounts(31).
                itemCounts(n + (h - 1) * 30) = CInt(y.Substring(n * 5 - 5, 5))
            Next
            If Int(q / 30) + 1 = h Then
            Else
                ' A separator line follows every count line except the last.
                LineInput(71) 'skip blank lines
            End If
        Next
        LineInput(71)
        '(3) Step 2 : Get a,b,c parameter and info about each item
        Dim i As Integer = 0
        Dim j As Integer
        For j = 1 To q 'for each dimension
            Dim hh As Integer = itemCounts(j)
            Dim jj As Integer
            For jj = 1 To hh 'for each item in that dimension 
                ' i keeps counting across dimensions, so item numbers run 1..sum of itemCounts and
                ' that sum must not exceed m.
                i = i + 1
                y = LineInput(71)
                ' The item line has fixed columns: ID 0-7, categories 8-12, a 17-26, b 37-46, c
                ' 57-66.
                itemID(i) = y.Substring(0, 8)
                cont(i) = 1
                cate(i) = CInt(y.Substring(8, 5))
                a(i, 1) = CSng(y.Substring(17, 10))
                b(i, 1) = CSng(y.Substring(37, 10))
                c(i, 1) = CSng(y.Substring(57, 10))
                ' Rows 0, 1 and 2 hold a, b and c for each item.
                difabc(0, i) = CSng(y.Substring(17, 10))
                difabc(1, i) = CSng(y.Substring(37, 10))
                difabc(2, i) = CSng(y.Substring(57, 10))
                '(4) Step 3 : Determining what IRT model is used for each item.
                If cate(i) = 2 Then model(i) = "3PLM"
                If cate(i) > 2 And (w >= 1 And w <= 4) Then model(i) = "GRM"
                If cate(i) > 2 And (w >= 5 And w <= 8) Then model(i) = "PCM"
            Next
            '(5) Step 4 : Record transformed  b-parameters
            If itemCounts(j) >= 1 Then ''only when there is at least 1 item in the dimension 

                ' The threshold branch tests only the last item read in the dimension, so all
                ' items in one dimension are assumed to be either all dichotomous or all
                ' polytomous.
                If cate(i) > 2 Then
                    '(5) step 4-1 : skip one line which is the exact value of b-parameters.
                    'In the .par file, they give us parameter values as whole and then as trasformed.
                    'We DO NOT need the exact b-parameter values and so we are skipping this part.
                    y = LineInput(71)
                    Dim t As Integer
                    Dim uu As Integer
                    'Step2 : for b1 entry of the item by the number of categories
                    If w = 1 Or w = 3 Then '1-dimensional GRM and 1-dimensional original NRM
                        ' Every item of the dimension subtracts its thresholds from the same line
                        ' y, and b(item, 0) keeps the location so that b(item, 1) can be
                        ' overwritten. For example, location 0.5 and a threshold field of 0.2 give
                        ' b = 0.3.
                        For t = 1 To itemCounts(j)
                            b(i - itemCounts(j) + t, 0) = b(i - itemCounts(j) + t, 1)
                            Dim p As Integer = cate(i - itemCounts(j) + t)
                            For uu = 1 To p
                                b(i - itemCounts(j) + t, uu) = b(i - itemCounts(j) + t, 0) - CSng(y.Substring((uu - 1) * 10, 10))
                            Next
                        Next
                        LineInput(71) 'skips the two blank lines
                    ElseIf w = 5 Or w = 7 Then ' 1-dimensinoal GPCM and 1-dimensional MM-GPCM
                        For t = 1 To itemCounts(j)
                            'Step 1: input first values of b-parameters for each item in every category
                            b(i - itemCounts(j) + t, 0) = b(i - itemCounts(j) + t, 1)
                            'Step 2: input rest of the values and transform b1 by adding all b1 before that
                            Dim p As Integer = cate(i - itemCounts(j) + t) - 1 'to get the number of b parameters. 
                            ' For w = 5 or 7 the first 10-character field is skipped and cate - 1
                            ' fields are read. For cate = 4, fields start at offsets 10, 20 and
                            ' 30.
                            For uu = 1 To p
                                b(i - itemCounts(j) + t, uu) = b(i - itemCounts(j) + t, 0) - CSng(y.Substring((uu - 1) * 10 + 10, 10))
                            Next
                        Next
                        LineInput(71)  'skips the two blank lines
                    End If
                Else
                    ' A dimension of dichotomous items is followed by two lines with no
                    ' thresholds. A dimension with zero items consumes no extra lines.
                    y = LineInput(71)   'for 3PLM which has nothing in the next line, and GPCM
                    y = LineInput(71) 'for blank lines
                End If
            End If
        Next


        ReDim parlines(m)
        Dim r As Integer
        For r = 1 To m
            ' Each list line is tab-separated: ID, model, categories, a, then b and c for
            ' dichotomous items or b1..b(cate-1) otherwise.
            parlines(r) = itemID(r) & vbTab & model(r) & vbTab & cate(r) & vbTab & Format(a(r, 1), "0.000") & vbTab
            If cate(r) = 2 Then 'for dichotomous items
                parlines(r) += Format(b(r, 1), "0.000") & vbTab & Format(c(r, 1), "0.000") & vbTab
            Else
                Dim z As Integer
                For z = 1 To cate(r) - 1
                    parlines(r) += Format(b(r, z), "0.000") & vbTab
                Next
            End If

            ItemBox.Items.Add(parlines(r))
        Next
        FileClose(71)
        ComputeItemSummary()

    End Sub
    'assume wgd is not a new format, it still follow the same format because the structure of item analysis is the same

    Private Sub ComputePTBS()
        FileOpen(33, fullfilename + ".wgr", OpenMode.Input) ' open result file with examinee data
        FileOpen(44, fullfilename + ".wgd", OpenMode.Output) ' open descriptive stat file
        Dim cvx(m), stdx(m), itemSD(m) As Single
        cvx.Initialize()
        stdx.Initialize()
        Dim stdtotal As Single
        Dim wgline As String
        wgline = "WinGen descriptive statistics for " + fullfilename + ".wgr"
        PrintLine(44, wgline)
        wgline = DateTime.Now
        PrintLine(44, wgline)
        PrintLine(44)
        wgline = "Number of examinees: " + CStr(n)
        PrintLine(44, wgline)
        wgline = "Average number correct score: " + CStr(meanX)
        PrintLine(44, wgline)
        For i = 1 To n
            wgline = LineInput(33) 'record sequence of items in wgr file
            For j = 1 To m 'calculating SD and correlation between item j and each item in test
                ' Item j's score is the single character at offset 9 + j, so item 1 sits at column
                ' 10.
                Dim itemtotal As Integer = wgline.Substring(9 + j, 1) ' score of item j on individual i
                ' numberCorrectItem(j) / n is the item mean. cvx collects the cross-products with
                ' the total score and stdx the squared deviations.
                cvx(j) += (itemtotal - numberCorrectItem(j) / n) * (x(i) - meanX)
                stdx(j) += (itemtotal - numberCorrectItem(j) / n) ^ 2
            Next
            stdtotal += (x(i) - meanX) ^ 2
        Next

        ' The sample divisor n - 1 makes n = 1 give a Single result of Infinity or NaN rather than
        ' an exception.
        stdtotal = stdtotal / (n - 1)
        stdtotal = Math.Sqrt(stdtotal)
        wgline = "Standard deviation of number correct score: " + CStr(stdtotal)
        PrintLine(44, wgline)

        PrintLine(44)

        wgline = "Number of items: " + CStr(m)
        PrintLine(44, wgline)

        PrintLine(44)

        wgline = "ItemNo." + vbTab + "p-value" + vbTab + "Item*TestCorr."
        PrintLine(44, wgline)
        PrintLine(44, "=====================")
        For j = 1 To m

            itemSD(j) = Math.Sqrt(stdx(j) / (n - 1))
            ' This is the point-biserial: covariance over the product of the two SDs. Covariance
            ' 0.1, total SD 2 and item SD 0.5 give 0.1. An item answered the same by everyone has
            ' SD 0, which prints Infinity or NaN.
            ptbs(j) = (cvx(j) / (n - 1)) / (stdtotal * itemSD(j))

            wgline = CStr(j) + vbTab + Format(pValue(j), "0.000") + vbTab + Format(ptbs(j), "0.000")

            PrintLine(44, wgline)

        Next
        PrintLine(44, "=====================")
        FileClose(44)
        FileClose(33)
    End Sub

    Private Sub ThetaGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ThetaGrid.CellEndEdit

        ComputeDescriptTheta()
    End Sub

    Private Sub ComputeDescriptTheta()
        Dim meanTheta As Single
        ' The last grid row is left out of the count.
        Dim numExaminees As Single = ThetaGrid.RowCount - 1
        'we will use numExaminees to handle data in TheGrid. This will allow us to remove numbers to the data
        Dim SDTheta As Single
        'such as mean of 0, sd of 1 
        For i As Integer = 0 To numExaminees - 1

            Dim value As String = ThetaGrid.Rows(i).Cells(1).Value
            Dim number As Single
            Try
                number = CSng(value)
            Catch ex As Exception
                ' Writing the cell raises CellValueChanged, which runs this method again. The
                ' invalid entry then counts as 0 in the mean.
                ThetaGrid.Rows(i).Cells(1).Value = "0"
                value = "0"
                MessageBox.Show("WinGen found invalid values. Invalid values have been recoded as '0(zero)'. Check the data before moving forward", "Warning!", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End Try
            meanTheta += CSng(value)
        Next
        meanTheta /= numExaminees ' Ver 1.11 computes the mean
        For i As Integer = 0 To numExaminees - 1
            Dim value As String = ThetaGrid.Rows(i).Cells(1).Value

            SDTheta += (value - meanTheta) ^ 2.0
        Next
        ' numExaminees = 1 divides by zero, giving an SD of Infinity or NaN. numExaminees = 0 already makes the mean
        ' NaN.
        SDTheta /= numExaminees - 1

        SDTheta = SDTheta ^ 0.5
        Label21.Text = "N = " + Format(numExaminees, "0")
        Label35.Text = "Mean = " + Format(meanTheta, "0.000")
        Label36.Text = "SD = " + Format(SDTheta, "0.000")
    End Sub

    Private Sub Form1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ThetaGrid.DoubleClick
        ' The grid's blank new row, or no current row, has nothing to remove.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso ThetaGrid.CurrentRow IsNot Nothing AndAlso Not ThetaGrid.CurrentRow.IsNewRow Then
            Dim i As Integer
            i = ThetaGrid.CurrentRow.Index()
            ThetaGrid.Rows.RemoveAt(i)
            ' n is lowered with each removed row so the examinee count follows the grid.
            n -= 1
            ComputeDescriptTheta()
        End If
    End Sub


    Private Sub ThetaGrid_CellContentClick_2(sender As Object, e As DataGridViewCellEventArgs) Handles ThetaGrid.CellValueChanged
        ComputeDescriptTheta()
        Application.DoEvents()
    End Sub

    Private Function ComputeTIF_SEE(ByVal itemSet(,,) As Integer, ByVal i As Integer, ByVal k As Integer, ByVal theta As Single)
        Dim TInformation As Single
        Dim see As Single
        For h = 1 To k
            'a, b, and c parameter with PARSCALE's format
            'itemSet(0,i,k) - 0 means specific dimension 1.
            Dim aa As Single = a(itemSet(0, i, h), 1)
            Dim bb As Single = b(itemSet(0, i, h), 1)
            Dim cc As Single = c(itemSet(0, i, h), 1)
            Dim Ex As Single = cc + (1 - cc) * (Math.Exp(D * aa * (theta - bb)) / (1 + Math.Exp(D * aa * (theta - bb))))
            'This part is iqual to the ProbCorrect(itemset)
            Dim W1 As Single = Math.Exp(D * aa * (theta - bb)) / (1 + Math.Exp(D * aa * (theta - bb)))
            'This part is equal to part of the Probability correct, Prob irrelavent to C 
            TInformation += ((D ^ 2) * Ex * (1 - Ex) * (aa ^ 2) * ((W1 / Ex) ^ 2))
        Next
        ' With k < 1 the information stays 0 and the SEE becomes Infinity.
        see = 1 / Math.Sqrt(TInformation)
        ' The result holds two values: index 0 is information and index 1 is SEE.
        Return {TInformation, see}

    End Function

    Private Function ComputeTIF(ByVal itemSet() As Integer, ByVal theta As Single)
        Dim TInformation As Single
        ' Only column 1 of a, b and c is read, so every item is scored as 3PL.
        For i = 1 To itemSet.Length - 1  'It started with 1 because first dummy value in the array removed earlier.
            'a, b, and c parameter with PARSCALE's format
            Dim aa As Single = a(itemSet(i), 1)
            Dim bb As Single = b(itemSet(i), 1)
            Dim cc As Single = c(itemSet(i), 1)
            Dim Ex As Single = cc + (1 - cc) * (Math.Exp(D * aa * (theta - bb)) / (1 + Math.Exp(D * aa * (theta - bb))))
            Dim W1 As Single = Math.Exp(D * aa * (theta - bb)) / (1 + Math.Exp(D * aa * (theta - bb)))
            TInformation += (D ^ 2) * Ex * (1 - Ex) * (aa ^ 2) * ((W1 / Ex) ^ 2)
        Next
        'for 3PL model 
        Return TInformation

    End Function
    Private Sub sortBestItems(ByRef itemset(,) As Single)

        ' itemset has two rows, and column 0 is ignored. A 2 x 6 array has Length 12, giving 5
        ' entries.
        Dim Dimensionality As Integer = ((itemset.Length / 2) - 1)

        Dim sortedTIF As Single() = New Single(Dimensionality - 1) {}
        Dim sortedIDs As Integer() = New Integer(Dimensionality - 1) {} 'Now we get an array of items with the maximum test information
        For kk = 0 To Dimensionality - 1
            sortedTIF(kk) = itemset(1, kk + 1)
        Next
        Array.Sort(sortedTIF)
        For kk = 0 To Dimensionality - 1
            For jj = 0 To Dimensionality - 1
                ' Items are matched back by value. When two items share a TIF value, both matching
                ' slots get the ID of the later item.
                If sortedTIF(jj) = itemset(1, kk + 1) Then
                    sortedIDs(jj) = itemset(0, kk + 1)
                End If
            Next
        Next
        ' Array.Sort is ascending, so the reverse leaves the highest information first.
        Array.Reverse(sortedTIF)
        Array.Reverse(sortedIDs) 'Now we get the array of itemID
        'Save to itemSet(,)
        For kk = 0 To Dimensionality - 1
            itemset(1, kk + 1) = sortedTIF(kk)
            itemset(0, kk + 1) = sortedIDs(kk)
        Next
    End Sub


End Class
