''' <summary>
''' Plain data holder for a testlet's ID, size and item strings.
''' </summary>
Public Class Testlet

    Public Property testletID As String
    Public Property testletSize As Integer
    Public Property item As String()

End Class
