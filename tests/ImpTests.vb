''' <summary>
''' Checks the IMP-based calculators (team IMPs, Butler against a datum, cross IMPs and BAM) by
''' feeding hand-built BoardResult sets through AddBoardResults and Calculate, then comparing the
''' IMPs written back onto the results. Scored builds a played result and Adjusted builds an
''' assigned one; either can name a partner key, which links the two tables of a team board. Every
''' calculator is built from one shared settings instance, so the expected values follow its IMP
''' conversion table, and results are always added before Calculate runs. Butler calculations also
''' take a datum calculator, whose options are checked separately against the same five scores.
''' </summary>
Public Class ImpTests

    ''' <summary>
    ''' Every calculator below is built on this one instance, and the expected IMPs follow its
    ''' table: 250 points give 6 IMPs, 430 give 10, and 5000 give the highest, 24.
    ''' </summary>
    Private Shared ReadOnly Settings As IIMPScoreCalculationSettings = DefaultImpScoreCalculationSettings.Instance

    ''' <summary>
    ''' Frequency is fixed at 1 here because the team and cross IMP calculators throw on any other
    ''' value, as the rejection tests show. When partnerKey is given, it names the teammates' result
    ''' at the other table; Butler and cross IMP results are left without one.
    ''' </summary>
    Private Shared Function Scored(key As String, score As Integer, Optional partnerKey As String = Nothing,
                                   Optional status As BoardResultStatus = BoardResultStatus.Regular) As BoardResult
        Dim result = New BoardResult(key, New WeightedScore(score), 1, status)
        If partnerKey IsNot Nothing Then result.ResultKeysToCompareTo = {partnerKey}
        Return result
    End Function

    ''' <summary>
    ''' Built from the team IMP score method instead of a WeightedScore, so the result has no point
    ''' score and its status alone decides what it earns. The Butler test, for example, expects
    ''' AverageMinus, Average and AveragePlus to give -2, 0 and 2.
    ''' </summary>
    Private Shared Function Adjusted(key As String, status As BoardResultStatus, Optional partnerKey As String = Nothing) As BoardResult
        Dim result = New BoardResult(key, SingleScoreMethod.TeamImp, 1, status)
        If partnerKey IsNot Nothing Then result.ResultKeysToCompareTo = {partnerKey}
        Return result
    End Function

    ''' <summary>
    ''' Rounding to two places lets fractional cross IMPs, such as 13 / 3, be compared with literals
    ''' like 4.33.
    ''' </summary>
    Private Shared Function TotalImps(results As IEnumerable(Of BoardResult)) As Decimal()
        Return results.Select(Function(r) Math.Round(r.TotalImps, 2)).ToArray()
    End Function

    ' Five scores of one board; their mean is 282.
    Private Shared Function FiveScores() As BoardResult()
        ' Sorted, these run -50, 170, 420, 420, 450; the datum tests rely on that order, for
        ' instance on the median 420 and the ends -50 and 450.
        Return {Scored("1", 420), Scored("2", 420), Scored("3", 450), Scored("4", -50), Scored("5", 170)}
    End Function

#Region "Team IMPs"

    <Fact>
    Public Sub TeamImpsGiveBothTeammatesTheSameImps()
        Dim calculator As New ClassicTeamIMPCalculator(Settings)
        ' 420 at one table against 170 made by the opponents at the other: 250, 6 IMPs.
        Dim results = {Scored("1", 420, "2"), Scored("2", -170, "1"), Scored("3", 420, "4"), Scored("4", -620, "3")}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' The second team's pair nets 420 - 620 = -200, which is 5 IMPs against; the two results
        ' of each pair carry the same total.
        Assert.Equal({6D, 6D, -5D, -5D}, TotalImps(results))
    End Sub

    <Fact>
    Public Sub GetImpsUsesTheConversionTableForBothSignsAndBeyondTheCache()
        Dim calculator As New ClassicTeamIMPCalculator(Settings)
        ' The difference is taken as the first score minus the second, so swapping them only flips
        ' the sign; 430 falls in the band for 10 IMPs.
        Assert.Equal(10S, calculator.GetIMPs(430, 0))
        Assert.Equal(-10S, calculator.GetIMPs(0, 430))
        ' 2500 gives 21 and 5000 gives the table's top of 24, with the sign again following the
        ' difference.
        Assert.Equal(21S, calculator.GetIMPs(2500, 0))
        Assert.Equal(-24S, calculator.GetIMPs(-5000, 0))

        ' With the boundary lowered to 100 and the table replaced by two entries, 50 and 3000 both
        ' give 1 IMP (3000 with its sign flipped), where the default table gives 2 and 22. So
        ' differences on both sides of the boundary read the new table.
        calculator.UpperPreCalculationBoundary = 100
        calculator.Conversions = {New ScoreToImpConversion(0, 10, 0), New ScoreToImpConversion(20, Short.MaxValue, 1)}
        Assert.Equal(1S, calculator.GetIMPs(50, 0))
        Assert.Equal(-1S, calculator.GetIMPs(0, 3000))
    End Sub

    <Fact>
    Public Sub TeamImpsForAdjustedAndSkippedResults()
        Dim calculator As New ClassicTeamIMPCalculator(Settings)
        Dim averageAndPlayed = {Adjusted("1", BoardResultStatus.Average, "2"), Scored("2", 420, "1")}
        Dim averagePlusAndPlayed = {Adjusted("3", BoardResultStatus.AveragePlus, "4"), Scored("4", 420, "3")}
        Dim averageAndAveragePlus = {Adjusted("5", BoardResultStatus.Average, "6"), Adjusted("6", BoardResultStatus.AveragePlus, "5")}
        Dim skipped = {Scored("7", 420, "8", BoardResultStatus.RoundSkipped), Scored("8", -170, "7")}
        ' Each pair is keyed only to its own partner, so all four pairs can go through one
        ' AddBoardResults and one Calculate and still be scored apart.
        calculator.AddBoardResults(averageAndPlayed.Concat(averagePlusAndPlayed).Concat(averageAndAveragePlus).Concat(skipped).ToList())

        calculator.Calculate()

        ' An assigned result and its partner end with one shared total; against the same played
        ' 420, Average and AveragePlus land on opposite signs, 3 and -3.
        Assert.Equal({3D, 3D}, TotalImps(averageAndPlayed))
        Assert.Equal({-3D, -3D}, TotalImps(averagePlusAndPlayed))
        Assert.Equal({0D, 0D}, TotalImps(averageAndAveragePlus))
        ' A skipped round counts the corrections only.
        Assert.Equal(6D, skipped(0).CalculatedImps)
        Assert.Equal({0D, 0D}, TotalImps(skipped))
    End Sub

    <Fact>
    Public Sub TeamImpsRejectOtherFrequenciesAndResultsWithoutPartner()
        Dim calculator As New ClassicTeamIMPCalculator(Settings)
        ' A frequency of 2 is refused outright: AddBoardResults throws ArgumentException for the
        ' whole batch.
        Dim twice = New BoardResult("1", New WeightedScore(420), 2) With {.ResultKeysToCompareTo = {"2"}}
        Assert.Throws(Of ArgumentException)(Sub() calculator.AddBoardResults({twice, Scored("2", -170, "1")}))
        ' Key 3 names 9 as its partner, but no result with key 9 was added, so AddBoardResults
        ' throws InvalidOperationException.
        Assert.Throws(Of InvalidOperationException)(Sub() calculator.AddBoardResults({Scored("3", 420, "9")}))
    End Sub

    <Fact>
    Public Sub TeamImpsCorrectASeriousError()
        Dim calculator As New ClassicTeamIMPCalculator(Settings)
        ' Entered as 170 by error instead of 420: with the error the team would lose 6 IMPs.
        Dim corrected = New BoardResult("1", New WeightedScore(420), 1, BoardResultStatus.Regular) With {
            .ResultKeysToCompareTo = {"2"}, .OriginalResult = 170, .OriginalResultWithoutError = 420}
        Dim results = {corrected, Scored("2", -420, "1")}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' CalculatedImps comes from the score that stands, 420 against -420, which is 0 IMPs.
        ' ImpCorrection holds the 6 IMPs the erroneous 170 would have lost (170 - 420 = -250), and
        ' the teammates' result gets the same -6 total.
        Assert.Equal(-6D, corrected.ImpCorrection)
        Assert.Equal(0D, corrected.CalculatedImps)
        Assert.Equal({-6D, -6D}, TotalImps(results))
    End Sub

#End Region

#Region "Butler"

    <Fact>
    Public Sub ButlerScoresAgainstTheMeanDatum()
        Dim calculator As New ClassicButlerCalculator(Settings)
        Dim results = FiveScores()
        calculator.AddBoardResults(results)

        ' Calculate takes the datum calculator as an argument; the plain one averages all five
        ' scores, 1410 / 5 = 282, and cuts that to 280, the multiple of ten nearer zero.
        calculator.Calculate(New DateScoreCalculator())

        Assert.Equal(280, calculator.DateScore)
        ' Each score is set against 280: 420 differs by 140 (4 IMPs), 450 by 170 (5), -50 by -330
        ' (-8) and 170 by -110 (-3).
        Assert.Equal({4D, 4D, 5D, -8D, -3D}, TotalImps(results))
    End Sub

    <Fact>
    Public Sub DateScoreCalculatorOptionsChangeTheDatum()
        Dim results = FiveScores()
        Assert.Equal(280, New DateScoreCalculator().Calculate(results))
        ' Rounding away from zero takes 282 up to 290 instead.
        Assert.Equal(290, New DateScoreCalculator() With {.Rounding = DateScoreRounding.AwayFromZero}.Calculate(results))
        ' Five scores have one central value, 420; with four scores the two central ones are both
        ' 420, so either pick gives 420.
        Assert.Equal(420, New DateScoreCalculator() With {.UseMedian = True}.Calculate(results))
        Assert.Equal(420, New DateScoreCalculator() With {.UseMedian = True}.Calculate(results.Take(4)))
        ' Dropping one score at each end leaves 170, 420, 420: 1010 / 3 = 336.67, cut to 330.
        ' OmitPercentage 20 gives the same datum for these five.
        Assert.Equal(330, New DateScoreCalculator() With {.OmitExtremes = 1}.Calculate(results))
        Assert.Equal(330, New DateScoreCalculator() With {.OmitPercentage = 20}.Calculate(results))
        ' Weight 0.5 is mirrored onto both ends: 1210 / 4.
        Assert.Equal(300, New DateScoreCalculator() With {.WeightDictionary = {0.5D}}.Calculate(results))
        Assert.Equal(-1, New NullDateScoreCalculator(Of String)().Calculate(results))

        ' A call with only two results leaves the settings as they were set.
        Dim omitting As New DateScoreCalculator() With {.OmitExtremes = 1}
        Dim weighing As New DateScoreCalculator() With {.WeightDictionary = {0.5D}}
        ' With only 420 and 420, both calculators give the plain mean, 420.
        Assert.Equal(420, omitting.Calculate(results.Take(2)))
        Assert.Equal(420, weighing.Calculate(results.Take(2)))
        Assert.Equal(330, omitting.Calculate(results))
        Assert.Equal(300, weighing.Calculate(results))
    End Sub

    <Fact>
    Public Sub WekoDatumHalvesTheEndsForFiveAndOmitsATenthFromSix()
        Dim five As New ClassicButlerCalculator(Settings)
        five.AddBoardResults(FiveScores())
        five.Calculate(New WEKOCapableDateScoreCalculator())
        ' With five results the ends weigh half, as with WeightDictionary 0.5 above: 1210 / 4 =
        ' 302.5, cut to 300.
        Assert.Equal(300, five.DateScore)

        Dim six As New ClassicButlerCalculator(Settings)
        six.AddBoardResults(FiveScores().Append(Scored("6", 600)))
        six.Calculate(New WEKOCapableDateScoreCalculator())
        ' 170, 420, 420 and 450 remain: 365.
        Assert.Equal(360, six.DateScore)
    End Sub

    <Fact>
    Public Sub OmitWeightedTenPercentDatumWeighsTheEnds()
        Dim calculator As New ClassicButlerCalculator(Settings)
        ' The two extra scores make seven: -50, 100, 170, 420, 420, 450 and 600, so -50 and 600
        ' are the weighted ends.
        calculator.AddBoardResults(FiveScores().Append(Scored("6", 600)).Append(Scored("7", 100)))

        calculator.Calculate(New OmitWeightedTenPercentDateScoreCalculator(Of String)())

        ' Seven results weigh the ends 0.3: 1725 / 5.6 = 308.
        Assert.Equal(300, calculator.DateScore)
    End Sub

    <Fact>
    Public Sub ButlerAdjustedResultsSeriousErrorsAndMissingDatum()
        Dim calculator As New ClassicButlerCalculator(Settings)
        Dim serious = New BoardResult("6", New WeightedScore(420), 1, BoardResultStatus.Serious_Error) With {
            .OriginalResult = -50, .OriginalResultWithoutError = 420}
        Dim assigned = {Adjusted("7", BoardResultStatus.AverageMinus), Adjusted("8", BoardResultStatus.Average), Adjusted("9", BoardResultStatus.AveragePlus)}
        ' Only the six natural scores form the datum, 1830 / 6 = 305 with the standing 420; the
        ' three assigned results stay out of it and get fixed IMPs.
        calculator.AddBoardResults(FiveScores().Append(serious).Concat(assigned).ToList())

        ' A Butler calculator throws ArgumentException when Calculate runs without a datum
        ' calculator; the next call, given one, then scores the same results.
        Assert.Throws(Of ArgumentException)(Function() calculator.Calculate())
        calculator.Calculate(New DateScoreCalculator())

        Assert.Equal({-2D, 0D, 2D}, TotalImps(assigned))
        ' The datum with 420 is 305 (300), with -50 it is 227 (220): -7 against 3 IMPs.
        Assert.Equal(-10D, serious.ImpCorrection)
        ' The correction is the IMPs at the erroneous -50 minus those at the standing 420, -7 - 3
        ' = -10. The total of this Serious_Error result is that correction alone, not 3 plus -10.
        Assert.Equal(3D, serious.CalculatedImps)
        Assert.Equal(-10D, serious.TotalImps)

        ' Through the Butler interface the serious-error correction runs as well.
        Dim throughInterface As IButlerScoreCalculation(Of String, BoardResult, BoardMatchScore) = New ClassicButlerCalculator(Settings)
        Dim again = New BoardResult("6", New WeightedScore(420), 1, BoardResultStatus.Serious_Error) With {
            .OriginalResult = -50, .OriginalResultWithoutError = 420}
        throughInterface.AddBoardResults(FiveScores().Append(again).ToList())
        throughInterface.Calculate(New DateScoreCalculator())
        Assert.Equal(-10D, again.ImpCorrection)
        Assert.Equal(-10D, again.TotalImps)
    End Sub

#End Region

#Region "Cross IMPs"

    <Fact>
    Public Sub CrossImpsCompareEachScoreWithEveryOther()
        Dim calculator As New ClassicCrossImpCalculator(Settings)
        ' Take(4) drops 170, leaving 420, 420, 450 and -50, so each score is compared with three
        ' others.
        Dim results = FiveScores().Take(4).ToArray()
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' 450: 1 + 1 + 11 = 13 over 3; 420: -1 + 0 + 10 = 9 over 3; -50: -11 - 10 - 10 over 3.
        Assert.Equal({3D, 3D, 4.33D, -10.33D}, TotalImps(results))
    End Sub

    <Fact>
    Public Sub CrossImpsForAdjustedResultsOtherDividerAndFrequency()
        Dim calculator As New ClassicCrossImpCalculator(Settings)
        Dim results = FiveScores().Take(4).Append(Adjusted("5", BoardResultStatus.AveragePlus)).ToArray()
        calculator.AddBoardResults(results)
        calculator.Calculate()
        ' The played scores keep the values they had without the AveragePlus result, still divided
        ' by 3. So the assigned result enters neither their comparisons nor their divisor; it is
        ' given 12 on its own.
        Assert.Equal({3D, 3D, 4.33D, -10.33D, 12D}, TotalImps(results))

        Dim otherDivider As New ClassicCrossImpCalculator(Settings) With {.DivideByNumberOfPlays = False}
        Dim again = FiveScores().Take(4).Append(Adjusted("5", BoardResultStatus.AveragePlus)).ToArray()
        otherDivider.AddBoardResults(again)
        otherDivider.Calculate()
        ' Divided by (4 - 1) / (5 - 1) = 0.75.
        Assert.Equal(17.33D, TotalImps(again)(2))

        ' The cross IMP calculator refuses a frequency of 2, as the team calculator does.
        Assert.Throws(Of ArgumentException)(Sub() calculator.AddBoardResults({New BoardResult("6", New WeightedScore(420), 2)}))
    End Sub

    <Fact>
    Public Sub CrossImpsCorrectASeriousError()
        Dim calculator As New ClassicCrossImpCalculator(Settings)
        Dim corrected = New BoardResult("4", New WeightedScore(-50)) With {.OriginalResult = -1000, .OriginalResultWithoutError = -50}
        Dim results = FiveScores().Take(3).Append(corrected).ToArray()
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' -1000 scores 3 × -16 over 3 plays, -50 scores -10 - 10 - 11 over 3.
        Assert.Equal(-5.67D, Math.Round(corrected.ImpCorrection, 2))
        ' The total, -16, is the standing -10.33 plus the -5.67 correction, the same as the
        ' erroneous -1000 would score.
        Assert.Equal(-16D, TotalImps(results)(3))
    End Sub

#End Region

#Region "BAM"

    Private Shared Function TeamBoards() As BoardResult()
        ' Won, tied and lost against the teammates' result at the other table.
        Return {Scored("1", 420, "2"), Scored("2", -400, "1"),
                Scored("3", 420, "4"), Scored("4", -420, "3"),
                Scored("5", 420, "6"), Scored("6", -450, "5")}
    End Function

    <Fact>
    Public Sub BamGivesTopAverageAndBottom()
        Dim calculator As New BamCalculator(Settings, 1, 0, 10)
        Dim results = TeamBoards()
        calculator.AddBoardResults(results)

        calculator.Calculate()

        ' In each team pair, 420 meets -400, -420 or -450 at the other table: a 20-point win, a
        ' tie and a 30-point loss. Both results of a pair take the same score.
        Assert.Equal({1D, 1D, 0D, 0D, -1D, -1D}, results.Select(Function(r) r.TotalBamScore))

        ' Changing BamTop and BamBottom and calling Calculate again rescores the results already
        ' added, without adding them a second time; a win, a tie and a loss now give 2, 1 and 0.
        calculator.BamTop = 2
        calculator.BamBottom = 0
        calculator.Calculate()
        Assert.Equal({2D, 2D, 1D, 1D, 0D, 0D}, results.Select(Function(r) r.TotalBamScore))
    End Sub

    <Fact>
    Public Sub PattonBamAlsoScoresTeamImps()
        Dim calculator As New BamCalculatorBase(Of String, BoardResult, BoardMatchScore)(Settings, 1, 0, True, 10)
        Dim results = TeamBoards()
        ' Besides the partner keys set by Scored, each even-indexed result is linked directly to
        ' the next one through AddResultToCompareTo.
        For i = 0 To results.Length - 1 Step 2
            results(i).AddResultToCompareTo(results(i + 1))
        Next
        calculator.AddBoardResults(results)

        calculator.Calculate()

        Assert.Equal({1D, 1D, 0D, 0D, -1D, -1D}, results.Select(Function(r) r.TotalBamScore))
        ' The Patton calculator also writes team IMPs: 20 points is 1 IMP, a tie is 0 and 30
        ' points against is -1, matching the BAM scores here.
        Assert.Equal({1D, 1D, 0D, 0D, -1D, -1D}, TotalImps(results))
    End Sub

#End Region

End Class
