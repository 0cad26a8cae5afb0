' Computes Team IMP results where each board result is paired with one counterpart from the other
' table. Results enter through AddBoardResults. Calculate then sets serious-error corrections on
' results that carry an original result, and CalculateOnce fills CalculatedImps and TotalImps on
' both sides of every pair. Preset statuses such as Average and AveragePlus take their amounts
' from the settings, while natural scores are converted with GetIMPs.
Imports System.Collections.Generic
Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions
Imports Interfaces

''' <summary>
''' Calculates Team IMPs
''' </summary>
Public Class TeamIMPCalculatorBase(Of TContestant, TBoardResult As BoardResultBase(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
    Inherits IMPCalculatorBase(Of TContestant, TBoardResult, TMatchScore)

    ''' <summary>
    ''' Creates a matchprocessor for team events
    ''' </summary>
    Public Sub New(settings As IIMPScoreCalculationSettings, Optional digitsBehindComma As Int16 = 0)
        MyBase.New(settings, digitsBehindComma)
    End Sub

    ''' <summary>
    ''' The score method
    ''' </summary>
    Public Overrides ReadOnly Property ScoreMethod As SingleScoreMethod
        Get
            Return SingleScoreMethod.TeamImp()
        End Get
    End Property

    ''' <summary>
    ''' Adds a board score to the process for calculating the results 
    ''' </summary>
    Public Overrides Sub AddBoardResults(results As IEnumerable(Of TBoardResult))
        For Each r In results
            ' Each result must have frequency one because it is compared with a single
            ' counterpart; results before the offending one have already been added when the
            ' exception is thrown.
            If r.Frequency <> 1 Then Throw New ArgumentException("Bij Team IMPs mag de frequentie van de BoardResults uitsluitend één zijn.")
            BoardResults.Add(r)
        Next
    End Sub

    ''' <summary>
    ''' Calculats the IMPs for Team IMPs
    ''' </summary>
    Public Overrides Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)

        ' Corrections are set before CalculateOnce because TotalImps there adds the ImpCorrection
        ' of both sides of a pair.
        For Each bk In BoardResults
            If bk.Value.OriginalResult.HasValue Then
                bk.Value.ImpCorrection = CalculateSeriousErrorCorrection(bk.Key, bk.Value, BoardResults.Values)
            End If
            ' SingleOrDefault yields Nothing when no counterpart exists and throws when more than
            ' one is listed.
            Dim counterpart = bk.Value.ResultsToCompareTo.SingleOrDefault
            If counterpart IsNot Nothing Then
                If counterpart.OriginalResult.HasValue Then
                    counterpart.ImpCorrection = CalculateSeriousErrorCorrection(counterpart.BoardKey, counterpart, BoardResults.Values)
                End If
            End If
        Next

        Return CalculateOnce()
    End Function

    ''' <summary>
    ''' Cycles through all results to calculate their IMPs
    ''' </summary>
    Protected Overrides Function CalculateOnce() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
        For Each br In BoardResults.Values
            br.SetScoreMethod(SingleScoreMethod.TeamImp)
            ' Reset to zero because the natural-score branch below accumulates into
            ' CalculatedImps.
            br.CalculatedImps = Decimal.Zero
            Dim counterpart = br.ResultsToCompareTo.SingleOrDefault
            If counterpart IsNot Nothing Then
                ' MP (not bam)
                'MP's can be served as preset scores == average, minus or plus.
                If Not br.HasNaturalScore OrElse Not counterpart.HasNaturalScore Then
                    ' The four checks run in order and a later match overwrites an earlier one;
                    ' for example, this side Average against a counterpart with AveragePlus gets
                    ' TeamImpAverage from the first check and again from the fourth. When neither
                    ' side is Average or AveragePlus, no check assigns and TotalImps keeps its
                    ' earlier value.
                    If br.Status = BoardResultStatus.Average Then
                        If counterpart.Status <> BoardResultStatus.AveragePlus Then
                            br.TotalImps = ImpCalculationSettings.TeamImpAveragePlus
                        Else
                            br.TotalImps = ImpCalculationSettings.TeamImpAverage
                        End If
                    End If
                    If counterpart.Status = BoardResultStatus.Average Then
                        If br.Status <> BoardResultStatus.AveragePlus Then
                            br.TotalImps = ImpCalculationSettings.TeamImpAveragePlus
                        Else
                            br.TotalImps = ImpCalculationSettings.TeamImpAverage
                        End If
                    End If
                    If br.Status = BoardResultStatus.AveragePlus Then
                        If counterpart.Status <> BoardResultStatus.Average Then
                            br.TotalImps = ImpCalculationSettings.TeamImpAverageMinus
                        Else
                            br.TotalImps = ImpCalculationSettings.TeamImpAverage
                        End If
                    End If
                    If counterpart.Status = BoardResultStatus.AveragePlus Then
                        If br.Status <> BoardResultStatus.Average Then
                            br.TotalImps = ImpCalculationSettings.TeamImpAverageMinus
                        Else
                            br.TotalImps = ImpCalculationSettings.TeamImpAverage
                        End If
                    End If
                    br.CalculatedImps = br.TotalImps
                    counterpart.CalculatedImps = br.TotalImps
                Else
                    ' Every pairing of fractional scores contributes its IMPs weighted by the
                    ' product of both fractions; with this side split 0.5/0.5 over two scores and
                    ' the counterpart at 1.0, each pairing adds half of its IMPs. The
                    ' counterpart's point score is negated before GetIMPs.
                    For Each homeTeamRelativeScore In br.GetFractionalScores(True)
                        For Each outTeamRelativeScore In counterpart.GetFractionalScores(True)
                            br.CalculatedImps = br.CalculatedImps + GetIMPs(homeTeamRelativeScore.PointScore, (-1) * outTeamRelativeScore.PointScore) * homeTeamRelativeScore.Fraction * outTeamRelativeScore.Fraction
                        Next
                    Next
                    ' The weighted sum is rounded to DigitsBehindComma digits before the
                    ' corrections are added.
                    br.CalculatedImps = br.CalculatedImps.RoundTowards(Decimal.Zero, DigitsBehindComma)
                    ' When either side skipped the round, only the corrections count and the
                    ' calculated IMPs are left out of the total.
                    If br.Status = BoardResultStatus.RoundSkipped OrElse counterpart.Status = BoardResultStatus.RoundSkipped Then
                        br.TotalImps = br.ImpCorrection + counterpart.ImpCorrection
                    Else
                        br.TotalImps = br.CalculatedImps + br.ImpCorrection + counterpart.ImpCorrection
                    End If
                End If
                ' The counterpart gets identical CalculatedImps and TotalImps, so both sides of a
                ' pair report the same figures.
                counterpart.CalculatedImps = br.CalculatedImps
                counterpart.TotalImps = br.TotalImps
            End If
        Next

        Return BoardResults
    End Function

    ''' <summary>
    ''' The date score calculator
    ''' </summary>
    Public Overrides Property DateScoreCalculator As IDateScore(Of TContestant)
        Get
            ' A new null calculator is returned on every read, and the setter discards its value.
            Return New NullDateScoreCalculator(Of TContestant)
        End Get
        Set(value As IDateScore(Of TContestant))
        End Set
    End Property

End Class
