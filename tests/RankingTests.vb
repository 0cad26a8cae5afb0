Imports BellaLin.Bridge.Net5.ScoreCalculation.CalculationGroupResults
Imports BellaLin.Bridge.Net5.ScoreCalculation.TieBreakResolvers
Imports BellaLin.Framework.Ranking

Public Class RankingTests

    ''' <summary>
    ''' Copies the team value into Resistance, MatchResultsPoints and MatchSaldoTotal as well as
    ''' MatchScoreForTeam, so each single-value resolver sees the same number and one table serves
    ''' them all; called with only a rank, every value is Nothing.
    ''' </summary>
    Private Shared Function Criteria(rank As Integer, Optional forTeam As Decimal? = Nothing, Optional forOpponent As Decimal? = Nothing) As TiebreakResolutionCriteria
        Return New TiebreakResolutionCriteria With {.Rank = rank, .MatchScoreForTeam = forTeam, .MatchScoreForOpponent = forOpponent,
                                                    .Resistance = forTeam, .MatchResultsPoints = forTeam, .MatchSaldoTotal = forTeam}
    End Function

    ''' <summary>
    ''' Orders by team key so the rank array lines up with the ids in each test.
    ''' </summary>
    Private Shared Function Ranks(results As Dictionary(Of Long, TiebreakResolutionCriteria)) As Integer()
        Return results.OrderBy(Function(r) r.Key).Select(Function(r) r.Value.Rank).ToArray()
    End Function

#Region "Decimal value resolvers"

    <Fact>
    Public Sub ImpQuotientBreaksTiesByQuotient()
        ' Quotients are 60 / 40 = 1.5, 50 / 50 = 1 and 30 / 20 = 1.5, and team 4 sits alone at
        ' rank 4 with an opponent score of 0.
        Dim results As New Dictionary(Of Long, TiebreakResolutionCriteria) From {
            {1, Criteria(1, 60, 40)}, {2, Criteria(1, 50, 50)}, {3, Criteria(1, 30, 20)}, {4, Criteria(4, 10, 0)}}
        Dim resolver As New ImpQuotientTieBreakResolver(results)
        Assert.False(resolver.IsResolutionComplete())

        resolver.Resolve()

        ' Teams 1 and 3 keep rank 1 on equal quotients, so team 2 drops to 3 rather than 2. That
        ' remaining tie is why resolution stays incomplete even though something was resolved.
        Assert.Equal({1, 3, 1, 4}, Ranks(results))
        Assert.True(results(1).HasSharedRank AndAlso results(3).HasSharedRank)
        Assert.False(results(2).HasSharedRank)
        ' A zero opponent score gives the largest decimal as the compare value rather than a
        ' division error.
        Assert.Equal(Decimal.MaxValue, results(4).CompareValue)
        Assert.True(resolver.AnythingResolved())
        Assert.False(resolver.IsResolutionComplete())
    End Sub

    <Fact>
    Public Sub EachDecimalResolverRanksByItsOwnValueAndNeedsIt()
        Dim makers As New List(Of Func(Of Dictionary(Of Long, TiebreakResolutionCriteria), ITieBreakResolution)) From {
            Function(r) New ImpSaldoTieBreakResolver(r), Function(r) New ResistanceTieBreakResolver(r),
            Function(r) New MatchSaldoTotalTieBreakResolver(r), Function(r) New MatchresultpointsTieBreakResolver(r)}
        ' Each resolver gets a fresh table because Resolve writes the new ranks into the criteria
        ' objects it was given.
        For Each make In makers
            ' Saldo 5 - 0 beats 4 - 2; the other resolvers compare 5 with 4.
            Dim results As New Dictionary(Of Long, TiebreakResolutionCriteria) From {{0, Criteria(1, 9, 0)}, {1, Criteria(2, 4, 2)}, {2, Criteria(2, 5, 0)}}
            Dim resolver = make(results)
            resolver.Resolve()
            ' Team 0 holds rank 1 alone. The tie at rank 2 splits with team 2 (5) above team 1 (4,
            ' or saldo 2), leaving nothing shared.
            Assert.Equal({1, 3, 2}, Ranks(results))
            Assert.True(resolver.IsResolutionComplete())

            Dim missing As New Dictionary(Of Long, TiebreakResolutionCriteria) From {{1, Criteria(1)}}
            ' Values left Nothing are rejected when the resolver is built, before Resolve runs.
            Assert.Throws(Of ArgumentException)(Function() make(missing))
        Next
        ' The quotient resolver rejects a row without scores in the same way.
        Assert.Throws(Of ArgumentException)(Function() New ImpQuotientTieBreakResolver(New Dictionary(Of Long, TiebreakResolutionCriteria) From {{1, Criteria(1)}}))
    End Sub

