Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
  ''' <summary>
  ''' Date score calculator which omits 10% of the results from the calculation 
  ''' and weights the first and last as a portion of total votes less than on.
  ''' </summary>
  ''' <typeparam name="TContestant">Contestant type</typeparam>
Public Class OmitWeightedTenPercentDateScoreCalculator(Of TContestant)
    Inherits DateScoreCalculatorBase(Of TContestant)

  ''' <summary>
  ''' Score results from <paramref name="results" />
  ''' </summary>
  ''' <returns>Rounded date table score.</returns>
  Public Overrides Function Calculate(results As IEnumerable(Of IBoardResult(Of TContestant))) As Integer
    ' Every setting is reset on each call, from the number of results.
    Me.UseMedian = False
    Me.Rounding = DateScoreRounding.ToZero

    Me.OmitPercentage = Nothing
    Me.WeightDictionary = Nothing

    Dim freqTotal As Integer = results _
    .Where(Function(result) result.HasNaturalScore).Sum(Function(result) result.Frequency)

    Select Case freqTotal
      Case 0, 1, 2 'Can err, but maybe better to be consistent with shallowest analysis. 0 and 2 pass anyway.
        Me.OmitExtremes = 0
        Me.WeightDictionary = Nothing
      Case 3 To 9
        Me.OmitExtremes = 0
        ' The two outermost results get weight 1 - n/10, so seven results give 0.3.
        Me.WeightDictionary = {FirstAndLastResultWeight(freqTotal)}
      Case Else
        ' With ten or more results, a tenth, rounded down, is omitted at each end, and the
        ' remainder sets the outer weight. 27 results omit 2 per end and weight the outer kept
        ' pair 0.3. A multiple of ten keeps equal weights.
        Dim omittedPerEnd As Decimal = Math.Floor(freqTotal / 10D)
        Me.OmitExtremes = CInt(omittedPerEnd)
        Dim remainder As Integer = freqTotal Mod 10
        Dim weightList As New Generic.List(Of Decimal)
        If remainder > 0 Then
          weightList.Add(FirstAndLastResultWeight(remainder))
          Dim halfOfKeptResults As Decimal = (freqTotal - Me.OmitExtremes * 2) / 2D
          weightList.AddRange(Enumerable.Repeat(1D, CInt(halfOfKeptResults)))
          Me.WeightDictionary = weightList.ToArray
        End If
    End Select

    Return MyBase.Calculate(results)
  End Function

  Private Function FirstAndLastResultWeight(ByVal numberOfResults As Integer) As Decimal
    Return 1D - numberOfResults / 10D
  End Function
End Class
