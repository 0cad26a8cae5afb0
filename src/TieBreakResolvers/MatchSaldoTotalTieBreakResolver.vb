' Tie-break step on accumulated match saldo: copies each entry's MatchSaldoTotal into CompareValue
' for the inherited comparison, throwing ArgumentException as soon as one entry lacks it.
Namespace TieBreakResolvers

Public Class MatchSaldoTotalTieBreakResolver
    Inherits DecimalValueTieBreakResolver

    Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria))
        MyBase.New(results)

        For Each result As TiebreakResolutionCriteria In _results.Values
            If result.MatchSaldoTotal.HasValue Then
                result.CompareValue = result.MatchSaldoTotal
            Else
                Throw New ArgumentException("MatchSaldoTotals must be filled in TiebreakResolutionCriteria")
            End If
        Next

    End Sub
End Class
End Namespace
