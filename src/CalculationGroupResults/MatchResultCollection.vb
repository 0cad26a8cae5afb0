' Holds one participant's match scores as a list and separates scores that carry a special status
' from normal ones, so callers can average only the normal scores.
Imports Interfaces
Imports BellaLin.Framework.Net5.Extensions

Namespace CalculationGroupResults
Public Class MatchResultCollection(Of TParticipant As {IEquatable(Of TParticipant), BellaLin.Framework.Ranking.IRankable(Of Decimal)})
    Inherits List(Of IMatchScore(Of TParticipant))

    Public Sub New(results As IEnumerable(Of IMatchScore(Of TParticipant)))
        MyBase.New(results)
    End Sub

    Public Function HasSpecialScores() As Boolean
        Return Me.Any(Function(score) score.HasSpecialScore())
    End Function

    Public Function SumOfNormalScores() As Decimal
        Return NormalScores().Sum(Function(score) score.MatchScore.ToDecimal)
    End Function

    ''' <summary>
    ''' Filters lazily, so it reflects the list at enumeration time; SumOfNormalScores sums only
    ''' these.
    ''' </summary>
    Public Iterator Function NormalScores() As IEnumerable(Of IMatchScore(Of TParticipant))
        For Each mr In Me.Where(Function(sc) Not sc.HasSpecialScore)
            Yield mr
        Next
    End Function

End Class
End Namespace
