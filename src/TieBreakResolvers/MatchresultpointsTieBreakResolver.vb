' Tie-break step on head-to-head points: copies each entry's MatchResultsPoints into CompareValue
' before the inherited resolution runs; an entry without points throws ArgumentException, leaving
' earlier entries already updated.
Namespace TieBreakResolvers

Public Class MatchresultpointsTieBreakResolver
    Inherits DecimalValueTieBreakResolver

    Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria))
        MyBase.New(results)

        For Each result As TiebreakResolutionCriteria In _results.Values
            If result.MatchResultsPoints.HasValue Then
                result.CompareValue = result.MatchResultsPoints
            Else
                Throw New ArgumentException("MatchResultsPoints must be filled in TiebreakResolutionCriteria")
            End If
        Next

    End Sub
End Class
End Namespace
