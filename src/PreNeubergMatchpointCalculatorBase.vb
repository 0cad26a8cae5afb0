' Computes matchpoints on the running-sum scale after raising the sentinel's MatchScore by the
' number of missing scores, which lifts every score by that amount.
#Region "Imports"

Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions

#End Region

Public Class PreNeubergMatchpointCalculatorBase(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {New, IBoardMatchScore(Of TContestant)})
    Inherits MatchpointCalculatorBase(Of TContestant, TBoardResult, TMatchScore)

    Public Sub New()
        MyBase.New(expectedScores:=NotSet, digitsAfterComma:=1)
    End Sub

    Protected Overrides Sub SetMPsOnScores()

        Dim scoreMPs = Fractions(LowestPointScore)
        ' Example: 6 expected and 4 actual turn the sentinel into 1, and scores with frequencies
        ' 1, 2, 1 then get 2, 5 and 8.
        scoreMPs.MatchScore = scoreMPs.MatchScore + (ExpectedScores - ActualScores)

        For Each score As TMatchScore In Me.Fractions.Values

            scoreMPs = SetMPs(scoreMPs, score)

        Next

    End Sub

End Class
