' Shows the distribution of one column of theta values held in form1.ThetaGrid as a histogram, as
' a cumulative count line, or as a scatter of two columns with their correlation, and lists the
' tail counts, mean, SD, skewness and excess kurtosis below the chart. updateInput parses the text
' boxes into lBound, uBound and nIntervals, and the handlers call it before Plot, which reads
' those fields. Plot draws into a fresh bitmap sized to PictureBox1 and swaps it in. Drawing
' coordinates are worked out in a 600 by 400 design space and scaled to pixels by resizeW and
' resizeH. Button1 raises imageSave for one Plot call so that the drawn bitmap is also written to
' disk.
Imports System.Windows.Forms

Public Class Form2
    ''' <summary>
    ''' Number of grid rows that Plot reads. It is copied from form1 once in Form2_Load.
    ''' </summary>
    Dim N As Integer
    Dim nDim As Integer
    ''' <summary>
    ''' Only indices 1 and 2 are used. They hold the ThetaGrid cell indices for the x dimension and
    ''' the second (scatter) dimension, each kept in 1..nDim by the spinner limits.
    ''' </summary>
    Dim currentDim(2) As Integer
    ''' <summary>
    ''' Pixel margins that resizeH and resizeW keep free around the plot area, so design coordinate
    ''' 0 lands at curveTop or curveLeft.
    ''' </summary>
    Dim curveTop As Integer = 40
    Dim curveLeft As Integer = 50
    Dim bottomSpace As Integer = 40
    Dim rightSpace As Integer = 20
    Dim currentItem As Integer
    Dim nIntervals As Integer
    Dim lBound As Single
    Dim uBound As Single
    Dim fontFamily As New System.Drawing.FontFamily("Arial")
    Dim currentCate As Integer
    ''' <summary>
    ''' When True, Plot also writes its bitmap to SaveFileDialog1.FileName. Button1 sets it for a
    ''' single call only.
    ''' </summary>
    Dim imageSave As Boolean = False

    ''' <summary>
    ''' Redraws on any size change, including maximizing, which does not raise ResizeEnd.
    ''' </summary>
    Private Sub Form2_Maximized(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        Plot()
    End Sub

    ''' <summary>
    ''' Lays out the form so the picture box takes all but a 133 px strip at the bottom, where two
    ''' columns of statistic labels sit 22 px apart. Once this runs, the 700x250 minimum replaces
    ''' the 545x250 set in Load.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.MinimumSize = New System.Drawing.Size(700, 250)
        PictureBox1.Left = 10
        PictureBox1.Top = 10
        PictureBox1.Width = Me.Width - 30
        PictureBox1.Height = Me.Height - 133
        GroupBox1.Left = Me.Width - 425
        GroupBox1.Top = PictureBox1.Height + 10
        Label5.Left = 10
        Label7.Left = 10
        Label9.Left = 10
        Label6.Left = 150
        Label8.Left = 150
        Label10.Left = 150
        Label5.Top = PictureBox1.Height + 10 + 12
        Label7.Top = PictureBox1.Height + 10 + 12 + 22
        Label9.Top = PictureBox1.Height + 10 + 12 + 22 + 22
        Label6.Top = PictureBox1.Height + 10 + 12
        Label8.Top = PictureBox1.Height + 10 + 12 + 22
        Label10.Top = PictureBox1.Height + 10 + 12 + 22 + 22
    End Sub

    ''' <summary>
    ''' Redraws once after the user finishes dragging the border.
    ''' </summary>
    Private Sub Form1_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Plot()
    End Sub

    ''' <summary>
    ''' Empty boxes get the defaults -3, 3 and 12 before parsing. Each conversion has its own Try,
    ''' so one bad box shows an error and keeps that field's previous value while the rest are still
    ''' read.
    ''' </summary>
    Private Sub updateInput()

        If TextBox1.Text = "" Then TextBox1.Text = "-3"
        If TextBox2.Text = "" Then TextBox2.Text = "3"
        If TextBox3.Text = "" Then TextBox3.Text = "12"
        Try
            currentDim(1) = Convert.ToInt32(NumericUpDown1.Value)
        Catch ex As Exception
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Try
            currentDim(2) = Convert.ToInt32(NumericUpDown2.Value)
        Catch ex As Exception
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            lBound = CSng(TextBox1.Text)
        Catch ex As Exception
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            uBound = CSng(TextBox2.Text)
        Catch ex As Exception
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Try
            nIntervals = CInt(TextBox3.Text)
        Catch ex As Exception
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Runs after parsing, so a reversed or equal pair falls back to -3..3. stepSize and the
        ' coordinate mappings divide by uBound - lBound.
        If lBound >= uBound Then
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TextBox1.Text = "-3"
            TextBox2.Text = "3"
            lBound = -3
            uBound = 3
        End If
        ' nIntervals sizes Plot's arrays and divides the range, so anything below 1 is reset to
        ' 12.
        If nIntervals < 1 Then
            MessageBox.Show("Your input has invalid value(s). Please check your input.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TextBox3.Text = "12"
            nIntervals = 12
        End If
    End Sub


    ''' <summary>
    ''' Reads the dimension count and row count from form1, limits both spinners to 1..nDim, and
    ''' sets the bounds with updateInput before the first Plot.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fontSize As Single = 8.25
        Me.Font = New System.Drawing.Font(Me.Font.FontFamily, fontSize)


        nDim = form1.nDim
        N = form1.n
        NumericUpDown1.Minimum = 1
        NumericUpDown1.Maximum = nDim
        NumericUpDown2.Minimum = 1
        NumericUpDown2.Maximum = nDim
        ' The scatter option needs a second column, so it is enabled only when there are at least
        ' two dimensions.
        If nDim >= 2 Then
            RadioButton3.Enabled = True
        Else
            RadioButton3.Enabled = False
        End If

        Me.MinimumSize = New System.Drawing.Size(545, 250)

        PictureBox1.Left = 10
        PictureBox1.Top = 10
        PictureBox1.Width = Me.Width - 30
        PictureBox1.Height = Me.Height - 133
        GroupBox1.Left = Me.Width - 425
        GroupBox1.Top = PictureBox1.Height + 10
        updateInput()
        Label5.Left = 10
        Label7.Left = 10
        Label9.Left = 10
        Label6.Left = 150
        Label8.Left = 150
        Label10.Left = 150
        Label5.Top = PictureBox1.Height + 10 + 12
        Label7.Top = PictureBox1.Height + 10 + 12 + 22
        Label9.Top = PictureBox1.Height + 10 + 12 + 22 + 22
        Label6.Top = PictureBox1.Height + 10 + 12
        Label8.Top = PictureBox1.Height + 10 + 12 + 22
        Label10.Top = PictureBox1.Height + 10 + 12 + 22 + 22
        Plot()


    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The second spinner matters only for the scatter. The picture box size is reset before
    ''' drawing because the scatter branch of Plot makes it square, and switching back would
    ''' otherwise keep the square.
    ''' </summary>
    Private Sub RadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton3.CheckedChanged, RadioButton1.CheckedChanged
        If RadioButton1.Checked Then
            NumericUpDown2.Enabled = False
        End If
        If RadioButton2.Checked Then
            NumericUpDown2.Enabled = False
        End If
        If RadioButton3.Checked Then
            NumericUpDown2.Enabled = True
        End If

        PictureBox1.Width = Me.Width - 30
        PictureBox1.Height = Me.Height - 133
        updateInput()
        Plot()

    End Sub

    ''' <summary>
    ''' Text boxes are re-read on Leave rather than on each keystroke, so partial text such as "-"
    ''' is not parsed while typing.
    ''' </summary>
    Private Sub Input_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.Leave, TextBox2.Leave, TextBox3.Leave, NumericUpDown1.ValueChanged, NumericUpDown2.ValueChanged
        updateInput()
        Plot()
    End Sub

    ''' <summary>
    ''' Counts the chosen column into bins, computes its moments, draws the chart chosen by the
    ''' radio buttons, fills the labels, then replaces the picture box image.
    ''' </summary>
    Sub Plot()
        Dim curve As New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Dim curveGraph As Graphics = Graphics.FromImage(curve)

        curveGraph.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)

        ' Width of one bin. For example, -3..3 with 12 intervals gives 0.5.
        Dim stepSize As Single = (uBound - lBound) / nIntervals
        ' Slot 0 counts values below lBound, slots 1..nIntervals are the bins, and slot
        ' nIntervals+1 counts values at or above uBound.
        Dim num(nIntervals + 1) As Integer
        Dim sumCum(nIntervals + 1) As Integer
        Dim iMax As Integer = 0
        Dim sum As Single = 0
        Dim aveVal As Single = 0
        Dim stdVal As Single = 0
        Dim skewness As Double = 0
        Dim kurtosis As Double = 0
        Dim sum1 As Double = 0
        Dim sum2 As Double = 0
        Dim sum3 As Double = 0
        num.Initialize()
        sumCum.Initialize()
        For i As Integer = 1 To N
            If form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value < lBound Then
                num(0) += 1
            ElseIf form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value >= uBound Then
                num(nIntervals + 1) += 1
            Else
                For j As Integer = 1 To nIntervals
                    ' Bin j is the half-open range [lBound+(j-1)*step, lBound+j*step). With -3 and
                    ' 0.5, the value 0.2 falls in j=7, which is [0.0, 0.5).
                    If form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value >= lBound + (j - 1) * stepSize And _
                       form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value < lBound + (j) * stepSize Then
                        num(j) += 1
                        Exit For
                    End If
                Next
            End If
            ' Every row is summed, including the tails, so the mean covers all N values and not
            ' only the binned ones.
            sum += form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value
        Next
        aveVal = sum / N
        For i As Integer = 1 To N
            ' Second, third and fourth power sums of deviations from the mean feed SD, skewness
            ' and kurtosis.
            sum1 += (form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value - aveVal) ^ 2
            sum2 += (form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value - aveVal) ^ 3
            sum3 += (form1.ThetaGrid.Rows(i - 1).Cells(currentDim(1)).Value - aveVal) ^ 4
        Next
        ' Held as Double so that products such as N*(N+1)*(N-1) are formed in floating point
        ' rather than Integer.
        Dim N_ As Double = N
        ' Sample SD with the N-1 divisor.
        stdVal = (sum1 / (N_ - 1)) ^ 0.5
        ' Adjusted sample skewness: the moment ratio (sum2/N)/(sum1/N)^1.5 scaled by
        ' sqrt(N(N-1))/(N-2).
        skewness = (Math.Sqrt(N_ * (N_ - 1)) / (N_ - 2)) * ((sum2 / N_) / (sum1 / N_) ^ 1.5)
        ' Sample excess kurtosis built in three steps. With N of 2 or 3 the (N-2)(N-3) factors are
        ' zero, which in Double arithmetic yields Infinity or NaN rather than an exception.
        kurtosis = N_ * (N_ + 1) * (N_ - 1) / ((N_ - 2) * (N_ - 3))
        kurtosis = kurtosis * (sum3 / (sum1 ^ 2))
        kurtosis = kurtosis - 3 * (((N_ - 1) ^ 2) / ((N_ - 2) * (N_ - 3)))

        ' sumCum(i) counts every value below the upper edge of bin i, including the below-range
        ' tail in num(0).
        sumCum(0) = num(0)
        For i As Integer = 1 To nIntervals + 1
            sumCum(i) = num(i) + sumCum(i - 1)
            ' Only interior bins set iMax, so a large tail count does not stretch the histogram's
            ' y-axis.
            If iMax < num(i) And i <= nIntervals Then
                iMax = num(i)
            End If
        Next

        ' Histogram. The y-axis top comes from ComputeMaxYaxis and is at least 10, so the tick
        ' step CInt(maxYaxis/10) is at least 1. An iMax of 37 gives a top of 40 with ticks every
        ' 4.
        If RadioButton1.Checked Then
            'draw y-axis
            Dim maxYaxis As Integer = ComputeMaxYaxis(iMax)
            If maxYaxis < 10 Then maxYaxis = 10
            curveGraph.DrawLine(Pens.Black, 50, curveTop, 50, resizeH(400))
            For i As Integer = 0 To maxYaxis Step (CInt(maxYaxis / 10))
                curveGraph.DrawLine(Pens.Black, 45, free2Curve(maxYaxis, i), 50, free2Curve(maxYaxis, i))
                Dim yString As String = i

                Dim yStringWidth As Object = curveGraph.MeasureString(yString, Me.Font).Width
                ' Right-aligns each count so it ends at x 43, just left of the tick at 45. The -7
                ' centres the text on the tick vertically.
                curveGraph.DrawString(yString, Me.Font, Brushes.Black, 43 - yStringWidth, free2Curve(maxYaxis, i) - 7)
            Next
            'draw x-axis
            curveGraph.DrawLine(Pens.Black, curveLeft, resizeH(400), resizeW(600), resizeH(400))
            'draw theta
            Dim tick As Integer = 1
            ' Walks the bin edges. tick starts at 1 and is raised before use, so the first edge
            ' counts as even and alternate edges get long ticks and labels: -3..3 by 0.5 labels
            ' -3.0, -2.0 and so on.
            For xOld As Single = lBound To uBound Step (uBound - lBound) / nIntervals
                tick = tick + 1
                If tick / 2 = CInt(tick / 2) Then
                    curveGraph.DrawLine(Pens.Black, theta2Curve(xOld), resizeH(400), theta2Curve(xOld), resizeH(400) + 10)
                Else
                    curveGraph.DrawLine(Pens.Black, theta2Curve(xOld), resizeH(400), theta2Curve(xOld), resizeH(400) + 5)
                End If

                If tick / 2 = CInt(tick / 2) Then
                    Dim xstring As String = Format(xOld, "0.0")
                    curveGraph.DrawString(xstring, Me.Font, Brushes.Black, theta2Curve(xOld) - 10, resizeH(400) + 10)
                End If
            Next

            curveGraph.DrawString("Latent Trait (Theta)", Me.Font, Brushes.Black, PictureBox1.Width / 2 - 35, resizeH(400) + 23)

            ' Indices 1..nIntervals are filled and slot 0 stays a default rectangle.
            Dim square(nIntervals) As RectangleF

            Dim tempX As Single
            ' Starts one step below lBound, so after each increment tempX is the left edge of bin
            ' i. Bar 1 spans -3 to -2.5 for the default range.
            tempX = lBound - (uBound - lBound) / nIntervals
            For i As Integer = 1 To nIntervals
                Dim tempX2 As Single = tempX
                tempX = tempX + (uBound - lBound) / nIntervals
                Dim barWidth As Single = theta2Curve(tempX) - theta2Curve(tempX2)
                ' Bar height is the pixel distance from the zero line up to the bin's count.
                Dim barHeight As Integer = free2Curve(maxYaxis, 0) - free2Curve(maxYaxis, num(i))
                Dim bar As New Rectangle(CInt(theta2Curve(tempX)), CInt(free2Curve(maxYaxis, num(i))), CInt(barWidth), barHeight)
                square(i) = bar
            Next i
            curveGraph.FillRectangles(Brushes.LightBlue, square)
            curveGraph.DrawRectangles(Pens.Blue, square)
        End If

        ' Cumulative chart. The y-axis runs to N, so the height of the line shows the share of all
        ' rows counted so far.
        If RadioButton2.Checked Then
            'draw y-axis
            Dim maxYaxis As Integer = N
            If maxYaxis < 10 Then maxYaxis = 10
            curveGraph.DrawLine(Pens.Black, 50, curveTop, 50, resizeH(400))
            For i As Integer = 0 To maxYaxis Step (CInt(maxYaxis / 10))
                curveGraph.DrawLine(Pens.Black, 45, free2Curve(maxYaxis, i), 50, free2Curve(maxYaxis, i))
                Dim yString As String = i
                Dim yStringWidth As Object = curveGraph.MeasureString(yString, Me.Font).Width
                curveGraph.DrawString(yString, Me.Font, Brushes.Black, 43 - yStringWidth, free2Curve(maxYaxis, i) - 7)
            Next
            'draw x-axis
            curveGraph.DrawLine(Pens.Black, curveLeft, resizeH(400), resizeW(600), resizeH(400))
            'draw theta
            Dim tick As Integer = 1
            For xOld As Single = lBound To uBound Step (uBound - lBound) / nIntervals
                tick = tick + 1
                If tick / 2 = CInt(tick / 2) Then
                    curveGraph.DrawLine(Pens.Black, theta2Curve(xOld), resizeH(400), theta2Curve(xOld), resizeH(400) + 10)
                Else
                    curveGraph.DrawLine(Pens.Black, theta2Curve(xOld), resizeH(400), theta2Curve(xOld), resizeH(400) + 5)
                End If
                If tick / 2 = CInt(tick / 2) Then
                    Dim xstring As String = Format(xOld, "0.0")
                    curveGraph.DrawString(xstring, Me.Font, Brushes.Black, theta2Curve(xOld) - 10, resizeH(400) + 10)
                End If
            Next

            curveGraph.DrawString("Latent Trait (Theta)", Me.Font, Brushes.Black, PictureBox1.Width / 2 - 35, resizeH(400) + 23)
            Dim point(nIntervals - 1) As PointF
            Dim tempX As Single
            tempX = lBound - (uBound - lBound) / nIntervals
            For i As Integer = 1 To nIntervals
                Dim tempX2 As Single = tempX

                tempX = tempX + (uBound - lBound) / nIntervals
                ' Bin centre: the pixel at the left edge plus half a bin width. The y value is the
                ' running count through that bin's upper edge.
                Dim midpointX As Single = theta2Curve(tempX) + (theta2Curve(tempX) - theta2Curve(tempX2)) / 2
                Dim ll As New PointF(midpointX, free2Curve(maxYaxis, sumCum(i)))
                point(i - 1) = ll
            Next i
            curveGraph.DrawLines(Pens.Blue, point)
        End If
        ' Scatter of currentDim(1) against currentDim(2). The picture box is made square here,
        ' after the bitmap was created. resizeW reads PictureBox1.Width, so the x mapping uses the
        ' square width while the bitmap keeps its earlier size.
        If RadioButton3.Checked Then
            'draw y-axis
            PictureBox1.Width = PictureBox1.Height

            curveGraph.DrawLine(Pens.Black, curveLeft, resizeH(0), curveLeft, resizeH(400))

            'draw theta
            Dim tick As Integer = 1
            ' The vertical axis reuses lBound and uBound, so both dimensions share one theta range
            ' and theta2CurveV places the ticks.
            For xOld As Single = lBound To uBound Step (uBound - lBound) / nIntervals
                tick = tick + 1
                If tick / 2 = CInt(tick / 2) Then
                    curveGraph.DrawLine(Pens.Black, curveLeft - 10, theta2CurveV(xOld), curveLeft, theta2CurveV(xOld))
                Else
                    curveGraph.DrawLine(Pens.Black, curveLeft - 5, theta2CurveV(xOld), curveLeft, theta2CurveV(xOld))
                End If

                If tick / 2 = CInt(tick / 2) Then
                    Dim xstring As String = Format(xOld, "0.0")
                    curveGraph.DrawString(xstring, Me.Font, Brushes.Black, curveLeft - 33, theta2CurveV(xOld) - 7)
                End If
            Next

            curveGraph.DrawLine(Pens.Black, curveLeft, resizeH(400), resizeW(600), resizeH(400))
            'draw theta
            tick = 1
            For xOld As Single = lBound To uBound Step (uBound - lBound) / nIntervals
                tick = tick + 1
                If tick / 2 = CInt(tick / 2) Then
                    curveGraph.DrawLine(Pens.Black, theta2Curve(xOld), resizeH(400), theta2Curve(xOld), resizeH(400) + 10)
                Else
                    curveGraph.DrawLine(Pens.Black, theta2Curve(xOld), resizeH(400), theta2Curve(xOld), resizeH(400) + 5)
                End If

                If tick / 2 = CInt(tick / 2) Then
                    Dim xstring As String = Format(xOld, "0.0")
                    curveGraph.DrawString(xstring, Me.Font, Brushes.Black, theta2Curve(xOld) - 10, resizeH(400) + 10)
                End If
            Next


            Dim s As String = "Dimension " & currentDim(1)
            curveGraph.DrawString(s, Me.Font, Brushes.Black, PictureBox1.Width / 2 - 10, resizeH(400) + 23)

            ' Red reference line where both thetas are equal, running from (lBound, lBound) to
            ' (uBound, uBound).
            curveGraph.DrawLine(Pens.Red, theta2Curve(lBound), theta2CurveV(lBound), theta2Curve(uBound), theta2CurveV(uBound))

            For I As Integer = 1 To N
                Dim xF As Single = form1.ThetaGrid.Rows(I - 1).Cells(currentDim(1)).Value
                Dim yF As Single = form1.ThetaGrid.Rows(I - 1).Cells(currentDim(2)).Value

                ' Each row is drawn as a 2-pixel circle centred on its point.
                curveGraph.DrawEllipse(Pens.Blue, theta2Curve(xF) - 1, theta2CurveV(yF) - 1, 2, 2)
            Next I

            ' Copies both columns into an N by 2 array for form1.Correlation. The result is shown
            ' to three decimals.
            Dim theta(N - 1, 1) As Single
            For m As Integer = 0 To N - 1
                theta(m, 0) = form1.ThetaGrid.Rows(m).Cells(currentDim(1)).Value
                theta(m, 1) = form1.ThetaGrid.Rows(m).Cells(currentDim(2)).Value
            Next
            Dim R As Single = form1.Correlation(theta, -1, -1, 0)
            Dim rString As String = "R = " & Format(R, "0.000")

            curveGraph.DrawString(rString, Me.Font, Brushes.Black, PictureBox1.Width - 80, PictureBox1.Height - 60)

            'draw latent trait's name
            Dim theta2 As String = "Dimension " & currentDim(2)
            Dim paintArea As New RectangleF(0, 0, 140, 12)
            With curveGraph
                ' Moves the origin to the left edge near mid-height, then rotates so the y-axis
                ' title reads from bottom to top. The Graphics object is disposed below, so the
                ' transform affects nothing drawn later.
                .TranslateTransform(1, PictureBox1.Height / 2 + 30)
                .RotateTransform(270)
                .DrawString(theta2, Me.Font, Brushes.Black, paintArea)
            End With
        End If
        ' The statistics always describe currentDim(1), whichever chart is shown.
        Label5.Text = "# < " & Format(lBound, "0.00") & " : " & num(0)
        Label6.Text = "# >= " & Format(uBound, "0.00") & " : " & num(nIntervals + 1)
        Label7.Text = "Mean = " & Format(aveVal, "0.00000")
        Label8.Text = "SD = " & Format(stdVal, "0.00000")
        Label9.Text = "Skewness = " & Format(skewness, "0.00")
        Label10.Text = "Kurtosis(ex) = " & Format(kurtosis, "0.00")
        ' The new image is assigned before the old one is disposed, so the picture box never holds
        ' a disposed image.
        Dim oldImage As Image = PictureBox1.Image
        PictureBox1.Image = curve
        If oldImage IsNot Nothing Then oldImage.Dispose()
        curveGraph.Dispose()

        ' Saving happens after the Graphics is disposed. The bitmap itself stays in use as the
        ' picture box image.
        If imageSave = True Then
            curve.Save(SaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
        End If
        ' Processes pending window messages so the new image is painted before returning.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Maps a count on a 0..maxY scale to design y, with 0 at 400 (the bottom) and maxY at 0, then
    ''' to pixels. A zero maxY is replaced by a tiny value to avoid division by zero. maxY 40 and oy
    ''' 10 give 300.
    ''' </summary>
    Function free2Curve(ByVal maxY As Single, ByVal oy As Single)
        If maxY = 0 Then maxY = 0.00000000001
        Dim y As Integer = 400 - (400 * (oy / maxY))
        y = resizeH(y)
        Return y
    End Function

    ''' <summary>
    ''' lBound maps to design x 0 and uBound to 600. updateInput rejects lBound &gt;= uBound, which
    ''' would divide by zero or turn the axis round.
    ''' </summary>
    Function theta2Curve(ByVal theta As Single)
        ' With the range -3..3, theta 0 gives 300, rounded to a whole number before scaling.
        Dim x As Integer = 600 * (theta - lBound) / (uBound - lBound)
        x = resizeW(x)
        Return x
    End Function

    Function theta2CurveV(ByVal theta As Single)
        ' Vertical counterpart of theta2Curve: lBound lands at design y 400 (the bottom) and
        ' uBound at 0.
        Dim x As Integer = 400 - (400 * (theta - lBound) / (uBound - lBound))
        x = resizeH(x)
        Return x
    End Function

    Function resizeH(ByVal original As Integer)
        Dim newHeight As Integer = PictureBox1.Height
        ' Scales design 0..400 onto curveTop..Height-bottomSpace. A height of 400 maps 300 to 40 +
        ' 300*320/400 = 280.
        Dim resized As Integer = curveTop + original * (newHeight - curveTop - bottomSpace) / 400
        Return resized
    End Function

    Function resizeW(ByVal original As Integer)
        Dim newWidth As Integer = PictureBox1.Width
        ' Scales design 0..600 onto curveLeft..Width-rightSpace. A width of 650 maps 300 to 50 +
        ' 300*580/600 = 340.
        Dim resized As Integer = curveLeft + original * (newWidth - curveLeft - rightSpace) / 600
        Return resized
    End Function

    Function OptInterval(ByVal max As Single)
        ' Keeps the leading digit of max/10 and zero-fills the rest: 370 gives 37, then 3 * 10 =
        ' 30.
        Dim imax As Integer = max / 10
        If imax < 1 Then imax = 1
        Dim curText As String = CStr(imax)
        Dim temp As Single = CSng(curText.Substring(0, 1)) * (10 ^ (curText.Length - 1))
        Return temp

    End Function
    Function Center(ByVal str)        'automatically center the text
        Dim length As Integer
        length = str.length
        ' Width 650 and an 8-character string give (652.2)/2.1, about 311. Each character beyond 8
        ' moves the start 2 px left.
        Dim temp As Integer = (PictureBox1.Width + 2.2) / 2.1 - (length - 8) * 2
        Return temp
    End Function

    ''' <summary>
    ''' Rounds a count up to a multiple of a power of ten for the y-axis top. The exponent is the
    ''' floor of Math.Log10: 12 gives base 1 and returns 20, and 37 gives base 1 and returns 40.
    ''' Zero returns 0.
    ''' </summary>
    Function ComputeMaxYaxis(ByVal maximum As Single)
        Dim maxYaxis As Integer = 0
        Dim intMax As Integer = maximum
        ' Counts below 0.5 round to 0 and return 0. Plot then raises that to 10.
        If intMax = 0 Then Return maxYaxis
        Dim base As Integer = Math.Floor(Math.Log10(maximum))
        ' Each multiple i*10^base that does not exceed maximum moves the result one step past it.
        ' So 100 gives 200, and 9 gives 10.
        For i As Integer = 0 To 9
            If i * (10 ^ base) <= maximum Then
                maxYaxis = (i + 1) * (10 ^ base)
            End If
        Next
        Return maxYaxis
    End Function

    ''' <summary>
    ''' Offers a default name and a JPEG filter. imageSave is True only around this one Plot call,
    ''' so ordinary redraws never write files.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SaveFileDialog1.FileName = "examineeDist"
        SaveFileDialog1.Filter = "JPEG Format(*.jpg)|*.jpg"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If SaveFileDialog1.FileName.Length > 0 Then
                imageSave = True
                Plot()
                imageSave = False
                MessageBox.Show("The graph has been sucessfully saved into the file.", "Save", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
End Class
