' Implements IDateScore as a no-op: Calculate ignores its results and always returns -1, and
' Rounding is only stored.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Public Class NullDateScoreCalculator(Of TContestant)
    Implements IDateScore(Of TContestant)

    Private Const NullDateScore As Integer = -1

    Public Function Calculate(results As IEnumerable(Of IBoardResult(Of TContestant))) As Integer Implements IDateScore(Of TContestant).Calculate
        Return NullDateScore
    End Function

    Public Property Rounding As DateScoreRounding Implements IDateScore(Of TContestant).Rounding
End Class
