Imports BellaLin.Bridge.Net5.Domain
Imports BellaLin.Bridge.Net5.ScoreCalculation.Extensions

Public Class TeamResultTests

    <Fact>
    Public Sub TeamResultAddsScoresToTheSideTheirSignPoints()
        ' A negative score goes to the other side as its absolute value, so (10, 0) plus −4
        ' becomes (10, 4), with surplus 10 − 4 = 6.
        Dim result = New TeamResult(10, 0).AddScore(-4D)
        Assert.Equal(New TeamResult(10, 4), result)
        Assert.Equal(6D, result.Surplus)

        ' AddScore returns the same instance, so the chain changes result. (10, 4) + (3, 2) = (13,
        ' 6), and the correction of −1 on the first side then gives (12, 6).
        result.AddScore(New TeamResult(3, 2)).AddScore(New TeamResultCorrection(-1, 0))
        Assert.Equal(New TeamResult(12, 6), result)
        ' The constructor applies the same rule: the −5 moves to the second side, 3 + 5 = 8.
        Assert.Equal(New TeamResult(0, 8), New TeamResult(-5, 3))
    End Sub

    <Fact>
    Public Sub TeamResultSwapsSetsAndReadsByPosition()
        Dim result As New TeamResult(30, 12)
        ' GetSwappedResult returns a new value and leaves result as it was; only SwapResult swaps
        ' in place.
        Dim swapped = result.GetSwappedResult()
        Assert.True(swapped = New TeamResult(12, 30))
        Assert.True(result.IsReciprocalWith(swapped))
        Assert.True(result <> swapped)

        result.SwapResult()
        Assert.Equal(swapped, result)
        ' After the swap the surplus is 12 − 30 = −18.
        Assert.Equal(-18D, result.Surplus)

        result.SetScore(New TeamResult(7, 2))
        Assert.Equal(7D, result.GetScoreForTeam(TeamsMatchPosition.Home))
        Assert.Equal(2D, result.GetScoreForTeam(TeamsMatchPosition.Out))
        ' Bye reads the first side, as Home does, and the opponent of Out is Home.
        Assert.Equal(7D, result.GetScoreForTeam(TeamsMatchPosition.Bye))
        Assert.Equal(7D, result.GetScoreForOpponent(TeamsMatchPosition.Out))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() result.GetScoreForOpponent(TeamsMatchPosition.NotSet))

        Assert.Equal(TeamsMatchPosition.Out, Opposite(TeamsMatchPosition.Home))
        Assert.Equal(TeamsMatchPosition.Home, Opposite(TeamsMatchPosition.Out))
        Assert.Equal(TeamsMatchPosition.Bye, Opposite(TeamsMatchPosition.Bye))
        ' A position outside Home, Out and Bye is rejected, just as NotSet is for
        ' GetScoreForOpponent.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Opposite(CType(9, TeamsMatchPosition)))
    End Sub

    <Theory>
    <InlineData(4, Denomination.Spades, 10, Doubling.Undoubled, False, 420)>
    <InlineData(3, Denomination.NoTrump, 10, Doubling.Undoubled, True, 630)>
    <InlineData(2, Denomination.Clubs, 10, Doubling.Undoubled, False, 130)>
    <InlineData(6, Denomination.Diamonds, 12, Doubling.Undoubled, True, 1370)>
    <InlineData(7, Denomination.NoTrump, 13, Doubling.Undoubled, True, 2220)>
    <InlineData(2, Denomination.Spades, 8, Doubling.Doubled, False, 470)>
    <InlineData(4, Denomination.Spades, 11, Doubling.Doubled, True, 990)>
    <InlineData(1, Denomination.Clubs, 7, Doubling.Redoubled, False, 230)>
    <InlineData(3, Denomination.NoTrump, 7, Doubling.Undoubled, True, -200)>
    <InlineData(4, Denomination.Hearts, 7, Doubling.Doubled, False, -500)>
    <InlineData(4, Denomination.Hearts, 7, Doubling.Doubled, True, -800)>
    <InlineData(4, Denomination.Spades, 5, Doubling.Doubled, False, -1100)>
    <InlineData(1, Denomination.NoTrump, 6, Doubling.Redoubled, True, -400)>
    Public Sub WeightedScoreFromAContractHasTheDuplicateScore(level As Integer, denomination As Denomination, tricks As Integer,
                                                             doubling As Doubling, vulnerable As Boolean, expected As Integer)
        ' Standard duplicate scoring applies. For example, 2 spades doubled making 8 tricks not
        ' vulnerable gives 2 × 30 × 2 = 120 trick points, which reach game, so 120 + 300 + 50 for
        ' making a doubled contract = 470.
        Dim contract As New BridgeContract(level, denomination, tricks, doubling, vulnerable)

        Dim score As New WeightedScore(contract)

        Assert.Equal(expected, score.PointScore)
        ' The score holds its own contract object, and a clone carries the tricks over.
        Assert.NotSame(contract, score.Contract)
        Assert.Equal(tricks, score.Clone().Contract.Tricks)
    End Sub

End Class
