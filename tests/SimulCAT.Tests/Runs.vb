''' <summary>
''' Sets up Run Simulation as a user does: examinees and a 3PLM pool from STEP1's generators, an
''' output file and a seed; then runs MainRun, closing any message box it shows.
''' </summary>
Module Runs
    Function NewRun(examinees As Integer, items As Integer) As SimulCAT.form1
        Dim f = NewMainForm()
        Rnd(-1) : Randomize(1)
        f.TextBox_n.Text = CStr(examinees)
        f.RadioButton6.Checked = True : f.TextBox9.Text = "0" : f.TextBox8.Text = "1"
        f.GenTheta()
        f.TextBox_m.Text = CStr(items)
        f.ComboBox2.Text = "Uniform" : f.TextBox1.Text = "0.5" : f.TextBox5.Text = "1.5"
        f.ComboBox4.Text = "Normal" : f.TextBox10.Text = "0" : f.TextBox2.Text = "1"
        f.ComboBox5.Text = "Uniform" : f.TextBox7.Text = "0" : f.TextBox6.Text = "0.25"
        f.RedButton()
        f.TextBox4.Text = Path.Combine(TempFolder(), "run.SCA")
        f.CheckBox7.Checked = True : f.TextBox18.Text = "7"
        Return f
    End Function

    ''' <summary>Runs the simulation; returns the titles of the message boxes it showed.</summary>
    Function Run(f As SimulCAT.form1) As List(Of String)
        Return Dismissing(Sub() CallPrivate(f, "MainRun"))
    End Function

    ''' <summary>The lines of an output file beside the main one: its name with this ending.</summary>
    Function Output(f As SimulCAT.form1, ending As String) As String()
        Return File.ReadAllLines(Path.ChangeExtension(f.TextBox4.Text, Nothing) & ending)
    End Function
End Module
