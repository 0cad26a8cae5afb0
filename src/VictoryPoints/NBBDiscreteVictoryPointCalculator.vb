' Converts an IMP margin to victory points by looking up the NBB table, which is loaded through
' the data service on first use and then kept in memory. Board counts below the loaded minimum
' score the tie value of 10.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Namespace VictoryPoints
	Public Class NBBDiscreteVictoryPointCalculator : Inherits TableBasedVictoryPointsCalculator

		Public Sub New(dataservice As IScoreCalculationDataServing)
			MyBase.New(dataservice)
		End Sub

		Public Const TieNBBVP As Integer = 10

		''' <summary>
		''' The setter discards its value, so the tie is always 10.
		''' </summary>
		Public Overrides Property VictoryPointsForTie As Integer?
			Get
				Return TieNBBVP
			End Get
			Set(value As Integer?)
			End Set
		End Property

		''' <summary>
		''' DebuggerStepThrough makes the debugger step over this method and the lookup below
		''' instead of into them.
		''' </summary>
		<DebuggerStepThrough>
		Public Overrides Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal
			Return ReadNbbVpScore(numberOfBoards, imps)
		End Function


		<DebuggerStepThrough>
		Public Function ReadNbbVpScore(numberOfBoards As Integer, imps As Decimal) As Integer

			If NbbVpTableInMemory Is Nothing Then
				NbbVpTableInMemory = _dataservice.ReadTableFromFile(TableTypes.NBBVP)
			End If

			' Only a lower bound is checked here; larger board counts go straight to the table
			' lookup.
			If numberOfBoards < VictoryPointElement.MinNumberOfBoards Then
				Return TieNBBVP
			End If

			Return ScoreFromTable(NbbVpTableInMemory, numberOfBoards, imps)
		End Function


	End Class
End Namespace
