Imports System.Collections.Generic
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions
Imports System.Linq

Namespace TieBreakResolvers

    ''' <summary> Resolves an unresolved tie break criterion specifically for decimal returning criteria. </summary>
    Public Class DecimalValueTieBreakResolver
        Implements ITieBreakResolution

        ''' <summary>
        ''' Kept by reference: Resolve changes Rank and HasSharedRank on these entries and returns
        ''' this same dictionary.
        ''' </summary>
        Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria))
            _results = results
        End Sub

        Protected _results As Dictionary(Of Long, TiebreakResolutionCriteria)
        Private _resolution As Dictionary(Of Long, TiebreakResolutionCriteria)
        Private _anythingResolved As Boolean

        ''' <summary> Indicates if this resolver has a result. </summary>
        Public Function IsResolutionComplete() As Boolean Implements ITieBreakResolution.IsResolutionComplete
            ' Before Resolve has run, the resolution counts as incomplete.
            If _resolution Is Nothing Then Return False

            ' Complete only when no two entries share a rank.
            Return AllValuesAreDifferent((From re In _resolution.Values Select re.Rank).ToList)
        End Function

        ''' <summary> Indicates that a positive result was attained. </summary>
        Public Function AnythingResolved() As Boolean Implements ITieBreakResolution.AnythingResolved
            Return _anythingResolved
        End Function

        ''' <summary> Resolves the contained criterium. </summary>
        Public Function Resolve() As Dictionary(Of Long, TiebreakResolutionCriteria) Implements ITieBreakResolution.Resolve
            _resolution = ProcessResultsToObtainResolution()
            Return _resolution
        End Function

        ''' <summary> Loops through the results to find the new ranking </summary>
        Private Function ProcessResultsToObtainResolution() As Dictionary(Of Long, TiebreakResolutionCriteria)

            Dim pre As New TiebreakResolutionCriteria
            _anythingResolved = False
            Dim count As Integer = 0
            ' Sorted by current rank, then highest CompareValue first, so within a tied rank the
            ' best value is handled first.
            Dim ranked As List(Of Long)

            'sort the top scores above
            ranked = (From r In _results
                      Order By r.Value.Rank, r.Value.CompareValue Descending
                      Select r.Key).ToList

            ' count is the 1-based position in sorted order. Example: three entries at rank 1 with
            ' values 5, 5 and 3: the second shares rank 1 with the first, and the third becomes
            ' rank 3.
            For Each participantId In ranked
                count += 1
                Dim result = _results.Item(participantId)
                If count <> 1 Then
                    ' A rank below the previous entry's rank is raised to it, so ranks never
                    ' decrease along the sorted order.
                    If pre.Rank > result.Rank Then result.Rank = pre.Rank
                    If pre.Rank = result.Rank Then
                        If pre.CompareValue = result.CompareValue Then
                            result.Rank = pre.Rank
                            result.HasSharedRank = True
                            pre.HasSharedRank = True
                        Else
                            result.Rank = count
                            _anythingResolved = True
                        End If
                    End If
                End If
                pre = result
            Next

            Return _results
        End Function

        ''' <summary> Indicates that all results are unique. </summary>
        Private Function AllValuesAreDifferent(ranks As IEnumerable(Of Integer)) As Boolean
            Return ranks.AllValuesAreDifferent
        End Function

    End Class
End Namespace
