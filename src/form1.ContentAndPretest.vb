' Loads content-balancing files and precalibrated pretest item files, simulates answers to pretest
' items, and connects menu items and buttons to the other loaders. Each menu or button handler
' shows a file dialog and wraps its reader in ProcessingModeOn and ProcessingModeOff. The readers
' fill arrays shared across the form: contentScript or contentPercent, and preM with preA, preB,
' preC, PreCont, preModel, preCate and preItemID. AdministerPreItems reads preM, preA, preB and
' preC, so ReadinPreitem has to succeed before it runs. Progress and errors are logged to
' TextBox100.
Imports System.IO
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Drawing.Image
Imports System.Drawing.Imaging.ImageFormat

Partial Public Class form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The first line picks the format: "scr" fills integer pairs into contentScript and selects
    ''' RadioButton32, and "wei" fills single pairs into contentPercent and selects RadioButton33.
    ''' Data rows run until end of file or the first line that holds ";", and they are stored from
    ''' index 1. For example, a "Script" header, rows "1&lt;tab&gt;5" and "2&lt;tab&gt;3", then ";"
    ''' gives a = 2, contentScript(0,1) = 1 and contentScript(1,1) = 5.
    ''' </summary>
    Private Sub ReadinContentBalancing(ByVal scc As String)
        ' File number 8 stays open across the whole routine, and each Return path below closes it
        ' first.
        FileOpen(8, scc, OpenMode.Input)
        Dim NewLine As String
        Dim splitLine() As String
        ' An empty file gives an empty first line, which the format check below refuses.
        NewLine = If(EOF(8), "", LineInput(8))
        ListBox1.Items.Clear()
        ' The match is a case-insensitive substring test, so "Script" and "Weight" both match. A
        ' header containing both "scr" and "wei" takes the script branch.
        If NewLine.ToLower.Contains("scr") Then
            Me.RadioButton32.Checked = True
            Dim a As Integer = 0
            ' The second dimension has room for 1,000,000 rows. A longer file raises an index
            ' error inside the Try and aborts like a malformed row.
            ReDim contentScript(1, 1000000)
            System.Array.Clear(contentScript, 0, contentScript.Length)
            Do Until EOF(8) = True
                NewLine = LineInput(8)
                ' Anything after the terminator line is ignored.
                If NewLine.Contains(";") Then Exit Do
                a += 1
                splitLine = NewLine.Split(vbTab)
                Try
                    ' A row with fewer than two tab-separated fields, or a non-numeric field,
                    ' throws here and lands in the Catch. CInt rounds, so "2.5" is stored as 2.
                    contentScript(0, a) = CInt(splitLine(0))
                    contentScript(1, a) = CInt(splitLine(1))
                    ListBox1.Items.Add(NewLine)

                Catch ex As Exception
                    ' On abort, rows already listed stay in ListBox1, and the array keeps its full
                    ' size because the trim below is skipped.
                    MessageBox.Show("SimulCAT detected abnormalities in the content file. Process aborted", "SimulCAT", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    FileClose(8)
                    Return
                End Try
            Loop
            ' Preserve can only resize the last dimension, which is the one trimmed here. Valid
            ' rows are 1 to a, and column 0 stays zero. With no data rows, a = 0 leaves only that
            ' column.
            ReDim Preserve contentScript(1, a)
            TextBox100.AppendText("[" & DateTime.Now & "] Content script file has been loaded." & vbCrLf)

            TextBox100.AppendText("[" & DateTime.Now & "] The script contained content informaton for " & a & " items." & vbCrLf)
        ElseIf NewLine.ToLower.Contains("wei") Then
            Me.RadioButton33.Checked = True
            Dim a As Integer = 0
            ReDim contentPercent(1, 1000000)
            System.Array.Clear(contentPercent, 0, contentPercent.Length)
            Do Until EOF(8) = True
                NewLine = LineInput(8)
                If NewLine.Contains(";") Then Exit Do
                a += 1
                splitLine = NewLine.Split(vbTab)
                Try
                    contentPercent(0, a) = CSng(splitLine(0))
                    contentPercent(1, a) = CSng(splitLine(1))
                    ListBox1.Items.Add(NewLine)

                Catch ex As Exception
                    MessageBox.Show("SimulCAT detected abnormalities in the content file. Process aborted", "SimulCAT", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    FileClose(8)
                    Return
                End Try
            Loop
            ' The weights branch trims the same way but writes no log line.
            ReDim Preserve contentPercent(1, a)
        Else
            MessageBox.Show("SimulCAT detected abnormalities in the content file. Process aborted", "SimulCAT", MessageBoxButtons.OK, MessageBoxIcon.Error)
            FileClose(8)
            Return
        End If
        FileClose(8)
    End Sub

    ''' <summary>
    ''' One handler serves all three radio buttons. Only RadioButton31 disables Button6 and
    ''' ListBox1, and either of the other two enables them.
    ''' </summary>
    Private Sub RadioButton31_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton31.CheckedChanged, RadioButton32.CheckedChanged, RadioButton33.CheckedChanged
        If RadioButton31.Checked Then
            Button6.Enabled = False
            ListBox1.Enabled = False
        Else
            Button6.Enabled = True
            ListBox1.Enabled = True
        End If
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        OpenFileDialog9.FileName = ""
        OpenFileDialog9.Filter = "WinGen extended item parameter files (*.wgix)|*.wgix|All Files (*.*)|*.*"
        If OpenFileDialog9.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog9.FileName.Length > 0 Then
                ProcessingModeOn()
                ReadinPreitem(OpenFileDialog9.FileName)
                ProcessingModeOff()
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the file in two passes: the first counts lines into preM, and the second reads exactly
    ''' that many. Each line is then parsed into 3PL form, and ListBox2 is rebuilt from the parsed
    ''' arrays.
    ''' </summary>
    Private Sub ReadinPreitem(ByVal wgi)
        Dim PreParline As String
        Dim preparsedline() As String
        Dim readline As String
        Dim wgix As Boolean = False
        Try
            time_started = Now
            ' The layout is chosen by extension alone. In .wgix the fields are ID, content, model,
            ' category, then parameters. Otherwise the fields are ID, model, category, then
            ' parameters, and content is fixed at 1. A path under four characters makes Substring
            ' throw, which the Catch reports.
            If wgi.ToString.ToLower.Substring(wgi.ToString.Length - 4, 4) = "wgix" Then wgix = True
            FileOpen(2, wgi, OpenMode.Input)
            ' Counting stops at end of file or at the first blank line. For example, three lines
            ' then a blank line: preM reaches 4 on the blank line and drops back to 3.
            preM = 0
            Do While Not EOF(2)
                preM += 1
                PreParline = LineInput(2)
                If PreParline = "" Then
                    preM -= 1
                    Exit Do
                End If
            Loop
            FileClose(2)
            FileOpen(2, wgi, OpenMode.Input)

            ' Arrays are sized preM with index 0 unused, so items live at 1 to preM.
            ReDim preParlines(preM)
            ListBox2.Items.Clear()

            For i = 1 To preM
                ' The two extra tabs mean Split always yields at least three fields, even for a
                ' line with no tabs.
                preParlines(i) = LineInput(2) & vbTab & vbTab
            Next

            FileClose(2)
            ' Only column 1 of the second dimension is written in this file.
            ReDim preB(preM, 10)
            ReDim preA(preM, 10)
            ReDim preC(preM, 10)

            ReDim PreCont(preM)
            ReDim preModel(preM)
            ReDim preCate(preM)
            ReDim preItemID(preM)

            With ToolStripProgressBar3
                .Minimum = 0
                .Maximum = preM
            End With

            For i = 1 To preM
                readline = CStr(preParlines(i))
                preparsedline = readline.Split(vbTab)
                preItemID(i) = preparsedline(0)

                If wgix Then
                    preModel(i) = preparsedline(2).ToUpper
                    preCate(i) = preparsedline(3).ToUpper
                Else
                    preModel(i) = preparsedline(1).ToUpper
                    preCate(i) = preparsedline(2).ToUpper
                End If

                ' Every model is stored as a, b, c: 1PLM gets a = 1 and c = 0, and 2PLM gets c =
                ' 0. This lets AdministerPreItems call Prob3PLM for any item. A model not matching
                ' any of the three leaves that item's parameters and PreCont at zero.
                If preModel(i).ToUpper = "1PLM" Then
                    If wgix Then
                        PreCont(i) = CInt(preparsedline(1))
                        preA(i, 1) = 1
                        preB(i, 1) = CSng(preparsedline(4))
                        preC(i, 1) = 0
                    Else
                        PreCont(i) = 1
                        preA(i, 1) = 1
                        preB(i, 1) = CSng(preparsedline(3))
                        preC(i, 1) = 0
                    End If
                End If

                If preModel(i).ToUpper = "2PLM" Then
                    If wgix Then
                        PreCont(i) = CInt(preparsedline(1))
                        preA(i, 1) = CSng(preparsedline(4))
                        preB(i, 1) = CSng(preparsedline(5))
                        preC(i, 1) = 0
                    Else
                        PreCont(i) = 1
                        preA(i, 1) = CSng(preparsedline(3))
                        preB(i, 1) = CSng(preparsedline(4))
                        preC(i, 1) = 0
                    End If
                End If

                If preModel(i).ToUpper = "3PLM" Then
                    If wgix Then
                        PreCont(i) = CInt(preparsedline(1))
                        preA(i, 1) = CSng(preparsedline(4))
                        preB(i, 1) = CSng(preparsedline(5))
                        preC(i, 1) = CSng(preparsedline(6))
                    Else
                        PreCont(i) = 1
                        preA(i, 1) = CSng(preparsedline(3))
                        preB(i, 1) = CSng(preparsedline(4))
                        preC(i, 1) = CSng(preparsedline(5))
                    End If
                End If

            Next

            ' The display format follows ComboBox3, not each item's own model. If ComboBox3
            ' matches none of the three, the arrays are filled but ListBox2 stays empty.
            If ComboBox3.Text.ToUpper = "1PLM" Then
                For j = 1 To preM

                    ' The file's item IDs are overwritten by sequence numbers 1 to preM.
                    preItemID(j) = j
                    preParlines(j) = CStr(j) & vbTab & PreCont(j) & vbTab & preModel(j) & vbTab & preCate(j) & vbTab & Format(preB(j, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = j
                    timing(j, preM)
                    ' DoEvents lets the form repaint the progress bar and list during the loop.
                    Application.DoEvents()
                    ListBox2.Items.Add(preParlines(j))
                Next j
            End If

            If ComboBox3.Text.ToUpper = "2PLM" Then
                For j = 1 To preM

                    preItemID(j) = j
                    preParlines(j) = CStr(j) & vbTab & PreCont(j) & vbTab & preModel(j) & vbTab & preCate(j) & vbTab & Format(preA(j, 1), "#0.000") & vbTab & Format(preB(j, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = j
                    timing(j, preM)
                    Application.DoEvents()
                    ListBox2.Items.Add(preParlines(j))
                Next j
            End If

            If ComboBox3.Text.ToUpper = "3PLM" Then
                For j = 1 To preM

                    preItemID(j) = j
                    preParlines(j) = CStr(j) & vbTab & PreCont(j) & vbTab & preModel(j) & vbTab & preCate(j) & vbTab & Format(preA(j, 1), "#0.000") & vbTab & Format(preB(j, 1), "#0.000") & vbTab & Format(preC(j, 1), "#0.000") & vbTab
                    ToolStripProgressBar3.Value = j
                    timing(j, preM)
                    Application.DoEvents()
                    ListBox2.Items.Add(preParlines(j))
                Next j
            End If

            TextBox100.AppendText("[" & DateTime.Now & "] Precalibrated item file, '" & wgi & "' has been loaded." & vbNewLine)
            TextBox100.AppendText("[" & DateTime.Now & "] " & preM & " precalibrated items were loaded." & vbNewLine)
        Catch ex As Exception
            TextBox100.AppendText("[" & DateTime.Now & "] SimulCAT detected abnormalities in the item file, '" & wgi & "'." & vbNewLine)
            MessageBox.Show("Incorrect data or format in the line", "ERROR")
        End Try

    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If RadioButton2.Checked Then
            Button8.Enabled = True
            ListBox2.Enabled = True
            TextBox12.Enabled = True
        Else
            Button8.Enabled = False
            ListBox2.Enabled = False
            TextBox12.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Draws distinct pretest items at random until preLength have been given. Each answer is
    ''' scored against its 3PL probability at trueTheta. The result is a string of length preM where
    ''' position i is "1", "0", or a space for an item not given. For example, with preM = 4 and
    ''' preLength = 2, items 3 (correct) and 1 (wrong) give "0 1 ". preLength must be between 1 and
    ''' preM, otherwise t never equals preLength and the loop does not end.
    ''' </summary>
    Private Function AdministerPreItems(ByVal trueTheta As Single)
        Dim resp() As Integer
        ReDim resp(preM)
        Dim administered() As Boolean
        ReDim administered(preM)
        Dim complete As Boolean = False
        Dim t As Integer = 0
        Dim myresp As String
        Dim pick As Integer
        Dim myvalue As Single
        Dim rvalue As Single
        While complete <> True
            ' Rnd is in [0,1), and the 0.0001 keeps a zero draw from picking 0. The clamp catches
            ' draws near 1: 0.99999*4+0.0001 = 4.00006 ceils to 5 and is cut to 4.
            pick = CInt(Math.Ceiling(Rnd() * preM + 0.0001))
            If pick > preM Then pick = preM
            ' Picks already given are simply redrawn, which is how items stay distinct.
            If administered(pick) <> True Then
                myvalue = Prob3PLM(trueTheta, preA(pick, 1), preB(pick, 1), preC(pick, 1))
                rvalue = Rnd()
                ' With rvalue uniform on [0,1), the response is 1 with probability myvalue.
                If myvalue >= rvalue Then resp(pick) = 1 Else resp(pick) = 0
                administered(pick) = True
                t += 1
                If t = preLength Then complete = True
            End If
        End While

        myresp = ""

        ' Positions follow item index, not administration order.
        For i = 1 To preM
            If administered(i) = False Then
                myresp = myresp & " "
            Else
                myresp = myresp & CStr(resp(i))
            End If
        Next i

        Return myresp
    End Function

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        OpenFileDialog5.Filter = "SimulCAT Syntax Files (*.scs)|*.scs|All Files (*.*)|*.*"
        OpenFileDialog5.FileName = ""
        If OpenFileDialog5.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog5.FileName.Length > 0 Then
                ' The flag is cleared first and read after readinSyntax returns to choose between
                ' the loaded log line and the error report.
                syntaxError = False
                ProcessingModeOn()
                readinSyntax(OpenFileDialog5.FileName)
                If syntaxError = False Then
                    TextBox100.AppendText("[" & DateTime.Now & "] Syntax file, '" & OpenFileDialog5.FileName & "'  has been loaded." & vbNewLine)
                Else
                    TextBox100.AppendText("[" & DateTime.Now & "] SimulCAT detected abnormalities in the syntax file, '" & OpenFileDialog5.FileName & "'." & vbNewLine)
                    MessageBox.Show("SimulCAT detected abnormality in the syntax file.", "SimulCAT", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                ProcessingModeOff()
            Else
            End If
        End If
    End Sub

    Private Sub ToolStripMenuItem8_BackColorChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.BackColorChanged

    End Sub

    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        OpenFileDialog6.Filter = "SimulCAT Cue Files (*.cue)|*.cue|All Files (*.*)|*.*"
        OpenFileDialog6.FileName = ""
        If OpenFileDialog6.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog6.FileName.Length > 0 Then
                ProcessingModeOn()
                TextBox100.AppendText("[" & DateTime.Now & "] SimulCAT started running the cue file, '" & OpenFileDialog6.FileName & "'." & vbNewLine)
                ' The cue file is logged as started before RunCue and as processed after it
                ' returns.
                RunCue((OpenFileDialog6.FileName))
                TextBox100.AppendText("[" & DateTime.Now & "] The cue file, '" & (OpenFileDialog6.FileName) & "', has been processed." & vbNewLine)
                ProcessingModeOff()
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the form controls and the counts n and m are cleared. The loaded arrays such as preA,
    ''' preB, contentScript and contentPercent keep their contents.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        TextBox_n.Clear()
        TextBox_m.Clear()
        TextBox9.Clear()
        TextBox8.Clear()
        TextBox1.Clear()
        TextBox2.Clear()
        TextBox6.Clear()
        TextBox7.Clear()
        ThetaGrid.Rows.Clear()
        ItemBox.Items.Clear()
        n = 0
        m = 0
        CheckBox3.Checked = False
        TextBox3.Clear()
        TextBox4.Clear()
    End Sub

    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click
        ' Only .wge files are offered, with All Files as a fallback.
        OpenFileDialog2.Filter = "WinGen Examinee Data Files (*.wge)|*.wge|All Files (*.*)|*.*"
        OpenFileDialog2.FileName = ""
        If OpenFileDialog2.ShowDialog = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog2.FileName.Length > 0 Then
                ProcessingModeOn()
                Try
                    readinability(OpenFileDialog2.FileName)
                    TextBox100.AppendText("[" & DateTime.Now & "] Examinee file, '" & OpenFileDialog2.FileName & "' has been loaded." & vbNewLine)
                    TextBox100.AppendText("[" & DateTime.Now & "] " & n & " examinees were loaded." & vbNewLine)
                Catch
                    FileClose(1)
                    TextBox100.AppendText("[" & DateTime.Now & "] SimulCAT detected abnormalities in the examinee file, '" & OpenFileDialog2.FileName & "'." & vbNewLine)
                End Try
                ProcessingModeOff()
            Else
            End If
        End If
    End Sub

    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        OpenFileDialog3.FileName = ""
        ' Both .wgix and .wgi are offered for the main item file, while Button8 offers only .wgix
        ' for pretest items.
        OpenFileDialog3.Filter = "WinGen extended item parameter files (*.wgix)|*.wgix|WinGen item parameter files (*.wgi)|*.wgi|All Files (*.*)|*.*"
        If OpenFileDialog3.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If OpenFileDialog3.FileName.Length > 0 Then
                ProcessingModeOn()
                readinitem(OpenFileDialog3.FileName)
                ProcessingModeOff()
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the handler bound to RadioButton2, so Button8 and the pretest list are usable only
    ''' while it is checked.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked Then
            Button8.Enabled = True
            ListBox2.Enabled = True
        Else
            Button8.Enabled = False
            ListBox2.Enabled = False
        End If

    End Sub

    Private Sub AboutToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem2.Click
        AboutBox1.ShowDialog()
    End Sub


End Class
