' Computes matchpoints on the running-sum scale and, when the number of actual scores differs from
' the number expected, rescales each one to the expected number with the formula in ApplyNeuberg.
#Region "Imports"

Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions

#End Region

Public Class NeubergMatchpointCalculatorBase(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {New, IBoardMatchScore(Of TContestant)})
    Inherits MatchpointCalculatorBase(Of TContestant, TBoardResult, TMatchScore)

    Public Sub New()
        MyBase.New(expectedScores:=NotSet, digitsAfterComma:=1)
    End Sub
    Protected Overrides Sub SetMPsOnScores()
        CalculateNormalScores()
    End Sub

#Region "Private Methods"

    Protected Overridable Sub CalculateNormalScores()

        ' With no actual scores nothing is computed, which also keeps ApplyNeuberg from dividing
        ' by zero.
        If ActualScores = 0 Then Exit Sub

        Dim previousScoreMPs As TMatchScore = Fractions(LowestPointScore) ' (-1, 0)
        ' The sentinel is visited first and paired with itself, which leaves its -1 unchanged.
        For Each scoreMPs In Fractions.Values
            previousScoreMPs = SetMPs(previousScoreMPs, scoreMPs)
        Next

        If Me.ActualScores <> Me.ExpectedScores Then
            For Each score In Fractions.Values
                score.MatchScore = ApplyNeuberg(score.MatchScore, Me.ExpectedScores, Me.ActualScores)
            Next
        End If

    End Sub

    Public Shared Function ApplyNeuberg(ByVal matchScore As Decimal,
                               ByVal expectedScores As Integer,
                               ByVal actualScores As Integer) As Decimal
        ' Example: MatchScore 3 with 6 expected and 4 actual gives (4 * 6 / 4) - 1 = 5 before
        ' rounding; the sentinel's -1 maps to -1 again.
        Return ((((matchScore + 1) * expectedScores) / actualScores) - 1).RoundTowards(expectedScores, digits:=1)
    End Function

#End Region

End Class
