' Butler calculator for string contestants using the classic result and match-score types,
' defaulting to one decimal.
Namespace Classic
Public Class ClassicButlerCalculator
  Inherits ButlerCalculatorBase(Of String, BoardResult, BoardMatchScore)

  Public Sub New(settings As IIMPScoreCalculationSettings, Optional digitsBehindComma As Short = 1)
    MyBase.new(settings, digitsBehindComma)
  End Sub
End Class
End namespace
