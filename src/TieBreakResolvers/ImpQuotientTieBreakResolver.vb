' Sets each tie-break criterion's CompareValue to the IMP quotient of team over opponent, so the
' base resolver can order tied entries by it.
Imports System.Collections.Generic
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions

Namespace TieBreakResolvers
    ''' <summary> Resolves an unresolved tie break criterion for a Quotient-value for scores expressed in IMPS</summary>
    Public Class ImpQuotientTieBreakResolver
        Inherits DecimalValueTieBreakResolver

        Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria))
            ' The base constructor stores the dictionary first, so the loop edits the same
            ' criteria objects the resolver later ranks.
            MyBase.New(results)

            ' create ranking
            For Each r In _results.Values
                If r.MatchScoreForTeam IsNot Nothing AndAlso r.MatchScoreForOpponent IsNot Nothing Then
                    If r.MatchScoreForOpponent > 0 Then
                        ' For example, 30 IMPs for and 20 against gives 1.5.
                        r.CompareValue = r.MatchScoreForTeam.SafeDivideBy(r.MatchScoreForOpponent, Decimal.Zero)
                    ElseIf r.MatchScoreForTeam = 0 Then
                        ' With the opponent not above zero, a team also at zero counts as 1;
                        ' otherwise Decimal.MaxValue.
                        r.CompareValue = 1
                    Else
                        r.CompareValue = Decimal.MaxValue
                    End If
                Else
                    Throw New ArgumentException("ImpsForTeam and ImpsForOpponent must be filled in TiebreakResolutionCriteria")
                End If
            Next
        End Sub
    End Class
End Namespace
