' Formats the current item's parameters into a tab-separated row of the Item Bank listbox on
' form1, and handles two events that redraw or save the graph. UpdateListbox reads the item's
' model string, ID, category count and parameter arrays from form1 and overwrites one existing
' listbox entry with the result. The checkbox handler redraws through plot only once completeLoad
' is True. The save button sets imageSave around a single plot call, so the flag is True only
' while that call runs.
Imports System
Imports System.Math
Imports System.Timers
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports VB = Microsoft.VisualBasic
Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True by Button1_Click only for the duration of its plot call, and False at all other
    ''' times.
    ''' </summary>
    Dim imageSave As Boolean

    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog

    ''' <summary>
    ''' Each model has its own If block rather than ElseIf, and model names must match exactly, so a
    ''' model not listed here leaves the row as it was. Item arrays are indexed from 1 while listbox
    ''' items start at 0, so itemIndex 1 overwrites Items(0); the entry must already exist.
    ''' </summary>
    Public Sub UpdateListbox()
        Dim tempStr2 As String
        tempStr2 = ""
        ' Update Item Bank listbox

        ' 1PLM
        If form1.model(itemIndex) = "1PLM" Then
            Dim tempStr As String
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab &
                Format(form1.b(itemIndex, 1), "#0.000") & vbTab
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' 2PLM
        If form1.model(itemIndex) = "2PLM" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab &
                Format(form1.a(itemIndex, 1), "#0.000") & vbTab &
                Format(form1.b(itemIndex, 1), "#0.000") & vbTab
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' 3PLM
        If form1.model(itemIndex) = "3PLM" Then
            ' Only the 3PLM row includes the cont value, placed between the ID and the model.
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.cont(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab &
                Format(form1.a(itemIndex, 1), "#0.000") & vbTab &
                Format(form1.b(itemIndex, 1), "#0.000") & vbTab &
                Format(form1.c(itemIndex, 1), "#0.000") & vbTab
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' NON
        If form1.model(itemIndex) = "NON" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab
            ' NON writes one value per category; a cate of "3" appends non(itemIndex,1) through
            ' non(itemIndex,3).
            For i = 1 To CInt(form1.cate(itemIndex))
                tempStr = tempStr + (Format(form1.non(itemIndex, i), "#0.000") & vbTab)
            Next
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' MC3PLM
        If form1.model(itemIndex) = "MC3PLM" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab
            ' MC3PLM writes one a value per dimension, using form1.nDim rather than the category
            ' count, then a single b and a single c.
            For i = 1 To form1.nDim
                tempStr = tempStr + (Format(form1.a(itemIndex, i), "#0.000") & vbTab)
            Next
            tempStr = tempStr +
                (Format(form1.b(itemIndex, 1), "#0.000") & vbTab &
                Format(form1.c(itemIndex, 1), "#0.000") & vbTab)
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' GRM, GPCM
        If form1.model(itemIndex) = "GRM" Or form1.model(itemIndex) = "GPCM" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab &
                Format(form1.a(itemIndex, 1), "#0.000") & vbTab
            ' GRM and GPCM write one slope and then cate minus 1 b values; a cate of "4" appends
            ' b(itemIndex,1..3), and a cate of "1" makes the loop run from 1 to 0, which appends
            ' nothing.
            For i = 1 To CInt(CDbl(form1.cate(itemIndex)) - 1)
                tempStr2 = Format(form1.b(itemIndex, i), "#0.000") & vbTab
                tempStr = tempStr + tempStr2
            Next
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' PCM
        If form1.model(itemIndex) = "PCM" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab
            ' PCM has no slope column, so the row holds only the cate minus 1 b values.
            For i = 1 To CInt(CDbl(form1.cate(itemIndex)) - 1)
                tempStr2 = Format(form1.b(itemIndex, i), "#0.000") & vbTab
                tempStr = tempStr + tempStr2
            Next
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' RSM
        If form1.model(itemIndex) = "RSM" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab &
                Format(form1.b(itemIndex, 1), "#0.000") & vbTab
            ' RSM writes a single b value, then cate minus 1 values taken from c rather than b.
            For i = 1 To CInt(CDbl(form1.cate(itemIndex)) - 1)
                tempStr2 = Format(form1.c(itemIndex, i), "#0.000") & vbTab
                tempStr = tempStr + tempStr2
            Next
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If

        ' NRM
        If form1.model(itemIndex) = "NRM" Then
            Dim tempStr
            tempStr =
                form1.itemID(itemIndex) & vbTab &
                form1.model(itemIndex) & vbTab &
                form1.cate(itemIndex) & vbTab
            ' NRM writes all cate a values followed by all cate b values, so a cate of "3" gives
            ' six numbers.
            For i = 1 To CInt(form1.cate(itemIndex))
                tempStr2 = Format(form1.a(itemIndex, i), "#0.000") & vbTab
                tempStr = tempStr + tempStr2
            Next
            For i = 1 To CInt(form1.cate(itemIndex))
                tempStr2 = Format(form1.b(itemIndex, i), "#0.000") & vbTab
                tempStr = tempStr + tempStr2
            Next
            form1.ItemBox.Items(itemIndex - 1) = tempStr
        End If
    End Sub
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        ' Checkbox changes made before completeLoad is set do not trigger a redraw.
        If completeLoad = True Then
            Call plot()
        End If
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The suggested file name is the text currently shown in DomainUpDown1.
        SaveFileDialog1.FileName = DomainUpDown1.Text
        SaveFileDialog1.Filter = "JPEG Format(*.jpg)|*.jpg"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' A file name of zero length skips both the plot call and the confirmation message.
            If (SaveFileDialog1.FileName.Length > 0) Then
                ' The flag is raised only for this one plot call and lowered straight afterwards,
                ' so checkbox-triggered redraws run with it False.
                imageSave = True
                Call plot()
                imageSave = False
                MessageBox.Show("The graph has been sucessfully saved into the file.", "Save", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
End Class
