''' <summary>
''' Fixes the date score calculation base to string contestants.
''' </summary>
Public Class DateScoreCalculator
    Inherits DateScoreCalculatorBase(Of String)

End Class
