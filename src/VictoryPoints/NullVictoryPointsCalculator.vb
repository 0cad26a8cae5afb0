' Two calculators for matches scored without victory points: both return 0 for any input and
' report no tie value.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Namespace VictoryPoints
	Public Class NoVictoryPointsCalculator : Implements IVictorypointsCalculation

		Public Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal _
			Implements IVictorypointsCalculation.ConvertImpToVp
			Return 0
		End Function

		Public Property VictoryPointsForTie As Integer? Implements IVictorypointsCalculation.VictoryPointsForTie
			Get
				' Nothing for an Integer? means no tie value is defined, and the setter discards
				' whatever value it is given.
				Return Nothing
			End Get
			Set(value As Integer?)
			End Set
		End Property


	End Class

	Public Class NullVictoryPointsCalculator : Implements IVictorypointsCalculation

		Public Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal _
			Implements IVictorypointsCalculation.ConvertImpToVp
			Return 0
		End Function

		Public Property VictoryPointsForTie As Integer? Implements IVictorypointsCalculation.VictoryPointsForTie
			Get
				Return Nothing
			End Get
			Set(value As Integer?)
			End Set
		End Property


	End Class
End Namespace
