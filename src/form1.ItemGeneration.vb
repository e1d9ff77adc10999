' Draws random item parameters for the response model named in ComboBox3 and lists each item as a
' tab-separated line in ItemBox. RedButton works in one of two modes. In the first it builds m new
' items and replaces the form-level arrays. When CheckBox2 is checked it appends the count in
' TextBox_m after the existing m items and then raises m. Both modes validate the inputs, fill b,
' a and c from the distributions chosen in ComboBox4, ComboBox2 and ComboBox5, copy slot 1 of a, b
' and c into difabc for 1PLM, 2PLM and 3PLM items, build parlines and then call
' ComputeItemSummary.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Math
Partial Public Class form1
    Inherits System.Windows.Forms.Form


    Sub RedButton()
        ' e, k and s hold the two b inputs and their difference; d, j and p do the same for a, and
        ' i, o and aa for c. In a uniform draw the first input is the lower end and the difference
        ' is the range. In a normal draw the first input shifts and the second scales the
        ' random_norm value. In a beta draw both inputs go to random_beta.
        Dim d As Single, e As Single, i As Single, j As Single, k As Single, o As Single, p As Single, s As Single, aa As Single
        Dim parText As Object
        ' Passed as True only to the first random_beta call of each beta block, and as False to
        ' every later call in that block.
        Dim firstBetaDraw As Boolean
        ' Number of items to append in the CheckBox2 mode.
        Dim il As Integer
        ' Holds the converted content ID; the 3PLM listing loops convert TextBox13 again instead
        ' of reading this variable.
        Dim id As Integer


        ' Fresh build: every array is re-created for m items and ItemBox is cleared, so earlier
        ' items are discarded. Text tests in this branch go through ToUpper or ToLower, so the
        ' combo text may be in any case.
        If Me.CheckBox2.Checked = False Then
            Try
                ' The filter catches error 13, a conversion failure such as empty or non-numeric
                ' text, and error 6, a count too large for Integer.
                m = CInt(TextBox_m.Text)
            Catch ex As Exception When Err.Number = 13 Or Err.Number = 6
                MessageBox.Show("Please specify the number of items first", "Error")
                Exit Sub
            End Try
            Try
                id = CInt(Me.TextBox13.Text)
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("The content ID must be an integer between 1 and 999", "Error")
                Exit Sub
            End Try
            ' category later bounds the listing loops: category - 1 values for GRM, GPCM, PCM and
            ' RSM, and category values of both a and b for NRM.
            Try
                category = Me.ComboBox1.Text
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("Please specify the number of response categories first", "Error")
                Exit Sub
            End Try
            ' Only an empty model text is rejected here.
            If Me.ComboBox3.Text = "" Then
                MessageBox.Show("Please select model first", "Error")
                Exit Sub
            End If

            ' Plain ReDim discards old contents, so a rebuild starts from zeroed arrays. Each
            ' array runs from index 0 to m, but only indices 1 to m are written below. a, b and c
            ' get parameter slots 0 to 10, and difabc gets rows 0 to 2. An allocation failure for
            ' a very large m is caught and reported, and the sub exits before anything is drawn.
            Try
                ReDim parlines(m)
                ReDim cate(m)
                ReDim model(m)
                ReDim a(m, 10)
                ReDim b(m, 10)
                ReDim c(m, 10)
                ReDim cont(m)
                ReDim difabc(2, m)
                ReDim itemID(m)
            Catch ex As Exception
                MessageBox.Show("The system resource on your machine is not sufficient to process the number of examinees/items. Please reduce the number of examinees/items or try to run the process on another machine with more available system resource.", "WARNING")
                TabControl1.Enabled = True
                Exit Sub
            End Try
            ' Clearing the list here makes a rebuild replace the listing instead of extending it.
            ItemBox.Items.Clear()

            ' Each listing loop sets Value to the item index, so the bar reaches Maximum on item
            ' m.
            ToolStripProgressBar3.Minimum = 0
            ToolStripProgressBar3.Maximum = m

            ' The b inputs are always required, because every listing block prints at least one b
            ' value. The message shown depends on ComboBox4. If its text is none of the three
            ' names, the sub exits without any message.
            Try
                e = CSng(Me.TextBox10.Text)
                k = CSng(Me.TextBox2.Text)
                s = k - e
            Catch ex As Exception When Err.Number = 13
                If Me.ComboBox4.Text.ToLower = "uniform" Then
                    MessageBox.Show("Please check minimum and maximum of the range for Par.b", "Error")
                End If
                If Me.ComboBox4.Text.ToLower = "normal" Then
                    MessageBox.Show("Please check the mean and the standard deviation for Par.b", "Error")
                End If
                If Me.ComboBox4.Text.ToLower = "beta" Then
                    MessageBox.Show("Please check a and b for Par.b", "Error")
                End If
                Exit Sub
            End Try
            ' Only models that draw a read the a inputs. For 1PLM, PCM and RSM these boxes are
            ' skipped, and their a slots stay at the zero left by ReDim.
            If Me.ComboBox3.Text.ToUpper <> "1PLM" And Me.ComboBox3.Text.ToUpper <> "PCM" And Me.ComboBox3.Text.ToUpper <> "RSM" Then
                Try
                    d = CSng(Me.TextBox1.Text)
                    j = CSng(Me.TextBox5.Text)
                    p = j - d
                Catch ex As Exception When Err.Number = 13
                    If Me.ComboBox2.Text.ToLower = "uniform" Then
                        MessageBox.Show("Please check minimum and maximum of the range for Par.a", "Error")
                    End If
                    If Me.ComboBox2.Text.ToLower = "normal" Then
                        MessageBox.Show("Please check the mean and the standard deviation for Par.a", "Error")
                    End If
                    If Me.ComboBox2.Text.ToLower = "beta" Then
                        MessageBox.Show("Please check a and b for Par.a", "Error")
                    End If
                    Exit Sub
                End Try
            End If
            ' Only the three models that draw c read the c inputs. The error text is chosen from
            ' ComboBox5 in the same way as for b.
            If Me.ComboBox3.Text.ToUpper = "3PLM" Or Me.ComboBox3.Text.ToUpper = "RSM" Or Me.ComboBox3.Text.ToUpper = "MC3PLM" Then
                Try
                    i = CSng(Me.TextBox7.Text)
                    o = CSng(Me.TextBox6.Text)
                    aa = o - i
                Catch ex As Exception When Err.Number = 13
                    If Me.ComboBox5.Text.ToLower = "uniform" Then
                        MessageBox.Show("Please check minimum and maximum of the range for Par.c", "Error")
                    End If
                    If Me.ComboBox5.Text.ToLower = "normal" Then
                        MessageBox.Show("Please check the mean and the standard deviation for Par.c", "Error")
                    End If
                    If Me.ComboBox5.Text.ToLower = "beta" Then
                        MessageBox.Show("Please check a and b for Par.c", "Error")
                    End If
                    Exit Sub
                End Try
            End If

            ' The loops below call Application.DoEvents, which processes pending window messages.
            ' Disabling the tab control and menu keeps clicks in them from acting while the build
            ' is running.
            TabControl1.Enabled = False
            MenuStrip1.Enabled = False

            ' time_started is set before the loops that pass each item index to timing. The status
            ' icon and label show Processing until the end of the sub.
            time_started = Now
            ToolStripStatusLabel18.Image = My.Resources.red_pencil
            ToolStripStatusLabel15.Text = "Processing"
            Application.DoEvents()

            ' Suppresses ItemBox repaints while lines are added; it is paired with EndUpdate after
            ' the summary.
            ItemBox.BeginUpdate()



            ' NRM draws 10 b slots per item because its listing prints category b values. The
            ' other listings read at most category - 1 b slots, so they draw 9.
            If Me.ComboBox3.Text.ToUpper = "NRM" Then
                If Me.ComboBox4.Text.ToLower = "uniform" Then
                    For m1 = 1 To m
                        ' cate and model are written inside every drawing block. Repeated writes
                        ' store the same text, and in this branch model is stored upper-cased.
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 10
                            ' Rnd() returns a value in [0, 1), so b falls in [e, k). For example,
                            ' e = -2 and k = 2 give s = 4, and a Rnd of 0.25 gives b = -1.
                            b(m1, p1) = s * Rnd() + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text.ToLower = "normal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 10
                            ' random_norm() is scaled by k and shifted by e. For example, a draw
                            ' of 1.5 with e = 0 and k = 2 gives 3.
                            b(m1, p1) = random_norm() * k + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text.ToLower = "beta" Then
                    firstBetaDraw = True
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 10
                            ' The random_beta value is stretched by *6 - 3. A value of 0.5 becomes
                            ' 0, 0.9 becomes 2.4, and values from 0 to 1 cover -3 to 3.
                            b(m1, p1) = random_beta(e, k, firstBetaDraw) * 6 - 3
                            firstBetaDraw = False
                        Next
                    Next
                End If
            Else
                ' Same three distributions for every model other than NRM, filling slots 1 to 9.
                If Me.ComboBox4.Text.ToLower = "uniform" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            b(m1, p1) = s * Rnd() + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text.ToLower = "normal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            b(m1, p1) = random_norm() * k + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text.ToLower = "beta" Then
                    firstBetaDraw = True
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            b(m1, p1) = random_beta(e, k, firstBetaDraw) * 6 - 3
                            firstBetaDraw = False
                        Next
                    Next
                End If
            End If


            'do it for other than 1PL
            If Me.ComboBox3.Text.ToUpper <> "NRM" And Me.ComboBox3.Text.ToUpper <> "1PLM" And Me.ComboBox3.Text.ToUpper <> "PCM" And Me.ComboBox3.Text.ToUpper <> "RSM" Then
                ' a falls in [d, j). For example, d = 0.5 and j = 2.5 give p = 2, and a Rnd of 0.5
                ' gives a = 1.5.
                If Me.ComboBox2.Text.ToLower = "uniform" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            a(m1, p1) = p * Rnd() + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text.ToLower = "normal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            a(m1, p1) = random_norm() * j + d
                        Next
                    Next
                End If
                ' Lognormal takes Exp of the scaled and shifted normal draw, so a is always
                ' positive. For example, a draw of 0 with d = 0 gives a = 1, and d = 0 with j =
                ' 0.5 and a draw of 2 gives Exp(1), about 2.718.
                If Me.ComboBox2.Text.ToLower = "lognormal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            a(m1, p1) = Exp(random_norm() * j + d)
                        Next
                    Next
                End If
            End If
            'do it for nrm
            If Me.ComboBox3.Text.ToUpper = "NRM" Then
                ' NRM fills 10 a slots because its listing prints category a values.
                If Me.ComboBox2.Text.ToLower = "uniform" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 10
                            a(m1, p1) = p * Rnd() + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text.ToLower = "normal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 10
                            a(m1, p1) = random_norm() * j + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text.ToLower = "lognormal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 10
                            a(m1, p1) = Exp(random_norm() * j + d)
                        Next
                    Next
                End If
            End If

            'do for 3PLM, RSM and MC3PLM
            If Me.ComboBox3.Text.ToUpper = "3PLM" Or Me.ComboBox3.Text.ToUpper = "RSM" Or Me.ComboBox3.Text.ToUpper = "MC3PLM" Then
                ' For 3PLM and MC3PLM, negative uniform or normal draws are raised to 0. RSM keeps
                ' negative values, because its c slots are printed as the category - 1 values
                ' after b. For example, i = -0.1 and o = 0.3 give aa = 0.4, so a Rnd of 0.1 gives
                ' -0.06, which 3PLM stores as 0.
                If Me.ComboBox5.Text.ToLower = "uniform" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            c(m1, p1) = aa * Rnd() + i
                            If c(m1, p1) < 0 And (Me.ComboBox3.Text.ToUpper = "3PLM" Or Me.ComboBox3.Text.ToUpper = "MC3PLM") Then
                                c(m1, p1) = 0
                            End If
                        Next
                    Next
                End If
                If Me.ComboBox5.Text.ToLower = "normal" Then
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            c(m1, p1) = random_norm() * o + i
                            If c(m1, p1) < 0 And (Me.ComboBox3.Text.ToUpper = "3PLM" Or Me.ComboBox3.Text.ToUpper = "MC3PLM") Then
                                c(m1, p1) = 0
                            End If
                        Next
                    Next
                End If
                ' Beta draws for c are stored unscaled and skip the zero floor applied in the
                ' other two distributions.
                If Me.ComboBox5.Text.ToLower = "beta" Then
                    firstBetaDraw = True
                    For m1 = 1 To m
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text.ToUpper
                        For p1 = 1 To 9
                            c(m1, p1) = random_beta(i, o, firstBetaDraw)
                            firstBetaDraw = False
                        Next
                    Next
                End If
            End If


            ' difabc keeps slot 1 of a, b and c in rows 0, 1 and 2 for 1PLM, 2PLM and 3PLM items
            ' only. Columns for other models keep the zero from ReDim. For 1PLM the a row is 0,
            ' and for 2PLM the c row is 0, because those arrays were not drawn.
            For m1 = 1 To m
                If model(m1) = "1PLM" Or model(m1) = "2PLM" Or model(m1) = "3PLM" Then
                    difabc(0, m1) = a(m1, 1)
                    difabc(1, m1) = b(m1, 1)
                    difabc(2, m1) = c(m1, 1)
                End If
            Next

            ' Each field is followed by a tab, so every line ends in a tab. "#0.000" rounds to
            ' three places and always keeps a leading digit: -0.5123 prints as -0.512 and 0.5 as
            ' 0.500. Item 3 of 1PLM therefore reads "3", model, categories, then -0.512, separated
            ' by tabs.
            If Me.ComboBox3.Text.ToUpper = "1PLM" Then
                For m1 = 1 To m
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(b(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' 2PLM adds the slot 1 a value before b.
            If Me.ComboBox3.Text.ToUpper = "2PLM" Then
                For m1 = 1 To m
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(a(m1, 1), "#0.000") & vbTab & Format(b(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' Only the 3PLM listing carries the content ID, in the second column, and only these
            ' 3PLM loops write cont.
            If Me.ComboBox3.Text.ToUpper = "3PLM" Then
                For m1 = 1 To m
                    itemID(m1) = CStr(m1)
                    cont(m1) = CInt(Me.TextBox13.Text)
                    parlines(m1) = m1 & vbTab & cont(m1) & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(a(m1, 1), "#0.000") & vbTab & Format(b(m1, 1), "#0.000") & vbTab & Format(c(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' Prints a slots 1 to nDim and then one b and one c value. Only slots 1 to 9 were
            ' drawn, and the array ends at slot 10.
            If Me.ComboBox3.Text.ToUpper = "MC3PLM" Then
                For m1 = 1 To m
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab
                    For p1 = 1 To nDim
                        parlines(m1) += Format(a(m1, p1), "#0.000") & vbTab
                    Next
                    parlines(m1) += Format(b(m1, 1), "#0.000") & vbTab & Format(c(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If


            ' sort runs on item m1's b slots before they are formatted, so the line shows b in the
            ' order sort leaves it. After one a value come category - 1 b values; category 4, for
            ' example, gives three b columns.
            If Me.ComboBox3.Text.ToUpper = "GRM" Or Me.ComboBox3.Text.ToUpper = "GPCM" Then
                For m1 = 1 To m
                    sort(category, "b", m1)
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(a(m1, 1), "#0.000") & vbTab
                    For p1 = 1 To category - 1
                        parText = Format(b(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' PCM prints the sorted b values with no a column, since a was not drawn for it.
            If Me.ComboBox3.Text.ToUpper = "PCM" Then
                For m1 = 1 To m
                    sort(category, "b", m1)
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab
                    For p1 = 1 To category - 1
                        parText = Format(b(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If
            ' RSM prints b slot 1 and then category - 1 c values, after sort has run on the c
            ' slots of the item.
            If Me.ComboBox3.Text.ToUpper = "RSM" Then
                For m1 = 1 To m
                    itemID(m1) = CStr(m1)
                    sort(category, "c", m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(b(m1, 1), "#0.000") & vbTab
                    For p1 = 1 To category - 1
                        parText = Format(c(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If



            ' NRM prints category a values followed by category b values; category 3, for example,
            ' gives six numbers.
            If Me.ComboBox3.Text.ToUpper = "NRM" Then
                For m1 = 1 To m
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab
                    For p1 = 1 To category
                        parText = Format(a(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    For p1 = 1 To category
                        parText = Format(b(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' Called only after every item's arrays and listing line are filled.
            ComputeItemSummary()


            TabControl1.Enabled = True
            MenuStrip1.Enabled = True

            ToolStripProgressBar3.Value = 0
            ToolStripStatusLabel18.Image = My.Resources.blank
            ToolStripStatusLabel15.Text = "Ready"

            ' Releases the BeginUpdate above so ItemBox repaints with all new lines.
            ItemBox.EndUpdate()

            ToolStripProgressBar3.Value = 0
        End If

        '======================================================================================================================================================================= '
        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////'
        'add the item
        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////'
        '======================================================================================================================================================================= '

        If Me.CheckBox2.Checked = True Then
            'manually assigned

            Try
                ' m still holds the existing item count here. It is raised only at the end,
                ' because every loop below uses m as the offset of the first new item.
                il = CInt(TextBox_m.Text)
            Catch ex As Exception When Err.Number = 13 Or Err.Number = 6
                MessageBox.Show("Please specify the number of items first", "Error")
                Exit Sub
            End Try
            Try
                ' As in a fresh build, the content ID that the 3PLM listing gives each new item
                ' must convert before the window is disabled.
                id = CInt(Me.TextBox13.Text)
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("The content ID must be an integer between 1 and 999", "Error")
                Exit Sub
            End Try


            ' New items take the current category text, which may differ from that of earlier
            ' items. category bounds these new items' listing loops.
            Try
                category = Me.ComboBox1.Text
            Catch ex As Exception When Err.Number = 13
                MessageBox.Show("Please specify the number of response categories first", "Error")
                Exit Sub
            End Try

            If Me.ComboBox3.Text = "" Then
                MessageBox.Show("Please select model first", "Error")
                Exit Sub
            End If

            ' ReDim Preserve keeps existing entries. It works here because these arrays have a
            ' single dimension, and difabc has the item index in its last dimension, the only one
            ' Preserve may resize.
            ReDim Preserve parlines(m + il)
            ReDim Preserve cate(m + il)
            ReDim Preserve model(m + il)
            ReDim Preserve difabc(2, m + il)

            ' a, b and c have the item index in their first dimension, which Preserve cannot
            ' resize. Their contents are therefore copied to cppa, cppb and cppc, the arrays are
            ' re-created with m + il rows, and the copies are written back. Row 0 and slot 0 are
            ' not copied, since nothing here uses them.
            Dim cppa(m, 10) As Single
            Dim cppb(m, 10) As Single
            Dim cppc(m, 10) As Single

            For m1 = 1 To m
                For p1 = 1 To 10
                    cppa(m1, p1) = a(m1, p1)
                    cppb(m1, p1) = b(m1, p1)
                    cppc(m1, p1) = c(m1, p1)
                Next
            Next

            ' Plain ReDim zeroes these arrays, so the copies must be restored before any new
            ' draws. Rows for new items stay zero in any array that their model does not draw.
            ReDim a(m + il, 10)
            ReDim b(m + il, 10)
            ReDim c(m + il, 10)

            ReDim Preserve cont(m + il)
            ReDim Preserve itemID(m + il)

            ' Writes the saved parameters of items 1 to m back into the enlarged arrays.
            For m1 = 1 To m
                For p1 = 1 To 10
                    a(m1, p1) = cppa(m1, p1)
                    b(m1, p1) = cppb(m1, p1)
                    c(m1, p1) = cppc(m1, p1)
                Next
            Next


            ' Values run from m + 1 to m + il against a maximum of m + il, so the bar starts
            ' partly full. With 20 existing items and 5 new ones, it starts at 21 of 25.
            ToolStripProgressBar3.Minimum = 0
            ToolStripProgressBar3.Maximum = il + m

            '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////'
            'manually assign
            '///////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////'
            Try
                ' Unlike the fresh build, this branch compares the combo text case-sensitively.
                ' "Uniform", "Normal", "Beta", "Lognormal" and the model names must match exactly
                ' for a message or a draw to happen.
                e = CSng(Me.TextBox10.Text)
                k = CSng(Me.TextBox2.Text)
                s = k - e
            Catch ex As Exception When Err.Number = 13
                If Me.ComboBox4.Text = "Uniform" Then
                    MessageBox.Show("Please check minimum and maximum of the range for Par.b", "Error")
                End If
                If Me.ComboBox4.Text = "Normal" Then
                    MessageBox.Show("Please check the mean and the standard deviation for Par.b", "Error")
                End If

                If Me.ComboBox4.Text = "Beta" Then
                    MessageBox.Show("Please check a and b for Par.b", "Error")
                End If

                Exit Sub
            End Try
            If Me.ComboBox3.Text <> "1PLM" And Me.ComboBox3.Text <> "PCM" And Me.ComboBox3.Text <> "RSM" Then
                Try
                    d = CSng(Me.TextBox1.Text)
                    j = CSng(Me.TextBox5.Text)
                    p = j - d
                Catch ex As Exception When Err.Number = 13
                    If Me.ComboBox2.Text = "Uniform" Then
                        MessageBox.Show("Please check minimum and maximum of the range for Par.a", "Error")
                    End If
                    If Me.ComboBox2.Text = "Normal" Then
                        MessageBox.Show("Please check the mean and the standard deviation for Par.a", "Error")
                    End If
                    If Me.ComboBox2.Text = "Beta" Then
                        MessageBox.Show("Please check a and b for Par.a", "Error")
                    End If
                    Exit Sub
                End Try
            End If

            If Me.ComboBox3.Text = "3PLM" Or Me.ComboBox3.Text = "RSM" Or Me.ComboBox3.Text = "MC3PLM" Then
                Try
                    i = CSng(Me.TextBox7.Text)
                    o = CSng(Me.TextBox6.Text)
                    aa = o - i
                Catch ex As Exception When Err.Number = 13
                    If Me.ComboBox5.Text = "Uniform" Then
                        MessageBox.Show("Please check minimum and maximum of the range for Par.c", "Error")
                    End If
                    If Me.ComboBox5.Text = "Normal" Then
                        MessageBox.Show("Please check the mean and the standard deviation for Par.c", "Error")
                    End If
                    If Me.ComboBox5.Text = "Beta" Then
                        MessageBox.Show("Please check a and b for Par.c", "Error")
                    End If
                    Exit Sub
                End Try
            End If

            TabControl1.Enabled = False
            MenuStrip1.Enabled = False

            time_started = Now
            ToolStripStatusLabel18.Image = My.Resources.red_pencil
            ToolStripStatusLabel15.Text = "Processing"
            Application.DoEvents()

            ' ItemBox is not cleared in this branch, so the new lines follow the existing listing.
            ItemBox.BeginUpdate()

            ' New items take indices m + 1 to m + il, and existing items keep their values. model
            ' is stored exactly as typed in ComboBox3, so the later 1PLM, 2PLM and 3PLM tests
            ' match only that exact text.
            If Me.ComboBox3.Text = "NRM" Then
                If Me.ComboBox4.Text = "Uniform" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 10
                            b(m1, p1) = s * Rnd() + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text = "Normal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 10
                            b(m1, p1) = random_norm() * k + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text = "Beta" Then
                    firstBetaDraw = True
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 10
                            b(m1, p1) = random_beta(e, k, firstBetaDraw) * 6 - 3
                            firstBetaDraw = False
                        Next
                    Next
                End If
            Else
                If Me.ComboBox4.Text = "Uniform" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            b(m1, p1) = s * Rnd() + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text = "Normal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            b(m1, p1) = random_norm() * k + e
                        Next
                    Next
                End If
                If Me.ComboBox4.Text = "Beta" Then
                    firstBetaDraw = True
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            b(m1, p1) = random_beta(e, k, firstBetaDraw) * 6 - 3
                            firstBetaDraw = False
                        Next
                    Next
                End If
            End If

            'do it for other than 1PL
            If Me.ComboBox3.Text <> "NRM" And Me.ComboBox3.Text <> "1PLM" And Me.ComboBox3.Text <> "PCM" And Me.ComboBox3.Text <> "RSM" Then
                ' Only new rows get a values. For 1PLM, PCM and RSM the new a rows stay at the
                ' zero from the re-created array.
                If Me.ComboBox2.Text = "Uniform" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            a(m1, p1) = p * Rnd() + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text = "Normal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            a(m1, p1) = random_norm() * j + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text = "Lognormal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            a(m1, p1) = Exp(random_norm() * j + d)
                        Next
                    Next
                End If
            End If

            'do it for nrm
            If Me.ComboBox3.Text = "NRM" Then
                If Me.ComboBox2.Text = "Uniform" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 10
                            a(m1, p1) = p * Rnd() + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text = "Normal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 10
                            a(m1, p1) = random_norm() * j + d
                        Next
                    Next
                End If
                If Me.ComboBox2.Text = "Lognormal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 10
                            a(m1, p1) = Exp(random_norm() * j + d)
                        Next
                    Next
                End If
            End If


            'do for 3PLM, RSM and MC3PLM
            If Me.ComboBox3.Text = "3PLM" Or Me.ComboBox3.Text = "RSM" Or Me.ComboBox3.Text = "MC3PLM" Then
                ' Uses the same zero floor as the fresh build: only 3PLM and MC3PLM clamp negative
                ' uniform or normal c draws.
                If Me.ComboBox5.Text = "Uniform" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            c(m1, p1) = aa * Rnd() + i
                            If c(m1, p1) < 0 And (Me.ComboBox3.Text = "3PLM" Or Me.ComboBox3.Text = "MC3PLM") Then
                                c(m1, p1) = 0
                            End If
                        Next
                    Next
                End If
                If Me.ComboBox5.Text = "Normal" Then
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            c(m1, p1) = random_norm() * o + i
                            If c(m1, p1) < 0 And (Me.ComboBox3.Text = "3PLM" Or Me.ComboBox3.Text = "MC3PLM") Then
                                c(m1, p1) = 0
                            End If
                        Next
                    Next
                End If
                If Me.ComboBox5.Text = "Beta" Then
                    firstBetaDraw = True
                    For m1 = 1 + m To m + il
                        cate(m1) = Me.ComboBox1.Text
                        model(m1) = Me.ComboBox3.Text
                        For p1 = 1 To 9
                            c(m1, p1) = random_beta(i, o, firstBetaDraw)
                            firstBetaDraw = False
                        Next
                    Next
                End If
            End If

            ' This pass covers all m + il items. It rewrites difabc for existing 1PLM, 2PLM and
            ' 3PLM items from the restored a, b and c, which hold the same values as before.
            For m1 = 1 To m + il
                If model(m1) = "1PLM" Or model(m1) = "2PLM" Or model(m1) = "3PLM" Then
                    difabc(0, m1) = a(m1, 1)
                    difabc(1, m1) = b(m1, 1)
                    difabc(2, m1) = c(m1, 1)
                End If
            Next

            ' Each line starts with the absolute item number, so the first item appended after 20
            ' existing ones is numbered 21.
            If Me.ComboBox3.Text = "1PLM" Then
                For m1 = 1 + m To m + il
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(b(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    ' The new total is passed as the second argument, matching the bar's Maximum.
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            If Me.ComboBox3.Text = "2PLM" Then
                For m1 = 1 + m To m + il
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(a(m1, 1), "#0.000") & vbTab & Format(b(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            If Me.ComboBox3.Text = "3PLM" Then
                For m1 = 1 + m To m + il
                    itemID(m1) = CStr(m1)
                    ' The content ID is applied to every new item. It was checked before the UI
                    ' was disabled.
                    cont(m1) = CInt(Me.TextBox13.Text)
                    parlines(m1) = m1 & vbTab & cont(m1) & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(a(m1, 1), "#0.000") & vbTab & Format(b(m1, 1), "#0.000") & vbTab & Format(c(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' Same layout as the fresh build: nDim a values, then b and c from slot 1.
            If Me.ComboBox3.Text = "MC3PLM" Then
                For m1 = 1 + m To m + il
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab
                    For p1 = 1 To nDim
                        parlines(m1) += Format(a(m1, p1), "#0.000") & vbTab
                    Next
                    parlines(m1) += Format(b(m1, 1), "#0.000") & vbTab & Format(c(m1, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' As in the fresh build, the b slots of each new item are sorted before formatting.
            If Me.ComboBox3.Text = "GRM" Or Me.ComboBox3.Text = "GPCM" Then
                For m1 = 1 + m To m + il
                    sort(category, "b", m1)
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(a(m1, 1), "#0.000") & vbTab
                    For p1 = 1 To category - 1
                        parText = Format(b(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            If Me.ComboBox3.Text = "PCM" Then
                For m1 = 1 + m To m + il
                    sort(category, "b", m1)
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab
                    For p1 = 1 To category - 1
                        parText = Format(b(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If


            ' RSM sorts and prints the c slots of each new item after its single b value.
            If Me.ComboBox3.Text = "RSM" Then
                For m1 = 1 + m To m + il
                    sort(category, "c", m1)
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab & Format(b(m1, 1), "#0.000") & vbTab
                    For p1 = 1 To category - 1
                        parText = Format(c(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' NRM prints category a values and then category b values for each new item.
            If Me.ComboBox3.Text = "NRM" Then
                For m1 = 1 + m To m + il
                    itemID(m1) = CStr(m1)
                    parlines(m1) = m1 & vbTab & model(m1) & vbTab & cate(m1) & vbTab
                    For p1 = 1 To category
                        parText = Format(a(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    For p1 = 1 To category
                        parText = Format(b(m1, p1), "#0.000") & vbTab
                        parlines(m1) = parlines(m1) + parText
                    Next
                    ToolStripProgressBar3.Value = m1
                    timing(m1, m + il)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(m1))
                Next
            End If

            ' m is raised only now, after every loop has used the old m as the offset.
            ' ComputeItemSummary then runs over all m + il items.
            m = m + il
            ComputeItemSummary()

            TabControl1.Enabled = True
            MenuStrip1.Enabled = True

            ToolStripProgressBar3.Value = 0
            ToolStripStatusLabel18.Image = My.Resources.blank
            ToolStripStatusLabel15.Text = "Ready"

            ' Releases the BeginUpdate taken before the new lines were added.
            ItemBox.EndUpdate()

            ToolStripProgressBar3.Value = 0

        End If

    End Sub

End Class
