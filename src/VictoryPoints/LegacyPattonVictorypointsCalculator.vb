' Converts an IMP margin to victory points by looking up the Patton table, which is loaded through
' the data service on first use and then kept in memory. Board counts outside the loaded minimum
' and maximum score the tie value of 0 instead.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Namespace VictoryPoints
	Public Class LegacyPattonVictorypointsCalculator : Inherits TableBasedVictoryPointsCalculator

		Public Sub New(dataservice As IScoreCalculationDataServing)
			MyBase.New(dataservice)
		End Sub

		Public Const TiePattonVP As Integer = 0

		''' <summary>
		''' The setter discards its value, so the tie is always 0.
		''' </summary>
		Public Overrides Property VictoryPointsForTie As Integer?
			Get
				Return TiePattonVP
			End Get
			Set(value As Integer?)
			End Set
		End Property

		Public Overrides Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal
			Return ReadPattonScore(numberOfBoards, imps)
		End Function


		Public Function ReadPattonScore(numberOfBoards As Integer, imps As Decimal) As Integer

			If PattonScoreTableInMemory Is Nothing Then
				PattonScoreTableInMemory = _dataservice.ReadTableFromFile(TableTypes.Patton)
			End If

			' Both bounds come from the file just read, so they are valid only after the table has
			' been loaded.
			If numberOfBoards < VictoryPointElement.MinNumberOfBoards Or
			numberOfBoards > VictoryPointElement.MaxNumberOfBoards Then
				Return TiePattonVP
			Else
				Return ScoreFromTable(PattonScoreTableInMemory, numberOfBoards, imps)
			End If
		End Function


	End Class
End Namespace
