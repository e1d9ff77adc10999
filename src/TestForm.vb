''' <summary>
''' Holds an identified block of items and computes information and standard error over it. The list
''' is supplied through itemBlock, since the constructor creates none. Removal builds a new list of
''' the items whose id differs, so each item sharing that id is dropped and an outside reference to
''' the old list no longer tracks the form.
''' </summary>
Public Class TestForm
    Public Property id As String
    Private _itemlist As List(Of Item)

    Sub New(id As String)
        Me.id = id
    End Sub

    Public Property itemBlock As List(Of Item)
        Get
            Return Me._itemlist
        End Get
        Set(value As List(Of Item))
            Me._itemlist = value
        End Set
    End Property

    Public Sub AddItem(in_item As Item)
        _itemlist.Add(in_item)
    End Sub

    Public Sub AddItems(in_items As List(Of Item))
        _itemlist.AddRange(in_items)
    End Sub

    Public Sub RemoveItem(i2remove As Item)
        Dim qr = (From i In _itemlist Where i.id <> i2remove.id).ToList
        Me._itemlist = qr

    End Sub

    Public Sub ClearItemList()
        _itemlist.Clear()
    End Sub

    Public Function ItemCount() As Object
        Return _itemlist.Count
    End Function

    Public Function InformationFunction(theta As Single)
        Dim f = _itemlist.Sum(Function(i As Item) CDbl(i.IIF(theta)))
        Return f
    End Function

    ''' <summary>
    ''' The standard error is 1 over the square root of summed IIF; a sum of 4 gives 0.5.
    ''' </summary>
    Public Function SEE(theta As Single)
        Dim det = _itemlist.Sum(Function(i As Item) CDbl(i.IIF(theta)))
        Dim seValue As Single = 1 / Math.Sqrt(det)
        Return seValue
    End Function

    Public Function IsItemIn(thisItem As Item)
        Dim itemIn As Integer = 0
        Dim t = From i In _itemlist Where i.id = thisItem.id
        If t.Count >= 1 Then itemIn = 1
        Return itemIn
    End Function
End Class
