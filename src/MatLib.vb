''' <summary>
''' Matrix helpers for the item classes.
''' </summary>
Public Module MatLib
    ''' <summary>
    ''' The ordinary matrix product: rows of x by columns of y.
    ''' </summary>
    Public Function Multiply(ByVal x As Double(,), ByVal y As Double(,)) As Double(,)
        Dim product(x.GetUpperBound(0), y.GetUpperBound(1)) As Double
        For i As Integer = 0 To x.GetUpperBound(0)
            For j As Integer = 0 To y.GetUpperBound(1)
                For k As Integer = 0 To x.GetUpperBound(1)
                    product(i, j) += x(i, k) * y(k, j)
                Next
            Next
        Next
        Return product
    End Function
End Module
