' Per-participant record of rank and the raw figures each tie-break step reads, with CompareValue
' holding whichever figure the current step compares.
Imports BellaLin.Framework.Net5.Extensions.NumberExtensions

Public Class TiebreakResolutionCriteria

    Public Property ParticipantId As Long?
    Public Property Rank As Integer
    Public Property MatchScoreForTeam As Decimal?
    Public Property MatchScoreForOpponent As Decimal?
    Public Property Resistance As Decimal?
    Public Property MatchResultsPoints As Decimal?
    Public Property MatchSaldoTotal As Decimal?

    ' This value will be used to compare during the tie break resolution
    Public Property CompareValue As Decimal?
    Public Property HasSharedRank As Boolean

    Public ReadOnly Property MatchScoreQuotient As Decimal
        Get
            ' Team score over opponent score through SafeDivideBy with 0 as fallback, e.g. 60 and
            ' 40 give 1.5.
            Return MatchScoreForTeam.SafeDivideBy(MatchScoreForOpponent, 0).Value
        End Get
    End Property

    Public ReadOnly Property MatchScoreSaldo As Decimal
        Get
            ' Both scores must be set, or reading Value throws; 60 and 40 give 20.
            Return MatchScoreForTeam.Value - MatchScoreForOpponent.Value
        End Get
    End Property

    Public Shared Function Empty() As TiebreakResolutionCriteria
        Return New TiebreakResolutionCriteria()
    End Function

End Class
