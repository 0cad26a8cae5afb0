' Stand-in for the outside framework's ranking: only the members the library calls.
Imports System.ComponentModel

Namespace BellaLin.Framework.Ranking

    ''' <summary>Something that is ranked by the value of RankableProperty.</summary>
    Public Interface IRankable(Of T)
        Property RankableProperty As T
        ''' <summary>The rank the ranker writes.</summary>
        Property Rank As Integer
    End Interface

    Public Class RankApplicator(Of TParticipant As IRankable(Of T), T)

        ''' <summary>
        ''' Writes each participant's rank from RankableProperty in the given order: the first gets
        ''' firstRank, equal values share a rank and the next one skips the places they took
        ''' (1, 1, 3). rankOffset is added to every rank.
        ''' </summary>
        Public Function ApplyRank(participants As IEnumerable(Of TParticipant), direction As ListSortDirection,
                                  firstRank As Integer, rankOffset As Integer) As IEnumerable(Of TParticipant)
            Dim comparer = Collections.Generic.Comparer(Of T).Default
            Dim ordered = If(direction = ListSortDirection.Descending,
                             participants.OrderByDescending(Function(p) p.RankableProperty),
                             participants.OrderBy(Function(p) p.RankableProperty)).ToList()
            For position = 0 To ordered.Count - 1
                If position > 0 AndAlso comparer.Compare(ordered(position).RankableProperty, ordered(position - 1).RankableProperty) = 0 Then
                    ordered(position).Rank = ordered(position - 1).Rank
                Else
                    ordered(position).Rank = firstRank + position + rankOffset
                End If
            Next
            Return ordered
        End Function

    End Class

End Namespace
