' Scores each board of a team match on the BAM scale by comparing our result with the single
' team-mates' result it is paired with. Calculate runs the base IMP calculation first only for
' Patton scoring. It then walks every board result and sums pairwise BAM scores weighted by
' fractional-score shares. Each total is rounded towards the average, and the score is copied onto
' the team-mates' result. BamTop and BamBottom are read from the settings at construction, and
' their midpoint is cached as the average used for ties and unpaired boards.
Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions.NumberExtensions
''' <summary>
''' Base class for  Relative Team score for Bam matchpoint based calculations
''' </summary>
Public Class BamCalculatorBase(Of TContestant, TBoardResult As BoardResultBase(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
    Inherits TeamIMPCalculatorBase(Of TContestant, TBoardResult, TMatchScore)
    Implements IBamCalculation(Of TContestant, TBoardResult,TMatchScore)
    ''' <summary>
    ''' Midpoint of BamTop and BamBottom, set in the constructor and set again at the start of every
    ''' Calculate run.
    ''' </summary>
    Private _bamAverage As Decimal
    Public Sub New(settings As IIMPScoreCalculationSettings, bamDigitsBehindComma As Short,
                   teamDigitsBehindComma As Short, isPatton As Boolean, bamThreshold As Short)
        MyBase.New(settings, teamDigitsBehindComma)
        Me.BamTreshold = bamThreshold
        Me.IsPatton = isPatton
        Me.BamDigitsBehindComma = bamDigitsBehindComma
        Me.BamTop = ImpCalculationSettings.BamTop
        Me.BamBottom = ImpCalculationSettings.BamBottom
        ' With BamTop 2 and BamBottom 0 the average is 1, the score awarded when neither side
        ' beats the other by more than the threshold.
        _bamAverage = (Me.BamTop + Me.BamBottom)/2
    End Sub

    Public Overridable Property BamDigitsBehindComma As Short Implements IBamCalculation(Of TContestant,TBoardResult,TMatchScore).BamDigitsBehindComma
    Public Overridable Property BamTop As Decimal Implements IBamCalculation(Of TContestant,TBoardResult,TMatchScore).BamTop
    Public Overridable Property BamBottom As Decimal Implements IBamCalculation(Of TContestant,TBoardResult,TMatchScore).BamBottom
    Public ReadOnly Property BamAverage As Decimal
        Get
            Return _bamAverage
        End Get
    End Property
    Public Overridable Property BamTreshold As Short Implements IBamCalculation(Of TContestant,TBoardResult,TMatchScore).BamTreshold
    Public Overridable Property IsPatton As Boolean Implements IBamCalculation(Of TContestant,TBoardResult,TMatchScore).IsPatton
    Public Overrides Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
        If IsPatton Then
            MyBase.Calculate()
        End If

        ' The midpoint is recomputed here because BamTop and BamBottom are overridable settable
        ' properties that may have changed since construction.
        _bamAverage = (Me.BamTop + Me.BamBottom)/2
        For Each r As TBoardResult In BoardResults.Values
            If IsPatton Then
                r.SetScoreMethod(ScoreMethodFlags.BamIPatton)
            Else
                r.SetScoreMethod(ScoreMethodFlags.BAM)
            End If
            ' The weighted board scores are summed from zero.
            r.CalculatedBamScore = 0
            ' SingleOrDefault yields Nothing when there is no result to compare to and throws when
            ' there is more than one.
            Dim teamMatesResult As IBoardResult(Of TContestant) = r.ResultsToCompareTo.SingleOrDefault
            If teamMatesResult Is Nothing Then
                r.CalculatedBamScore = Me.BamAverage
            Else
                CalculateWeightedScoresForResult(r, teamMatesResult)
                r.TotalBamScore = r.CalculatedBamScore + r.BamCorrection
                ' Rounding goes towards the average, so the rounded total never lies further from
                ' the midpoint than the unrounded sum.
                r.TotalBamScore = r.TotalBamScore.RoundTowards(Me.BamAverage, BamDigitsBehindComma)
                teamMatesResult.CalculatedBamScore = r.CalculatedBamScore
                teamMatesResult.TotalBamScore = r.TotalBamScore
            End If
        Next
        Return BoardResults
    End Function
    Private Sub CalculateWeightedScoresForResult(ByRef result As TBoardResult, teamMatesResult As IBoardResult(Of TContestant))
        ' Every pair of our and team-mates' fractional scores contributes its BAM score times both
        ' fractions. For example, with our result split 0.5 at 420 and 0.5 at 450, team-mates at
        ' -420 with fraction 1, threshold 10, top 2 and bottom 0, the pairs give 0.5*1 + 0.5*2 =
        ' 1.5.
        For Each ourScore In result.GetFractionalScores(False)
            For Each teamMatesScore In teamMatesResult.GetFractionalScores(False)
                result.CalculatedBamScore = result.CalculatedBamScore +
                                            GetBamScore(CShort(ourScore.PointScore),
                                                        CShort(teamMatesScore.PointScore))*
                                            ourScore.Fraction*teamMatesScore.Fraction
            Next
        Next

    End Sub

    Private Function GetBamScore(ourResult As Short, teamMatesResult As Short) As Decimal
        ' The team-mates' score is negated so both results are compared on the same sign. A
        ' difference exactly equal to BamTreshold still yields the average, because both
        ' comparisons are strict.
        teamMatesResult = CShort(teamMatesResult * -1)
        Dim score As Decimal
        If ourResult > teamMatesResult + BamTreshold Then
            score = BamTop
        ElseIf ourResult < teamMatesResult - BamTreshold Then
            score = BamBottom
        Else
            score = BamAverage
        End If
        Return score
    End Function

    ''' <summary>
    ''' Assigned values are ignored, and each read returns a new NullDateScoreCalculator.
    ''' </summary>
    Public Overrides Property DateScoreCalculator As IDateScore(Of TContestant)
        Set(value As IDateScore(Of TContestant))

        End Set
        Get
            Return New NullDateScoreCalculator(Of TContestant)
        End Get
    End Property

End Class