#End Region

#Region "Inter results"

    ''' <summary>
    ''' Builds one head-to-head record: outcome, saldo from the team's own side, and how many
    ''' matches it covers.
    ''' </summary>
    Private Shared Function Played(outcome As MatchOutcome, saldo As Decimal, Optional matches As Integer = 1) As InterMatchesResult
        Return New InterMatchesResult With {.MatchOutcome = outcome, .MatchSaldo = saldo, .NumberOfMatches = matches}
    End Function

    ''' <summary>
    ''' Keys each record by opponent id; called with no arguments it gives a team an empty set of
    ''' results.
    ''' </summary>
    Private Shared Function Against(ParamArray results As (Opponent As Long, Result As InterMatchesResult)()) As MatchResults
        Return New MatchResults With {.MatchResults = results.ToDictionary(Function(r) r.Opponent, Function(r) r.Result)}
    End Function

    <Fact>
    Public Sub InterResultsBreakATieOfThreeByPointsThenATieOfTwoBySaldo()
        Dim results As New Dictionary(Of Long, TiebreakResolutionCriteria) From {
            {1, Criteria(1)}, {2, Criteria(1)}, {3, Criteria(1)}, {4, Criteria(4)}, {5, Criteria(4)}}
        ' Among teams 1 to 3, team 1 has a win and a tie, team 2 a win and a loss, and team 3 a
        ' tie and a loss. Teams 4 and 5 tied both meetings, so only the saldo, 7 for team 5,
        ' separates them.
        Dim matches As New Dictionary(Of Long, MatchResults) From {
            {1, Against((2, Played(MatchOutcome.Win, 10)), (3, Played(MatchOutcome.Tie, 0)))},
            {2, Against((1, Played(MatchOutcome.Loss, -10)), (3, Played(MatchOutcome.Win, 5)))},
            {3, Against((1, Played(MatchOutcome.Tie, 0)), (2, Played(MatchOutcome.Loss, -5)))},
            {4, Against((5, Played(MatchOutcome.Tie, -7, 2)))},
            {5, Against((4, Played(MatchOutcome.Tie, 7, 2)))}}
        Dim resolver As New InterResultTieBreakResolver(results, matches)

        resolver.Resolve()

        ' The three-way group orders 1, 2, 3 on outcomes, and team 5 takes rank 4 over team 4 on
        ' saldo.
        Assert.Equal({1, 2, 3, 5, 4}, Ranks(results))
        Assert.True(resolver.IsResolutionComplete())
        Assert.False(resolver.AnythingResolved())
    End Sub

    <Fact>
    Public Sub InterResultsLeaveGroupsThatMetTooOftenOrLackResults()
        Dim results As New Dictionary(Of Long, TiebreakResolutionCriteria) From {
            {1, Criteria(1)}, {2, Criteria(1)}, {3, Criteria(3)}, {4, Criteria(3)}, {5, Criteria(3)}}
        ' Teams 1 and 2 have one record covering three matches. Team 5 has no results, so the
        ' group of 3 to 5 lacks meetings even though 3 beat 4.
        Dim matches As New Dictionary(Of Long, MatchResults) From {
            {1, Against((2, Played(MatchOutcome.Win, 10, 3)))},
            {2, Against((1, Played(MatchOutcome.Loss, -10, 3)))},
            {3, Against((4, Played(MatchOutcome.Win, 10)))},
            {4, Against((3, Played(MatchOutcome.Loss, -10)))},
            {5, Against()}}

        Call New InterResultTieBreakResolver(results, matches).Resolve()

        ' Both groups come back with their ranks unchanged.
        Assert.Equal({1, 1, 3, 3, 3}, Ranks(results))

        ' With NotSet outcomes the resolver throws. The lambda covers both construction and
        ' Resolve, so the test does not fix which step raises it.
        matches(1).MatchResults(2) = Played(MatchOutcome.NotSet, 0)
        matches(2).MatchResults(1) = Played(MatchOutcome.NotSet, 0)
        Assert.Throws(Of ArgumentException)(Function() New InterResultTieBreakResolver(results, matches).Resolve())
    End Sub

