Public Class GMATItem
    Inherits Item
    Public IBN1 As Integer

    ''' <summary>
    ''' Passes the arguments to Item, the model as "MODEL;km"; Dscale keeps Item's default. IBN1
    ''' stays 0 until set.
    ''' </summary>
    Sub New(in_id As String, in_cont As Integer, in_km As Integer, in_model As String, in_a As Single, in_b As String, in_c As Single, in_d As Single)
        MyBase.New(in_id, in_cont, in_model & ";" & in_km, in_a:=in_a, in_b:=in_b, in_c:=in_c, in_d:=in_d)

    End Sub
End Class
