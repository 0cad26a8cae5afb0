Imports System.Runtime.CompilerServices
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions
''' <summary>
''' For calculation of the Date table score, as often used in team matches.
''' </summary>
Public Class DateScoreCalculatorBase(Of TContestant)
  Implements IDateScore(Of TContestant)

  ''' <summary>
  ''' Score results from <paramref name="results" />
  ''' </summary>
  ''' <returns>Rounded date table score.</returns>
  Public Overridable Function Calculate(ByVal results As IEnumerable(Of IBoardResult(Of TContestant))) As Integer Implements IDateScore(Of TContestant).Calculate
    ' A missing sequence scores 0 instead of failing.
    If results Is Nothing Then Return 0

    Dim i As Integer

    'Rounded enum value is 0 which rounds (un-rounds) unless explicitly specified.
    Dim effectiveRounding = If(Me.Rounding = DateScoreRounding.NotSet, DateScoreRounding.ToZero, Me.Rounding)

    Dim avg As Decimal

    ' Each result is repeated Frequency times so it counts once per table; results without a
    ' natural score are dropped, and a Frequency below 1 adds nothing.
    Dim newScores As New List(Of IBoardResult(Of TContestant))
    For Each result In results
      Dim frequency = result.Frequency
      For i = 1 To frequency
        If result.HasNaturalScore Then newScores.Add(result)
      Next
    Next

    Dim scoresCount As Integer = newScores.Count
    ' With no natural scores the result is 0; the steps below need at least one result.
    If scoresCount = 0 Then Return 0

    ' The percentage replaces OmitExtremes for this call only; the property keeps its value.
    Dim omitCount As Integer = Me.OmitExtremes
    If Me.OmitPercentage.HasValue Then omitCount = (scoresCount * Me.OmitPercentage.Value / 100R).RoundUpward()

    ' If trimming both ends would remove every result, it is reduced so the central results
    ' remain.
    If scoresCount <= 2 * omitCount Then omitCount = scoresCount.Median() - 1

    ' We use the ordered sequence in both instances.
    Dim orderedSequence = From result In newScores.OrderBy(Function(r) r.Meanscore).Skip(omitCount).Take(scoresCount - 2 * omitCount)
                          Select result

    Dim ordered = orderedSequence.ToList
    scoresCount = ordered.Count
    ' The indexing below treats middleIndex as the 1-based position of the lower central result.
    Dim middleIndex = scoresCount.Median()
    If Me.UseMedian Then
      'Use the median (rounding down result is value for odd count, arithmetic mean of the two central values for even count)
      If scoresCount.IsOdd() Then
        'Index is integer
        avg = ordered(middleIndex - 1).Meanscore
      Else
        avg = (ordered(middleIndex - 1).Meanscore + ordered(middleIndex).Meanscore) / 2D
      End If
    Else
      'Use weight vector.
      Dim providedWeightCount = If(IsNothing(Me.WeightDictionary), 0, Me.WeightDictionary.Length)
      ' A copy of the caller's weights is sized to the kept count; new positions get weight 1.
      Dim weights As Decimal() = Me.WeightDictionary?.ToArray()
      ReDim Preserve weights(scoresCount - 1)
      For i = providedWeightCount To scoresCount - 1
        weights(i) = 1D
      Next

      If scoresCount > 2 Then
        ' Front weights are mirrored onto the back so both ends weigh alike: for seven results
        ' with weights {0.3}, positions 0 and 6 get 0.3.
        For i = 1 To middleIndex - 1
          weights(scoresCount - i) = weights(i - 1)
        Next
      Else
        ' With one or two results every weight is 1, giving a plain mean.
        For i = 1 To scoresCount
          weights(i - 1) = 1D
        Next
      End If

      avg = 0D
      For i = 0 To scoresCount - 1
        avg += ordered(i).Meanscore * weights(i)
      Next
      ' Dividing by the weight total means the weights need not add up to one.
      avg = avg.SafeDivideBy(weights.Sum, 0D)
    End If

    Select Case effectiveRounding
      Case DateScoreRounding.ToZero
        'Rounds score to zero
        Return avg.RoundToMultipleOfTenNearestToZero()
      Case DateScoreRounding.AwayFromZero
        Return avg.RoundToMultipleOfTenFarthestFromZero()
      ' Unlisted rounding values round toward zero.
      Case Else
        Return avg.RoundToMultipleOfTenNearestToZero()
    End Select
  End Function

  ''' <summary>
  ''' Gets or sets omitting of extreme results.
  ''' </summary>
  ''' <value>The number of which are omitted for each extreme of results.</value>
  ''' <returns>The number of which are omitted for each extreme of results.</returns>
  Public Property OmitExtremes As Integer

  ''' <summary>
  ''' Gets or sets omitting of extreme results by a percentage of the results.
  ''' </summary>
  ''' <value>The percentage of results to omit for each extreme.</value>
  ''' <returns>The number of which are omitted for each extreme of results.</returns>
  Public Property OmitPercentage As Integer?

  ''' <summary>
  ''' Gets rounding type.
  ''' </summary>
  ''' <value>The type of rounding.</value>
  ''' <returns>The rounding type.</returns>
  Public Property Rounding As DateScoreRounding Implements IDateScore(Of TContestant).Rounding

  ''' <summary>
  ''' Gets or sets using the median (True) for score otherwise the weight factors are used for the score calculating.
  ''' </summary>
  ''' <value>True if using the median, False if using the weight factors.</value>
  ''' <returns>Indication for using the median or the weight factors.</returns>
  Public Property UseMedian As Boolean

  ''' <summary>
  ''' Gets or sets the score calculation weight factors.
  ''' </summary>
  ''' <value>An array which contains the weight factors to use in calculating the score.</value>
  ''' <returns>The array containing the weight factors.</returns>
  Public Property WeightDictionary As Decimal()
End Class
