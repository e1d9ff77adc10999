''' <summary>
''' Stores one form's index, a list of item identifiers, and target settings given as strings. Items
''' are added in bulk and removed by exact string match, and a removal is skipped unless exactly one
''' copy is present. The mean and SD setters only store their string. The TIF and TCC setters also
''' parse theirs into a weight plus parallel lists of points and target values. Those lists are
''' created empty in the constructor and grow with each setter call, so calling a setter twice
''' appends a second set of points.
''' </summary>
Public Class Form_old
    Public Property formIndex As Integer
    Public Property target_meanA_string As String
    Public Property target_sdA_string As String
    Public Property target_meanB_string As String
    Public Property target_sdB_string As String
    Public Property target_TCC_string As String
    Public Property target_TIF_string As String
    Public target_meanA As Single
    Public target_sdA As Single
    Public target_meanB As Single
    Public target_sdC As Single
    Public weight_meanA As Single
    Public weight_sdA As Single
    Public weight_meanB As Single
    Public weightsdB As Single

    Public weight_TIF As Single
    Public weight_TCC As Single
    Public target_TIF As List(Of Single)
    Public target_TIF_EP As List(Of Single)
    Public target_TCC As List(Of Single)
    Public target_TCC_EP As List(Of Single)


    '#region "Public Fields"
    Public itemList As List(Of String)
    '#end region

    '#region"Constructor"
    Sub New(in_index As Integer)
        target_TIF = New List(Of Single)
        target_TIF_EP = New List(Of Single)
        target_TCC = New List(Of Single)
        target_TCC_EP = New List(Of Single)
        Me.itemList = New List(Of String)
        Me.formIndex = in_index
    End Sub
    '#end region

    '#region"Lists of Items"
    Public Sub AddItems(in_items As List(Of String))
        Me.itemList.AddRange(in_items)
    End Sub

    ''' <summary>
    ''' An identifier that appears twice in itemList matches twice and stays in place, and one that
    ''' is not present is ignored; only a single exact match is removed.
    ''' </summary>
    Public Sub RemoveItems(in_items As List(Of String))
        For Each it As String In in_items
            Dim qr = From i As String In Me.itemList Where i = it
            If qr.Count = 1 Then Me.itemList.Remove(qr(0))
        Next
    End Sub
    '#end region

    '#region"Target information"
    Public Sub SetTarget_meanA(in_target_string As String)
        target_meanA_string = in_target_string
    End Sub

    Public Sub SetTarget_sdA(in_target_string As String)
        target_sdA_string = in_target_string
    End Sub

    Public Sub SetTarget_meanB(in_target_string As String)
        target_meanB_string = in_target_string
    End Sub

    Public Sub SetTarget_sdB(in_target_string As String)
        target_sdB_string = in_target_string
    End Sub

    Public Sub SetTarget_TIF(in_target_string As String)
        target_TIF_string = in_target_string
        Dim listarray() As String = target_TIF_string.Split(";")
        Dim ind As Integer = 0
        For Each s As String In listarray
            If ind = 0 Then
                weight_TIF = s
            Else
                Dim tagvalue() As String = s.Split("@")
                target_TIF_EP.Add(tagvalue(0))
                target_TIF.Add(tagvalue(1))
            End If
            ind += 1
        Next
    End Sub

    ''' <summary>
    ''' Same format and parsing as SetTarget_TIF, filling weight_TCC, target_TCC_EP and target_TCC
    ''' in step.
    ''' </summary>
    Public Sub SetTarget_TCC(in_target_string As String)
        target_TCC_string = in_target_string
        Dim listarray() As String = target_TCC_string.Split(";")
        Dim ind As Integer = 0
        For Each s As String In listarray
            If ind = 0 Then
                weight_TCC = s
            Else
                Dim tagvalue() As String = s.Split("@")
                target_TCC_EP.Add(tagvalue(0))
                target_TCC.Add(tagvalue(1))
            End If
            ind += 1
        Next
    End Sub

    Public Sub ClearItemList()
        Me.itemList.Clear()
    End Sub
    '#end region

    Private Function itemCount()
        Return itemList.Count
    End Function

End Class
