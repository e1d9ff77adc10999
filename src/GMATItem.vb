Public Class GMATItem
    Inherits Item
    Public IBN1 As Integer

    ''' <summary>
    ''' Passes every argument to Item unchanged; IBN1 stays 0 until set.
    ''' </summary>
    Sub New(in_id As String, in_cont As Integer, in_km As Integer, in_model As String, in_a As Single, in_b As String, in_c As Single, in_d As Single)
        MyBase.New(in_id, in_cont, in_km, in_model, in_a, in_b, in_c, in_d)

    End Sub
End Class
