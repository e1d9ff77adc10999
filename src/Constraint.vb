''' <summary>
''' Stores one constraint: a trimmed variable name, a comparison operator with its numeric code, and
''' a constant value.
''' </summary>
Public Class Constraint

    Public Property varName As String
    Public Property operSimbol As String
    Public operSimbolCode As Integer
    Public Property constValue As Single

    'constructor
    Public Sub New(ByVal in_varName As String, ByVal in_operSimbol As String, ByVal in_constValue As Single)
        varName = Trim(in_varName)
        operSimbol = Trim(in_operSimbol)
        ' Operator text matching no case leaves operSimbolCode at its default 0, the same code as
        ' "<>".
        Select Case operSimbol
            Case "="
                operSimbolCode = 1
            Case "<>"
                operSimbolCode = 0
            Case "<="
                operSimbolCode = 2
            Case "<"
                operSimbolCode = 3
            Case ">="
                operSimbolCode = 4
            Case ">"
                operSimbolCode = 5
        End Select

        constValue = in_constValue
    End Sub

End Class
