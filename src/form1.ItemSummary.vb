' Pools the item parameters of every item (1 to m) by parameter kind, a, b and c, according to
' each item's model name, and shows the mean and sample standard deviation of each pool in three
' labels. A first pass sums values and counts them, and a second pass uses those means to sum
' squared deviations, so both passes must visit the same values. The remaining handlers copy file
' paths picked in dialogs into text boxes, enable or disable option groups to match check boxes
' and radio buttons, and release the form's components on disposal.
Partial Public Class form1
    Inherits System.Windows.Forms.Form

    Private Sub ComputeItemSummary()
        Dim sumA As Single, sumB As Single, sumC As Single
        Dim meanA As Single, meanB As Single, meanC As Single
        Dim naCount As Integer, nbCount As Integer, ncCount As Integer
        Dim varA As Single, varB As Single, varC As Single
        For i = 1 To m

            ' Model names are compared after ToUpper, so case does not matter; an item whose model
            ' matches none of these branches adds nothing to any pool.
            If model(i).ToUpper = "1PLM" Then sumB += b(i, 1) : nbCount += 1
            If model(i).ToUpper = "2PLM" Then sumA += a(i, 1) : naCount += 1 : sumB += b(i, 1) : nbCount += 1
            If model(i).ToUpper = "3PLM" Then sumA += a(i, 1) : naCount += 1 : sumB += b(i, 1) : nbCount += 1 : sumC += c(i, 1) : ncCount += 1
            If model(i).ToUpper = "MC3PLM" Then
                ' MC3PLM items add one slope per dimension, a(i, 1) through a(i, nDim), but only
                ' one b and one c.
                For ic = 1 To nDim : sumA += a(i, ic) : naCount += 1 : Next
                sumB += b(i, 1) : nbCount += 1 : sumC += c(i, 1) : ncCount += 1
            End If
            If model(i).ToUpper = "GRM" Or model(i).ToUpper = "GPCM" Then
                sumA += a(i, 1) : naCount += 1
                ' GRM and GPCM items add one slope and cate(i) - 1 thresholds; with cate(i) = 4,
                ' b(i, 1), b(i, 2) and b(i, 3) are pooled.
                For j As Integer = 1 To cate(i) - 1 : sumB += b(i, j) : nbCount += 1 : Next
            End If
            If model(i).ToUpper = "PCM" Then
                ' PCM has no estimated slope, so a fixed 1 is pooled in its place and pulls the a
                ' mean toward 1.
                sumA += 1 : naCount += 1
                For j As Integer = 1 To cate(i) - 1 : sumB += b(i, j) : nbCount += 1 : Next
            End If
            If model(i).ToUpper = "RSM" Then
                sumB += b(i, 1) : nbCount += 1
                ' RSM items add a single b and cate(i) - 1 values from c, so the c pool also holds
                ' category parameters.
                For j As Integer = 1 To cate(i) - 1 : sumC += c(i, j) : ncCount += 1 : Next
            End If
            If model(i).ToUpper = "NRM" Then
                ' NRM items add a paired a and b for each of the cate(i) - 1 columns.
                For j As Integer = 1 To cate(i) - 1 : sumA += a(i, j) : naCount += 1 : sumB += b(i, j) : nbCount += 1 : Next
            End If
        Next
        ' When a pool received no values its count is zero, and the Single division gives NaN,
        ' which is then what the label shows.
        meanA = sumA / naCount : meanB = sumB / nbCount : meanC = sumC / ncCount
        ' This pass must add one squared deviation for exactly each value counted above; a change
        ' to a model's branch in one loop has to be repeated in the other.
        For i = 1 To m
            If model(i).ToUpper = "1PLM" Then varB += (b(i, 1) - meanB) ^ 2
            If model(i).ToUpper = "2PLM" Then varA += (a(i, 1) - meanA) ^ 2 : varB += (b(i, 1) - meanB) ^ 2
            If model(i).ToUpper = "3PLM" Then varA += (a(i, 1) - meanA) ^ 2 : varB += (b(i, 1) - meanB) ^ 2 : varC += (c(i, 1) - meanC) ^ 2
            If model(i).ToUpper = "MC3PLM" Then
                For ic = 1 To nDim : varA += (a(i, ic) - meanA) ^ 2 : Next
                varB += (b(i, 1) - meanB) ^ 2 : varC += (c(i, 1) - meanC) ^ 2
            End If
            If model(i).ToUpper = "GRM" Or model(i).ToUpper = "GPCM" Then
                varA += (a(i, 1) - meanA) ^ 2
                For j As Integer = 1 To cate(i) - 1 : varB += (b(i, j) - meanB) ^ 2 : Next
            End If
            If model(i).ToUpper = "PCM" Then
                ' Mirrors the fixed PCM slope of 1 used in the first pass.
                varA += (1 - meanA) ^ 2
                For j As Integer = 1 To cate(i) - 1 : varB += (b(i, j) - meanB) ^ 2 : Next
            End If
            If model(i).ToUpper = "RSM" Then
                varB += (b(i, 1) - meanB) ^ 2
                For j As Integer = 1 To cate(i) - 1 : varC += (c(i, j) - meanC) ^ 2 : Next
            End If
            If model(i).ToUpper = "NRM" Then
                For j As Integer = 1 To cate(i) - 1 : varA += (a(i, j) - meanA) ^ 2 : varB += (b(i, j) - meanB) ^ 2 : Next
            End If
        Next
        Dim sdA As Double, sdB As Double, sdC As Double
        ' Sample SD divides by n - 1; b values 1 and 3 give mean 2, squared deviations 1 + 1 = 2,
        ' 2 / 1 = 2, SD about 1.414. With one value or none the SD is shown as 0 rather than
        ' divided by zero.
        If naCount > 1 Then
            sdA = varA / (naCount - 1) : sdA = Math.Sqrt(sdA)
        Else
            sdA = 0
        End If
        If nbCount > 1 Then
            sdB = varB / (nbCount - 1) : sdB = Math.Sqrt(sdB)
        Else
            sdB = 0
        End If
        If ncCount > 1 Then
            sdC = varC / (ncCount - 1) : sdC = Math.Sqrt(sdC)
        Else
            sdC = 0
        End If
        ' Each label shows mean and SD rounded to three decimals.
        Label37.Text = "a: Mean=" & Format(meanA, "0.000") & " / SD=" & Format(sdA, "0.000")
        Label38.Text = "b: Mean=" & Format(meanB, "0.000") & " / SD=" & Format(sdB, "0.000")
        Label39.Text = "c: Mean=" & Format(meanC, "0.000") & " / SD=" & Format(sdC, "0.000")
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' Clearing FileName keeps the dialog from opening with an earlier choice filled in.
        OpenFileDialog10.FileName = ""
        OpenFileDialog10.Filter = "WinGen extended item parameter files (*.wgix)|*.wgix|WinGen item parameter files (*.wgi)|*.wgi|" & _
            "All Files (*.*)|*.*"
        ' The text box changes only when the user confirms with a non-empty name, so cancelling
        ' keeps its earlier path.
        If OpenFileDialog10.ShowDialog() = Windows.Forms.DialogResult.OK _
                AndAlso OpenFileDialog10.FileName.Length > 0 Then
            Me.TextBox16.Text = OpenFileDialog10.FileName
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The run writes its main output (.SCA) under the chosen name.
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "SimulCAT Output Files (*.sca)|*.sca|All Files (*.*)|*.*"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK _
                AndAlso SaveFileDialog1.FileName.Length > 0 Then
            Me.TextBox4.Text = SaveFileDialog1.FileName
        End If
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        OpenFileDialog11.FileName = ""
        OpenFileDialog11.Filter = "Item Usage Data File (tab-delimited) (*.scu)|*.scu|" & _
            "All Files (*.*)|*.*"
        If OpenFileDialog11.ShowDialog() = Windows.Forms.DialogResult.OK _
                AndAlso OpenFileDialog11.FileName.Length > 0 Then
            Me.TextBox17.Text = OpenFileDialog11.FileName
        End If
    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        ' Unchecking CheckBox3 empties TextBox3; checking it leaves the text as it is.
        If Not CheckBox3.Checked Then TextBox3.Text = ""
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        OpenFileDialog12.FileName = ""
        OpenFileDialog12.Filter = "WinGen examinee score file (*.wge)|*.wge|" & _
            "All Files (*.*)|*.*"
        If OpenFileDialog12.ShowDialog() = Windows.Forms.DialogResult.OK _
                AndAlso OpenFileDialog12.FileName.Length > 0 Then
            Me.TextBox49.Text = OpenFileDialog12.FileName
        End If
    End Sub

    Private Sub RadioButton22_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton22.CheckedChanged
        ' GroupBox2 is usable exactly while RadioButton22 is checked.
        If RadioButton22.Checked Then
            GroupBox2.Enabled = True
        Else
            GroupBox2.Enabled = False
        End If
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        OpenFileDialog13.FileName = ""
        OpenFileDialog13.Filter = "SimulCAT Exposure Parameter file (*.sce)|*.sce|" & _
            "All Files (*.*)|*.*"
        If OpenFileDialog13.ShowDialog() = Windows.Forms.DialogResult.OK _
                AndAlso OpenFileDialog13.FileName.Length > 0 Then
            Me.TextBox19.Text = OpenFileDialog13.FileName
        End If
    End Sub

    ''' <summary>
    ''' Both controls share this handler, so GroupBox11 stays enabled while either one is on and is
    ''' disabled only when both are off.
    ''' </summary>
    Private Sub RadioButton201_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton201.CheckedChanged, CheckBox23.CheckedChanged
        If CheckBox23.Checked Or RadioButton201.Checked Then
            GroupBox11.Enabled = True
        Else
            GroupBox11.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This also runs for RadioButton51. When RadioButton52 is off, GroupBox16 is disabled and
    ''' RadioButton81 is forced on, so no choice is left set inside the disabled groups; when it is
    ''' on, GroupBox16 is usable again.
    ''' </summary>
    Private Sub RadioButton52_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton52.CheckedChanged, RadioButton51.CheckedChanged
        If RadioButton52.Checked Then
            GroupBox14.Enabled = True
            GroupBox16.Enabled = True
            ' TextBox51 is always in the opposite enabled state from GroupBox14 and GroupBox16.
            TextBox51.Enabled = False

        Else
            GroupBox14.Enabled = False
            GroupBox16.Enabled = False
            ' Setting RadioButton81 here raises its own CheckedChanged event while the groups are
            ' already disabled.
            RadioButton81.Checked = True
            TextBox51.Enabled = True

        End If
    End Sub

    Private Sub CheckBox4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        ' CheckBox401 and TextBox401 are usable only while CheckBox4 is checked; their values are
        ' kept when disabled.
        If CheckBox4.Checked Then
            CheckBox401.Enabled = True
            TextBox401.Enabled = True
        Else
            CheckBox401.Enabled = False
            TextBox401.Enabled = False
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are disposed only on an explicit Dispose call, not from finalization, and the
        ' base form is always disposed afterward.
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
