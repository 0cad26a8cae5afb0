Namespace VictoryPoints
	''' <summary>
	''' Continuous scale from 0 to 2 * midpoint, with a tie at midpoint.
	''' </summary>
	Public Class ContinuousVictorypointsCalculator : Inherits VictoryPointsCalculatorBase

		Public Sub New(Optional midpoint As Integer = 10)
			MyBase.New(midpoint)
		End Sub

		Public Overrides Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal

			If numberOfBoards < 0 Then Throw New ArgumentException("Number of boards must be greater than or equal to zero.")

			'Determine abs amount of Imp difference between the two teams
			Dim impAbs As Decimal = Math.Abs(imps)

			Dim maximumWin As Decimal = CalculateMaximumWin(numberOfBoards)

			Dim victoryPoints As Decimal
			Dim value As Decimal

			' Differences beyond the maximum win get the full 2 * midpoint, mirrored to 0 below
			' for a loss.
			If impAbs > maximumWin Then
				'In the case that impAbs is greater than the maximum number of Imps possible, assign the maximum of 2 * midpoint victory points
				value = 2 * _midPoint
			Else

				'Create array for interpolation table containing element for all possible Imp values
				Dim subResult(Math.Ceiling(maximumWin)) As Decimal
				' subResult holds one score per whole imp from 0 to the rounded-up maximum win.
				Dim i As Integer

				'Calculate score for all [possible] Imp values
				For i = 0 To Math.Ceiling(maximumWin)
					victoryPoints = (1 - r ^ (i / maximumWin)) / (1 - r)

					'Initial value for vp match
					victoryPoints = _midPoint + _midPoint * victoryPoints

					'Cap at maximum vp and round off for array element
					subResult(i) = Math.Min(Math.Floor(100 * victoryPoints + 0.5) / 100, (2 * _midPoint))
				Next

				'Loop through, switching any elements where the second derivative is positive.
				i = 2

				' Raising one point can spoil the check on the pair before it, so the index steps
				' back to recheck; 2 is the lowest index, so it does not step back there.
				While (i <= Math.Ceiling(maximumWin))
					Dim DoubleDifference As Decimal = subResult(i - 2) + subResult(i) - 2 * subResult(i - 1)

					DoubleDifference = Math.Floor(100 * DoubleDifference + 0.5) / 100

					If DoubleDifference > 0 Then
						subResult(i - 1) += 0.01
						subResult(i - 1) = Math.Floor(100 * subResult(i - 1) + 0.5) / 100

						If i <> 2 Then
							i -= 1
						End If

					Else
						i += 1

					End If
				End While

				' CInt rounds half to even, so a difference of 2.5 imps looks up element 2.
				value = subResult(CInt(impAbs))

				value = Math.Floor(100 * value + 0.5) / 100

			End If

			'Return negative value if difference is in negative range
			If imps < 0 Then
				' Example with midpoint 10: a win worth 14.2 becomes 5.8 for the losing side.
				value = (2 * _midPoint) - value
			End If

			Return value

		End Function

	End Class
End Namespace
