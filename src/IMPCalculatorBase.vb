' Turns score differences into IMPs by matching them against a table of ranges, and collects board
' results for the Calculate of a derived class. The shared constructor fills SharedConversions
' with the standard table. Each instance copies that table through the Conversions setter, which
' also precomputes the IMPs for every multiple of ten up to UpperPreCalculationBoundary. GetIMPs
' looks up the absolute difference in that cache and falls back to scanning the ranges on a miss,
' then restores the sign. The constructor and Reset both install a fresh, empty board-result
' collection.
Imports System.Collections.Generic
Imports System.Linq

Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

''' <summary>
''' Base for the IMPCalculator. 
''' It provides an implementation for the conversion between score differences and IMPs and a set of settings for the creation of the various implementations thereof
''' </summary>
Public MustInherit Class IMPCalculatorBase(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
    Inherits CalculatorBase(Of TContestant, TBoardResult, TMatchScore)
    Implements IIMPScoreCalculation(Of TContestant, TBoardResult, TMatchScore)

    Public MustOverride Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore) Implements IIMPScoreCalculation(Of TContestant, TBoardResult, TMatchScore).Calculate
    ''' <summary>
    ''' This field is shared by all instances of one closed generic type, so a new table assigned to
    ''' it only reaches instances constructed afterwards.
    ''' </summary>
    Private Shared _SharedConversions As IEnumerable(Of ScoreToImpConversion)
    Private _ImpCalculationSettings As IIMPScoreCalculationSettings
    Protected ReadOnly Property ImpCalculationSettings() As IIMPScoreCalculationSettings
        Get
            Return Me._ImpCalculationSettings
        End Get
    End Property
    Public Shared Property SharedConversions() As IEnumerable(Of ScoreToImpConversion)
        Get
            Return IMPCalculatorBase(Of TContestant, TBoardResult, TMatchScore)._SharedConversions
        End Get
        Set(value As IEnumerable(Of ScoreToImpConversion))
            IMPCalculatorBase(Of TContestant, TBoardResult, TMatchScore)._SharedConversions = value
        End Set
    End Property
    Public Property BoardResults() As BoardResultCollectionBase(Of TContestant, TBoardResult, TMatchScore)

    ''' <summary>
    ''' Reads through to the current BoardResults, so it follows the new collection that Reset
    ''' installs.
    ''' </summary>
    Public ReadOnly Property Frequencies As SortedDictionary(Of Integer, TMatchScore)
        Get
            Return Me.BoardResults.Frequencies
        End Get
    End Property

    ''' <summary>
    ''' Keys are the differences 0, 10, 20 and so on up to UpperPreCalculationBoundary, and values
    ''' are their IMPs.
    ''' </summary>
    Private Property DiffToIMPDictionary As Dictionary(Of Short, Short)

    Public ReadOnly Property DigitsBehindComma As Short
    Public Sub New(settings As IIMPScoreCalculationSettings, digitsBehindComma As Short)
        Me._DigitsBehindComma = digitsBehindComma
        ' Assigning Conversions builds the cache at once, using the default boundary of 2220
        ' because no boundary has been set yet.
        Me.Conversions = SharedConversions()
        Me._ImpCalculationSettings = settings
        InitializeFields()
    End Sub
    ''' <summary>
    ''' Each row gives a lower bound, an upper bound and an IMP count. The rows climb in steps of
    ''' ten, and the last one runs to Short.MaxValue.
    ''' </summary>
    Shared Sub New()
        SharedConversions = {
            New ScoreToImpConversion(0, 10, 0),
            New ScoreToImpConversion(20, 40, 1),
            New ScoreToImpConversion(50, 80, 2),
            New ScoreToImpConversion(90, 120, 3),
            New ScoreToImpConversion(130, 160, 4),
            New ScoreToImpConversion(170, 210, 5),
            New ScoreToImpConversion(220, 260, 6),
            New ScoreToImpConversion(270, 310, 7),
            New ScoreToImpConversion(320, 360, 8),
            New ScoreToImpConversion(370, 420, 9),
            New ScoreToImpConversion(430, 490, 10),
            New ScoreToImpConversion(500, 590, 11),
            New ScoreToImpConversion(600, 740, 12),
            New ScoreToImpConversion(750, 890, 13),
            New ScoreToImpConversion(900, 1090, 14),
            New ScoreToImpConversion(1100, 1290, 15),
            New ScoreToImpConversion(1300, 1490, 16),
            New ScoreToImpConversion(1500, 1740, 17),
            New ScoreToImpConversion(1750, 1990, 18),
            New ScoreToImpConversion(2000, 2240, 19),
            New ScoreToImpConversion(2250, 2490, 20),
            New ScoreToImpConversion(2500, 2990, 21),
            New ScoreToImpConversion(3000, 3490, 22),
            New ScoreToImpConversion(3500, 3990, 23),
            New ScoreToImpConversion(4000, Short.MaxValue, 24)}
    End Sub

    Public Overrides Sub Reset(Optional expectedScores As Integer? = Nothing) Implements IIMPScoreCalculation(Of TContestant, TBoardResult, TMatchScore).Reset
        InitializeFields()
    End Sub

    Public Function GetIMPs(score As Short, compareScore As Short) As Short Implements IIMPScoreCalculation(Of TContestant, TBoardResult, TMatchScore).GetIMPs
        ' Example: a score of 420 against 1000 gives -580. Sign is -1, and the absolute value 580
        ' is found in the cache as 11, so the result is -11.
        Dim scoreDiff = CType(score - compareScore, Short)
        Dim sign = Math.Sign(scoreDiff)
        scoreDiff = Math.Abs(scoreDiff)

        ' The cache is normally already built by the Conversions setter; this builds it only if it
        ' is missing.
        If DiffToIMPDictionary Is Nothing Then
            BuildDictionary()
        End If
        If DiffToIMPDictionary.ContainsKey(scoreDiff) Then
            Return sign * DiffToIMPDictionary(scoreDiff)
        End If

        ' Differences that are not cached, such as 2500 (above the 2220 boundary) or 25 (not a
        ' multiple of ten), are resolved by scanning the ranges directly.
        Return sign * CalculateIMPs(scoreDiff)
    End Function

    Private Function CalculateIMPs(score As Short) As Short
        ' Single requires exactly one matching range. A difference that falls in a gap between
        ' ranges, such as 15, or that matches no range or overlapping ranges, makes Single throw
        ' InvalidOperationException.
        Return (From conversion In Conversions Where conversion.LowerBound <= score And conversion.UpperBound >= score).Single.IMPs
    End Function

    Private Sub BuildDictionary()
        Me.DiffToIMPDictionary = New Dictionary(Of Short, Short)
        ' With the default boundary of 2220 this adds 223 entries. A new boundary takes effect
        ' only the next time Conversions is assigned.
        For diff As Integer = 0 To UpperPreCalculationBoundary Step 10
            DiffToIMPDictionary.Add(CShort(diff), CalculateIMPs(CShort(diff)))
        Next
    End Sub

    Public Overrides Sub AddBoardResults(results As IEnumerable(Of TBoardResult)) Implements IIMPScoreCalculation(Of TContestant, TBoardResult, TMatchScore).AddBoardResults
        ' Results are appended in the order they are enumerated, and results must not be Nothing.
        For Each result As TBoardResult In results
            Me.BoardResults.Add(result)
        Next
    End Sub

    Public Property Conversions As IEnumerable(Of ScoreToImpConversion)
        Get
            Return _conversions
        End Get
        Set(value As IEnumerable(Of ScoreToImpConversion))
            ' The list copy keeps later changes to the source sequence out of this instance, and
            ' rebuilding the cache keeps it in step with the new table.
            _conversions = value.ToList
            BuildDictionary()
        End Set
    End Property
    Private _conversions As List(Of ScoreToImpConversion)

    Public Property UpperPreCalculationBoundary As Short
        Get
            ' IIf falls back to 2220 when no boundary has been assigned.
            Return IIf(Me._upperPreCalculationBoundary.HasValue, Me._upperPreCalculationBoundary, 2220)
        End Get
        Set(value As Short)
            Me._upperPreCalculationBoundary = value
        End Set
    End Property
    Private _upperPreCalculationBoundary As Short?

    Private Sub InitializeFields()
        ' Replacing the collection discards every result added before. Reset ignores its
        ' expectedScores argument and only calls this.
        Me.BoardResults = New BoardResultCollectionBase(Of TContestant, TBoardResult, TMatchScore)
    End Sub
    Public Overrides Property ExpectedScores As Integer
    Public MustOverride ReadOnly Property ScoreMethod As Global.Interfaces.SingleScoreMethod
    Public MustOverride Property DateScoreCalculator As IDateScore(Of TContestant)
End Class
