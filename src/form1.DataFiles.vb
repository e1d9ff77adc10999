' Loads and saves the form's tab-delimited data: examinee theta files into ThetaGrid, and item
' parameter files into parallel 1-based arrays plus the display lines in parlines. readinability
' fills the grid, sets the shared n and nDim, trims unused θ columns and then calls
' ComputeDescriptTheta. readinitem counts the file's lines, parses each item's model and
' parameters into a, b, c, cont, model and cate, rebuilds parlines in the column set chosen by
' ComboBox3, and calls ComputeItemSummary. The save handlers write ThetaGrid rows (bounded by n
' and nDim) or parlines back out, so they depend on a read having set that state first. The
' remaining handlers show parameter shifts for selected items and keep paired text boxes in step
' as a value and its difference from a base.
Imports System.IO

Partial Public Class form1
    Inherits System.Windows.Forms.Form

    'READINABILITY: Participant data
    Private Sub readinability(ByVal wga As String)
        ' Slot 0 holds the ID, slot 1 holds θ1 and slots 2–5 hold further θs, matching the grid's
        ' ID column plus five θ columns.
        Dim row(5) As String '-> reading data
        Dim x As String
        ' The grid is built with all five θ columns; surplus columns are removed after reading,
        ' according to nDim.
        nDim = 5
        ThetaGrid.Columns.Clear() 'Clears the table for new data
        ThetaGrid.Columns.Add("ID", "ID")
        ThetaGrid.RowHeadersVisible = False
        For c As Integer = 1 To nDim
            Dim id As String = "theta_" & CStr(c)
            Dim title As String = "θ" & CStr(c)
            ThetaGrid.Columns.Add(id, title)
        Next
        ThetaGrid.AutoResizeColumns()
        Dim lines() As String
        ReDim lines(1)
        Dim length As Integer
        ToolStripStatusLabel15.Text = "Processing"
        FileOpen(1, wga, OpenMode.Input)

        ' n counts data rows read; the save handler and Button4 rely on it as the row count.
        n = 0
        Do While Not EOF(1)
            x = LineInput(1)
            ' A blank line ends reading, so any rows after it are ignored.
            If x = "" Then Exit Do
            n += 1
            ' Cleared for each line, so θ cells a line leaves empty do not keep the previous
            ' line's values.
            ReDim row(5)
            ' A line with fewer than two tab fields makes lines(1) throw, and this method has no
            ' handler for it.
            lines = x.Split(vbTab)
            length = lines.Length

            row(1) = lines(1)
            row(0) = lines(0)

            ' With exactly two fields there is one θ; otherwise lines(2) is parsed with CSng and
            ' stored back into the String array as text.
            If length <> 2 Then
                row(2) = CSng(lines(2))
                nDim = 2

                ' Each case sets nDim to the number of leading non-empty θ fields. For example,
                ' fields ID, θ1, θ2, θ3, "", "" (length 6) give nDim 3 because lines(4) is empty.
                ' Lines of length 3, or longer than 6, match no case and keep nDim 2.
                Select Case length
                    Case 6
                        If lines(3) <> "" Then
                            row(3) = CSng(lines(3))
                            nDim = 3
                            If lines(4) <> "" Then
                                row(4) = CSng(lines(4))
                                nDim = 4
                                If lines(5) <> "" Then
                                    row(5) = CSng(lines(5))
                                    nDim = 5
                                End If
                            End If
                        End If
                        row(2) = CSng(lines(2))
                    Case 5
                        If lines(3) <> "" Then
                            row(3) = CSng(lines(3))
                            nDim = 3
                            If lines(4) <> "" Then
                                row(4) = CSng(lines(4))
                                nDim = 4
                            End If
                        End If
                        row(2) = CSng(lines(2))
                    Case 4
                        If lines(3) <> "" Then
                            row(3) = CSng(lines(3))
                            nDim = 3
                        End If
                        row(2) = CSng(lines(2))
                End Select
            Else
                nDim = 1
            End If
            ThetaGrid.Rows.Add(row)
        Loop
        ' nDim holds the value from the last line read, so column trimming follows that line
        ' alone. If the file yields no rows, nDim stays 5 and no column is removed.
        If nDim = 1 Then
            ThetaGrid.Columns.Remove("theta_5")
            ThetaGrid.Columns.Remove("theta_4")
            ThetaGrid.Columns.Remove("theta_3")
            ThetaGrid.Columns.Remove("theta_2")
            ' With a single θ, the ID column gets 80 pixels and θ1 takes the rest of the grid
            ' width.
            ThetaGrid.Columns(0).Width = 80
            ThetaGrid.Columns(1).Width = ThetaGrid.Width - ThetaGrid.Columns(0).Width
        End If
        If nDim = 2 Then
            ThetaGrid.Columns.Remove("theta_5")
            ThetaGrid.Columns.Remove("theta_4")
            ThetaGrid.Columns.Remove("theta_3")
        End If
        If nDim = 3 Then
            ThetaGrid.Columns.Remove("theta_5")
            ThetaGrid.Columns.Remove("theta_4")
        End If
        If nDim = 4 Then
            ThetaGrid.Columns.Remove("theta_5")
        End If
        FileClose(1)
        ' Runs after the file is closed and every row is in the grid, so the summary sees the
        ' complete data.
        ComputeDescriptTheta()
        ToolStripStatusLabel15.Text = "Ready"
    End Sub
    ''' <summary>
    ''' Reads an item parameter file. A name ending in "wgix" (any case) selects the extended
    ''' layout, where field 1 is cont and model, category and parameters sit one field further
    ''' right.
    ''' </summary>
    Private Sub readinitem(ByVal wgi)
        Dim line As String
        Dim extendedLayout As Boolean = False
        Dim lines() As String
        Dim x As String
        Try
            time_started = Now
            ' Only the last four characters are compared. A path shorter than four characters
            ' makes Substring throw, which the Catch below reports.
            If (wgi.ToString.ToLower.Substring(wgi.ToString.Length - 4, 4)) = "wgix" Then
                extendedLayout = True
            End If
            FileOpen(2, wgi, OpenMode.Input)
            ' The first pass counts lines up to the first blank one so the arrays can be sized.
            ' For three lines followed by a blank, m reaches 4 and is then reduced to 3.
            m = 0
            Do While Not EOF(2)
                m = m + 1
                line = LineInput(2)
                If line = "" Then
                    m = m - 1
                    Exit Do
                End If
            Loop
            FileClose(2)
            FileOpen(2, wgi, OpenMode.Input)
            ReDim parlines(m)
            ItemBox.Items.Clear()
            For i As Integer = 1 To m 'item data
                ' Two extra tabs guarantee trailing empty fields when the line is split. For
                ' example, "5\t1PLM\tD\t0.25" splits to indices 0–5, with 4 and 5 empty.
                parlines(i) = LineInput(2) & vbTab & vbTab
            Next
            FileClose(2)
            ' The arrays are indexed from 1 and index 0 is unused; only column 1 of a, b and c is
            ' filled here, and difabc starts at zero.
            ReDim b(m, 10), a(m, 10), c(m, 10)
            ReDim cont(m), model(m), cate(m), non(m, 1000), difabc(2, m), itemID(m)
            ToolStripProgressBar3.Minimum = 0
            ToolStripProgressBar3.Maximum = m
            For r As Integer = 1 To m
                x = parlines(r)
                lines = x.Split(vbTab)
                itemID(r) = lines(0)
                If extendedLayout = True Then
                    model(r) = lines(2).ToUpper
                    cate(r) = lines(3).ToUpper
                Else
                    model(r) = lines(1).ToUpper
                    cate(r) = lines(2).ToUpper
                End If
                ' A model other than 1PLM, 2PLM or 3PLM leaves a, b, c and cont at their zero
                ' defaults for that item.
                If model(r).ToUpper = "1PLM" Then
                    If extendedLayout = True Then
                        cont(r) = CInt(lines(1))
                        a(r, 1) = 1
                        ' A saved pool lists 1PLM items in the 3PLM layout (a 1.000, b, c 0.000).
                        b(r, 1) = CSng(If(lines(5) = "", lines(4), lines(5)))
                        c(r, 1) = 0
                    Else
                        cont(r) = 1
                        a(r, 1) = 1
                        b(r, 1) = CSng(lines(3))
                        c(r, 1) = 0
                    End If
                End If
                If model(r).ToUpper = "2PLM" Then
                    If extendedLayout = True Then
                        cont(r) = CInt(lines(1))
                        a(r, 1) = CSng(lines(4))
                        b(r, 1) = CSng(lines(5))
                        c(r, 1) = 0
                    Else
                        cont(r) = 1
                        a(r, 1) = CSng(lines(3))
                        b(r, 1) = CSng(lines(4))
                        c(r, 1) = 0
                    End If
                End If
                If model(r).ToUpper = "3PLM" Then
                    If extendedLayout = True Then
                        cont(r) = CInt(lines(1))
                        a(r, 1) = CSng(lines(4))
                        b(r, 1) = CSng(lines(5))
                        c(r, 1) = CSng(lines(6))
                    Else
                        cont(r) = 1
                        a(r, 1) = CSng(lines(3))
                        b(r, 1) = CSng(lines(4))
                        c(r, 1) = CSng(lines(5))
                    End If
                End If
            Next
            ' parlines is rebuilt in the extended layout whatever the input layout was, and items
            ' are renumbered 1..m, replacing the IDs just read. ComboBox3 sets how many parameter
            ' columns follow. If it matches none of the three models, parlines keeps the raw lines
            ' and ItemBox stays empty.
            If ComboBox3.Text.ToUpper = "1PLM" Then
                For r As Integer = 1 To m
                    itemID(r) = CStr(r)
                    parlines(r) = CStr(r) & vbTab &
                        cont(r) & vbTab &
                        model(r) & vbTab &
                        cate(r) & vbTab &
                        Format(b(r, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = r
                    ' timing receives progress as current and total; DoEvents lets the form
                    ' repaint during long loads.
                    Call timing(r, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(r))
                Next
            End If
            If ComboBox3.Text.ToUpper = "2PLM" Then
                For r As Integer = 1 To m
                    itemID(r) = CStr(r)
                    parlines(r) = CStr(r) & vbTab &
                        cont(r) & vbTab &
                        model(r) & vbTab &
                        cate(r) & vbTab &
                        Format(a(r, 1), "#0.000") & vbTab &
                        Format(b(r, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = r
                    Call timing(r, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(r))
                Next
            End If
            If ComboBox3.Text.ToUpper = "3PLM" Then
                For r As Integer = 1 To m
                    itemID(r) = CStr(r)
                    parlines(r) = CStr(r) & vbTab &
                        cont(r) & vbTab &
                        model(r) & vbTab &
                        cate(r) & vbTab &
                        Format(a(r, 1), "#0.000") & vbTab &
                        Format(b(r, 1), "#0.000") & vbTab &
                        Format(c(r, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = r

                    Call timing(r, m)
                    Application.DoEvents()
                    ItemBox.Items.Add(parlines(r))
                Next

            End If
            ' Both log lines are written only after every item has parsed and parlines has been
            ' rebuilt.
            TextBox100.AppendText("[" & CStr(Date.Now) & "] Item file, '" & wgi & "' has been loaded." & vbCrLf)
            TextBox100.AppendText("[" & CStr(Date.Now) & "] " & CStr(m) & " items were loaded." & vbCrLf)
            Call ComputeItemSummary()
        Catch ex As Exception
            ' Any exception during counting, parsing or rebuilding lands here. The arrays and
            ' parlines keep whatever was filled before the failure.
            TextBox100.AppendText("[" & CStr(Date.Now) & "] SimulCAT detected abnormalities in the item file, '" & wgi & "'." & vbCrLf)
            MessageBox.Show("Incorrect data or format in the line", "ERROR")
        End Try
    End Sub
    Private Sub ContentsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Call System.Windows.Forms.Help.ShowHelp(Me, Application.StartupPath & "\" & "wingen.hlp")
    End Sub
    ''' <summary>
    ''' Writes each grid row as ID, θ1 … θnDim separated by tabs, which is the same layout
    ''' readinability reads.
    ''' </summary>
    Private Sub ExamineeDataToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem10.Click
        Dim result As DialogResult
        Dim line As Object
        SaveFileDialog2.Filter = "WinGen Examinee Data Files (*.wge)|*.wge|All Files (*.*)|*.*"
        result = SaveFileDialog2.ShowDialog()
        If result <> Windows.Forms.DialogResult.OK Then Return
        If SaveFileDialog2.FileName.Length <= 0 Then Return
        FileOpen(11, SaveFileDialog2.FileName, OpenMode.Output)
        ' Write the grid back out to the file
        time_started = Now
        ToolStripStatusLabel15.Text = "Processing"
        ToolStripProgressBar3.Minimum = 0
        ' The loop is bounded by n, so it relies on the grid and n having been set by a prior
        ' read.
        ToolStripProgressBar3.Maximum = n - 1
        For r As Integer = 0 To n - 1
            line = ThetaGrid.Rows(r).Cells(0).Value & vbTab & ThetaGrid.Rows(r).Cells(1).Value
            If nDim >= 2 Then
                For s As Integer = 2 To nDim
                    line += vbTab & ThetaGrid.Rows(r).Cells(s).Value
                Next
            End If
            PrintLine(11, line)
            ' r/5000 equals CInt(r/5000) only for multiples of 5000 (for example, r=10000 gives 2
            ' = 2). The UI therefore updates every 5000th row, or on every row when n ≤ 10000.
            If r / 5000 = CInt(r / 5000) Or n <= 10000 Then
                ToolStripProgressBar3.Value = r
                Application.DoEvents()
                Call timing(r + 1, n)
            End If
        Next
        ToolStripStatusLabel15.Text = "Ready"
        ToolStripProgressBar3.Value = 0
        FileClose(11)
    End Sub
    ''' <summary>
    ''' Writes parlines unchanged. After readinitem they are in the extended layout, so the saved
    ''' file reads back correctly under a .wgix name.
    ''' </summary>
    Private Sub ItemParameterDataToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem11.Click, ItemToolStripMenuItem1.Click
        Dim result As DialogResult
        SaveFileDialog3.Filter = "WinGen extended item paramater files (*.wgix)|*.wgix|All Files (*.*)|*.*"
        result = SaveFileDialog3.ShowDialog()
        If result <> Windows.Forms.DialogResult.OK Then Return
        If SaveFileDialog3.FileName.Length <= 0 Then Return
        FileOpen(22, SaveFileDialog3.FileName, OpenMode.Output)
        For i As Integer = 1 To m
            PrintLine(22, parlines(i))
        Next
        FileClose(22)
    End Sub
    ''' <summary>
    ''' Does nothing when toggle_GeneralUse is True; otherwise it writes parlines next to the file
    ''' named in TextBox4.
    ''' </summary>
    Private Sub saveItemParameters_syntax()
        Dim item_filename As String
        If toggle_GeneralUse = True Then
            Exit Sub
        End If
        ' The item file takes TextBox4's folder and name with its extension replaced, so
        ' "runs\study.txt" gives "runs\study.wgix", the extended layout that parlines holds.
        item_filename = Path.GetDirectoryName(TextBox4.Text) & "\" & Path.GetFileNameWithoutExtension(TextBox4.Text) & ".wgix"
        FileOpen(22, item_filename, OpenMode.Output)
        For i As Integer = 1 To m
            PrintLine(22, parlines(i))
        Next
        FileClose(22)
    End Sub
    Private Sub ExitToolStripMenuItem1_Click_1(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem1.Click
        Me.Close()
    End Sub
    Private Sub AboutToolStripMenuItem_Click_1(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.ShowDialog()
    End Sub
    Private Sub histogram()
        Form2.ShowDialog()
    End Sub
    ''' <summary>
    ''' An n of zero means no theta values have been read or generated yet.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        If n <= 0 Then
            MessageBox.Show("Please generate/read-in theta values first. Plotting has been aborted.", "Plotting Aborted", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Call histogram()
    End Sub
    ''' <summary>
    ''' ItemBox indices are 0-based while model, itemID, a, b and c are 1-based, hence the +1.
    ''' Selecting any item of another model aborts before ListBox1 is cleared, so the previous table
    ''' stays shown.
    ''' </summary>
    Private Sub ItemBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ItemBox.SelectedIndexChanged
        Dim x As Integer
        Dim p As String
        x = ItemBox.SelectedIndices.Count
        For v As Integer = 1 To x
            If model(ItemBox.SelectedIndices(v - 1) + 1) = "1PLM" Or model(ItemBox.SelectedIndices(v - 1) + 1) = "2PLM" Or model(ItemBox.SelectedIndices(v - 1) + 1) = "3PLM" Then
                Continue For
            Else
                MsgBox("Items that are not of unidimensional dichatomous response have been selected. Multiple file readin mode should be used to introduce DIF for polytomous/multidimensional models")
                Exit Sub
            End If
        Next
        ListBox1.Items.Clear()
        ' The header occupies ListBox1 index 0, which is why the guard handlers below treat index
        ' 0 as "no item selected".
        p = "Item" & vbTab & "a" & vbTab & "b" & vbTab & "c" & vbTab & "DIF_a" & vbTab & "DIF_b" & vbTab & "DIF_c"
        ListBox1.Items.Add(p)
        For i As Integer = 1 To x
            ' Each DIF column is the difabc value minus the base parameter. For an item whose
            ' difabc entries are still zero, an a of 1.200 shows DIF_a as -1.200.
            p = itemID(ItemBox.SelectedIndices(i - 1) + 1) & vbTab &
                Format(a(ItemBox.SelectedIndices(i - 1) + 1, 1), "#0.000") & vbTab &
                Format(b(ItemBox.SelectedIndices(i - 1) + 1, 1), "#0.000") & vbTab &
                Format(c(ItemBox.SelectedIndices(i - 1) + 1, 1), "#0.000") & vbTab &
                Format(difabc(0, ItemBox.SelectedIndices(i - 1) + 1) - a(ItemBox.SelectedIndices(i - 1) + 1, 1), "#0.000") & vbTab &
                Format(difabc(1, ItemBox.SelectedIndices(i - 1) + 1) - b(ItemBox.SelectedIndices(i - 1) + 1, 1), "#0.000") & vbTab &
                Format(difabc(2, ItemBox.SelectedIndices(i - 1) + 1) - c(ItemBox.SelectedIndices(i - 1) + 1, 1), "#0.000")
            ListBox1.Items.Add(p)
        Next
    End Sub
    ''' <summary>
    ''' Sets TextBox22 to TextBox21 minus the base in TextBox211; textbox13_TextChanged does the
    ''' reverse, so the pair holds a value and its shift. For example, base 1.000 and value 1.250
    ''' give 0.250. Non-numeric text, including an empty base, raises the message.
    ''' </summary>
    Private Sub textbox12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If TextBox21.Text <> "" Then TextBox22.Text = CSng(TextBox21.Text) - CSng(TextBox211.Text)
        Catch ex As Exception
            MsgBox("Please input valid number")
        End Try
    End Sub
    ''' <summary>
    ''' Same value-minus-base rule, applied to TextBox47 against the base in TextBox43, with the
    ''' result in TextBox46.
    ''' </summary>
    Private Sub textbox15_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If TextBox47.Text <> "" Then TextBox46.Text = CSng(TextBox47.Text) - CSng(TextBox43.Text)
        Catch ex As Exception
            MsgBox("Please input valid number")
        End Try
    End Sub
    ''' <summary>
    ''' Same rule, applied to TextBox51 against the base in TextBox52, with the result in TextBox44.
    ''' </summary>
    Private Sub textbox18_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If TextBox51.Text <> "" Then TextBox44.Text = CSng(TextBox51.Text) - CSng(TextBox52.Text)
        Catch ex As Exception
            MsgBox("Please input valid number")
        End Try
    End Sub
    ''' <summary>
    ''' Reverse direction: the new value is the base plus the typed shift, formatted to three
    ''' decimals.
    ''' </summary>
    Private Sub textbox13_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If TextBox22.Text <> "" Then TextBox21.Text = Format(CSng(TextBox211.Text) + CSng(TextBox22.Text), "#0.000")
        Catch ex As Exception
            MsgBox("Please input valid number")
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of textbox15: TextBox47 becomes TextBox43 plus TextBox46.
    ''' </summary>
    Private Sub textbox14_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If TextBox46.Text <> "" Then TextBox47.Text = Format(CSng(TextBox43.Text) + CSng(TextBox46.Text), "#0.000")
        Catch ex As Exception
            MsgBox("Please input valid number")
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of textbox18: TextBox51 becomes TextBox52 plus TextBox44.
    ''' </summary>
    Private Sub textbox17_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If TextBox44.Text <> "" Then TextBox51.Text = Format(CSng(TextBox52.Text) + CSng(TextBox44.Text), "#0.000")
        Catch ex As Exception
            MsgBox("Please input valid number")
        End Try
    End Sub
    ''' <summary>
    ''' Only warns when the header row or nothing is selected in ListBox1; otherwise it does
    ''' nothing.
    ''' </summary>
    Private Sub textbox13_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox1.SelectedIndex = 0 Or ListBox1.SelectedIndex = -1 Then
            MsgBox("Select an item that is to be with DIF first")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Same selection check as textbox13_TextChanged_1.
    ''' </summary>
    Private Sub textbox14_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox1.SelectedIndex = 0 Or ListBox1.SelectedIndex = -1 Then
            MsgBox("Select an item that is to be with DIF first")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Same selection check as textbox13_TextChanged_1.
    ''' </summary>
    Private Sub textbox17_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox1.SelectedIndex = 0 Or ListBox1.SelectedIndex = -1 Then
            MsgBox("Select an item that is to be with DIF first")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Same selection check as textbox13_TextChanged_1.
    ''' </summary>
    Private Sub textbox12_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox1.SelectedIndex = 0 Or ListBox1.SelectedIndex = -1 Then
            MsgBox("Select an item that is to be with DIF first")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Same selection check as textbox13_TextChanged_1.
    ''' </summary>
    Private Sub textbox15_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox1.SelectedIndex = 0 Or ListBox1.SelectedIndex = -1 Then
            MsgBox("Select an item that is to be with DIF first")
            Exit Sub
        End If
    End Sub
End Class
