' Tie-break step that ranks on score difference: each entry's CompareValue becomes
' MatchScoreForTeam minus MatchScoreForOpponent, e.g. 45 and 30 give 15. An entry missing either
' score stops construction with ArgumentException.
Namespace TieBreakResolvers
Public Class ImpSaldoTieBreakResolver
    Inherits DecimalValueTieBreakResolver

    Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria))
        MyBase.New(results)

        For Each result As TiebreakResolutionCriteria In _results.Values
            If result.MatchScoreForTeam.HasValue AndAlso result.MatchScoreForOpponent.HasValue Then
                result.CompareValue = result.MatchScoreForTeam - result.MatchScoreForOpponent
            Else
                Throw New ArgumentException("ImpsForTeam and ImpsForOpponent must be filled in TiebreakResolutionCriteria")
            End If
        Next

    End Sub
End Class
End Namespace
