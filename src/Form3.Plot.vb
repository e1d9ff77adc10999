' Draws response or information curves for one selected item, and optionally a pool curve summed
' over indices 1 to form1.m, onto an off-screen bitmap that then replaces PictureBox1's image. The
' theta range comes from TextBox1 and TextBox2 and the item from DomainUpDown1. Model parameters
' are read from form1's shared arrays. Theta is sampled in 0.1 steps, and each value is mapped to
' pixels through theta2Curve and free2Curve. RadioButton1 selects response curves and RadioButton2
' information curves; CheckBox1 adds the item's curves, CheckBox2 the pool curve with its own
' right-hand axis, and CheckBox3 a title. When tempPlot is set, LoadTempPar runs before any
' computation and UnloadTempPar after the image is handed over, and imageSave additionally writes
' the finished bitmap as a JPEG.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Partial Public Class Form3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds the whole chart in one pass on a fresh bitmap, so no stale curve survives between
    ''' calls. The displayed image is swapped only near the end, which means any Exit Sub taken
    ''' earlier leaves the previous picture on screen.
    ''' </summary>
    Private Sub plot()

        ' The bitmap always matches PictureBox1's current size. The white fill gives an opaque
        ' background both for display and for the JPEG written at the end.
        Dim bmpSourceImage As New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Dim gInt As Graphics = Graphics.FromImage(bmpSourceImage)
        gInt.FillRectangle(Brushes.White, 0, 0, PictureBox1.Width, PictureBox1.Height)

        ' A LocalMousePosition of exactly (0,0) is treated as no position, so no crosshair is
        ' drawn. Any other point gets a horizontal and a vertical dark red line spanning the
        ' resizeW(0)–resizeW(600) and resizeH(0)–resizeH(400) extents.
        If Not (LocalMousePosition.X = 0 And LocalMousePosition.Y = 0) Then
            gInt.DrawLine(Pens.DarkRed, resizeW(0), LocalMousePosition.Y, resizeW(600), LocalMousePosition.Y)
            gInt.DrawLine(Pens.DarkRed, LocalMousePosition.X, resizeH(0), LocalMousePosition.X, resizeH(400))
        End If

        ' curveTop doubles from 20 to 40 when the title is shown, since the title and subtitle are
        ' drawn at y=2 and y=25. The "Item" axis captions further down are positioned relative to
        ' it.
        If CheckBox3.Checked Then
            curveTop = 40
        Else
            curveTop = 20
        End If

        ' LoadTempPar is paired with UnloadTempPar at the end of this method, and the Exit Sub
        ' paths below undo it first.
        If tempPlot = True Then
            LoadTempPar()
        End If

        'grid numbers
        Try
            ' CType raises an exception for text that is not a number, and the Catch below turns
            ' that into an error box. The bounds land in the shared lBound/uBound fields that
            ' every theta loop in this method reads.
            lBound = CType(TextBox1.Text, Single)
            uBound = CType(TextBox2.Text, Single)
            ' gridWidth is the last index given to every per-theta array: one slot per 0.1 step
            ' plus the start, so theta −3 to 3 gives 61 and arrays declared (gridWidth) get 62
            ' slots. After each sampling loop the arrays are trimmed to the count actually filled
            ' with ReDim Preserve.
            gridWidth = (uBound - lBound) * 10 + 1
            ' A range under one theta unit, for example 0 to 0.5, is refused before anything is
            ' computed.
            If (uBound - lBound) < 1 Then
                MessageBox.Show("The range of theta has to be larger than 1. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                If tempPlot = True Then UnloadTempPar()
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show("The range of theta was invalid. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If tempPlot = True Then UnloadTempPar()
            Exit Sub
        End Try

        ' DomainUpDown indices are zero-based while form1's item arrays are indexed from 1, hence
        ' the +1. With nothing selected, SelectedIndex is −1 and itemIndex becomes 0.
        itemIndex = DomainUpDown1.SelectedIndex + 1

        ' The 80-pixel right margin makes room for the category legend, which is drawn further
        ' down under this same condition: more than two categories and a model other than NON.
        If (form1.cate(itemIndex) > 2 And form1.model(itemIndex).ToUpper <> "NON") Then
            rightSpace = 80
        Else
            rightSpace = 40
        End If

        ' The pool curve gets its own vertical axis at resizeW(600) with labels to its right,
        ' which needs 20 more pixels.
        If CheckBox2.Checked Then
            rightSpace += 20
        End If

        If form1.CheckBox5.Checked Then
            D = 1.702
        Else
            D = 1
        End If

        Dim i As Integer
        ' This is the horizontal theta axis along resizeH(400), the same height at which both
        ' vertical axes end.
        gInt.DrawLine(Pens.Black, curveLeft, resizeH(400), resizeW(600), resizeH(400))
        ' i starts at 1 and is incremented before use, so the tick at lBound has i=2 and counts as
        ' even. Even ticks fall on whole units from lBound and get a 10-pixel mark and a
        ' one-decimal label; odd ticks are the half steps, with a 5-pixel unlabeled mark. With
        ' lBound −3, labels read −3.0, −2.0, … and short marks sit at −2.5, −1.5, …
        i = 1
        For x = lBound To uBound Step 0.5
            i = i + 1
            If i / 2 = CInt(i / 2) Then
                gInt.DrawLine(Pens.Black, theta2Curve(x), resizeH(400), theta2Curve(x), resizeH(400) + 10)
            Else
                gInt.DrawLine(Pens.Black, theta2Curve(x), resizeH(400), theta2Curve(x), resizeH(400) + 5)
            End If
            If i / 2 = CInt(i / 2) Then
                ' Labels start 10 pixels left of the tick so the short text roughly centers on it.
                Dim strX As String = Format(x, "0.0")
                gInt.DrawString(strX, Me.Font, Brushes.Black, theta2Curve(x) - 10, resizeH(400) + 10)
            End If
        Next

        ' The caption is centered on resizeW(300), the middle of the 0–600 range, by subtracting
        ' half of its measured width.
        Dim measurestring As SizeF = gInt.MeasureString("Latent Trait (Theta)", Me.Font)
        Dim width As Object = measurestring.Width
        gInt.DrawString("Latent Trait (Theta)", Me.Font, Brushes.Black, resizeW(300) - width / 2, resizeH(400) + 23)

        ' numSteps is the highest possible summed score: the total of (categories − 1) over every
        ' index whose model is not NRM. It becomes the top of the pool axis for response curves.
        ' For three items with 2, 2 and 4 categories it is 1 + 1 + 3 = 5. An entry with one
        ' category or fewer adds nothing, because the inner loop does not run.
        Dim numSteps As Integer = 0
        For getSum = 1 To form1.m
            If form1.model(getSum).ToUpper <> "NRM" Then
                For p = 2 To CInt(form1.cate(getSum))
                    numSteps = numSteps + 1
                Next
            End If
        Next


        If CheckBox3.Checked Then '這段是繪出標題
            ' The title starts with "Item", "Pool" or "Item/Pool" depending on CheckBox1 and
            ' CheckBox2, then adds "Response Function" or "Information Function" from the radio
            ' buttons. With neither box checked, it begins directly with the function name.
            Dim unit As String = ""
            If CheckBox1.Checked = True And CheckBox2.Checked = True Then
                unit = "Item/Pool "
            ElseIf CheckBox1.Checked = True Then
                unit = "Item "
            ElseIf CheckBox2.Checked = True Then
                unit = "Pool "
            End If

            If RadioButton1.Checked = True Then
                'gene tcc or item or pool curve
                unit = unit & "Response Function"
            Else
                'gene information curve
                unit = unit & "Information Function"
            End If
            Dim subtitle As String
            ' The subtitle names the selected item and is drawn only when the item's own curves
            ' are shown.
            subtitle = "Item: " + DomainUpDown1.Text
            Dim NewFont As Font = New Font(Me.Font.FontFamily, 15.0F, FontStyle.Regular)
            Dim SubtitleFont As Font = New Font(Me.Font.FontFamily, 11.0F, FontStyle.Regular)
            measurestring = gInt.MeasureString(unit, NewFont)
            Dim width1 As Object = measurestring.Width
            measurestring = gInt.MeasureString(subtitle, SubtitleFont)
            Dim width2 As Object = measurestring.Width
            ' Both lines are centered on the full picture width rather than on the plotting area,
            ' using their measured widths. The two fonts exist only for this and are disposed
            ' right after.
            gInt.DrawString(unit, NewFont, Brushes.Black, PictureBox1.Width / 2 - width1 / 2, 2)
            If CheckBox1.Checked = True Then
                gInt.DrawString(subtitle, SubtitleFont, Brushes.Black, PictureBox1.Width / 2 - width2 / 2, 25)
            End If
            NewFont.Dispose()
            SubtitleFont.Dispose()
        End If
        Dim y1 As Integer
        Dim startX As Integer
        Dim startY As Integer

        ' The legend is vertically centered. startY is the middle of the picture height less a
        ' 60-pixel band, and y1 moves up 7 pixels per category, about half of the 15 pixels each
        ' row takes. With 4 categories, y1 = startY − 28 and the rows land at y1+15 through y1+60.
        startY = (PictureBox1.Height - 60) / 2
        startX = PictureBox1.Width - 40
        y1 = startY - 7 * form1.cate(itemIndex)

        If (form1.cate(itemIndex) > 2 And form1.model(itemIndex).ToUpper <> "NON") Then
            Dim q As Integer
            ' Each row shows a short line in PenPRESET(q), the same pen the category curves use,
            ' so colors match. The label is a letter for NRM (ChrW(65) is "A") and the score q−1
            ' for every other model.
            For q = 1 To form1.cate(itemIndex)
                startY = q * 15 + y1
                gInt.DrawLine(PenPRESET(q), startX + 5, startY, startX + 20, startY)
                If form1.model(itemIndex).ToUpper = "NRM" Then
                    gInt.DrawString(ChrW(q + 64), Me.Font, Brushes.Black, startX - 7, startY - 7)
                Else
                    gInt.DrawString(q - 1, Me.Font, Brushes.Black, startX - 7, startY - 7)
                End If
            Next
            ' The box is 36 pixels wide starting at startX−10, and 15 pixels per row plus 4 of
            ' padding tall. It starts 5 pixels below y1 so it encloses the first row at y1+15.
            gInt.DrawRectangle(Pens.Black, startX - 10, y1 + 5, 36, CInt(form1.cate(itemIndex)) * 15 + 4)
        End If
        ' For information plots with more than two categories, a separate IIF entry sits just
        ' below the category box. It uses PenPRESET(cate+1), which is the pen the drawing loops
        ' below use for the item total (w = cate gives PenPRESET(w+1)).
        If RadioButton2.Checked Then
            If form1.cate(itemIndex) > 2 Then
                gInt.DrawString("    IIF", Me.Font, Brushes.Gray, startX - 10, y1 + 5 + form1.cate(itemIndex) * 15 + 4 + 5)
                gInt.DrawLine(PenPRESET(CInt(form1.cate(itemIndex)) + 1), startX - 8, y1 + 5 + CInt(form1.cate(itemIndex)) * 15 + 4 + 22, startX + 23, y1 + 5 + CInt(form1.cate(itemIndex)) * 15 + 4 + 22)
                gInt.DrawRectangle(Pens.Gray, startX - 10, y1 + 5 + CInt(form1.cate(itemIndex)) * 15 + 4 + 3, 36, 24)
            End If
        End If

        ' In the response branch, each model block samples theta from lBound to uBound in 0.1
        ' steps and fills curve with pixel points. It then trims curve to the filled length and
        ' draws it as a cardinal spline with DrawCurve. Every item response value is passed to
        ' free2Curve with 1 as the scale argument.
        If RadioButton1.Checked Then
            Dim curve(gridWidth) As PointF
            If CheckBox1.Checked Then
                ' For 1PLM, the value is the logistic exp(z)/(1+exp(z)) of z = form1.D·(θ −
                ' form1.b(item,1)). At θ equal to that b, z is 0 and the value is 0.5.
                If form1.model(itemIndex).ToUpper = "1PLM" Then
                    Dim k As Integer = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim pro As Single = Math.Exp(form1.D * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (x - (form1.b(itemIndex, 1)))))
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)
                End If
                ' 2PLM multiplies the exponent by form1.a(item,1). The curve still passes 0.5 at θ
                ' = b(item,1), and a larger a makes the rise around that point steeper.
                If form1.model(itemIndex).ToUpper = "2PLM" Then
                    Dim k As Integer = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim pro As Single = Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))))
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)
                End If

                ' 3PLM lifts the bottom of the curve: form1.c(item,1) + (1 − c)·logistic. With c =
                ' 0.2 at θ = b, the value is 0.2 + 0.8·0.5 = 0.6.
                If form1.model(itemIndex).ToUpper = "3PLM" Then
                    Dim k As Integer = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim pro As Single = form1.c(itemIndex, 1) + (1 - form1.c(itemIndex, 1)) * (Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1))))))
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)
                End If

                If form1.model(itemIndex).ToUpper = "NON" Then
                    Dim step_nonP As Single
                    ' NON interpolates a table. form1.non(item,1..cate) are values at cate equally
                    ' spaced knots from −3 to 3, with a spacing of 6/(cate − 1). With 7 categories
                    ' the spacing is 1 and the knots sit at −3, −2, …, 3.
                    step_nonP = 6 / (form1.cate(itemIndex) - 1)
                    Dim k As Integer = -1
                    ' pro is declared outside the theta loop. For θ outside −3..3, no knot
                    ' interval matches, so it keeps the previous sample's value (0 before the
                    ' first match).
                    Dim pro As Single
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim j As Integer = 0
                        Dim alpha As Single = 0
                        For Y = -3 To 3 Step step_nonP
                            j = j + 1
                            ' j counts knots and is clamped to cate. The interpolation branch also
                            ' requires j < cate, so non(item, j + 1) is always within the table.
                            If j >= form1.cate(itemIndex) Then
                                j = CInt(form1.cate(itemIndex))
                            End If
                            If x = Y Then
                                pro = form1.non(itemIndex, j)
                            ElseIf x > Y And x < Y + step_nonP And j < form1.cate(itemIndex) Then
                                alpha = x - Y
                                pro = form1.non(itemIndex, j) + (form1.non(itemIndex, j + 1) - form1.non(itemIndex, j)) / (step_nonP / alpha)
                            End If
                        Next
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)

                    '非參數化的繪圖跟其他的模型不一樣，因為它須使用curve參數。
                End If

                ' For GRM, cprob(j) is the logistic boundary for reaching category j, with
                ' cprob(0) fixed at 1. Category j−1 gets cprob(j−1) − cprob(j), and the top
                ' category keeps cprob(cate−1). For 3 categories with boundaries 0.8 and 0.3, the
                ' categories get 0.2, 0.5 and 0.3. The 11-slot arrays allow at most 11 categories.
                If form1.model(itemIndex) = "GRM" Then
                    Dim cprob(10) As Single
                    Dim Cum_prob(10) As Single
                    Dim prob(10) As Single
                    Dim i0 As Integer
                    ' pro has one row per category and one column per theta sample. This lets
                    ' every sample be computed first and the curves drawn one category at a time
                    ' afterwards.
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    Dim pro_star(form1.cate(itemIndex) - 1, gridWidth) As Single
                    i0 = -1
                    For x = lBound To uBound Step 0.1
                        i0 = i0 + 1
                        Dim exponent_grm As Single = 0
                        ' This writes 0 into form1's shared parameter array at index 0 on every
                        ' sample, before the category loop reads b(item, j); the other polytomous
                        ' blocks do the same.
                        form1.b(itemIndex, 0) = 0
                        For j = 0 To form1.cate(itemIndex) - 1
                            Dim aa As Single = form1.a(itemIndex, 1)
                            Dim bb As Single = form1.b(itemIndex, j)
                            If j = 0 Then
                                cprob(j) = 1
                            Else
                                cprob(j) = 1 / (1 + Math.Exp(-form1.D * aa * (x - bb)))
                                pro(j - 1, i0) = cprob(j - 1) - cprob(j)
                            End If
                            If j = form1.cate(itemIndex) - 1 Then
                                pro(j, i0) = (cprob(j))
                            End If
                        Next
                    Next
                    ' One spline is drawn per category, with PenPRESET(j) for category j−1 to
                    ' match the legend rows. Every pass repeats the same theta loop, so i0 ends at
                    ' the same index and the already-trimmed curve still fits.
                    For j = 1 To CInt(form1.cate(itemIndex))
                        i0 = -1
                        For x = lBound To uBound Step 0.1
                            i0 = i0 + 1
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro(j - 1, i0)))
                            curve(i0) = xy
                        Next
                        ReDim Preserve curve(i0)
                        gInt.DrawCurve(PenPRESET(j), curve)
                    Next
                End If
                ' RSM builds each category's exponent as a running sum: prob(j) = prob(j−1) +
                ' form1.D·(θ − b(item,1) − c(item,j)), with prob(0) = 0. The exponentials are
                ' divided by their total so the categories add up to 1. With two categories and a
                ' zero step term, both exponentials are 1 and each category gets 0.5.
                If form1.model(itemIndex) = "RSM" Then
                    Dim cprob(10) As Single
                    Dim Cum_prob(10) As Single
                    Dim prob(10) As Single
                    Dim i0 As Integer
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    Dim pro_star(form1.cate(itemIndex) - 1, gridWidth) As Single
                    i0 = -1
                    For x = lBound To uBound Step 0.1
                        i0 = i0 + 1
                        Dim exponent_grm As Single = 0
                        form1.b(itemIndex, 0) = 0
                        For j = 0 To form1.cate(itemIndex) - 1
                            If j = 0 Then
                                cprob(j) = 1
                                prob(j) = 0
                            Else
                                cprob(j) = 1 / (1 + Math.Exp(-form1.D * (x - form1.b(itemIndex, 1) - form1.c(itemIndex, j))))
                                prob(j) = form1.D * (x - form1.b(itemIndex, 1) - form1.c(itemIndex, j)) + prob(j - 1)
                            End If
                            Cum_prob(j) = Math.Exp(prob(j))
                            exponent_grm = exponent_grm + Cum_prob(j)
                        Next
                        For j = 0 To form1.cate(itemIndex) - 1
                            pro(j, i0) = Cum_prob(j) / exponent_grm
                        Next
                    Next
                    For j = 1 To CInt(form1.cate(itemIndex))
                        i0 = -1
                        For x = lBound To uBound Step 0.1
                            i0 = i0 + 1
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro(j - 1, i0)))
                            curve(i0) = xy
                        Next
                        ReDim Preserve curve(i0)
                        gInt.DrawCurve(PenPRESET(j), curve)
                    Next
                End If
                ' PCM uses the same running-sum construction, but each step term uses its own
                ' form1.b(item, j) instead of a shared b plus c offsets.
                If form1.model(itemIndex) = "PCM" Then
                    Dim cprob(10) As Single
                    Dim Cum_prob(10) As Single
                    Dim prob(10) As Single
                    Dim i0 As Integer
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    Dim pro_star(form1.cate(itemIndex) - 1, gridWidth) As Single
                    i0 = -1
                    For x = lBound To uBound Step 0.1
                        i0 = i0 + 1
                        Dim exponent_gpcm As Single = 0
                        form1.b(itemIndex, 0) = 0
                        For j = 0 To form1.cate(itemIndex) - 1
                            If j = 0 Then
                                cprob(j) = 1
                                prob(j) = 0
                            Else
                                cprob(j) = 1 / (1 + Math.Exp(-form1.D * (x - form1.b(itemIndex, j))))
                                prob(j) = form1.D * (x - form1.b(itemIndex, j)) + prob(j - 1)
                            End If
                            Cum_prob(j) = Math.Exp(prob(j))
                            exponent_gpcm = exponent_gpcm + Cum_prob(j)
                        Next
                        For j = 0 To form1.cate(itemIndex) - 1
                            pro(j, i0) = Cum_prob(j) / exponent_gpcm
                        Next
                    Next
                    For j = 1 To CInt(form1.cate(itemIndex))
                        i0 = -1
                        For x = lBound To uBound Step 0.1
                            i0 = i0 + 1
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro(j - 1, i0)))
                            curve(i0) = xy
                        Next
                        ReDim Preserve curve(i0)
                        gInt.DrawCurve(PenPRESET(j), curve)
                    Next
                End If
                ' GPCM is the PCM construction with every step term also multiplied by
                ' form1.a(item,1).
                If form1.model(itemIndex) = "GPCM" Then
                    Dim cprob(10) As Single
                    Dim Cum_prob(10) As Single
                    Dim prob(10) As Single
                    Dim i0 As Integer
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    Dim pro_star(form1.cate(itemIndex) - 1, gridWidth) As Single
                    i0 = -1
                    For x = lBound To uBound Step 0.1
                        i0 = i0 + 1
                        Dim exponent_gpcm As Single = 0
                        form1.b(itemIndex, 0) = 0
                        For j = 0 To form1.cate(itemIndex) - 1
                            If j = 0 Then
                                cprob(j) = 1
                                prob(j) = 0
                            Else
                                cprob(j) = 1 / (1 + Math.Exp(-form1.D * form1.a(itemIndex, 1) * (x - form1.b(itemIndex, j))))
                                prob(j) = form1.D * form1.a(itemIndex, 1) * (x - form1.b(itemIndex, j)) + prob(j - 1)
                            End If
                            Cum_prob(j) = Math.Exp(prob(j))
                            exponent_gpcm = exponent_gpcm + Cum_prob(j)
                        Next
                        For j = 0 To form1.cate(itemIndex) - 1
                            pro(j, i0) = Cum_prob(j) / exponent_gpcm
                        Next
                    Next
                    For j = 1 To CInt(form1.cate(itemIndex))
                        i0 = -1
                        For x = lBound To uBound Step 0.1
                            i0 = i0 + 1
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, pro(j - 1, i0)))
                            curve(i0) = xy
                        Next
                        ReDim Preserve curve(i0)
                        gInt.DrawCurve(PenPRESET(j), curve)
                    Next
                End If
                ' For NRM, each category j gets exp(b(item,j) + a(item,j)·θ), divided by the sum
                ' over categories at that θ; form1.D is not used. Two categories with equal
                ' exponents get 0.5 each. cumsum starts at zero because it is freshly allocated
                ' and each θ index is summed only once.
                If form1.model(itemIndex) = "NRM" Then
                    Dim i0 As Integer
                    i0 = -1
                    Dim resp(form1.cate(itemIndex), gridWidth) As Single
                    Dim cumsum(gridWidth) As Single
                    For x = lBound To uBound Step 0.1
                        i0 = i0 + 1
                        form1.b(itemIndex, 0) = 0
                        For j = 1 To CInt(form1.cate(itemIndex))
                            resp(j, i0) = Math.Exp(form1.b(itemIndex, j) + form1.a(itemIndex, j) * x)
                            cumsum(i0) = cumsum(i0) + resp(j, i0)
                        Next
                        For j = 1 To CInt(form1.cate(itemIndex))
                            resp(j, i0) = resp(j, i0) / cumsum(i0)
                        Next
                    Next
                    For j = 1 To CInt(form1.cate(itemIndex))
                        i0 = -1
                        For x = lBound To uBound Step 0.1
                            i0 = i0 + 1
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(1, resp(j, i0)))
                            curve(i0) = xy
                        Next
                        ReDim Preserve curve(i0)
                        gInt.DrawCurve(PenPRESET(j), curve)
                    Next
                End If
            End If

            ' ReDim without Preserve reallocates curve at full length, because the item blocks
            ' above may have trimmed it. The pool curve is then filled up to i0.
            ReDim curve(gridWidth)
            ' For the pool response curve, each theta sample adds every index's expected score
            ' into sumT. The formulas are the item formulas above with m in place of itemIndex.
            If CheckBox2.Checked Then
                Dim nm As Integer = form1.m
                Dim sumT(gridWidth) As Single
                Dim i0 As Integer
                i0 = -1
                For q = lBound To uBound Step 0.1
                    i0 = i0 + 1
                    For m = 1 To nm
                        ' The three dichotomous models add their probability directly, since that
                        ' is the expected score of a 0/1 item.
                        If form1.model(m).ToUpper = "1PLM" Then
                            sumT(i0) = sumT(i0) + Math.Exp(form1.D * (q - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (q - (form1.b(m, 1)))))
                        End If

                        If form1.model(m).ToUpper = "2PLM" Then
                            sumT(i0) = sumT(i0) + Math.Exp(form1.D * (form1.a(m, 1)) * (q - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (form1.a(m, 1)) * (q - (form1.b(m, 1)))))
                        End If

                        If form1.model(m).ToUpper = "3PLM" Then
                            sumT(i0) = sumT(i0) + (form1.c(m, 1) + (1 - form1.c(m, 1)) * (Math.Exp(form1.D * (form1.a(m, 1)) * (q - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (form1.a(m, 1)) * (q - (form1.b(m, 1)))))))
                        End If

                        If form1.model(m).ToUpper = "NON" Then
                            Dim step_nonP As Single
                            step_nonP = 6 / (form1.cate(m) - 1)
                            Dim j As Integer = 0
                            Dim alpha As Single = 0
                            ' found stops a second knot interval from adding to the same sample,
                            ' so each NON entry contributes at most once per θ. Outside −3..3 it
                            ' contributes nothing.
                            Dim found As Boolean = False
                            For Y = -3 To 3 Step step_nonP
                                j = j + 1
                                If j >= form1.cate(m) Then
                                    j = CInt(form1.cate(m))
                                End If
                                If q = Y And q <> Y - step_nonP And Not found Then
                                    sumT(i0) = sumT(i0) + form1.non(m, j)
                                    found = True
                                End If
                                If q > Y And q < Y + step_nonP And Not found Then
                                    alpha = q - Y
                                    Dim w As Single = form1.non(m, j)
                                    Dim w1 As Single = form1.non(m, j + 1)
                                    sumT(i0) = sumT(i0) + (w + (w1 - w) / (step_nonP / alpha))
                                    found = True
                                End If
                            Next
                        End If
                        ' Math.Pow(Math.Exp(1), z) is e^z, so cprob(cat) is the same logistic
                        ' boundary as in the item branch. The sum weights category cat−1 by its
                        ' score cat−1. With boundaries 1, 0.8 and 0.3 it adds 0·0.2 + 1·0.5 +
                        ' 2·0.3 = 1.1.
                        If form1.model(m) = "GRM" Then
                            Dim cprob(10) As Single
                            Dim pro(form1.cate(m) - 1, gridWidth) As Single
                            For cat = 1 To CInt(form1.cate(m)) - 1
                                If cat = 1 Then
                                    cprob(0) = 1
                                End If
                                cprob(cat) = Math.Pow(Math.Exp(1), form1.D * form1.a(m, 1) * (q - form1.b(m, cat))) / (1 + Math.Pow(Math.Exp(1), form1.D * form1.a(m, 1) * (q - form1.b(m, cat))))
                            Next
                            For cat = 1 To CInt(form1.cate(m))
                                If cat = form1.cate(m) Then
                                    sumT(i0) = sumT(i0) + (cprob(cat - 1) * (cat - 1))
                                Else
                                    sumT(i0) = sumT(i0) + ((cprob(cat - 1) - cprob(cat)) * (cat - 1))
                                End If
                            Next
                        End If
                        ' RSM, PCM and GPCM weight each normalized category value by its score v.
                        ' Score 0 adds nothing, so v starts at 1. The v = cate term reads an entry
                        ' of the freshly allocated array that stays 0.
                        If form1.model(m).ToUpper = "RSM" Then
                            Dim gen(10) As Single
                            Dim exp(10) As Single
                            Dim exponent As Single = 0
                            Dim expSum(10) As Single
                            form1.b(m, 0) = 0
                            For v = 0 To form1.cate(m) - 1
                                If v = 0 Then
                                    gen(v) = 1 : expSum(v) = 0
                                Else
                                    gen(v) = 1 / (1 + Math.Exp(-form1.D * (q - form1.b(m, 1) - form1.c(m, v))))
                                    expSum(v) = form1.D * (q - form1.b(m, 1) - form1.c(m, v)) + expSum(v - 1)
                                End If
                                exp(v) = Math.Exp(expSum(v))
                                exponent = exponent + exp(v)
                            Next
                            For v = 1 To CInt(form1.cate(m))
                                sumT(i0) = sumT(i0) + exp(v) / exponent * v
                            Next
                        End If

                        If form1.model(m) = "PCM" Then
                            Dim cprob(10) As Single
                            Dim Cum_prob(10) As Single
                            Dim prob(10) As Single
                            Dim exponent_gpcm As Single = 0
                            form1.b(m, 0) = 0
                            For v = 0 To form1.cate(m) - 1
                                If v = 0 Then
                                    cprob(v) = 1
                                    prob(v) = 0
                                Else
                                    cprob(v) = 1 / (1 + Math.Exp(form1.D * -(q - form1.b(m, v))))
                                    prob(v) = form1.D * (q - form1.b(m, v)) + prob(v - 1)
                                End If
                                Cum_prob(v) = Math.Exp(prob(v))
                                exponent_gpcm = exponent_gpcm + Cum_prob(v)
                            Next
                            For v = 1 To CInt(form1.cate(m))
                                sumT(i0) = sumT(i0) + Cum_prob(v) / exponent_gpcm * v
                            Next
                        End If
                        If form1.model(m) = "GPCM" Then
                            Dim cprob(10) As Single
                            Dim Cum_prob(10) As Single
                            Dim prob(10) As Single
                            Dim exponent_gpcm As Single = 0
                            form1.b(m, 0) = 0
                            For v = 0 To form1.cate(m) - 1
                                If v = 0 Then
                                    cprob(v) = 1
                                    prob(v) = 0
                                Else
                                    cprob(v) = 1 / (1 + Math.Exp(-form1.D * form1.a(m, 1) * (q - form1.b(m, v))))
                                    prob(v) = form1.D * form1.a(m, 1) * (q - form1.b(m, v)) + prob(v - 1)
                                End If
                                Cum_prob(v) = Math.Exp(prob(v))
                                exponent_gpcm = exponent_gpcm + Cum_prob(v)
                            Next
                            For v = 1 To CInt(form1.cate(m))
                                sumT(i0) = sumT(i0) + Cum_prob(v) / exponent_gpcm * v
                            Next
                        End If

                        ' NRM entries add nothing to sumT. A small red note is drawn instead, once
                        ' per NRM entry and sample, always at the same bottom-right coordinates.
                        If form1.model(m) = "NRM" Then
                            Dim MyFont As New Font(Me.Font.FontFamily, 7, FontStyle.Regular)
                            measurestring = gInt.MeasureString("NRM items do NOT contribute to computing the TCF.", MyFont)
                            Dim widthT As Object = measurestring.Width
                            gInt.DrawString("NRM items do NOT contribute to computing the TCF.", MyFont, Brushes.Red, PictureBox1.Width - widthT, PictureBox1.Height - 18)
                            MyFont.Dispose()
                        End If

                    Next m
                Next q

                i0 = -1
                For x = lBound To uBound Step 0.1
                    i0 = i0 + 1
                    ' sumT is scaled with numSteps as the free2Curve scale argument, so the
                    ' largest possible total score reaches the top of the right-hand axis.
                    Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(numSteps, sumT(i0)))
                    curve(i0) = xy
                Next
                Try
                    ReDim Preserve curve(i0)
                    gInt.DrawCurve(PenPRESET(11), curve)  'plot tcc
                Catch ex As Exception
                    MessageBox.Show("Error. Process aborted.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End Try

                ' The right-hand axis is captioned "Pool" just above its top at resizeH(0).
                gInt.DrawString("Pool", Me.Font, Brushes.Gray, resizeW(600) + 7, resizeH(0) - 17)

                gInt.DrawLine(PenPRESET(11), resizeW(600), resizeH(0), resizeW(600), resizeH(400))
                ' Eleven ticks split 0..numSteps into tenths. Each tick mark sits at
                ' y·numSteps/10, and its label is placed at (10 − y)·numSteps/10 with the text
                ' numSteps − y·numSteps/10, so every label lands at the height of its own value.
                ' With numSteps 5, the labels read 5.0, 4.5, …, 0.0; the −6 offset centers the
                ' text on its tick.
                For y = 0 To 10  ' create y=axis
                    gInt.DrawLine(PenPRESET(11), resizeW(600), free2Curve(numSteps, y * (numSteps / 10)), resizeW(600) + 5, free2Curve(numSteps, y * (numSteps / 10)))
                    Dim strY As String = Format(numSteps - y * (numSteps / 10), "0.0")
                    gInt.DrawString(strY, Me.Font, Brushes.Gray, resizeW(600) + 7, free2Curve(numSteps, (10 - y) * (numSteps / 10)) - 6)
                Next
            End If

            ' The left axis belongs to the selected item and uses PenPRESET(1), the pen of the
            ' first category curve.
            gInt.DrawString("Item", Me.Font, Brushes.Black, curveLeft - 25, curveTop - 17)
            gInt.DrawLine(PenPRESET(1), resizeW(0), resizeH(0), resizeW(0), resizeH(400))

            ' numStep, the left-axis maximum, is the item's highest score cate − 1, fixed at 1 for
            ' NRM. A 2-category 2PLM item gets 1 and a 5-category GRM item gets 4.
            Dim numStep As Integer = form1.cate(itemIndex) - 1
            If form1.model(itemIndex).ToUpper = "NRM" Then numStep = 1

            ' This uses the same tick and label placement as the pool axis. Labels are
            ' right-aligned 7 pixels left of the axis using their measured widths.
            For y = 0 To 10  ' create y=axis
                gInt.DrawLine(PenPRESET(1), resizeW(0), free2Curve(numStep, y * (numStep / 10)), resizeW(0) - 5, free2Curve(numStep, y * (numStep / 10)))
                Dim strY As String = Format(numStep - y * (numStep / 10), "0.0")
                measurestring = gInt.MeasureString(strY, Me.Font)
                Dim widthS As Object = measurestring.Width
                gInt.DrawString(strY, Me.Font, Brushes.Black, resizeW(0) - widthS - 7, free2Curve(numStep, (10 - y) * (numStep / 10)) - 6)
            Next

            Dim kind As String = ""

            ' Models whose name contains PLM, and NRM, are captioned "Probability"; every other
            ' model gets "Expected Score".
            If form1.model(itemIndex).ToUpper.Contains("PLM") Or form1.model(itemIndex).ToUpper = "NRM" Then
                kind = "Probability"
            Else
                kind = "Expected Score"
            End If

            ' The caption is drawn rotated. Translating to (1, half the picture height + 30) and
            ' rotating 270 degrees makes the text in recY run upward along the left edge. The
            ' transform is not reset, so anything drawn after this on gInt would be rotated too.
            Dim recY As New RectangleF(0, 0, 140, 12)
            With gInt
                .TranslateTransform(1, (PictureBox1.Height / 2 + 30))
                .RotateTransform(270)
                .DrawString(kind, Me.Font, Brushes.Black, recY)
            End With
        End If

        ' In the information branch, the item's curves are scaled by maxI, the largest value found
        ' over all samples, so the tallest curve reaches the top of the left axis. maxI starts at
        ' 0.
        If RadioButton2.Checked Then

            Dim maxI As Single
            Dim curve(gridWidth) As PointF
            Dim infV(gridWidth) As Single

            'TRACE IIF
            If CheckBox1.Checked Then
                ' Each dichotomous block computes every value first and plots in a second theta
                ' pass, because maxI is known only after the whole range is sampled. 1PLM
                ' information is form1.D²·P·(1 − P); with D = 1 at θ = b that is 0.25.
                If form1.model(itemIndex).ToUpper = "1PLM" Then
                    Dim k As Integer = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim pro As Single = Math.Exp(form1.D * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (x - (form1.b(itemIndex, 1)))))
                        infV(k) = (form1.D ^ 2 * pro) * (1 - pro)
                        If maxI < infV(k) Then maxI = infV(k)

                    Next
                    k = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, infV(k)))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)
                End If
                ' 2PLM adds the factor a(item,1)², so a = 2 gives four times the 1PLM value at the
                ' same P.
                If form1.model(itemIndex).ToUpper = "2PLM" Then
                    Dim k As Integer = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim pro As Single = Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))))
                        infV(k) = (form1.D ^ 2 * pro) * (1 - pro) * form1.a(itemIndex, 1) ^ 2
                        If maxI < infV(k) Then maxI = infV(k)
                    Next
                    k = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, infV(k)))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)
                End If

                ' For 3PLM, pro1 is the logistic without the lower term, and (pro1/pro)² is below
                ' 1 whenever c > 0. With a = 1, D = 1 and c = 0.2 at θ = b, pro = 0.6 and pro1 =
                ' 0.5, giving 0.6·0.4·(0.5/0.6)² ≈ 0.167.
                If form1.model(itemIndex).ToUpper = "3PLM" Then
                    Dim d1 As Single = form1.D
                    Dim k As Integer = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim pro As Single = form1.c(itemIndex, 1) + (1 - form1.c(itemIndex, 1)) * (Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1))))))
                        Dim pro1 As Single = Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))) / (1 + Math.Exp(form1.D * (form1.a(itemIndex, 1)) * (x - (form1.b(itemIndex, 1)))))
                        infV(k) = (form1.D ^ 2 * pro) * (1 - pro) * form1.a(itemIndex, 1) ^ 2 * (pro1 / pro) ^ 2
                        If maxI < infV(k) Then maxI = infV(k)
                    Next
                    k = -1
                    For x = lBound To uBound Step 0.1
                        k = k + 1
                        Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, infV(k)))
                        curve(k) = xy
                    Next
                    ReDim Preserve curve(k)
                    gInt.DrawCurve(Pens.Blue, curve)
                End If

                ' NON has no information formula here. A red message is drawn instead, with its
                ' right edge at resizeW(300) and at the height of resizeH(200).
                If form1.model(itemIndex) = "NON" Then
                    measurestring = gInt.MeasureString("WinGen cannot compute information fuctions for the non-parametric model.", Me.Font)
                    Dim widthN As Object = measurestring.Width
                    gInt.DrawString("WinGen cannot compute information fuctions for the non-parametric model.", Me.Font, Brushes.Red, resizeW(300) - widthN, resizeH(200))
                End If

                ' For PCM, once the category values are normalized, prob_square accumulates E[v²]
                ' and prob_expect_square accumulates E[v], which is squared after the loop. v = 0
                ' is skipped in both sums because it adds 0.
                If form1.model(itemIndex) = "PCM" Then
                    Dim cprob(10) As Single
                    Dim prob(10) As Single
                    Dim Cum_prob(10) As Single
                    Dim v1 As Integer = -1
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    ' pro_star rows 0..cate−1 receive each category's share of the information,
                    ' and row cate keeps the item total. Its 12 rows allow at most 11 categories.
                    Dim pro_star(11, gridWidth) As Single
                    Dim prob_square(gridWidth) As Single
                    Dim prob_expect_square(gridWidth) As Single

                    For x = lBound To uBound Step 0.1
                        v1 = v1 + 1
                        Dim exponent_gpcm As Single = 0
                        form1.b(itemIndex, 0) = 0
                        For v = 0 To form1.cate(itemIndex) - 1
                            If v = 0 Then
                                cprob(v) = 1
                                prob(v) = 0
                            Else
                                cprob(v) = 1 / (1 + Math.Exp(-form1.D * (x - form1.b(itemIndex, v))))
                                prob(v) = form1.D * (x - form1.b(itemIndex, v)) + prob(v - 1)
                            End If
                            Cum_prob(v) = Math.Exp(prob(v))
                            exponent_gpcm = exponent_gpcm + Cum_prob(v)
                        Next
                        pro(0, v1) = Cum_prob(0) / exponent_gpcm
                        For v = 1 To form1.cate(itemIndex) - 1
                            pro(v, v1) = Cum_prob(v) / exponent_gpcm
                            prob_square(v1) = prob_square(v1) + (v ^ 2 * pro(v, v1))
                            prob_expect_square(v1) = prob_expect_square(v1) + v * pro(v, v1)
                        Next
                        prob_expect_square(v1) = prob_expect_square(v1) ^ 2
                        ' This is D² times the score variance E[v²] − (E[v])² at this theta. For
                        ' example, scores 0/1 with probabilities 0.5/0.5 give 0.5 − 0.25 = 0.25.
                        pro_star(form1.cate(itemIndex), v1) = form1.D ^ 2 * (prob_square(v1) - prob_expect_square(v1)) 'item V(theta)
                        If pro_star(form1.cate(itemIndex), v1) > maxI Then maxI = pro_star(form1.cate(itemIndex), v1)
                    Next
                    ' The drawing pass covers w = 0..cate. Rows below cate are filled with total ×
                    ' category probability, so the category curves add up to the total. Row cate
                    ' is the total itself, drawn in PenPRESET(cate+1) to match the IIF legend
                    ' entry.
                    For w = 0 To CInt(form1.cate(itemIndex))
                        v1 = -1
                        For x = lBound To uBound Step 0.1
                            v1 = v1 + 1
                            If w = form1.cate(itemIndex) Then
                            Else
                                pro_star(w, v1) = pro_star(form1.cate(itemIndex), v1) * pro(w, v1)
                            End If
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, pro_star(w, v1)))
                            curve(v1) = xy
                        Next
                        ReDim Preserve curve(v1)
                        gInt.DrawCurve(PenPRESET(w + 1), curve)
                    Next
                End If


                ' GPCM differs from PCM by a(item,1) inside each step exponent and the extra a²
                ' factor on the total.
                If form1.model(itemIndex) = "GPCM" Then
                    Dim cprob(10) As Single
                    Dim prob(10) As Single
                    Dim Cum_prob(10) As Single
                    Dim v1 As Integer = -1
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    Dim pro_star(11, gridWidth) As Single
                    Dim prob_square(gridWidth) As Single
                    Dim prob_expect_square(gridWidth) As Single

                    For x = lBound To uBound Step 0.1
                        v1 = v1 + 1
                        Dim exponent_gpcm As Single = 0
                        form1.b(itemIndex, 0) = 0
                        For v = 0 To form1.cate(itemIndex) - 1
                            If v = 0 Then
                                cprob(v) = 1
                                prob(v) = 0
                            Else
                                cprob(v) = 1 / (1 + Math.Exp(-form1.D * form1.a(itemIndex, 1) * (x - form1.b(itemIndex, v))))
                                prob(v) = form1.D * form1.a(itemIndex, 1) * (x - form1.b(itemIndex, v)) + prob(v - 1)
                            End If
                            Cum_prob(v) = Math.Exp(prob(v))
                            exponent_gpcm = exponent_gpcm + Cum_prob(v)
                        Next
                        pro(0, v1) = Cum_prob(0) / exponent_gpcm
                        For v = 1 To form1.cate(itemIndex) - 1
                            pro(v, v1) = Cum_prob(v) / exponent_gpcm
                            prob_square(v1) = prob_square(v1) + (v ^ 2 * pro(v, v1))
                            prob_expect_square(v1) = prob_expect_square(v1) + v * pro(v, v1)
                        Next
                        prob_expect_square(v1) = prob_expect_square(v1) ^ 2
                        pro_star(form1.cate(itemIndex), v1) = form1.D ^ 2 * form1.a(itemIndex, 1) ^ 2 * (prob_square(v1) - prob_expect_square(v1)) 'item V(theta)
                        If pro_star(form1.cate(itemIndex), v1) > maxI Then maxI = pro_star(form1.cate(itemIndex), v1)
                    Next
                    For w = 0 To CInt(form1.cate(itemIndex))
                        v1 = -1
                        For x = lBound To uBound Step 0.1
                            v1 = v1 + 1
                            If w = form1.cate(itemIndex) Then
                            Else
                                pro_star(w, v1) = pro_star(form1.cate(itemIndex), v1) * pro(w, v1)
                            End If
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, pro_star(w, v1)))
                            curve(v1) = xy
                        Next
                        ReDim Preserve curve(v1)
                        gInt.DrawCurve(PenPRESET(w + 1), curve)
                    Next

                End If

                ' RSM information follows the same variance scheme. Here v = 0 is included in the
                ' sums, which changes nothing since it contributes 0.
                If form1.model(itemIndex) = "RSM" Then
                    Dim gen(10) As Single
                    Dim expSum(10) As Single
                    Dim exp(10) As Single
                    Dim exponent As Single
                    Dim pro_star(11, gridWidth) As Single
                    Dim prob_square(gridWidth) As Single
                    Dim prob_expect_square(gridWidth) As Single
                    Dim v1 As Integer = -1
                    Dim pro(form1.cate(itemIndex) - 1, gridWidth) As Single
                    For x = lBound To uBound Step 0.1
                        v1 = v1 + 1
                        exponent = 0
                        form1.b(itemIndex, 0) = 0
                        For v = 0 To form1.cate(itemIndex) - 1
                            If v = 0 Then
                                gen(v) = 1 : expSum(v) = 0
                            Else
                                gen(v) = 1 / (1 + Math.Exp(-form1.D * (x - form1.b(itemIndex, 1) - form1.c(itemIndex, v))))
                                expSum(v) = form1.D * (x - form1.b(itemIndex, 1) - form1.c(itemIndex, v)) + expSum(v - 1)
                            End If
                            exp(v) = Math.Exp(expSum(v))
                            exponent = exponent + exp(v)
                        Next
                        For v = 0 To form1.cate(itemIndex) - 1
                            pro(v, v1) = exp(v) / exponent
                            prob_square(v1) = prob_square(v1) + (v ^ 2 * pro(v, v1))
                            prob_expect_square(v1) = prob_expect_square(v1) + v * pro(v, v1)
                        Next
                        prob_expect_square(v1) = prob_expect_square(v1) ^ 2
                        pro_star(form1.cate(itemIndex), v1) = form1.D ^ 2 * (prob_square(v1) - prob_expect_square(v1))
                        If pro_star(form1.cate(itemIndex), v1) > maxI Then maxI = pro_star(form1.cate(itemIndex), v1)
                    Next
                    For w = 0 To CInt(form1.cate(itemIndex))
                        v1 = -1
                        For x = lBound To uBound Step 0.1
                            v1 = v1 + 1
                            If w = form1.cate(itemIndex) Then
                            Else
                                pro_star(w, v1) = pro_star(form1.cate(itemIndex), v1) * pro(w, v1)
                            End If
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, pro_star(w, v1)))
                            curve(v1) = xy
                        Next
                        ReDim Preserve curve(v1)
                        gInt.DrawCurve(PenPRESET(w + 1), curve)
                    Next

                End If

                ' For NRM, CatSum(C) collects a_C·P_C·(1 − P_C) minus a_K·P_C·P_K over every other
                ' K, which equals P_C·(a_C − Σ a_K·P_K). The K ≤ 2 branches multiply the same
                ' factors in a different order. TI = Σ a_C·CatSum(C) then equals Σ a_C²·P_C − (Σ
                ' a_C·P_C)². For slopes 0 and 1 with P = 0.5 each, TI = 0.5 − 0.25 = 0.25.
                If form1.model(itemIndex) = "NRM" Then
                    maxI = 0
                    Dim v1 As Integer = -1
                    Dim resp(form1.cate(itemIndex), gridWidth) As Single
                    Dim CAT_prob(gridWidth) As Single
                    Dim CatSum(form1.cate(itemIndex)) As Single
                    ' prob rows 1..cate hold TI × category probability and row cate+1 holds TI.
                    ' The drawing loop reads row w+1, so w = cate plots the total. Its 12 rows
                    ' allow at most 10 categories.
                    Dim prob(11, gridWidth) As Single
                    For x = lBound To uBound Step 0.1
                        v1 = v1 + 1
                        form1.b(itemIndex, 0) = 0
                        ' CatSum is declared outside the theta loop, so it is cleared at each
                        ' sample. CAT_prob needs no clearing because each sample uses its own
                        ' index.
                        Array.Clear(CatSum, 0, form1.cate(itemIndex) + 1)
                        Dim TI As Single = 0
                        For C = 1 To CInt(form1.cate(itemIndex))
                            resp(C, v1) = Math.Exp(form1.b(itemIndex, C) + form1.a(itemIndex, C) * x)
                            CAT_prob(v1) = CAT_prob(v1) + resp(C, v1)
                        Next
                        For C = 1 To CInt(form1.cate(itemIndex))
                            resp(C, v1) = resp(C, v1) / CAT_prob(v1)
                        Next
                        For C = 1 To CInt(form1.cate(itemIndex))
                            For K = 1 To CInt(form1.cate(itemIndex))
                                If C = K Then
                                    CatSum(C) = CatSum(C) + (form1.a(itemIndex, C) * resp(C, v1) * (1 - resp(C, v1)))
                                ElseIf K <= 2 Then
                                    If C = 2 And K = 1 Then
                                        CatSum(C) = CatSum(C) + (form1.a(itemIndex, K) * -resp(C, v1) * resp(K, v1))
                                    Else
                                        CatSum(C) = CatSum(C) + (form1.a(itemIndex, K) * -resp(K, v1) * resp(C, v1))
                                    End If
                                Else
                                    CatSum(C) = CatSum(C) + (form1.a(itemIndex, K) * -resp(C, v1) * resp(K, v1))
                                End If
                            Next K
                        Next C
                        For C = 1 To CInt(form1.cate(itemIndex))
                            TI = TI + CatSum(C) * form1.a(itemIndex, C)
                        Next C
                        prob(form1.cate(itemIndex) + 1, v1) = TI
                        If TI > maxI Then maxI = TI
                        For pp = 1 To CInt(form1.cate(itemIndex))
                            prob(pp, v1) = TI * resp(pp, v1)
                        Next
                    Next
                    For w = 0 To CInt(form1.cate(itemIndex))
                        v1 = -1
                        For x = lBound To uBound Step 0.1
                            v1 = v1 + 1
                            Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxI, prob(w + 1, v1)))
                            curve(v1) = xy
                        Next
                        ReDim Preserve curve(v1)
                        gInt.DrawCurve(PenPRESET(w + 1), curve)
                    Next
                End If

                ' GRM information sums, over categories, (slope of the lower boundary − slope of
                ' the upper boundary)² divided by the category probability, where each boundary
                ' slope is D·a·P*(1 − P*). cprob(0) = 1 and cprob(cate) = 0 both have zero slope,
                ' so the end categories need no special case. With 2 categories, a = D = 1 at θ =
                ' b, this gives 0.125 + 0.125 = 0.25.
                If form1.model(itemIndex) = "GRM" Then
                    maxI = 0
                    Dim cprob(101) As Single
                    Dim prob(11) As Single
                    Dim PW2(12, gridWidth) As Single
                    Dim v1 As Integer = -1
                    Dim P(form1.cate(itemIndex) - 1, gridWidth) As Single
                    For x = lBound To uBound Step 0.1
                        ' Only the first 12 of cprob's 102 slots are cleared per sample. That
                        ' covers every index up to cate for items with at most 11 categories.
                        Array.Clear(cprob, 0, 12)
                        Array.Clear(prob, 0, 12)
                        v1 = v1 + 1
                        Dim TI As Single = 0
                        form1.b(itemIndex, 0) = 0
                        cprob(form1.cate(itemIndex)) = 0
                        For C = 0 To form1.cate(itemIndex) - 1

                            Dim aa As Single = form1.a(itemIndex, 1)
                            Dim bb As Single = form1.b(itemIndex, C)

                            If C = 0 Then
                                cprob(C) = 1
                            Else
                                cprob(C) = 1 / (1 + Math.Exp(-form1.D * aa * (x - bb)))
                                P(C - 1, v1) = cprob(C - 1) - cprob(C)

                            End If
                            If C = form1.cate(itemIndex) - 1 Then P(C, v1) = cprob(C)

                        Next
                        For C = 0 To form1.cate(itemIndex) - 1
                            prob(C) = (form1.D * form1.a(itemIndex, 1) * cprob(C) * (1 - cprob(C)) - form1.D * form1.a(itemIndex, 1) * cprob(C + 1) * (1 - cprob(C + 1))) ^ 2 / (cprob(C) - cprob(C + 1))
                            TI = TI + prob(C)
                        Next

                        For C = 0 To form1.cate(itemIndex) - 1
                            PW2(C, v1) = TI * P(C, v1)
                        Next
                        PW2(form1.cate(itemIndex), v1) = TI
                        If PW2(form1.cate(itemIndex), v1) > maxI Then maxI = PW2(form1.cate(itemIndex), v1)
                    Next

                    ' PW2 rows 0..cate−1 hold each category's share and row cate the total, drawn
                    ' with PenPRESET(w+1) as for the other models. curve is cleared before each
                    ' pass, and every pass fills the same number of points.
                    For w = 0 To CInt(form1.cate(itemIndex)) 'Loop through each curve
                        Array.Clear(curve, 0, curve.Length)

                        v1 = -1
                        For x = lBound To uBound Step 0.1    'Calculate the points in each curve
                            v1 = v1 + 1

                            curve(v1) = New PointF(theta2Curve(x), free2Curve(maxI, PW2(w, v1)))

                        Next

                        ReDim Preserve curve(v1)    'Trim the points
                        gInt.DrawCurve(PenPRESET(w + 1), curve)
                    Next
                End If
            End If

            ' curve is reallocated at full length again before the pool information curve is
            ' filled.
            ReDim curve(gridWidth)
            If CheckBox2.Checked Then
                Dim sumI(gridWidth) As Single
                Dim maxP As Single
                Dim i0 As Integer = -1
                ' For pool information, each sample adds every index's information into sumI using
                ' the same formulas as the item branch. Unlike the pool response curve, NRM
                ' entries are included here.
                For x = lBound To uBound Step 0.1
                    i0 = i0 + 1
                    For m = 1 To form1.m
                        If form1.model(m).ToUpper = "1PLM" Then
                            Dim pro As Single = Math.Exp(form1.D * (x - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (x - (form1.b(m, 1)))))
                            sumI(i0) = sumI(i0) + form1.D ^ 2 * pro * (1 - pro)
                        End If
                        If form1.model(m).ToUpper = "2PLM" Then
                            Dim pro As Single = Math.Exp(form1.D * (form1.a(m, 1)) * (x - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (form1.a(m, 1)) * (x - (form1.b(m, 1)))))
                            sumI(i0) = sumI(i0) + form1.D ^ 2 * pro * (1 - pro) * form1.a(m, 1) ^ 2
                        End If
                        If form1.model(m).ToUpper = "3PLM" Then
                            Dim pro As Single = form1.c(m, 1) + (1 - form1.c(m, 1)) * (Math.Exp(form1.D * (form1.a(m, 1)) * (x - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (form1.a(m, 1)) * (x - (form1.b(m, 1))))))
                            Dim pro1 As Single = Math.Exp(form1.D * (form1.a(m, 1)) * (x - (form1.b(m, 1)))) / (1 + Math.Exp(form1.D * (form1.a(m, 1)) * (x - (form1.b(m, 1)))))
                            sumI(i0) = sumI(i0) + form1.D ^ 2 * pro * (1 - pro) * form1.a(m, 1) ^ 2 * (pro1 / pro) ^ 2
                        End If
                        If form1.model(m) = "PCM" Then
                            Dim cprob(10) As Single
                            Dim prob(10) As Single
                            Dim Cum_prob(10) As Single
                            ' These per-item arrays are allocated fresh for each index and sample,
                            ' and only slot i0 is used, so the sums start at zero.
                            Dim pro(form1.cate(m) - 1, gridWidth) As Single
                            Dim prob_square(gridWidth) As Single
                            Dim prob_expect_square(gridWidth) As Single
                            Dim exponent_gpcm As Single = 0
                            form1.b(m, 0) = 0
                            For v = 0 To form1.cate(m) - 1
                                If v = 0 Then
                                    cprob(v) = 1
                                    prob(v) = 0
                                Else
                                    cprob(v) = 1 / (1 + Math.Exp(-form1.D * (x - form1.b(m, v))))
                                    prob(v) = form1.D * (x - form1.b(m, v)) + prob(v - 1)
                                End If
                                Cum_prob(v) = Math.Exp(prob(v))
                                exponent_gpcm = exponent_gpcm + Cum_prob(v)
                            Next
                            pro(0, i0) = Cum_prob(0) / exponent_gpcm
                            For v = 1 To form1.cate(m) - 1
                                pro(v, i0) = Cum_prob(v) / exponent_gpcm
                                prob_square(i0) = prob_square(i0) + (v ^ 2 * pro(v, i0))
                                prob_expect_square(i0) = prob_expect_square(i0) + v * pro(v, i0)
                            Next
                            prob_expect_square(i0) = prob_expect_square(i0) ^ 2
                            sumI(i0) = sumI(i0) + form1.D ^ 2 * (prob_square(i0) - prob_expect_square(i0))
                        End If
                        If form1.model(m) = "GPCM" Then
                            Dim cprob(10) As Single
                            Dim prob(10) As Single
                            Dim Cum_prob(10) As Single
                            Dim pro(form1.cate(m) - 1, gridWidth) As Single
                            Dim prob_square(gridWidth) As Single
                            Dim prob_expect_square(gridWidth) As Single
                            Dim exponent_gpcm As Single = 0
                            form1.b(m, 0) = 0
                            For v = 0 To form1.cate(m) - 1
                                If v = 0 Then
                                    cprob(v) = 1
                                    prob(v) = 0
                                Else
                                    cprob(v) = 1 / (1 + Math.Exp(-form1.D * form1.a(m, 1) * (x - form1.b(m, v))))
                                    prob(v) = form1.D * form1.a(m, 1) * (x - form1.b(m, v)) + prob(v - 1)
                                End If
                                Cum_prob(v) = Math.Exp(prob(v))
                                exponent_gpcm = exponent_gpcm + Cum_prob(v)
                            Next
                            pro(0, i0) = Cum_prob(0) / exponent_gpcm
                            For v = 1 To form1.cate(m) - 1
                                pro(v, i0) = Cum_prob(v) / exponent_gpcm
                                prob_square(i0) = prob_square(i0) + (v ^ 2 * pro(v, i0))
                                prob_expect_square(i0) = prob_expect_square(i0) + v * pro(v, i0)
                            Next
                            prob_expect_square(i0) = prob_expect_square(i0) ^ 2
                            sumI(i0) = sumI(i0) + form1.D ^ 2 * form1.a(m, 1) ^ 2 * (prob_square(i0) - prob_expect_square(i0))
                        End If
                        ' Here P is kept only per entry, and TI uses the same boundary-slope
                        ' formula as the item GRM branch.
                        If form1.model(m) = "GRM" Then
                            Dim cprob(10) As Single
                            Dim prob(10) As Single
                            Dim P(form1.cate(m) - 1) As Single
                            form1.b(m, 0) = 0
                            cprob(form1.cate(m)) = 0
                            Dim TI As Single = 0
                            For C = 0 To form1.cate(m) - 1
                                Dim aa As Single = form1.a(m, 1)
                                Dim bb As Single = form1.b(m, C)
                                If C = 0 Then
                                    cprob(C) = 1
                                Else
                                    cprob(C) = 1 / (1 + Math.Exp(-form1.D * aa * (x - bb)))
                                    P(C - 1) = cprob(C - 1) - cprob(C)
                                End If
                                If C = form1.cate(m) - 1 Then P(C) = cprob(C)
                            Next
                            For C = 0 To form1.cate(m) - 1
                                prob(C) = (form1.D * form1.a(m, 1) * cprob(C) * (1 - cprob(C)) - form1.D * form1.a(m, 1) * cprob(C + 1) * (1 - cprob(C + 1))) ^ 2 / (cprob(C) - cprob(C + 1))
                                TI = TI + prob(C)
                            Next
                            sumI(i0) = sumI(i0) + TI
                        End If
                        If form1.model(m) = "RSM" Then
                            Dim gen(10) As Single
                            Dim expSum(10) As Single
                            Dim exp(10) As Single
                            Dim prob_square(gridWidth) As Single
                            Dim prob_expect_square(gridWidth) As Single
                            Dim pro(form1.cate(m) - 1, gridWidth) As Single
                            Dim exponent As Single = 0
                            form1.b(m, 0) = 0
                            For v = 0 To form1.cate(m) - 1
                                If v = 0 Then
                                    gen(v) = 1 : expSum(v) = 0
                                Else
                                    gen(v) = 1 / (1 + Math.Exp(-form1.D * (x - form1.b(m, 1) - form1.c(m, v))))
                                    expSum(v) = form1.D * (x - form1.b(m, 1) - form1.c(m, v)) + expSum(v - 1)
                                End If
                                exp(v) = Math.Exp(expSum(v))
                                exponent = exponent + exp(v)
                            Next
                            For v = 0 To form1.cate(m) - 1
                                pro(v, i0) = exp(v) / exponent
                                prob_square(i0) = prob_square(i0) + (v ^ 2 * pro(v, i0))
                                prob_expect_square(i0) = prob_expect_square(i0) + v * pro(v, i0)
                            Next
                            prob_expect_square(i0) = prob_expect_square(i0) ^ 2
                            sumI(i0) = sumI(i0) + form1.D ^ 2 * (prob_square(i0) - prob_expect_square(i0))
                        End If
                        If form1.model(m) = "NRM" Then
                            Dim resp(form1.cate(m), gridWidth) As Single
                            Dim CAT_prob(gridWidth) As Single
                            Dim CatSum(form1.cate(m)) As Single
                            form1.b(m, 0) = 0
                            Array.Clear(CatSum, 0, form1.cate(m) + 1)
                            Dim TI As Single = 0
                            For C = 1 To CInt(form1.cate(m))
                                resp(C, i0) = Math.Exp(form1.b(m, C) + form1.a(m, C) * x)
                                CAT_prob(i0) = CAT_prob(i0) + resp(C, i0)
                            Next
                            For C = 1 To CInt(form1.cate(m))
                                resp(C, i0) = resp(C, i0) / CAT_prob(i0)
                            Next
                            For C = 1 To CInt(form1.cate(m))
                                For K = 1 To CInt(form1.cate(m))
                                    If C = K Then
                                        CatSum(C) = CatSum(C) + (form1.a(m, C) * resp(C, i0) * (1 - resp(C, i0)))
                                    ElseIf K <= 2 Then
                                        If C = 2 And K = 1 Then
                                            CatSum(C) = CatSum(C) + (form1.a(m, K) * -resp(C, i0) * resp(K, i0))
                                        Else
                                            CatSum(C) = CatSum(C) + (form1.a(m, K) * -resp(K, i0) * resp(C, i0))
                                        End If
                                    Else
                                        CatSum(C) = CatSum(C) + (form1.a(m, K) * -resp(C, i0) * resp(K, i0))
                                    End If
                                Next K
                            Next C
                            For C = 1 To CInt(form1.cate(m))
                                TI = TI + CatSum(C) * form1.a(m, C)
                            Next C
                            sumI(i0) = sumI(i0) + TI
                        End If
                        ' A NON entry contributes nothing, and its message is redrawn at the same
                        ' place for every sample.
                        If form1.model(m) = "NON" Then
                            measurestring = gInt.MeasureString("WinGen cannot compute information fuctions for the non-parametric model.", Me.Font)
                            Dim widthN As Object = measurestring.Width
                            gInt.DrawString("WinGen cannot compute information fuctions for the non-parametric model.", Me.Font, Brushes.Red, resizeW(300) - widthN, resizeH(200))
                        End If
                    Next m
                    ' maxP is compared after all entries are added, so it holds the largest pool
                    ' total rather than the largest single item.
                    If sumI(i0) > maxP Then maxP = sumI(i0)
                Next

                i0 = -1
                For x = lBound To uBound Step 0.1
                    i0 = i0 + 1
                    ' The pool curve is scaled by maxP, so its peak reaches the top of the
                    ' right-hand axis.
                    Dim xy As PointF = New PointF(theta2Curve(x), free2Curve(maxP, sumI(i0)))
                    curve(i0) = xy
                Next
                Try
                    ReDim Preserve curve(i0)
                    gInt.DrawCurve(PenPRESET(11), curve)
                Catch ex As Exception
                    If tempPlot = True Then UnloadTempPar()
                    Exit Sub
                End Try

                gInt.DrawString("Pool", Me.Font, Brushes.Gray, resizeW(600) + 7, resizeH(0) - 17)

                gInt.DrawLine(PenPRESET(11), resizeW(600), resizeH(0), resizeW(600), resizeH(400))
                ' This uses the same label placement as the response pool axis, with maxP in place
                ' of numSteps and two decimals. A maxP of 0 makes every label read 0.00.
                For y = 0 To 10  ' create y=axis
                    gInt.DrawLine(PenPRESET(11), resizeW(600), free2Curve(maxP, y * (maxP / 10)), resizeW(600) + 5, free2Curve(maxP, y * (maxP / 10)))
                    Dim strY As String = Format(maxP - y * (maxP / 10), "0.00")
                    gInt.DrawString(strY, Me.Font, Brushes.Gray, resizeW(600) + 7, free2Curve(maxP, (10 - y) * (maxP / 10)) - 6)
                Next
            End If

            gInt.DrawString("Item", Me.Font, Brushes.Black, curveLeft - 25, curveTop - 17)
            gInt.DrawLine(PenPRESET(1), resizeW(0), resizeH(0), resizeW(0), resizeH(400))
            Dim step_Plot As Integer = form1.cate(itemIndex) - 1

            ' The item information axis runs from 0 to maxI. When no item curve was computed, for
            ' example for NON, maxI stays 0 and every label reads 0.00.
            For y = 0 To 10  'plot the y-axis of item information
                gInt.DrawLine(PenPRESET(1), resizeW(0), free2Curve(maxI, y * (maxI / 10)), resizeW(0) - 5, free2Curve(maxI, y * (maxI / 10)))
                Dim strY As String = Format(maxI - y * (maxI / 10), "0.00")
                measurestring = gInt.MeasureString(strY, Me.Font)
                Dim widthY As Object = measurestring.Width
                gInt.DrawString(strY, Me.Font, Brushes.Black, resizeW(0) - widthY - 7, free2Curve(maxI, (10 - y) * (maxI / 10)) - 6)
            Next

            Dim titleY As String = "Information"
            ' The rotated caption works as in the response branch. The transform stays on gInt,
            ' which is disposed shortly after.
            Dim recY As New RectangleF(0, 0, 140, 12)
            With gInt
                .TranslateTransform(1, (PictureBox1.Height / 2 + 30))
                .RotateTransform(270)
                .DrawString(titleY, Me.Font, Brushes.Black, recY)
            End With
        End If

        ' The new bitmap is assigned before the old one is disposed, so the PictureBox never holds
        ' a disposed image. The new bitmap now belongs to the PictureBox and is not disposed here.
        Dim oldImage As Image = PictureBox1.Image
        PictureBox1.Image = bmpSourceImage
        If oldImage IsNot Nothing Then oldImage.Dispose()
        gInt.Dispose()

        ' The same bitmap is written as JPEG to the file name held in SaveFileDialog1. Drawing is
        ' complete by now, so the file matches what is on screen.
        If imageSave Then
            bmpSourceImage.Save(SaveFileDialog1.FileName, Imaging.ImageFormat.Jpeg)
        End If

        ' Temporary parameters are released only after both drawing and saving are done.
        If tempPlot = True Then
            UnloadTempPar()
        End If

        ' DoEvents processes pending window messages so the PictureBox repaints with the new image
        ' right away.
        Application.DoEvents()

    End Sub


End Class
