' Measures how much a board result's error changed its match score. It recalculates the whole set
' of board results twice, once with the original result and once with the result without the
' error. It then restores the board's weighted scores.
Imports BellaLin.Framework.Net5.Extensions

Public MustInherit Class CalculatorBase(Of TContestant, TBoardResult As BellaLin.Bridge.Net5.ScoreCalculation.Interfaces.IBoardResult(Of TContestant), TMatchScore As {BellaLin.Bridge.Net5.ScoreCalculation.Interfaces.IBoardMatchScore(Of TContestant), New})

    Protected Function CalculateSeriousErrorCorrection(key As String, boardResult As TBoardResult, allBoardResults As IEnumerable(Of TBoardResult)) As Decimal
        Dim boardResultsByKey As New Dictionary(Of String, TBoardResult)

        For Each br In allBoardResults
            boardResultsByKey.SafeAdd(br.BoardKey, br)
        Next

        ' Clones are kept so the weighted scores can be restored after both trial runs overwrite
        ' them with a single score.
        Dim originalWeightedScores = boardResult.WeightedScores.Select(Function(weightedScore) weightedScore.Clone).ToList
        ' Captured before any Reset so every Reset below receives the same expected count.
        Dim expectedScores As Integer = Me.ExpectedScores
        boardResult.SetSingleWeightedScore(New WeightedScore(boardResult.OriginalResult.Value, 1, Nothing))
        Reset(expectedScores)
        AddBoardResults(boardResultsByKey.Values)
        CalculateOnce()
        Dim withErrorMatchScore As Decimal = boardResult.CalculatedMatchScore

        boardResult.SetSingleWeightedScore(New WeightedScore(boardResult.OriginalResultWithoutError, 1, Nothing))
        Reset(expectedScores)
        AddBoardResults(boardResultsByKey.Values)
        CalculateOnce()

        Dim errorCorrection As Decimal = withErrorMatchScore - boardResult.CalculatedMatchScore
        ' Nothing is 0 for a Decimal, so a positive difference becomes 0 and only zero or negative
        ' corrections are returned.
        If errorCorrection > 0 Then errorCorrection = Nothing

        boardResult.WeightedScores.Clear()
        For Each weightedScore In originalWeightedScores
            boardResult.AddWeightedScore(weightedScore)
        Next

        ' Leaves the calculator reloaded with the restored results but not recalculated.
        Reset(expectedScores)
        AddBoardResults(boardResultsByKey.Values)

        Return errorCorrection
    End Function

    Public MustOverride Sub AddBoardResults(results As IEnumerable(Of TBoardResult))
    Protected MustOverride Function CalculateOnce() As BellaLin.Bridge.Net5.ScoreCalculation.Interfaces.IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    Public MustOverride Sub Reset(Optional expectedScores As Integer? = Nothing)
    Public MustOverride Property ExpectedScores As Integer

End Class
