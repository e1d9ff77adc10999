''' <summary>
''' Holds a named path with its own item and module lists, both created empty, and a stage count
''' starting at zero.
''' </summary>
Public Class MSTDPath
    Public Property pathName As String
    Public itemList As List(Of Item)
    Public moduleList As List(Of TestModule)
    Public numStages As Integer


    Public Sub New(in_pathName As String)
        Me.itemList = New List(Of Item)
        Me.moduleList = New List(Of TestModule)
        numStages = 0
        Me.pathName = in_pathName

    End Sub


End Class
