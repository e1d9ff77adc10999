' Edits the parameters of one item held in Form1's shared per-item arrays, all indexed by the
' shared itemIndex. Choosing an item in DomainUpDown1 sets itemIndex, and LoadToTextboxes formats
' that item's stored values into three comma-separated text boxes, enabling only the boxes the
' item's model uses. Button4 applies an edit. LoadTempPar first snapshots the item into the
' original* fields, then parses the boxes back into Form1's arrays; if parsing throws,
' UnloadTempPar restores the snapshot. Every event that redraws calls plot only when completeLoad
' is True, and tempPlot is set True only by Button3 and cleared on item change and on apply.
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    Private tempPlot As Boolean
    Private originalModel As String
    Private originalCate As Integer
    ''' <summary>
    ''' Snapshot of the item's Form1.a, Form1.b and Form1.c values in rows 1, 2 and 3. Columns start
    ''' at 1 to match Form1's indexing, so row 0 and column 0 stay unused.
    ''' </summary>
    Private originalItemPar(3, 10) As Single
    ''' <summary>
    ''' Snapshot of Form1.non for an item whose model is "NON", using indices 1 to cate.
    ''' </summary>
    Private originalNon(1000) As Single

    ''' <summary>
    ''' Despite its name, this handles the Leave events of TextBox1 and TextBox2, so the plot is
    ''' redrawn when focus leaves either box, not on each keystroke.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.Leave, TextBox2.Leave
        If completeLoad = True Then
            plot()
        End If
    End Sub

    ''' <summary>
    ''' The model list is rebuilt on every item change, so its order is the same whichever item was
    ''' shown before. The method exits after the rebuild when nothing is selected.
    ''' </summary>
    Private Sub DomainUpDown1_SelectedItemChanged(sender As Object, e As EventArgs) Handles DomainUpDown1.SelectedItemChanged
        tempPlot = False
        LocalMousePosition.X = 0
        LocalMousePosition.Y = 0
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("1PLM")
        ComboBox1.Items.Add("2PLM")
        ComboBox1.Items.Add("3PLM")
        ComboBox1.Items.Add("GRM")
        ComboBox1.Items.Add("PCM")
        ComboBox1.Items.Add("RSM")
        ComboBox1.Items.Add("GPCM")
        ComboBox1.Items.Add("NRM")
        ComboBox1.Items.Add("NON-parametric")
        ComboBox1.Items.Add("MC3PLM")
        If DomainUpDown1.SelectedIndex = -1 Then Exit Sub

        ' Form1's arrays start at 1 while SelectedIndex starts at 0, so the first entry (index 0)
        ' edits item 1.
        itemIndex = DomainUpDown1.SelectedIndex + 1

        LoadToTextboxes()
        If completeLoad = True Then
            plot()
        End If
    End Sub

    ''' <summary>
    ''' Setting SelectedItem raises ComboBox1_SelectedIndexChanged, which sets default enabled
    ''' states. Each model block below then sets text and enabled state for all three boxes, so the
    ''' values shown always come from Form1 and not from earlier input.
    ''' </summary>
    Public Sub LoadToTextboxes()
        ' A stored "NON" is listed as "NON-parametric".
        ComboBox1.SelectedItem = If(Form1.model(itemIndex).ToUpper = "NON", "NON-parametric", Form1.model(itemIndex).ToUpper)

        If ComboBox1.Text = "1PLM" Then
            TextBox3.Text = "1.000"
            TextBox3.Enabled = False
            TextBox4.Text = Format(Form1.b(itemIndex, 1), "0.000")
            TextBox4.Enabled = True
            TextBox5.Text = "0.000"
            TextBox5.Enabled = False
        End If

        If ComboBox1.Text = "2PLM" Then
            TextBox3.Text = Format(Form1.a(itemIndex, 1), "0.000")
            TextBox3.Enabled = True
            TextBox4.Text = Format(Form1.b(itemIndex, 1), "0.000")
            TextBox4.Enabled = True
            TextBox5.Text = "0.000"
            TextBox5.Enabled = False
        End If

        If ComboBox1.Text = "3PLM" Then
            TextBox3.Text = Format(Form1.a(itemIndex, 1), "0.000")
            TextBox3.Enabled = True
            TextBox4.Text = Format(Form1.b(itemIndex, 1), "0.000")
            TextBox4.Enabled = True
            TextBox5.Text = Format(Form1.c(itemIndex, 1), "0.000")
            TextBox5.Enabled = True
        End If


        ' For GRM and GPCM there is one value in Form1.a, and Form1.b holds cate - 1 values. For
        ' example, cate = 4 gives three entries such as "-1.000,0.000,1.000", and TrimEnd drops
        ' the trailing comma.
        If ComboBox1.Text = "GRM" Or ComboBox1.Text = "GPCM" Then
            TextBox3.Text = Format(Form1.a(itemIndex, 1), "0.000")
            TextBox3.Enabled = True
            Dim tempString = ""
            For j As Integer = 1 To Form1.cate(itemIndex) - 1
                tempString = tempString & Format(Form1.b(itemIndex, j), "#0.000") & ","
            Next
            TextBox4.Text = tempString.TrimEnd(",")
            TextBox4.Enabled = True
            TextBox5.Text = "0.000"
            TextBox5.Enabled = False
        End If

        If ComboBox1.Text = "PCM" Then
            TextBox3.Text = "1.000"
            TextBox3.Enabled = False
            Dim tempString = ""
            For j As Integer = 1 To Form1.cate(itemIndex) - 1
                tempString = tempString & Format(Form1.b(itemIndex, j), "#0.000") & ","
            Next
            TextBox4.Text = tempString.TrimEnd(",")
            TextBox4.Enabled = True
            TextBox5.Text = "0.000"
            TextBox5.Enabled = False
        End If

        ' RSM puts its single value in TextBox4 and its cate - 1 values from Form1.c in TextBox5.
        ' TextBox3 is blank because LoadTempPar fixes Form1.a at 0 for this model.
        If ComboBox1.Text = "RSM" Then
            TextBox4.Text = Format(Form1.b(itemIndex, 1), "0.000")
            TextBox4.Enabled = True
            Dim tempString = ""
            For j As Integer = 1 To Form1.cate(itemIndex) - 1
                tempString = tempString & Format(Form1.c(itemIndex, j), "#0.000") & ","
            Next
            TextBox5.Text = tempString.TrimEnd(",")
            TextBox5.Enabled = True
            TextBox3.Text = ""
            TextBox3.Enabled = False
        End If

        ' NRM lists cate values for both Form1.a and Form1.b, not cate - 1, which matches the
        ' extra column that LoadTempPar saves for this model.
        If ComboBox1.Text = "NRM" Then
            Dim tempString = ""
            For j As Integer = 1 To Form1.cate(itemIndex)
                tempString = tempString & Format(Form1.a(itemIndex, j), "#0.000") & ","
            Next
            TextBox3.Text = tempString.TrimEnd(",")
            TextBox3.Enabled = True
            tempString = ""
            For j As Integer = 1 To Form1.cate(itemIndex)
                tempString = tempString & Format(Form1.b(itemIndex, j), "#0.000") & ","
            Next
            TextBox4.Text = tempString.TrimEnd(",")
            TextBox4.Enabled = True
            TextBox5.Text = ""
            TextBox5.Enabled = False
        End If

        ' A nonparametric item shows only its cate values from Form1.non, in TextBox5.
        If ComboBox1.Text = "NON-parametric" Then
            TextBox3.Text = ""
            TextBox3.Enabled = False
            TextBox4.Text = ""
            TextBox4.Enabled = False
            Dim tempString = ""
            For j As Integer = 1 To Form1.cate(itemIndex)
                tempString = tempString & Format(Form1.non(itemIndex, j), "#0.000") & ","
            Next
            TextBox5.Text = tempString.TrimEnd(",")
            TextBox5.Enabled = True
        End If

        ' MC3PLM shows nDim values from Form1.a, one for each of Form1.nDim, plus single values
        ' from Form1.b and Form1.c.
        If ComboBox1.Text = "MC3PLM" Then
            Dim tempString = ""
            For j As Integer = 1 To Form1.nDim
                tempString = tempString & Format(Form1.a(itemIndex, j), "#0.000") & ","
            Next
            TextBox3.Text = tempString.TrimEnd(",")
            TextBox3.Enabled = True
            TextBox4.Text = Format(Form1.b(itemIndex, 1), "0.000")
            TextBox4.Enabled = True
            TextBox5.Text = Format(Form1.c(itemIndex, 1), "0.000")
            TextBox5.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' One handler serves two check boxes and a radio button; any change to them redraws.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged, CheckBox2.CheckedChanged, RadioButton1.CheckedChanged
        If completeLoad = True Then
            plot()
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' This is the only place that sets tempPlot to True; changing the item or applying an edit
        ' resets it.
        tempPlot = True
        If completeLoad = True Then
            plot()
        End If
    End Sub

    ''' <summary>
    ''' The snapshot must be taken before parsing, because the Select Case below overwrites Form1's
    ''' arrays one field at a time. A failure part way through would otherwise leave the item
    ''' half-edited.
    ''' </summary>
    Public Sub LoadTempPar()
        originalModel = Form1.model(itemIndex)
        originalCate = Form1.cate(itemIndex)
        If originalModel.ToUpper = "NON" Then
            ' This rewrites the stored model in upper case, so "non" becomes "NON" even if the
            ' parse below fails.
            Form1.model(itemIndex) = "NON"
            For i As Integer = 1 To Form1.cate(itemIndex)
                originalNon(i) = Form1.non(itemIndex, i)
            Next
        ElseIf originalModel.ToUpper = "MC3PLM" Then
            For i = 1 To Form1.nDim
                originalItemPar(1, i) = Form1.a(itemIndex, i)
            Next
            originalItemPar(2, 1) = Form1.b(itemIndex, 1)
            originalItemPar(3, 1) = Form1.c(itemIndex, 1)
        Else
            ' Other models save columns 1 to cate - 1. For a two-category item that is column 1
            ' only.
            For i = 1 To originalCate - 1
                originalItemPar(1, i) = Form1.a(itemIndex, i)
                originalItemPar(2, i) = Form1.b(itemIndex, i)
                originalItemPar(3, i) = Form1.c(itemIndex, i)
            Next
            ' NRM uses cate columns of Form1.a and Form1.b, so the last column is saved
            ' separately.
            If originalModel.ToUpper = "NRM" Then
                originalItemPar(1, originalCate) = Form1.a(itemIndex, originalCate)
                originalItemPar(2, originalCate) = Form1.b(itemIndex, originalCate)
            End If
        End If


        ' Each entry is a String assigned to a Single, which VB converts implicitly. Text that is
        ' not a number, an empty box, or too few entries for a model throws an exception and goes
        ' to the Catch block. Entries beyond the number a model needs are ignored.
        Try
            Dim aArray() As String = TextBox3.Text.Split(",")
            Dim bArray() As String = TextBox4.Text.Split(",")
            Dim cArray() As String = TextBox5.Text.Split(",")
            Select Case ComboBox1.Text.ToUpper
                Case "1PLM"
                    Form1.model(itemIndex) = "1PLM"
                    ' Dichotomous models always get cate = 2, whatever was stored before.
                    Form1.cate(itemIndex) = 2
                    Form1.b(itemIndex, 1) = bArray(0)

                Case "2PLM"
                    Form1.model(itemIndex) = "2PLM"
                    Form1.cate(itemIndex) = 2
                    Form1.a(itemIndex, 1) = aArray(0)
                    Form1.b(itemIndex, 1) = bArray(0)

                Case "3PLM"
                    Form1.model(itemIndex) = "3PLM"
                    Form1.cate(itemIndex) = 2
                    Form1.a(itemIndex, 1) = aArray(0)
                    Form1.b(itemIndex, 1) = bArray(0)
                    Form1.c(itemIndex, 1) = cArray(0)

                Case "MC3PLM"
                    Form1.model(itemIndex) = "MC3PLM"
                    Form1.cate(itemIndex) = 2
                    For i = 1 To Form1.nDim
                        Form1.a(itemIndex, i) = aArray(i - 1)
                    Next
                    Form1.b(itemIndex, 1) = bArray(0)
                    Form1.c(itemIndex, 1) = cArray(0)

                Case "NON-PARAMETRIC"
                    Form1.model(itemIndex) = "NON"
                    ' The category count comes from the number of entries. For example,
                    ' "0.1,0.5,0.9" gives cate = 3.
                    Form1.cate(itemIndex) = cArray.Length
                    For i As Integer = 1 To Form1.cate(itemIndex)
                        Form1.non(itemIndex, i) = cArray(i - 1)
                    Next

                Case "PCM"
                    ' cate is one more than the number of entries in TextBox4. For example,
                    ' "-1,0,1" gives cate = 4. Form1.a and Form1.c are then forced to 1 and 0, and
                    ' the boxes are rewritten to match.
                    Form1.cate(itemIndex) = bArray.Length + 1
                    Form1.model(itemIndex) = "PCM"
                    Form1.a(itemIndex, 1) = 1
                    TextBox3.Text = "1"
                    For i As Integer = 1 To Form1.cate(itemIndex) - 1
                        Form1.b(itemIndex, i) = bArray(i - 1)
                    Next
                    Form1.c(itemIndex, 1) = 0
                    TextBox5.Text = "0"

                Case "GPCM"
                    Form1.cate(itemIndex) = bArray.Length + 1
                    Form1.model(itemIndex) = "GPCM"
                    Form1.a(itemIndex, 1) = aArray(0)
                    For i As Integer = 1 To Form1.cate(itemIndex) - 1
                        Form1.b(itemIndex, i) = bArray(i - 1)
                    Next
                    Form1.c(itemIndex, 1) = 0
                    TextBox5.Text = "0"

                Case "GRM"
                    Form1.cate(itemIndex) = bArray.Length + 1
                    Form1.model(itemIndex) = "GRM"
                    Form1.a(itemIndex, 1) = aArray(0)
                    For i As Integer = 1 To Form1.cate(itemIndex) - 1
                        Form1.b(itemIndex, i) = bArray(i - 1)
                    Next
                    Form1.c(itemIndex, 1) = 0
                    TextBox5.Text = "0"

                Case "RSM"
                    ' For RSM the count comes from TextBox5: three entries give cate = 4. Form1.a
                    ' is forced to 0.
                    Form1.cate(itemIndex) = cArray.Length + 1
                    Form1.model(itemIndex) = "RSM"
                    Form1.b(itemIndex, 1) = bArray(0)
                    For i As Integer = 1 To Form1.cate(itemIndex) - 1
                        Form1.c(itemIndex, i) = cArray(i - 1)
                    Next
                    Form1.a(itemIndex, 1) = 0
                    TextBox3.Text = "0"

                Case "NRM"
                    ' For NRM, cate equals the number of entries in TextBox4. TextBox3 needs at
                    ' least as many entries, or the index goes out of range and the edit is rolled
                    ' back.
                    Form1.cate(itemIndex) = bArray.Length
                    Form1.model(itemIndex) = "NRM"
                    For i As Integer = 1 To Form1.cate(itemIndex)
                        Form1.a(itemIndex, i) = aArray(i - 1)
                        Form1.b(itemIndex, i) = bArray(i - 1)
                    Next
                    Form1.c(itemIndex, 1) = 0
                    TextBox5.Text = "0"
            End Select
        Catch ex As Exception
            ' The model and category count are restored first, then the values, so any fields
            ' already written before the exception are put back. The boxes are then reloaded from
            ' the restored values.
            MessageBox.Show("Invalid parameter(s). Check your input. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            UnloadTempPar()
            LoadToTextboxes()
        End Try


    End Sub


    ''' <summary>
    ''' This reverses the snapshot made by LoadTempPar for the same itemIndex. Model and cate are
    ''' set first so the loops below use the original category count.
    ''' </summary>
    Public Sub UnloadTempPar()
        Form1.model(itemIndex) = originalModel
        Form1.cate(itemIndex) = originalCate
        If originalModel.ToUpper = "NON" Then
            Form1.model(itemIndex) = "NON"
            For i As Integer = 1 To Form1.cate(itemIndex)
                Form1.non(itemIndex, i) = originalNon(i)
            Next
        ElseIf originalModel.ToUpper = "MC3PLM" Then
            For i = 1 To Form1.nDim
                Form1.a(itemIndex, i) = originalItemPar(1, i)
            Next
            Form1.b(itemIndex, 1) = originalItemPar(2, 1)
            Form1.c(itemIndex, 1) = originalItemPar(3, 1)
        Else
            For i = 1 To originalCate - 1
                Form1.a(itemIndex, i) = originalItemPar(1, i)
                Form1.b(itemIndex, i) = originalItemPar(2, i)
                Form1.c(itemIndex, i) = originalItemPar(3, i)
            Next
            If originalModel.ToUpper = "NRM" Then
                Form1.a(itemIndex, originalCate) = originalItemPar(1, originalCate)
                Form1.b(itemIndex, originalCate) = originalItemPar(2, originalCate)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only enabled states change here; the boxes keep their old text until the user edits them,
    ''' and LoadTempPar reads that text on apply.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        TextBox3.Enabled = False
        TextBox4.Enabled = False
        TextBox5.Enabled = False
        Select Case ComboBox1.Text.ToUpper
            Case "1PLM"
                TextBox4.Enabled = True
            Case "2PLM", "NRM"
                TextBox3.Enabled = True
                TextBox4.Enabled = True
            Case "3PLM", "MC3PLM"
                TextBox3.Enabled = True
                TextBox4.Enabled = True
                TextBox5.Enabled = True
            Case "PCM"
                TextBox4.Enabled = True
            Case "RSM"
                TextBox4.Enabled = True
                TextBox5.Enabled = True
            Case "NON-PARAMETRIC"
                TextBox5.Enabled = True
            Case "GPCM", "GRM"
                TextBox3.Enabled = True
                TextBox4.Enabled = True
        End Select
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Order matters: LoadTempPar updates Form1's arrays before plot runs. plot still runs
        ' after a failed parse, using the restored values.
        tempPlot = False
        LoadTempPar()
        If completeLoad = True Then
            plot()
        End If
        UpdateListbox()
        ' ItemBox is indexed from 0 while itemIndex starts at 1, so item 1 copies entry 0 into
        ' Form1.parlines(1).
        Form1.parlines(itemIndex) = Form1.ItemBox.Items(itemIndex - 1)
    End Sub

End Class
