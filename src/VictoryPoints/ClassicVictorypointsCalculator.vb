' Converts an IMP margin to victory points by looking up the classic table, which is loaded
' through the data service on first use and then kept in memory. Board counts below the loaded
' minimum score the tie value of 15 instead.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Namespace VictoryPoints
	Public Class ClassicVictorypointsCalculator : Inherits TableBasedVictoryPointsCalculator


		Public Sub New(dataservice As IScoreCalculationDataServing)
			MyBase.New(dataservice)
		End Sub

		Public Const TieClassicVP As Integer = 15

		''' <summary>
		''' The setter discards its value, so the tie is always 15.
		''' </summary>
		Public Overrides Property VictoryPointsForTie As Integer?
			Get
				Return TieClassicVP
			End Get
			Set(value As Integer?)
			End Set
		End Property

		Public Overrides Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal
			Return ReadClassicVPScore(numberOfBoards, imps)
		End Function


		Public Function ReadClassicVPScore(numberOfBoards As Integer, imps As Decimal) As Integer

			' The table is loaded before the board check because that read also sets
			' VictoryPointElement.MinNumberOfBoards.
			If ClassicVpTableInMemory Is Nothing Then
				ClassicVpTableInMemory = _dataservice.ReadTableFromFile(TableTypes.ClassicVP)
			End If

			' Only a lower bound is checked here; larger board counts go straight to the table
			' lookup.
			If numberOfBoards < VictoryPointElement.MinNumberOfBoards Then
				Return TieClassicVP
			End If

			Return ScoreFromTable(ClassicVpTableInMemory, numberOfBoards, imps)
		End Function

	End Class
End Namespace
