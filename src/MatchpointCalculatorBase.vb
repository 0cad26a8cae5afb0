' Computes matchpoints for the results of one board. Results enter through AddResult or
' AddBoardResults, which keep a running count of scores. Calculate first fills in a correction for
' each result that has an OriginalResult, then runs CalculateOnce. CalculateOnce resolves
' ExpectedScores, recounts ActualScores and lets a subclass fill MatchScore on the entries of
' Fractions through SetMPsOnScores. It then copies those values into Frequencies and averages each
' result's fractional scores into its matchpoints. Results without a natural score take fixed
' shares of the top instead, and with one to three scores fixed percentages replace the computed
' values; Fractions starts with a sentinel entry that anchors the running sum in SetMPs, and Reset
' restores that starting state.
#Region "Imports"

Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions
Imports Interfaces

#End Region

Partial Public MustInherit Class MatchpointCalculatorBase(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {New, IBoardMatchScore(Of TContestant)})
    Inherits CalculatorBase(Of TContestant, TBoardResult, TMatchScore)
    Implements IMatchScoreCalculation(Of TContestant, TBoardResult, TMatchScore), ICalculation(Of TContestant, TBoardResult, TMatchScore)

#Region "Constants"

    ''' <summary>
    ''' Marks ExpectedScores as unknown; CalculateOnce then replaces it with the count of scores
    ''' added so far.
    ''' </summary>
    Protected Const NotSet As Integer = -1
    ''' <summary>
    ''' Key of the sentinel entry put in Fractions; below any real score, it sorts first in the
    ''' sorted dictionary and so acts as the previous score for the first real one.
    ''' </summary>
    Protected Const LowestPointScore As Integer = -7610

#End Region

#Region "Private Fields"

    Private _expectedScores As Integer
    Private _actualScores As Integer
    Private _digitsBehindComma As Short
    ''' <summary>
    ''' Declared without a type, so it is Object; while unset it is Nothing, which the If tests
    ''' treat as False, giving 0.6 of the top for a single score.
    ''' </summary>
    Private _GiveAverageRatherThanAveragePlusForOneScore
    ''' <summary>
    ''' Nullable so that an unset value falls back to the defaults in the properties: True for the
    ''' switch and 11 for the cutoff.
    ''' </summary>
    Private _use506070 As Boolean?
    Private _use506070CutOff As Integer?

#End Region

    ''' <summary>
    ''' Must fill MatchScore on the entries of Fractions before CalculateOnce copies them to
    ''' Frequencies and uses them for each result.
    ''' </summary>
    Protected MustOverride Sub SetMPsOnScores()

#Region "Public Properties"
    Public ReadOnly Property ScoreMethod As SingleScoreMethod Implements ICalculation(Of TContestant, TBoardResult, TMatchScore).ScoreMethod
        Get
            Return SingleScoreMethod.MatchPoint
        End Get
    End Property
    Public Overrides Property ExpectedScores As Integer Implements ICalculation(Of TContestant, TBoardResult, TMatchScore).ExpectedScores
        Get
            Return _expectedScores
        End Get
        Set(value As Integer)
            _expectedScores = value
        End Set
    End Property
    ''' <summary>
    ''' Running total of frequencies raised by AddResult; CalculateOnce overwrites it with a
    ''' recount.
    ''' </summary>
    Public Overridable Property ActualScores As Integer
        Get
            Return _actualScores
        End Get
        Set(value As Integer)
            _actualScores = value
        End Set
    End Property
    Public Overridable ReadOnly Property DigitsBehindComma As Short Implements ICalculation(Of TContestant, TBoardResult, TMatchScore).DigitsBehindComma
        Get
            Return _digitsBehindComma
        End Get
    End Property
    Public Overridable Property GiveAverageRatherThanAveragePlusForOneScore
        Get
            Return _GiveAverageRatherThanAveragePlusForOneScore
        End Get
        Set(ByVal value)
            _GiveAverageRatherThanAveragePlusForOneScore = value
        End Set
    End Property
    Public Overridable Property Use506070() As Boolean
        Get
            Return _use506070.GetValueOrDefault(True)
        End Get
        Set(value As Boolean)
            _use506070 = value
        End Set
    End Property
    Public Overridable Property Use506070Cutoff() As Integer
        Get
            Return _use506070CutOff.GetValueOrDefault(11)
        End Get
        Set(value As Integer)
            _use506070CutOff = value
        End Set
    End Property
