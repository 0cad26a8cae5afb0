Public Class MatchpointTests

    Private Shared Function Result(key As String, score As Integer, Optional frequency As Integer = 1) As BoardResult
        Return New BoardResult(key, New WeightedScore(score), frequency)
    End Function

    <Fact>
    Public Sub NeubergScoresFourResultsOnOneBoard()
        Dim calculator As New ClassicNeubergMPCalculator()
        Dim results = {Result("1", 420), Result("2", 420), Result("3", 450), Result("4", -50)}
        calculator.AddBoardResults(results)

        calculator.Calculate()

        Assert.Equal({3D, 3D, 6D, 0D}, results.Select(Function(r) r.TotalMatchpoints))
    End Sub

End Class
