' Computes cross IMPs by scoring every result against every other result on the board rather than
' against a datum. Calculate applies serious-error corrections to results that carry an original
' result, then runs CalculateOnce. CalculateOnce first turns the shared frequency table into
' per-score averages, then copies them into each result, weighted by fraction. Results are only
' accepted one per frequency entry, and no date-score calculator is used.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions

Public Class CrossIMPCalculatorBase(Of TContestant, TBoardResult As BoardResultBase(Of TContestant), TMatchScore As {New, IBoardMatchScore(Of TContestant)})
  Inherits IMPCalculatorBase(Of TContestant, TBoardResult, TMatchScore)

  Public Sub New(settings As IIMPScoreCalculationSettings, Optional digitsBehindComma As Short = 13, Optional divideByNumberOfPlays As Boolean = True)
    MyBase.New(settings, digitsBehindComma)
    ' Chooses between the two divider formulas in CalculateOnce.
    Me.DivideByNumberOfPlays = divideByNumberOfPlays
  End Sub

  Public Overrides ReadOnly Property ScoreMethod As Global.Interfaces.SingleScoreMethod
    Get
      Return Global.Interfaces.SingleScoreMethod.CrossImp()
    End Get
  End Property

  Private _DivideByNumberOfPlays As Boolean
  Public Property DivideByNumberOfPlays As Boolean
    Get
      Return _DivideByNumberOfPlays
    End Get
    Set(value As Boolean)
      _DivideByNumberOfPlays = value
    End Set
  End Property

  Public Overrides Sub AddBoardResults(results As IEnumerable(Of TBoardResult))
    For Each result As TBoardResult In results
      ' A throw partway through leaves the earlier results of the same call already added.
      If result.Frequency <> 1 Then Throw New ArgumentException("Bij Cross IMPs mag de frequentie van de BoardResults uitsluitend één zijn.")
      BoardResults.Add(result)
    Next
  End Sub

  Public Overrides Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    For Each result In BoardResults
      If result.Value.OriginalResult.HasValue Then
        result.Value.ImpCorrection = CalculateSeriousErrorCorrection(result.Key, result.Value, BoardResults.Values)
      End If
    Next
    Return CalculateOnce()
  End Function

  Protected Overrides Function CalculateOnce() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)
    ' Comparisons per result; with 6 results this is 5, and with none it is -1.
    Dim numberOfResults As Integer = BoardResults.Count - 1
    Dim numberOfPlays As Integer = BoardResults.Values.AsEnumerable.Count(Function(result) result.Status = Interfaces.BoardResultStatus.Played)
    ' Dividing by plays: 5 played gives 4, and 0 or 1 played gives 1. Otherwise 3 played among 5
    ' results gives 2 / 4 = 0.5.
    Dim divider As Decimal = If(DivideByNumberOfPlays, New Decimal(System.Math.Max(1, numberOfPlays - 1)), System.Math.Max(0, numberOfPlays - 1).SafeDivideBy(New Decimal(System.Math.Max(1, numberOfResults)), New Decimal(numberOfResults)))
    For Each matchScore In Frequencies.Values
      For Each otherScore In Frequencies.Values
        ' Each score's total gets IMPs against every score, counted once per occurrence through
        ' its frequency.
        matchScore.MatchScore += GetIMPs(CShort(matchScore.Score), CShort(otherScore.Score)) * otherScore.Frequency
      Next
      ' Turns the summed IMPs into an average per comparison, or 0 when the divider is 0.
      matchScore.MatchScore = If(divider <> 0, matchScore.MatchScore / divider, 0)
    Next

    For Each result In BoardResults.Values
      result.NumberOfComparableResults = numberOfResults
      result.SetScoreMethod(Global.Interfaces.SingleScoreMethod.CrossImp())

      result.CalculatedImps = 0
      Dim totalImps As Decimal = 0
      If Not result.HasNaturalScore Then
        ' Clamped so an empty board does not multiply by -1.
        Dim n As Integer = Math.Max(0, numberOfResults)
        Select Case result.Status
          Case Interfaces.BoardResultStatus.Serious_Error
            result.TotalImps = result.ImpCorrection
          ' Not played gets no assignment, so TotalImps keeps its earlier value.
          Case Interfaces.BoardResultStatus.Not_Played
          Case Interfaces.BoardResultStatus.AverageMinus
            ' Settings are per comparison, so with 6 results each value is multiplied by 5.
            result.TotalImps = ImpCalculationSettings.CrossImpAverageMinus * n
          Case Interfaces.BoardResultStatus.Average
            result.TotalImps = ImpCalculationSettings.CrossImpAverage * n
          Case Interfaces.BoardResultStatus.AveragePlus
            result.TotalImps = ImpCalculationSettings.CrossImpAveragePlus * n
        End Select
        result.CalculatedImps = result.TotalImps
      Else
        For Each weightedScore In result.GetFractionalScores(True)
          ' Natural scores must appear in the frequency table built from the added results.
          If Not Frequencies.ContainsKey(weightedScore.PointScore) Then Throw New ArgumentException($"De score {weightedScore.PointScore} komt niet voor de in de frequentietabel.")
          totalImps += (Frequencies(weightedScore.PointScore).MatchScore * weightedScore.Fraction)

        Next
        result.CalculatedImps = totalImps

        ' Unlike the Butler calculator, the correction is added here even for a natural score.
        result.TotalImps = result.CalculatedImps + result.ImpCorrection
      End If
    Next
    Return BoardResults
  End Function

  ''' <summary>
  ''' Always hands out a new null calculator and ignores assignments, since cross IMPs have no
  ''' datum.
  ''' </summary>
  Public Overrides Property DateScoreCalculator As Interfaces.IDateScore(Of TContestant)
    Get
      Return New NullDateScoreCalculator(Of TContestant)
    End Get
    Set(value As Interfaces.IDateScore(Of TContestant))
      'Doe niets
    End Set
  End Property


End Class
