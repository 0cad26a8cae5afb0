Module Program

    Sub Main()
        ' Board 1 of a pairs event: three pairs made 4 spades, one went down.
        Dim results = {420, 420, 450, -50}.Select(Function(score, i) New BoardResult($"pair {i + 1}", New WeightedScore(score))).ToArray()
        Dim matchpoints As New ClassicNeubergMPCalculator()
        matchpoints.AddBoardResults(results)
        matchpoints.Calculate()
        For Each result In results
            Console.WriteLine($"{result.BoardKey}: {result.Meanscore,4} scores {result.TotalMatchpoints} matchpoints of 6")
        Next

        ' The same board in a team match: the home team made 620, its teammates let the opponents make 170.
        Dim home As New BoardResult("home", New WeightedScore(620)) With {.ResultKeysToCompareTo = {"away"}}
        Dim away As New BoardResult("away", New WeightedScore(-170)) With {.ResultKeysToCompareTo = {"home"}}
        Dim imps As New ClassicTeamIMPCalculator(DefaultImpScoreCalculationSettings.Instance)
        imps.AddBoardResults({home, away})
        imps.Calculate()
        Console.WriteLine($"team IMPs: {home.TotalImps}")

        ' Had that been the margin of a 16-board match:
        Dim vps As New ContinuousVictorypointsCalculator()
        Console.WriteLine($"victory points over 16 boards: {vps.ConvertImpToVp(16, home.TotalImps)} - {vps.ConvertImpToVp(16, -home.TotalImps)}")
    End Sub

End Module
