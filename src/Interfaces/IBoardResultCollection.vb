Imports BellaLin.Framework.Net5.SpecialTypes

Namespace Interfaces

    ''' <summary>
    ''' Collection of boardresults, keyed by board, including the frequencies of the scores
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IBoardResultCollection(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
        Inherits IDictionary(Of String, TBoardResult)

        ''' <summary>
        ''' Both dictionaries are keyed by point score. Frequencies iterates from the highest score
        ''' down, Fractions from the lowest up.
        ''' </summary>
        Property Frequencies As DescendingSortedDictionary(Of Integer, TMatchScore)

        Property Fractions As SortedDictionary(Of Integer, TMatchScore)

        Overloads Sub Add(boardResult As TBoardResult)

    End Interface

End Namespace