#End Region

#Region "Protected Properties"

    ''' <summary>
    ''' Both views come from the same result collection; CalculateOnce reads MatchScore from
    ''' Fractions and writes it into Frequencies under the same score key.
    ''' </summary>
    Public ReadOnly Property Frequencies As SortedDictionary(Of Integer, TMatchScore) Implements ICalculation(Of TContestant, TBoardResult, TMatchScore).Frequencies
        Get
            Return Boardresults.Frequencies
        End Get
    End Property
    Public ReadOnly Property Fractions As SortedDictionary(Of Integer, TMatchScore)
        Get
            Return Boardresults.Fractions
        End Get
    End Property

    Protected Property Boardresults As BoardResultCollectionBase(Of TContestant, TBoardResult, TMatchScore)

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' The setter discards its value, and each read returns a new NullDateScoreCalculator.
    ''' </summary>
    Public Property DateScoreCalculator As IDateScore(Of TContestant) Implements ICalculation(Of TContestant, TBoardResult, TMatchScore).DateScoreCalculator
        Get
            Return New NullDateScoreCalculator(Of TContestant)
        End Get
        Set(value As IDateScore(Of TContestant))
        End Set
    End Property
#End Region

#Region "Constructor(s)"
    ''' <summary>
    ''' Defaults give an unknown expected count and one decimal digit, which is also what both
    ''' subclasses pass.
    ''' </summary>
    Public Sub New(Optional ByVal expectedScores As Integer = NotSet,
                   Optional ByVal digitsAfterComma As Short = 1)
        _digitsBehindComma = digitsAfterComma
        InitializeFields(expectedScores)
    End Sub

    Private Sub InitializeFields(expectedScores As Integer)
        ' The collection must exist before the sentinel is added, since Fractions reads through
        ' it; the sentinel's MatchScore of -1 with frequency 0 makes the first real score start at
        ' zero in SetMPs.
        Boardresults = New BoardResultCollectionBase(Of TContestant, TBoardResult, TMatchScore)

        Fractions.Add(LowestPointScore, New TMatchScore With {.Score = LowestPointScore, .Frequency = 0, .MatchScore = -1})
        Me.ExpectedScores = expectedScores
        Me.ActualScores = 0
    End Sub
    Public Sub New(results As IEnumerable(Of TBoardResult), Optional ByVal expectedScores As Integer = NotSet)
        ' The chained constructor builds the empty collection and sentinel before any result is
        ' added.
        Me.New(expectedScores:=expectedScores)
        Me.AddBoardResults(results)
    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub AddBoardResults(results As IEnumerable(Of TBoardResult)) Implements IMatchScoreCalculation(Of TContestant, TBoardResult, TMatchScore).AddBoardResults
        For Each result In results
            AddResult(result)
        Next
    End Sub
    Public Sub AddResult(boardResult As TBoardResult)
        boardResult.SetScoreMethod(SingleScoreMethod.MatchPoint)
        Boardresults.Add(boardResult)
        ActualScores += boardResult.Frequency
    End Sub

    Public Overridable Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore) Implements IMatchScoreCalculation(Of TContestant, TBoardResult, TMatchScore).Calculate

        For Each boardresult In Boardresults
            With boardresult.Value
                ' Only results carrying an OriginalResult get a correction computed against all
                ' results; others keep the MatchpointCorrection they already hold, which
                ' CalculateOnce adds in.
                If .OriginalResult.HasValue Then
                    .MatchpointCorrection = Me.CalculateSeriousErrorCorrection(boardresult.Key, boardresult.Value, Me.Boardresults.Values)
                End If
            End With
        Next

        Return Me.CalculateOnce()
    End Function
    Protected Overrides Function CalculateOnce() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)

        Dim settings As DefaultMatchPointCalculationSettings = DefaultMatchPointCalculationSettings.Instance

        ' The fallback uses the running total from AddResult, taken before the recount below, so
        ' results without a natural score still count as expected; e.g. three results of frequency
        ' 1, one without a natural score, give ExpectedScores 3 and ActualScores 2.
        If ExpectedScores = NotSet Then
            ExpectedScores = ActualScores
        End If

        ' Counted afresh from the results each run, so a second run does not subtract again. It
        ' subtracts the number of entries, not their frequencies, for results without a natural score.
        ActualScores = Boardresults.Values.Sum(Function(value) value.Frequency) - (From value In Boardresults.Values
                                       Where Not value.HasNaturalScore
                                       Select value).Count

        SetMPsOnScores()

        ' Each score in Frequencies needs an entry in Fractions; a missing key makes the
        ' SortedDictionary indexer throw KeyNotFoundException.
        For Each item In Frequencies.Values
            With item
                .MatchScore = Fractions(item.Score).MatchScore
            End With
        Next

        ' Counts entries, not frequencies, and includes results without a natural score.
        Dim numberMinusOne = Boardresults.Count - 1

        For Each value In Boardresults.Values
            ' Reset to zero because the loop below adds to it; a repeated run would otherwise
            ' start from the previous total.
            value.CalculatedMatchpoints = 0
            value.NumberOfComparableResults = numberMinusOne

            If Not value.HasNaturalScore Then
                ' F, L, O, D and unlisted statuses leave CalculatedMatchpoints at zero; R, A and P
                ' take the top derived from ExpectedScores times a factor from the shared
                ' settings; Default is rejected.
                Select Case value.Status
                    Case BoardResultStatus.F
                        Continue For   ' Always zero score,
                    Case BoardResultStatus.L
                        Continue For
                    Case BoardResultStatus.O
                        Continue For   ' Will not be used as a comparable score
                    Case BoardResultStatus.D
                        Continue For   ' A=0
                    Case BoardResultStatus.R
                        value.TotalMatchpoints = ExpectedScores.ToTop * settings.MatchpointsAverageFactor
                        value.CalculatedMatchpoints = value.TotalMatchpoints
                        Continue For
                    Case BoardResultStatus.A
                        value.TotalMatchpoints = ExpectedScores.ToTop * settings.MatchpointsAverageMinusFactor
                        value.CalculatedMatchpoints = value.TotalMatchpoints
                        Continue For
                    Case BoardResultStatus.P
                        value.TotalMatchpoints = ExpectedScores.ToTop * settings.MatchpointsAveragePlusFactor
                        value.CalculatedMatchpoints = value.TotalMatchpoints
                        Continue For
                    Case BoardResultStatus.Default
                        Throw New ArgumentOutOfRangeException("Status", $"Invalid boardresultstatus: '{value.Status}'")
                    Case Else
                        Continue For
                End Select
            End If

            ' Sums the MatchScore of each fractional score times its fraction; e.g. fractions 1
            ' and 1 on scores with MatchScore 3 and 6 give 9.
            For Each weightedScore In value.GetFractionalScores(False)
                value.CalculatedMatchpoints = value.CalculatedMatchpoints + (Fractions(weightedScore.PointScore).MatchScore * weightedScore.Fraction)
            Next

            ' Turns the sum into a per-frequency average: 9 over frequency 2 gives 4.5; a
            ' frequency of zero or less gives 0.
            Dim average = If(value.Frequency <= 0, 0, (value.CalculatedMatchpoints.SafeDivideBy(value.Frequency, 0)))

            ' Rounds away from zero to eight more digits than shown (nine with the default of one)
            ' before the final RoundTowards call with ExpectedScores - 1 at DigitsBehindComma
            ' digits.
            value.CalculatedMatchpoints = average.RoundAwayFromZero(digits:=DigitsBehindComma + 8) _
                                                 .RoundTowards(ExpectedScores - 1, digits:=DigitsBehindComma)

            ' For status Q the correction alone becomes the total; every other result adds it to
            ' the computed matchpoints.
            If value.Status = BoardResultStatus.Q Then
                value.TotalMatchpoints = value.MatchpointCorrection
            Else
                value.TotalMatchpoints = value.CalculatedMatchpoints + value.MatchpointCorrection
            End If
        Next

        ' With one actual score, that score is set to 0.5 or 0.6 of the top, depending on
        ' GiveAverageRatherThanAveragePlusForOneScore.
        If ActualScores = 1 Then
            If GiveAverageRatherThanAveragePlusForOneScore Then
                CalculateArtificialScores({0.5})
            Else
                CalculateArtificialScores({0.6})
            End If
        End If

        ' Applies only while Use506070 is on: two scores out of more expected get 0.55 and 0.65
        ' unless the average flag is set, and three scores get 0.5, 0.6 and 0.7 when at least
        ' Use506070Cutoff were expected; with one score nothing more happens here.
        If Use506070 Then
            If ActualScores < 3 AndAlso ExpectedScores > ActualScores Then
                If (ActualScores = 2) AndAlso Not GiveAverageRatherThanAveragePlusForOneScore Then
                    CalculateArtificialScores({0.55, 0.65})
                End If
            ElseIf (ActualScores = 3 AndAlso ExpectedScores >= Use506070Cutoff) Then
                CalculateArtificialScores({0.5, 0.6, 0.7})
            End If
        End If

        Return Boardresults

    End Function

    ''' <summary>
    ''' Hands out the given percentages of the top to results of status Normal, the first percentage
    ''' going to the lowest computed matchpoints.
    ''' </summary>
    Private Sub CalculateArtificialScores(percentages() As Decimal)
        'Note: this routine sets the frequencies rounded
        Dim topScores As Integer = Me.ExpectedScores.ToTop
        ' With the average flag set, a top of zero is raised to 2 so the assigned values are not
        ' all zero.
        If GiveAverageRatherThanAveragePlusForOneScore AndAlso topScores = 0 Then topScores = 2

        Dim index = 0
        ' Groups tied results by CalculatedMatchpoints, lowest first; each group consumes as many
        ' percentages as its total frequency.
        For Each assignee In (From result In Boardresults.Values
                              Where result.Status = BoardResultStatus.Normal
                              Group result By Key = result.CalculatedMatchpoints Into Group
                              Order By Key
                              Select Group.ToList)

            Dim frequency = assignee.Sum(Function(result) result.Frequency)
            Dim actualPercentage As Decimal = 0
            ' The percentages array needs an element for each unit of frequency among Normal
            ' results; an index beyond it throws IndexOutOfRangeException.
            For i As Integer = index To index + (frequency - 1) 'The array starts with index 0, and is therefor one less
                actualPercentage = actualPercentage + percentages(i)
            Next
            index = index + frequency

            ' Tied results share the average of their percentages: with {0.5, 0.6, 0.7}, a lowest
            ' result of frequency 1 gets 0.5 and two tied above it get (0.6 + 0.7) / 2 = 0.65.
            actualPercentage = actualPercentage.SafeDivideBy(frequency, 0)

            For Each value In assignee
                value.HasTemporaryAssignedResult = True
                value.TotalMatchpoints = (topScores * actualPercentage).RoundTowards(ExpectedScores - 1, digits:=DigitsBehindComma)
                value.CalculatedMatchpoints = value.TotalMatchpoints

                'also take care that the matchpointvalues are assigned to the individual scores
                For Each weightedScore In value.WeightedScores
                    ' Writes the assigned value back into Frequencies under each of the result's
                    ' point scores, so those entries match the result's total.
                    With Frequencies(weightedScore.PointScore)
                        .MatchScore = value.CalculatedMatchpoints
                    End With
                Next
            Next
        Next

    End Sub

    Public Overrides Sub Reset(Optional expectedScores As Integer? = Nothing) Implements IMatchScoreCalculation(Of TContestant, TBoardResult, TMatchScore).Reset
        ' Builds a new collection with a fresh sentinel; DigitsBehindComma, the 506070 settings
        ' and the average flag are kept.
        Me.InitializeFields(expectedScores:=expectedScores.GetValueOrDefault(NotSet))
    End Sub

    ''' <summary>
    ''' Chains a running sum over scores in ascending order: own frequency plus previous frequency
    ''' plus previous MatchScore, so each lower result adds 2 and each other equal result adds 1;
    ''' from the sentinel (frequency 0, MatchScore -1), frequencies 1, 2, 1 give 0, 3 and 6.
    ''' </summary>
    Protected Shared Function SetMPs(ByVal previousScoreMPs As TMatchScore, ByVal scoreMPs As TMatchScore) As TMatchScore
        'So, the calcualtion is based on the current score
        'some are 0 (a,d,r,p) but since their frequencies in the matchscores, those are taken out automaticaly... 

        scoreMPs.MatchScore = scoreMPs.Frequency + previousScoreMPs.Frequency + previousScoreMPs.MatchScore
        Return scoreMPs
    End Function
#End Region

End Class
