' Stand-in for System.Web.UI.DataVisualization.Charting, which Mono does not have. It holds only
' what the program calls: Chart.DataManipulator.Statistics.NormalDistribution, the standard normal
' cumulative distribution function.
Namespace System.Web.UI.DataVisualization.Charting

    Public Class Chart
        Public ReadOnly Property DataManipulator As New DataManipulator
    End Class

    Public Class DataManipulator
        Public ReadOnly Property Statistics As New StatisticFormula
    End Class

    Public Class StatisticFormula
        ''' <summary>P(Z &lt;= z) for a standard normal Z, through erfc (absolute error below 1.2E-7).</summary>
        Public Function NormalDistribution(z As Double) As Double
            Return 0.5 * Erfc(-z / Math.Sqrt(2.0))
        End Function

        ' Complementary error function by the Chebyshev fit exp(-t^2 + P(t)), t = 1 / (1 + |x| / 2).
        Private Shared Function Erfc(x As Double) As Double
            Dim t As Double = 1.0 / (1.0 + 0.5 * Math.Abs(x))
            Dim y As Double = t * Math.Exp(-x * x - 1.26551223 + t * (1.00002368 + t * (0.37409196 + t * (0.09678418 +
                t * (-0.18628806 + t * (0.27886807 + t * (-1.13520398 + t * (1.48851587 +
                t * (-0.82215223 + t * 0.17087277)))))))))
            Return If(x >= 0, y, 2.0 - y)
        End Function
    End Class

End Namespace
