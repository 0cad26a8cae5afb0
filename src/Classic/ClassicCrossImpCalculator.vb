' Cross-IMP calculator for string contestants with the classic types; it keeps 13 decimals by
' default.
Namespace Classic
Public Class ClassicCrossImpCalculator
    Inherits CrossIMPCalculatorBase(Of String, BoardResult, BoardMatchScore)

    Public Sub New(settings As IIMPScoreCalculationSettings, Optional digitsBehindComma As Short = 13)
      MyBase.new(settings, digitsBehindComma)
    End Sub
End Class
End Namespace
