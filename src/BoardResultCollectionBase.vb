Imports BellaLin.Framework.Net5.SpecialTypes

''' <summary>
''' Board keys sort as strings with the default comparer, so "10" comes before "2".
''' </summary>
Public Class BoardResultCollectionBase(Of TContestant, TBoardResult As Interfaces.IBoardResult(Of TContestant), TMatchScore As {Interfaces.IBoardMatchScore(Of TContestant), New})
    Inherits SortedDictionary(Of String, TBoardResult)
    Implements Interfaces.IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)


    ''' <summary>
    ''' Collection of frequencies
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Frequencies As New DescendingSortedDictionary(Of Integer, TMatchScore) Implements Interfaces.IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore).Frequencies
    ''' <summary>
    ''' Each point score has two separate TMatchScore objects, one here and one in Frequencies.
    ''' Only the Frequencies entry collects participants and board results.
    ''' </summary>
    Public Overridable Property Fractions As New SortedDictionary(Of Integer, TMatchScore) Implements Interfaces.IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore).Fractions


    ''' <summary>
    ''' Indexer to access individual board results
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads Property Item(index As String) As TBoardResult
        Get
            ' A missing key throws KeyNotFoundException. Setting an item does not update
            ' Frequencies or Fractions.
            Return MyBase.Item(index)
        End Get
        Set(value As TBoardResult)
            MyBase.Item(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Add a boardresult into the collection. The original scorecalculation data of the boardresult is not changed
    ''' </summary>
    ''' <param name="boardResult"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Add(boardResult As TBoardResult) Implements Interfaces.IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore).Add

        ' Add boardresult into directory; a duplicate BoardKey fails here, before its scores are counted.
        MyBase.Add(boardResult.BoardKey, boardResult)

        ' Create a list of frequencies
        For Each f In boardResult.GetFractionalScores()

            ' Both dictionaries are always added to together.
            If Me.Fractions.ContainsKey(f.PointScore) Then
                Me.Fractions(f.PointScore).Frequency += f.Fraction
                ' Fractions accumulates the total, and this copies it across. For example,
                ' fractions 1 and 1 at score 420 give 2 in both.
                Me.Frequencies(f.PointScore).Frequency = Me.Fractions(f.PointScore).Frequency
            Else
                Me.Fractions.Add(f.PointScore, New TMatchScore With {.Score = f.PointScore, .Frequency = f.Fraction})
                Me.Frequencies.Add(f.PointScore, New TMatchScore With {.Score = f.PointScore, .Frequency = f.Fraction})
            End If
            Me.Frequencies(f.PointScore).Participants.Add(boardResult.Participant)
            Me.Frequencies(f.PointScore).BoardResults.Add(boardResult)

        Next
    End Sub


End Class
