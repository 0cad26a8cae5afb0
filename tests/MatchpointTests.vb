''' <summary>
''' Checks the matchpoint calculators (Neuberg, pre-Neuberg and a subclass of ClassicMPCalculator)
''' on small boards worked out by hand. The cases cover ties, result frequencies, assigned statuses,
''' scaling to ExpectedScores, fixed shares of the top for few scores, and serious-error
''' corrections. Each test adds results, calls Calculate and reads TotalMatchpoints,
''' CalculatedMatchpoints or MatchpointCorrection from the results themselves. A calculator is
''' reused after Reset, which takes an optional expected count, and the tops here run 2 per result
''' beaten, 6 for four scores.
''' </summary>
Public Class MatchpointTests

    ''' <summary>
    ''' frequency lets one result stand for several tables with the same score, each copy counting
    ''' in the comparisons.
    ''' </summary>
    Private Shared Function Result(key As String, score As Integer, Optional frequency As Integer = 1) As BoardResult
        Return New BoardResult(key, New WeightedScore(score), frequency)
    End Function

    ''' <summary>
    ''' Made from the matchpoint score method with no point score, so the status alone fixes its
    ''' share of the top.
    ''' </summary>
    Private Shared Function Adjusted(key As String, status As BoardResultStatus) As BoardResult
        Return New BoardResult(key, SingleScoreMethod.MatchPoint, 1, status)
    End Function

    Private Shared Function Totals(results As IEnumerable(Of BoardResult)) As Decimal()
        Return results.Select(Function(r) r.TotalMatchpoints).ToArray()
    End Function

    <Fact>
    Public Sub NeubergScoresFourResultsOnOneBoard()
        Dim calculator As New ClassicNeubergMPCalculator()
        Dim results = {Result("1", 420), Result("2", 420), Result("3", 450), Result("4", -50)}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' With four scores the top is 6: 420 beats -50 for 2 and ties the other 420 for 1. No
        ' correction applies, so the calculated and total values agree.
        Assert.Equal({3D, 3D, 6D, 0D}, Totals(results))
        Assert.Equal({3D, 3D, 6D, 0D}, results.Select(Function(r) r.CalculatedMatchpoints))
    End Sub

    <Fact>
    Public Sub PreNeubergAddsOnePointPerMissingResult()
        Dim calculator As New ClassicPreNeubergMPCalculator()
        ' Reset(5) sets five expected results, though only three are added.
        calculator.Reset(5)
        Dim results = {Result("1", 420), Result("2", 420), Result("3", 450)}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' Each of the two missing results adds 1 point: 420 earns 1 for the tie plus 2, and 450
        ' earns 4 for beating both 420s plus 2.
        Assert.Equal({3D, 3D, 6D}, Totals(results))
    End Sub

    <Fact>
    Public Sub AResultWithFrequencyTwoCountsTwice()
        Dim calculator As New ClassicNeubergMPCalculator()
        Dim results = {Result("1", 100, frequency:=2), Result("2", 200)}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' Three tables give a top of 4: the two copies of 100 tie each other for 1 and lose to
        ' 200, which beats both for 4.
        Assert.Equal({1D, 4D}, Totals(results))
    End Sub

    <Fact>
    Public Sub NeubergScalesScoresAndAdjustedResultsGetTheirShareOfTheTop()
        Dim calculator As New ClassicNeubergMPCalculator()
        Dim results = {Result("1", -50), Result("2", 420), Result("3", 450),
                       Adjusted("4", BoardResultStatus.R), Adjusted("5", BoardResultStatus.A), Adjusted("6", BoardResultStatus.P),
                       Adjusted("7", BoardResultStatus.F), Adjusted("8", BoardResultStatus.L), Adjusted("9", BoardResultStatus.O),
                       Adjusted("10", BoardResultStatus.D)}
        calculator.AddBoardResults(results)

        ' Of the top of 18, R gets 9 (50 %), A 7.2 (40 %) and P 10.8 (60 %), while F, L, O and D
        ' get 0. Scaled scores come out with one decimal, 2.33 as 2.3 and 15.67 as 15.7.
        calculator.Calculate()

        ' 10 expected, 3 scored: ((M + 1) * 10 / 3) - 1 for M = 0, 2 and 4; top 18.
        Assert.Equal({2.3D, 9D, 15.7D, 9D, 7.2D, 10.8D, 0D, 0D, 0D, 0D}, Totals(results))
    End Sub

    <Fact>
    Public Sub NeubergScalesToTheExpectedScoresAndDefaultStatusThrows()
        Dim calculator As New ClassicNeubergMPCalculator() With {.ExpectedScores = 4}
        Dim results = {Result("1", 420), Result("2", 420), Result("3", 450)}
        calculator.AddBoardResults(results)
        ' Four expected, three scored, top 6: 420 (M = 1) scales to 2 × 4 / 3 - 1 = 1.67 and 450
        ' (M = 4) to 5 × 4 / 3 - 1 = 5.67, shown as 1.7 and 5.7.
        calculator.Calculate()
        Assert.Equal({1.7D, 1.7D, 5.7D}, Totals(results))

        calculator.Reset()
        calculator.AddBoardResults({Result("1", 420), Adjusted("2", BoardResultStatus.Default)})
        ' A Default status is accepted when added and fails only at Calculate, with
        ' ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() calculator.Calculate())
    End Sub

    <Fact>
    Public Sub FewScoresGetFixedPercentagesOfTheTop()
        ' One score of three expected: 60 % of the top of 4, or 50 % when average is preferred.
        Dim one As New ClassicNeubergMPCalculator() With {.ExpectedScores = 3}
        Dim lone = Result("1", 420)
        one.AddBoardResults({lone})
        one.Calculate()
        Assert.Equal(2.4D, lone.TotalMatchpoints)

        ' Reset(3) clears the board and sets three expected again, so the same lone result can be
        ' added and scored afresh.
        one.Reset(3)
        one.GiveAverageRatherThanAveragePlusForOneScore = True
        one.AddBoardResults({lone})
        one.Calculate()
        Assert.Equal(2D, lone.TotalMatchpoints)

        ' Alone on the board the top is 0, which becomes 2 when average is preferred.
        one.Reset()
        one.AddBoardResults({lone})
        one.Calculate()
        Assert.Equal(1D, lone.TotalMatchpoints)

        ' Two scores of four expected: 55 % and 65 % of 6, the mean of both when tied.
        Dim two As New ClassicNeubergMPCalculator() With {.ExpectedScores = 4}
        Dim pair = {Result("1", 420), Result("2", 450)}
        two.AddBoardResults(pair)
        two.Calculate()
        Assert.Equal({3.3D, 3.9D}, Totals(pair))

        two.Reset(4)
        Dim tied = {Result("1", 420), Result("2", 420)}
        two.AddBoardResults(tied)
        two.Calculate()
        Assert.Equal({3.6D, 3.6D}, Totals(tied))

        ' Three scores with at least Use506070Cutoff expected: 50, 60 and 70 % of 6.
        Dim three As New ClassicNeubergMPCalculator() With {.ExpectedScores = 4, .Use506070Cutoff = 4}
        Dim trio = {Result("1", 450), Result("2", -50), Result("3", 420)}
        three.AddBoardResults(trio)
        three.Calculate()
        ' The shares go by rank, not by order of entry: 450 gets 70 %, 420 gets 60 % and -50 gets
        ' 50 %.
        Assert.Equal({4.2D, 3D, 3.6D}, Totals(trio))
    End Sub

    <Fact>
    Public Sub SeriousErrorKeepsALossAndCutsAGain()
        Dim calculator As New ClassicNeubergMPCalculator()
        ' Entered as 300 by error; without the error it would have been 420; it now stands at 400.
        Dim corrected = New BoardResult("4", New WeightedScore(400), 1, BoardResultStatus.Q) With {.OriginalResult = 300, .OriginalResultWithoutError = 420}
        Dim gained = New BoardResult("1", New WeightedScore(-50)) With {.OriginalResult = 500, .OriginalResultWithoutError = -50}
        Dim results = {gained, Result("2", 420), Result("3", 450), corrected}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' 300 ranks 2 against 3 for 420: the loss of 1 is kept; the gain of the first is cut to 0.
        Assert.Equal(-1D, corrected.MatchpointCorrection)
        ' Placed among -50, 420 and 450, the erroneous 300 beats one score for 2, and the intended
        ' 420 ties one and beats one for 3, hence the -1. The 400 that stands gives the calculated
        ' 2, yet the total keeps only the correction.
        Assert.Equal(2D, corrected.CalculatedMatchpoints)
        Assert.Equal(-1D, corrected.TotalMatchpoints)
        ' The first result's error would have lifted it from -50 to 500, a gain, so its correction
        ' is 0 and it keeps the 0 of its standing score.
        Assert.Equal(0D, gained.MatchpointCorrection)
        Assert.Equal({0D, 4D, 6D}, Totals(results.Take(3)))

        ' Six expected: 0 scales to 0.5 with the error and a tie with 600 (3) to 5 without it.
        Dim scaled As New ClassicNeubergMPCalculator() With {.ExpectedScores = 6}
        Dim erred = New BoardResult("4", New WeightedScore(-100)) With {.OriginalResult = -100, .OriginalResultWithoutError = 600}
        Dim board = {Result("1", 630), Result("2", 600), Result("3", 170), erred}
        scaled.AddBoardResults(board)
        scaled.Calculate()
        ' Six expected gives a top of 10; here the total -4 is the calculated 0.5 plus the -4.5
        ' correction.
        Assert.Equal({9.5D, 6.5D, 3.5D, -4D}, Totals(board))
        Assert.Equal(-4.5D, erred.MatchpointCorrection)
        ' Calculate keeps the ExpectedScores that was set rather than replacing it with the four
        ' results scored.
        Assert.Equal(6, scaled.ExpectedScores)
    End Sub

    ''' <summary>
    ''' Replaces how matchpoints are handed out per score: it walks Fractions in the dictionary's
    ''' order, passing each SetMPs call the value returned by the one before, starting from the
    ''' entry for LowestPointScore.
    ''' </summary>
    Private Class RunningTotalCalculator
        Inherits ClassicMPCalculator

        ''' <summary>
        ''' Results passed to the constructor go straight to the base class, so Calculate can run
        ''' without AddBoardResults.
        ''' </summary>
        Public Sub New(results As IEnumerable(Of BoardResult))
            MyBase.New(results)
        End Sub

        Protected Overrides Sub SetMPsOnScores()
            Dim previous = Fractions(LowestPointScore)
            For Each score In Fractions.Values
                previous = SetMPs(previous, score)
            Next
        End Sub
    End Class

    <Fact>
    Public Sub ClassicCalculatorBuiltWithResultsScoresThem()
        Dim results = {Result("1", 420), Result("2", -50)}
        Dim calculator As New RunningTotalCalculator(results)

        calculator.Calculate()

        ' Two scores give a top of 2: 420 gets all of it and -50 none.
        Assert.Equal({2D, 0D}, Totals(results))
    End Sub

End Class