#End Region

#Region "Calculation groups"

    ''' <summary>
    ''' A minimal rankable item: the calculators write RankableProperty and Rank onto it. Equality
    ''' and hashing both use Name only, so two instances with one name count as the same team.
    ''' </summary>
    Private Class Team
        Implements IRankable(Of Decimal), IEquatable(Of Team)

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
        Public Property RankableProperty As Decimal Implements IRankable(Of Decimal).RankableProperty
        Public Property Rank As Integer Implements IRankable(Of Decimal).Rank

        Public Overloads Function Equals(other As Team) As Boolean Implements IEquatable(Of Team).Equals
            Return other IsNot Nothing AndAlso other.Name = Name
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Name.GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' Wraps each score and status pair as a match score for the team; a Nothing score goes with a
    ''' non-normal status.
    ''' </summary>
    Private Shared Function Scores(team As Team, ParamArray values As (Score As Decimal?, Status As BoardResultStatus)()) As IEnumerable(Of IMatchScore(Of Team))
        Return values.Select(Function(v) New CalculationGroupMatchScore(Of Team)(team, v.Score, v.Status))
    End Function

    <Fact>
    Public Sub MatchpointGroupRanksByPercentageOfTheTop()
        Dim a As New Team("A"), b As New Team("B"), c As New Team("C"), outside As New Team("D")
        Dim results = Scores(a, (7, BoardResultStatus.Normal), (8, BoardResultStatus.Normal), (Nothing, BoardResultStatus.AvgPlus)).
            Concat(Scores(b, (4, BoardResultStatus.Normal), (5, BoardResultStatus.Normal), (Nothing, BoardResultStatus.Avg))).
            Concat(Scores(c, (2, BoardResultStatus.Normal), (3, BoardResultStatus.Normal), (Nothing, BoardResultStatus.AvgMin))).
            Concat(Scores(outside, (9, BoardResultStatus.Normal))).ToList()
        ' Participants are passed out of rank order, and 10 is the top per board, so three boards
        ' give a maximum of 30.
        Dim calculator As New MatchpointCalculationGroupCalculator(Of Team)({c, b, a}, results, 10)

        calculator.Calculate()

        ' A: 7 + 8 + 7.5 of 30; B: 4 + 5 + 5; C: 2 + 3 + 2.5. D is not among the participants.
        Assert.Equal({75D, 46.6667D, 25D, 90D}, {a, b, c, outside}.Select(Function(t) t.RankableProperty))
        ' D still gets 9 of 10 = 90 written, yet keeps rank 0, and the participant count stays at
        ' three.
        Assert.Equal({1, 2, 3, 0}, {a, b, c, outside}.Select(Function(t) t.Rank))
        Assert.Equal(3, calculator.Participants.Count)
    End Sub

    <Fact>
    Public Sub ImpGroupSumsScoresWithTheAverageValues()
        Dim a As New Team("A"), b As New Team("B"), c As New Team("C")
        Dim results = Scores(a, (12, BoardResultStatus.Normal), (Nothing, BoardResultStatus.AVMIN)).
            Concat(Scores(b, (-4, BoardResultStatus.Normal), (Nothing, BoardResultStatus.AvPlus))).
            Concat(Scores(c, (-2, BoardResultStatus.Normal), (20, BoardResultStatus.AVG))).ToList()
        ' The assertions agree with the last three arguments being the values added for AVMIN, AVG
        ' and AvPlus: A 12 − 3 = 9, B −4 + 3 = −1 and C −2 + 0 = −2. The 20 given with AVG is not
        ' counted.
        Dim calculator As New ImpCalculationGroupCalculator(Of Team)({a, b, c}, results, -3, 0, 3)

        calculator.Calculate()

        Assert.Equal({9D, -1D, -2D}, {a, b, c}.Select(Function(t) t.RankableProperty))
        Assert.Equal({1, 2, 3}, {a, b, c}.Select(Function(t) t.Rank))
    End Sub

#End Region

End Class
