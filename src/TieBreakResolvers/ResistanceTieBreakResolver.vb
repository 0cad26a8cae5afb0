' Tie-break step on resistance: each entry's Resistance becomes its CompareValue for the inherited
' decimal comparison, and an entry with no Resistance stops construction with ArgumentException.
Namespace TieBreakResolvers

Public Class ResistanceTieBreakResolver
    Inherits DecimalValueTieBreakResolver

    Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria))
        MyBase.New(results)

        For Each result As TiebreakResolutionCriteria In _results.Values
            If result.Resistance.HasValue Then
                result.CompareValue = result.Resistance
            Else
                Throw New ArgumentException("Resistance must be filled in TiebreakResolutionCriteria")
            End If
        Next

    End Sub

End Class
End Namespace
