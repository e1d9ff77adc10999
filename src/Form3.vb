' Shows the response curves of one item at a time in PictureBox1, with the item picked from a list
' that is filled from form1 on load. The probability functions cover three item types: a
' three-parameter logistic, graded response categories, and a curve interpolated from evenly
' spaced points. The mapping functions turn theta and probability values into a virtual 600 by 400
' grid and then into picture-box pixels, using the shared lBound/uBound and margin fields. Load
' sets form1.D and builds the pens, then sets completeLoad and calls plot. Resize always re-lays
' out the controls but redraws only after that flag is set.
Imports System.Math
Imports System.Drawing.Drawing2D

Partial Public Class Form3
    Inherits System.Windows.Forms.Form

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DomainUpDown1 As System.Windows.Forms.DomainUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox

    Dim PenPRESET(12) As Pen
    Dim itemIndex As Integer
    Dim uBound, lBound As Single
    Dim curveTop As Integer
    Dim gridWidth As Integer
    Dim curveLeft As Integer = 50
    Dim bottomSpace As Integer = 40, rightSpace As Integer
    Dim D As Single
    Dim LocalMousePosition As Point
    Dim completeLoad As Boolean

    ''' <summary>
    ''' Lower asymptote c plus (1 - c) times a logistic in D*a*(theta - b); at theta = b the
    ''' logistic is 0.5, so c = 0.2 gives 0.6.
    ''' </summary>
    Function P3PLM(ByVal a As Single, ByVal b As Single, ByVal c As Single, ByVal D As Single, ByVal theta As Single)
        Dim P_theta As Single
        P_theta = c + (1 - c) * (Exp(D * a * (theta - b)) / (1 + Exp(D * a * (theta - b))))
        Return P_theta
    End Function

    ''' <summary>
    ''' The loop bound and the slope scale come from form1.cate(itemIndex) and form1.D, and the D
    ''' argument is not read. A model other than "GRM" returns Nothing.
    ''' </summary>
    Function P_GRM(ByVal numCate As Integer, ByVal a As Single, ByVal bSet() As Single, ByVal D As Single, ByVal theta As Single)
        'Graded Response Model (Samejima,`1969)

        If form1.model(itemIndex) = "GRM" Then
            Dim pStar_k(10) As Single, pSer_k(10) As Single, pCate_k(10) As Single
            'Cummulative Probability (Boundary Curve)
            Dim oU, oL As Single
            Dim Pcat(numCate - 1) As Single
            oU = 0
            form1.b(itemIndex, 0) = 0
            ' P*_0 is fixed at 1, and each later category adds a boundary, so category k-1 gets
            ' P*_(k-1) - P*_k; with three categories Pcat = {1 - P*1, P*1 - P*2, P*2}.
            For cate As Integer = 0 To form1.cate(itemIndex) - 1
                oL = bSet(cate)
                If cate = 0 Then
                    pStar_k(cate) = 1
                Else
                    pStar_k(cate) = 1 / (1 + Exp(-form1.D * a * (theta - oL)))
                    Pcat(cate - 1) = pStar_k(cate - 1) - pStar_k(cate)
                End If
                If cate = form1.cate(itemIndex) - 1 Then Pcat(cate) = pStar_k(cate)
            Next
            'P( X = k )
            Return Pcat
        Else
        End If

    End Function


    Function PNon(ByVal numEP As Integer, ByVal EPs() As Single, ByVal theta As Single)
        ' The points sit evenly spaced on [-3, 3]: numEP = 7 gives T = 1 and grid points -3, -2,
        ' ..., 3.
        Dim T As Single = 6 / (numEP - 1)
        Dim i As Integer = 0
        Dim Y As Single = 0, reVal As Single
        ' i is 1 at the first grid point, so EPs is read 1-based; a theta outside [-3, 3] matches
        ' no grid point and returns 0.
        For index = -3 To 3 Step T
            i = i + 1
            If i >= numEP Then i = numEP
            If theta = index Then reVal = EPs(i)
            ' Example with numEP = 7 and theta = 0.5: at index 0, i = 4 and Y = 0.5, so the result
            ' is halfway from EPs(4) to EPs(5).
            If theta > index And theta < index + T Then
                Y = theta - index
                'Linear interpolation between neighbouring points
                reVal = EPs(i) + ((EPs(i + 1) - EPs(i)) / (T / Y))
            End If
        Next
        Return reVal
    End Function



    ''' <summary>
    ''' Rounds the maximum up to the next step at its order of magnitude. Example: 270 gives
    ''' orderBase 2 and a result of 300, and 420 gives 500.
    ''' </summary>
    Public Function ComputeMaxYaxis(ByVal maximum As Single)
        Dim mx As Integer = 0
        ' CInt rounds 0.5 and below to 0, so such maxima return 0 before Log10 is reached.
        If CInt(maximum) = 0 Then Return mx
        Dim orderBase As Integer = Floor(Log10(maximum))
        ' The last c whose step fits wins, so an exact step still moves up: 300 gives 400.
        For c = 0 To 9
            If c * (10 ^ orderBase) <= maximum Then
                mx = Round((c + 1) * (10 ^ orderBase))
            End If
        Next
        Return mx
    End Function


    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim newFontSize As Single = 8.25F
        Me.Font = New Font(Me.Font.FontFamily, newFontSize)
        ' Resize can fire during load, and this flag keeps plot from running before the pens and
        ' item list exist.
        completeLoad = False

        ' The selection goes first: Mono's Items.Clear keeps the old index.
        DomainUpDown1.SelectedIndex = -1
        DomainUpDown1.Items.Clear()
        For id = 1 To form1.m
            DomainUpDown1.Items.Add(form1.itemID(id))
        Next
        DomainUpDown1.SelectedIndex = 0
        ' The list index is 0-based, while the form1 item arrays are indexed from 1.
        itemIndex = DomainUpDown1.SelectedIndex + 1
        ShapeUP()

        If form1.CheckBox5.Checked = False Then
            Label7.Text = "D = 1.0 (logistic metric)"
        Else
            If form1.model(itemIndex).ToLower = "mc3plm" Or form1.model(itemIndex) = "NRM" Then
                Label7.Text = "D = 1.0 (always logistic metric for NRM and MC3PLM)"
            Else
                Label7.Text = "D = 1.702 (normal metric)"
            End If
        End If

        ' form1.D is shared state that P_GRM reads, so it has to be set before plot runs.
        If form1.CheckBox5.Checked = True Then
            form1.D = 1.702
        Else
            form1.D = 1
        End If


        ' Slot 0 stays empty. Slots 1–5 are solid colours, 6–10 repeat them dash-dotted, and 11–12
        ' are extra colours.
        PenPRESET(1) = New Pen(Color.Black, 1)
        PenPRESET(2) = New Pen(Color.Green, 1)
        PenPRESET(3) = New Pen(Color.Red, 1)
        PenPRESET(4) = New Pen(Color.Orange, 1)
        PenPRESET(5) = New Pen(Color.SkyBlue, 1)
        PenPRESET(6) = New Pen(Color.Black, 1)
        PenPRESET(6).DashStyle = DashStyle.DashDot
        PenPRESET(7) = New Pen(Color.Green, 1)
        PenPRESET(7).DashStyle = DashStyle.DashDot
        PenPRESET(8) = New Pen(Color.Red, 1)
        PenPRESET(8).DashStyle = DashStyle.DashDot
        PenPRESET(9) = New Pen(Color.Orange, 1)
        PenPRESET(9).DashStyle = DashStyle.DashDot
        PenPRESET(10) = New Pen(Color.SkyBlue, 1)
        PenPRESET(10).DashStyle = DashStyle.DashDot
        PenPRESET(11) = New Pen(Color.Gray, 1)
        PenPRESET(12) = New Pen(Color.HotPink, 1)

        completeLoad = True
        plot()
    End Sub

    Private Sub Form3_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ShapeUP()
        If completeLoad = True Then plot()
    End Sub

    ''' <summary>
    ''' Controls are anchored to the form's bottom edge and the picture box takes the rest. A height
    ''' of 400 gives a 233 px picture and puts Label8 at 260; the minimum size keeps these sizes
    ''' positive.
    ''' </summary>
    Private Sub ShapeUP()
        Me.MinimumSize = New Size(650, 250)
        PictureBox1.Left = 14
        PictureBox1.Top = 14
        PictureBox1.Width = Me.Width - 33
        PictureBox1.Height = Me.Height - 167

        Label8.Left = 11
        Label4.Left = Label8.Left
        Label8.Top = Me.Height - 140
        Label4.Top = Label8.Top + 26
        ComboBox1.Left = Label8.Left + 41
        ComboBox1.Top = Label8.Top - 3

        Label5.Left = Label4.Left
        Label6.Left = Label4.Left
        Label5.Top = Label4.Top + 26
        Label6.Top = Label5.Top + 26
        TextBox3.Left = Label4.Left + 41
        TextBox3.Top = Label4.Top - 3
        TextBox4.Left = Label5.Left + 41
        TextBox4.Top = Label5.Top - 3
        TextBox5.Left = Label6.Left + 41
        TextBox5.Top = Label6.Top - 3
        Button3.Left = Label4.Left + 152
        Button3.Top = Label4.Top - 3
        Button4.Left = Label4.Left + 152
        Button4.Top = Label8.Top + 50
        Label7.Left = Label8.Left + 41 + 105
        Label7.Top = Label8.Top
        GroupBox1.Left = Me.Width - 293
        GroupBox1.Top = Me.Height - 152
        CheckBox3.Left = Label8.Left + 270
        CheckBox3.Top = Label8.Top
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Maps oy in [0, maxY] onto the virtual 0–400 scale with 0 at the bottom, so maxY 100 and oy
    ''' 25 give 300. A maxY of 0 is replaced by a tiny value to avoid dividing by zero.
    ''' </summary>
    Function free2Curve(ByVal maxY As Single, ByVal oy As Single)

        If maxY = 0 Then maxY = 0.00000000001
        Dim reY As Integer = 400 - 400 * (oy / maxY)
        reY = resizeH(reY)
        Return reY
    End Function

    Function theta2Curve(ByVal theta As Single)
        ' lBound maps to 0 and uBound to 600, so the two bounds must differ.
        Dim reX As Integer = 600 * (theta - lBound) / (uBound - lBound)
        reX = resizeW(reX)
        Return reX
    End Function
    Function theta2CurveV(ByVal theta As Single)
        ' Vertical counterpart of theta2Curve, with lBound at the bottom of the 400 scale.
        Dim reY As Integer = 400 - 400 * (theta - lBound) / (uBound - lBound)
        reY = resizeH(reY)
        Return reY
    End Function

    Function resizeH(ByVal original As Integer)
        Dim paneH As Integer = PictureBox1.Height
        ' Squeezes the 0–400 range between curveTop and bottomSpace. With curveTop 0 and a 240 px
        ' pane, 400 lands at 200.
        Dim resized As Integer = curveTop + original * (paneH - curveTop - bottomSpace) / 400
        Return resized
    End Function
    Function resizeW(ByVal original As Integer)
        Dim paneW As Integer = PictureBox1.Width
        ' Squeezes the 0–600 range between curveLeft and rightSpace. With a 650 px pane and
        ' rightSpace 0, 600 lands at 650.
        Dim resized As Integer = curveLeft + original * (paneW - curveLeft - rightSpace) / 600
        Return resized
    End Function
    Function OptInterval(ByVal max As Single)
        ' Keeps only the leading digit of max/10: 470 gives 47 and then 40. Small maxima become 1.
        Dim opt As Integer = max / 10
        If opt < 1 Then opt = 1
        Dim str As String = opt
        Dim interval As Single = CSng(str.Substring(0, 1)) * (10 ^ (str.Length - 1))
        Return interval
    End Function
    Function Center(ByVal str)
        Dim e As Integer = str.length
        ' For an 8-character string on a 600 px pane this gives 287, and each extra character
        ' shifts it 2 px left.
        Dim reX As Integer = ((PictureBox1.Width + 2.2) / 2.1) - ((e - 8) * 2)
        Return reX
    End Function


    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.MouseClick
        ' Records where the click landed in picture-box coordinates, then redraws.
        LocalMousePosition = PictureBox1.PointToClient(Cursor.Position)
        plot()
    End Sub

End Class
