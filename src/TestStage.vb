''' <summary>
''' Groups the test modules of one stage, identified by an index converted from the constructor's
''' string argument.
''' </summary>
Public Class TestStage
    Public Property StageIndex As Integer
    Public moduleList As List(Of TestModule)
    ''' <summary>
    ''' The constructor
    ''' </summary>
    ''' <param name="in_stageIndex"></param>
    ''' <remarks></remarks>
    Sub New(in_stageIndex As String)
        Me.moduleList = New List(Of TestModule)
        Me.StageIndex = in_stageIndex
    End Sub

End Class
