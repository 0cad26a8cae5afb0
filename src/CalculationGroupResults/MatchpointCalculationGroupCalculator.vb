' Turns each participant's match scores into a percentage and a rank for matchpoint scoring, with
' Top as the per-match scale. ApplyAverageMinusAndPlus first gives special averaged results a
' fixed share of Top. It then replaces average-plus or average-minus with the participant's own
' average when that average lies outside 40–60%. Calculate runs the base calculation, converts
' each RankableProperty total to a percentage of Top times the result count, then ranks.
Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Framework.Net5.Extensions

Namespace CalculationGroupResults
Public Class MatchpointCalculationGroupCalculator(Of TParticipant As {BellaLin.Framework.Ranking.IRankable(Of Decimal), IEquatable(Of TParticipant)})
    Inherits CalculationGroupCalculator(Of TParticipant)

    Private ReadOnly average40 As Decimal
    Private ReadOnly average50 As Decimal
    Private ReadOnly average60 As Decimal

    Public Sub New(participants As IEnumerable(Of TParticipant), results As IEnumerable(Of IMatchScore(Of TParticipant)), top As Integer)
        MyBase.New(participants, results)
        _Top = top

        ' Precomputed shares of Top; with Top = 10 these are 4, 5 and 6.
        average40 = 0.40D * top
        average50 = 0.50D * top
        average60 = 0.60D * top
    End Sub

    Public ReadOnly Property Top As Integer

    Public Overrides Sub ApplyAverageMinusAndPlus()
        For Each group In ResultsByParticipant
            Dim participantResults As MatchResultCollection(Of TParticipant) = group.Value

            For Each matchResult In participantResults
                If matchResult.HasSpecialScore Then
                    If matchResult.SpecialScore = BoardResultStatus.AvgPlus Then
                        matchResult.SetSpecialScore(BoardResultStatus.AvgPlus, average60)
                    ElseIf matchResult.SpecialScore = BoardResultStatus.AvgMin Then
                        matchResult.SetSpecialScore(BoardResultStatus.AvgMin, average40)
                    ElseIf matchResult.SpecialScore = BoardResultStatus.Avg Then
                        matchResult.SetSpecialScore(BoardResultStatus.Avg, average50)
                    End If
                End If
            Next

            Dim validScoreResults As IEnumerable(Of IMatchScore(Of TParticipant)) = participantResults.NormalScores
            If validScoreResults.Any Then
                ' Only normal scores count here. Example: Top = 10 and three normal scores summing
                ' 21 give 21 / 30 = 0.7, which exceeds 0.60, so each average-plus result becomes
                ' 0.7 * 10 = 7 instead of 6.
                Dim possiblePlayedMatches As Integer = Top * validScoreResults.Count
                ' Uses the matchscore, not the resulting number of points.
                Dim averageResult As Decimal = participantResults.SumOfNormalScores.SafeDivideBy(possiblePlayedMatches, 0D)
                ' Calculated with the Matchscore.
                Dim averagePlus As Boolean = averageResult > 0.60D
                Dim averageMin As Boolean = averageResult < 0.40D
                If averagePlus OrElse averageMin Then
                    For Each matchResult In group.Value
                        If matchResult.HasSpecialScore Then
                            If matchResult.SpecialScore = BoardResultStatus.AvgPlus AndAlso averagePlus Then
                                matchResult.SetSpecialScore(BoardResultStatus.AvgPlus, averageResult * Top)
                            ElseIf matchResult.SpecialScore = BoardResultStatus.AvgMin Then
                                If averageMin Then matchResult.SetSpecialScore(BoardResultStatus.AvgMin, averageResult * Top)
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    Public Overrides Sub Calculate(Optional defaultMatchScore As Decimal? = Nothing)
        MyBase.Calculate()

        For Each group In ResultsByParticipant

            Dim participant As TParticipant = group.Key
            Dim results As MatchResultCollection(Of TParticipant) = group.Value

            ' With Top = 0 and any results, no percentage can be formed, so the supplied default,
            ' converted by ToDecimal, is used.
            If Top = 0 And results.Any Then
                participant.RankableProperty = defaultMatchScore.ToDecimal
            Else
                ' Counts all results, special ones included. Example: Top = 10, 4 results and a
                ' total of 28 give 28 / 40 * 100 = 70.0000, rounded to four decimals away from
                ' zero.
                Dim possiblePoints As Integer = Top * results.Count
                participant.RankableProperty = Math.Round(100 * participant.RankableProperty.SafeDivideBy(possiblePoints, 0D), 4, MidpointRounding.AwayFromZero)
            End If

        Next

        ApplyRank()

    End Sub

End Class
End Namespace
