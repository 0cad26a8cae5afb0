' Computes Butler IMP scores for one board by taking a datum from a pluggable date-score
' calculator and scoring each result against it. Calculate first applies serious-error corrections
' to results that carry an original result, then stores the calculator and runs CalculateOnce with
' it. The parameterless CalculateOnce reuses that stored calculator, so Calculate must have run
' before it or it throws. CalculateOnce writes the datum, per-result IMPs and the frequency
' table's match scores, then returns the same BoardResults collection.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions

Public Class ButlerCalculatorBase(Of TContestant, TBoardResult As BoardResultBase(Of TContestant), TMatchScore As {New, Interfaces.IBoardMatchScore(Of TContestant)})
  Inherits IMPCalculatorBase(Of TContestant, TBoardResult, TMatchScore)
  Implements Interfaces.IButlerScoreCalculation(Of TContestant, TBoardResult, TMatchScore)

  ''' <summary>
  ''' Datum from the most recent CalculateOnce, exposed through DateScore; stays 0 until a
  ''' calculation has run.
  ''' </summary>
  Private _datumScore As Short
  Private _DateScoreCalculator As Interfaces.IDateScore(Of TContestant)
  ''' <summary>
  ''' Set by Calculate so the parameterless CalculateOnce override can repeat a run with the same
  ''' calculator.
  ''' </summary>
  Private _tempDateScoreCalculator As Interfaces.IDateScore(Of TContestant)

  Public Overridable ReadOnly Property DateScore As Integer
    Get
      Return _datumScore
    End Get
  End Property

  Public Overrides Property DateScoreCalculator As Interfaces.IDateScore(Of TContestant)
    Get
      Return _DateScoreCalculator
    End Get
    Set(value As Interfaces.IDateScore(Of TContestant))
      _DateScoreCalculator = value
    End Set
  End Property

  Public Sub New(settings As IIMPScoreCalculationSettings, Optional digitsBehindComma As Short = 1)
    MyBase.New(settings, digitsBehindComma)
  End Sub

  Public Overrides ReadOnly Property ScoreMethod As Global.Interfaces.SingleScoreMethod
    Get
      Return Global.Interfaces.SingleScoreMethod.ButlerImp
    End Get
  End Property

  Public Overloads Function Calculate(dateScoreCalculator As Interfaces.IDateScore(Of TContestant)) As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    If dateScoreCalculator Is Nothing Then
      Throw New ArgumentException("DatumScoreCalculator niet ingesteld.")
    Else
      _tempDateScoreCalculator = dateScoreCalculator
    End If
    For Each result In BoardResults
      ' Only results with an original result get a correction; the others keep their existing
      ' ImpCorrection.
      If result.Value.OriginalResult.HasValue Then
        result.Value.ImpCorrection = CalculateSeriousErrorCorrection(result.Key, result.Value, BoardResults.Values)
      End If
    Next
    Return CalculateOnce(dateScoreCalculator)
  End Function

  Protected Overrides Function CalculateOnce() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    Return CalculateOnce(_tempDateScoreCalculator)
  End Function

  ''' <summary>
  ''' CalculateOnce is ontkoppeld van de DateScoreCalculator t.b.v. het checken van geldigheid van de DatumScore
  ''' </summary>
  Protected Overridable Overloads Function CalculateOnce(datumScoreCalculator As Interfaces.IDateScore(Of TContestant)) As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    If datumScoreCalculator Is Nothing Then
      Throw New ArgumentException("DatumScoreCalculator niet ingesteld.")
    End If
    ' The calculator sees all results, and its value must fit in a Short or the conversion throws.
    _datumScore = CShort(datumScoreCalculator.Calculate(BoardResults.Values))
    Dim gemIMPs As Decimal
    ' Each result is compared only with the datum, but the count of other results is still
    ' recorded; with 4 results this is 3.
    Dim maxIMPCount = BoardResults.Count - 1
    For Each result As TBoardResult In BoardResults.Values
      result.SetScoreMethod(Global.Interfaces.SingleScoreMethod.ButlerImp)
      result.CalculatedImps = 0

      result.NumberOfComparableResults = maxIMPCount
      ' Artificial scores take fixed IMP values from the settings; any other status leaves
      ' TotalImps as it already was.
      If Not result.HasNaturalScore Then
        Select Case result.Status
          Case Interfaces.BoardResultStatus.AverageMinus
            result.TotalImps = ImpCalculationSettings.ButlerImpAverageMinus
          Case Interfaces.BoardResultStatus.Average
            result.TotalImps = ImpCalculationSettings.ButlerImpAverage
          Case Interfaces.BoardResultStatus.AveragePlus
            result.TotalImps = ImpCalculationSettings.ButlerImpAveragePlus
        End Select
        result.CalculatedImps = result.TotalImps
      Else
        ' Split scores are averaged by fraction: halves at two point scores giving 2 and 4 IMPs
        ' against the datum add up to 3.
        For Each value In result.GetFractionalScores(True)
          gemIMPs = GetIMPs(CShort(value.PointScore), CShort(DateScore))
          result.CalculatedImps += (gemIMPs * value.Fraction)
          ' The frequency entry for this point score must already exist; it receives the
          ' unweighted, rounded IMPs.
          Frequencies(value.PointScore).MatchScore = gemIMPs.RoundTowards(0, DigitsBehindComma)
        Next
        ' A serious error uses the correction alone instead of adding it to the calculated IMPs.
        If result.Status = Interfaces.BoardResultStatus.Serious_Error Then
          result.TotalImps = result.ImpCorrection
        Else
          result.TotalImps = result.CalculatedImps + result.ImpCorrection
        End If
      End If
      result.TotalImps = result.TotalImps.RoundTowards(0, DigitsBehindComma)
    Next
    Return BoardResults
  End Function

  Private Function IButlerScoreCalculation_Calculate(datumScoreCalculator As Interfaces.IDateScore(Of TContestant)) As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore) Implements Interfaces.IButlerScoreCalculation(Of TContestant, TBoardResult, TMatchScore).Calculate
    ' Same as the public overload, so the serious-error corrections run too.
    Return Calculate(datumScoreCalculator)
  End Function

  ''' <summary>
  ''' Uses the DateScoreCalculator property, so leaving it unset makes this throw ArgumentException.
  ''' </summary>
  Public Overrides Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    Return Calculate(DateScoreCalculator)
  End Function

End Class
