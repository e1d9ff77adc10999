Imports System.Reflection
Imports System.Linq
Imports System.Collections.Generic

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches form1 the way the program does (its default instance) and calls its private jobs.
''' </summary>
Module Program
    ''' <summary>A fresh form1 default instance, created and loaded as the program's start does.</summary>
    Function NewMainForm() As SimulCAT.form1
        SimulCAT.My.MyProject.Forms.form1 = Nothing
        Dim f As SimulCAT.form1 = SimulCAT.My.MyProject.Forms.form1
        f.Show()
        Return f
    End Function

    ''' <summary>Calls a form's private method by name.</summary>
    Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    ''' <summary>A new empty folder for a test's files.</summary>
    Function TempFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "simulcat-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Runs a job that may show message boxes or other modal windows. A file dialog takes the next
    ''' of fileNames and is accepted; any other modal window is closed as it opens. Returns the
    ''' titles of what was shown.
    ''' </summary>
    Function Dismissing(job As Action, ParamArray fileNames() As String) As List(Of String)
        Dim shown As New List(Of String)
        Dim answers As New Queue(Of String)(fileNames)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not w.Modal Then Continue For
                                   shown.Add(w.Text)
                                   Dim nameBox = w.Controls.OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                   If nameBox IsNot Nothing AndAlso answers.Count > 0 Then
                                       nameBox.Text = answers.Dequeue()
                                       w.Controls.OfType(Of Button).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
                                   Else
                                       w.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            job()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return shown
    End Function
End Module

''' <summary>
''' Base of the tests that open windows: after each test its windows are disposed, so that none is
''' left to Mono's finalizers at exit.
''' </summary>
Public MustInherit Class WindowTest
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
            w.Dispose()
        Next
        SimulCAT.My.MyProject.Forms.Form2 = Nothing
        SimulCAT.My.MyProject.Forms.Form3 = Nothing
        SimulCAT.My.MyProject.Forms.form1 = Nothing
    End Sub
End Class
