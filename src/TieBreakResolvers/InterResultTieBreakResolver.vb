' Breaks ties using only the matches the tied teams played against each other. Resolve first
' zeroes head-to-head points and saldo on every entry. For each rank shared by two or three teams,
' it then sums points over the games within that group, and sums match saldo too when every mutual
' result exists. Finally it runs the points resolver and then the saldo resolver over all entries.
' The result is cached so IsResolutionComplete can tell whether every rank is now distinct.
Imports BellaLin.Framework.Net5.Extensions

Namespace TieBreakResolvers

Public Class InterResultTieBreakResolver
    Implements ITieBreakResolution

    Private _allMatchResults As Dictionary(Of Long, MatchResults)
    ''' <summary>
    ''' Replaced by each resolver's output during Resolve, so it ends up holding the final ranks.
    ''' </summary>
    Protected _results As Dictionary(Of Long, TiebreakResolutionCriteria)
    ''' <summary>
    ''' Stays Nothing until Resolve runs, which keeps IsResolutionComplete False before then.
    ''' </summary>
    Dim _resolution As Dictionary(Of Long, TiebreakResolutionCriteria)

    Public Sub New(results As Dictionary(Of Long, TiebreakResolutionCriteria), allMatchResults As Dictionary(Of Long, MatchResults))
        _allMatchResults = allMatchResults
        _results = results
    End Sub

    Public Function AnythingResolved() As Boolean Implements ITieBreakResolution.AnythingResolved
        Return False
    End Function

    Public Function IsResolutionComplete() As Boolean Implements ITieBreakResolution.IsResolutionComplete
        If _resolution Is Nothing Then Return False

        ' Complete once no two entries share a rank.
        Return AllValuesAreDifferent(_resolution.Values.Select(Function(v) v.Rank).ToList())
    End Function

    Public Function Resolve() As Dictionary(Of Long, TiebreakResolutionCriteria) Implements ITieBreakResolution.Resolve
        _resolution = ProcessResultsToObtainResolution()
        Return _resolution
    End Function

    Private Function ProcessResultsToObtainResolution() As Dictionary(Of Long, TiebreakResolutionCriteria)

        ' Ranks held by two or three entries; e.g. ranks 1,2,2,4,4,4,4 yield only 2, since ties of
        ' four or more get no head-to-head totals.
        Dim sharedRanks = _results.Select(Function(r) r.Value.Rank).
            Where(Function(rank) _results.Select(Function(r) r.Value.Rank).Count(Function(v) v = rank) > 1).ToList().
            Where(Function(rank) _results.Select(Function(r) r.Value.Rank).Count(Function(v) v = rank) < 4).Distinct().ToList()

        ' Zeroing matters: += on a Nothing Decimal? stays Nothing, totals from an earlier Resolve
        ' would otherwise accumulate, and the resolvers below throw on any entry left without a
        ' value.
        ResetMatchResultsPoints()
        ResetMatchSaldoTotals()

        For Each sharedRank In sharedRanks
            Dim playerIds = _results.Where(Function(r) r.Value.Rank = sharedRank).Select(Function(r) r.Key).ToList()
            ' Groups whose pairs met too often are skipped and keep zero totals.
            If TooMuchMatchesPlayed(playerIds) Then Continue For

            Dim allResultsPresent = AllMatchResultsPresent(playerIds)

            ' A group is scored only if all mutual results exist, or one team beat all the others,
            ' or one team lost to all of them.
            If Not AllMatchResultsPresent(playerIds) AndAlso
                     Not AllMatchesWonTeamPresent(playerIds) AndAlso
                     Not AllMatchesLostTeamPresent(playerIds) Then
                Continue For
            End If

            For Each playerId In playerIds
                Dim playerResults = _allMatchResults(playerId)
                Dim playerResultTiebreakCriteria = _results(playerId)

                For Each opponentId In playerIds
                    If playerId = opponentId Then Continue For 'exclude self-comparing

                    ' Taken from this team's own entry for the opponent; a missing entry counts as
                    ' NotPlayed, worth 1 like a tie.
                    Dim matchOutcome As MatchOutcome
                    If playerResults.MatchResults.ContainsKey(opponentId) Then
                        matchOutcome = playerResults.MatchResults(opponentId).MatchOutcome
                    Else
                        matchOutcome = MatchOutcome.NotPlayed
                    End If

                    ' E.g. in a trio where A beat B and tied C, A gains 2 + 1 = 3.
                    playerResultTiebreakCriteria.MatchResultsPoints += Points(matchOutcome)

                    ' Saldo is summed only when every pairing has a result, so the lookup on the
                    ' next line cannot miss.
                    If Not allResultsPresent Then Continue For

                    playerResultTiebreakCriteria.MatchSaldoTotal += playerResults.MatchResults(opponentId).MatchSaldo

                Next

            Next
        Next

        ' Points decide first; the saldo resolver then works on the ranks the points step
        ' returned.
        Dim pointsResolver As ITieBreakResolution = New MatchresultpointsTieBreakResolver(_results)
        _results = pointsResolver.Resolve()

        Dim saldoResolver As ITieBreakResolution = New MatchSaldoTotalTieBreakResolver(_results)
        _results = saldoResolver.Resolve()

        Return _results
    End Function


    Private Function AllValuesAreDifferent(ranks As IEnumerable(Of Integer)) As Boolean
        Return ranks.AllValuesAreDifferent()
    End Function

    ''' <summary>
    ''' Win 2, tie 1, loss 0, and an unplayed meeting also scores 1; any other enum value throws
    ''' ArgumentException.
    ''' </summary>
    Private Function Points(matchOutcome As MatchOutcome) As Decimal
        Select Case matchOutcome
            Case MatchOutcome.Loss
                Return 0
            Case MatchOutcome.Tie
                Return 1
            Case MatchOutcome.Win
                Return 2
            Case MatchOutcome.NotPlayed
                Return 1
            Case Else
                Throw New ArgumentException(String.Format("Invalid enum value for matchOutCome {0}", CStr(matchOutcome)))
        End Select
    End Function

    ''' <summary>
    ''' True when every ordered pair has an entry in the first team's results; a team whose SafeGet
    ''' yields Nothing fails it, and fewer than two ids give True.
    ''' </summary>
    Private Function AllMatchResultsPresent(ids As IEnumerable(Of Long)) As Boolean
        For Each id1 In ids
            For Each id2 In ids
                If id1 <> id2 Then
                    Dim player1Results = _allMatchResults.SafeGet(id1)
                    If player1Results Is Nothing Then Return False

                    If Not player1Results.MatchResults.ContainsKey(id2) Then Return False

                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Pairs without a recorded result are ignored; e.g. two teams that met three times, or any
    ''' pair in a larger group that met twice, make the group unusable.
    ''' </summary>
    Private Function TooMuchMatchesPlayed(ids As IEnumerable(Of Long)) As Boolean
        For Each id1 In ids
            For Each id2 In ids
                If id1 <> id2 Then
                    Dim player1Results = _allMatchResults.SafeGet(id1)
                    If player1Results Is Nothing Then Continue For

                    Dim player1Result = player1Results.MatchResults.SafeGet(id2)
                    If player1Result Is Nothing Then Continue For

                    If ids.Count() <= 2 AndAlso player1Result.NumberOfMatches > 2 Then Return True
                    If ids.Count >= 3 AndAlso player1Result.NumberOfMatches > 1 Then Return True
                End If
            Next
        Next
        Return False
    End Function

    Private Function AllMatchesWonTeamPresent(ids As IEnumerable(Of Long)) As Boolean
        Return AllSameResultTeamPresent(ids, MatchOutcome.Win)
    End Function

    Private Function AllMatchesLostTeamPresent(ids As IEnumerable(Of Long)) As Boolean
        Return AllSameResultTeamPresent(ids, MatchOutcome.Loss)
    End Function

    ''' <summary>
    ''' True when some team's outcome against every other member equals outcome, stopping at the
    ''' first such team. Reaching a team with no results gives False, and an empty list also gives
    ''' False because allMatches keeps its default.
    ''' </summary>
    Private Function AllSameResultTeamPresent(ids As IEnumerable(Of Long), outcome As MatchOutcome) As Boolean
        Dim allMatches As Boolean
        For Each id1 In ids
            allMatches = True
            For Each id2 In ids
                If id1 <> id2 Then
                    Dim player1Results = _allMatchResults.SafeGet(id1)
                    If player1Results Is Nothing Then Return False

                    If Not player1Results.MatchResults.ContainsKey(id2) Then
                        allMatches = False
                        Exit For
                    End If
                    If player1Results.MatchResults(id2).MatchOutcome <> outcome Then
                        allMatches = False
                        Exit For
                    End If
                End If
            Next
            If allMatches Then Exit For
        Next
        Return allMatches
    End Function

    Private Sub ResetMatchResultsPoints()
        For Each item In _results.Values
            item.MatchResultsPoints = 0
        Next
    End Sub

    Private Sub ResetMatchSaldoTotals()
        For Each item In _results.Values
            item.MatchSaldoTotal = 0
        Next
    End Sub

End Class
End Namespace
