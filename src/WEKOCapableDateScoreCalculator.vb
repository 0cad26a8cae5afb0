Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
''' <summary>
''' WEKO Date Score calculator for string contestants. 
''' It is more appropriate to derive from WEKOCapableDateScoreCalculatorBase, which is generic.
''' </summary>
Public Class WEKOCapableDateScoreCalculator
  Inherits WEKOCapableDateScoreCalculatorBase(Of String)

End Class

''' <summary>
''' Date score calculator requiring WEKO or more complex parameters depending 
''' on number of results, for contestant of any type.
''' </summary>
''' <typeparam name="TContestant">Contestant type</typeparam>
Public Class WEKOCapableDateScoreCalculatorBase(Of TContestant)
    Inherits DateScoreCalculatorBase(Of TContestant)

    ''' <summary>
    ''' Gets or sets indicator to temporarily adopt the WEKO weighting parameters, 
    ''' if required by the number of results used. 
    ''' </summary>
    ''' <returns>Indicator about applying those parameters.</returns>
    ''' <value>
    ''' True if to adapt date score calculation parameters from WEKO depending on number of results.
    ''' Otherwise, they are used as specified.
    ''' </value>
    Public Property UseWekoAdvice As Boolean

    ''' <summary>
    ''' The presets apply unless the caller turns them off.
    ''' </summary>
    Public Sub New()
        Me.UseWekoAdvice = True
    End Sub

    ''' <summary>
    ''' Date table score calculation with WEKO adaptation of parameters depending on number
    ''' of results.
    ''' </summary>
    ''' <param name="results">The results which can contest ties.</param>
    ''' <returns>The rounded date table score.</returns>
    Public Overrides Function Calculate(results As IEnumerable(Of IBoardResult(Of TContestant))) As Integer
        ' When this is off, the properties are used as the caller set them.
        If Me.UseWekoAdvice Then
            Me.UseMedian = False
            Me.Rounding = DateScoreRounding.ToZero


            ' This counts tables the way the base does: the frequencies of results with a natural
            ' score.
            Dim resultCount = results.Where(Function(result) result.HasNaturalScore).Sum(Function(result) result.Frequency)

            Select Case resultCount
                Case 0 To 3
                    Me.OmitExtremes = 0
                    ' A zero percentage still has a value, so the base derives the omitted count
                    ' from it and does not use the zero set above.
                    Me.OmitPercentage = 0
                    Me.WeightDictionary = Nothing
                Case 4 To 5
                    Me.OmitExtremes = 0
                    Me.OmitPercentage = 0
                    ' The base mirrors this weight, so the lowest and the highest result each
                    ' count half.
                    Me.WeightDictionary = {0.5D}
                Case Else
                    Me.OmitExtremes = 0
                    ' The base turns 10 percent of the count into the number omitted at each end,
                    ' replacing the OmitExtremes set here.
                    Me.OmitPercentage = 10
                    Me.WeightDictionary = Nothing
            End Select
        End If
            Return MyBase.Calculate(results)
    End Function
End Class
