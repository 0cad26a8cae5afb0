' Per-team results against each opponent, keyed by opponent id: outcome, saldo and meeting count.
Namespace TieBreakResolvers
Public Class MatchResults
    Public Property MatchResults As Dictionary(Of Long, InterMatchesResult)
End Class

Public Class InterMatchesResult
    Public Property MatchOutcome As MatchOutcome
    Public Property MatchSaldo As Decimal
    Public Property NumberOfMatches As Integer
End Class
End Namespace
