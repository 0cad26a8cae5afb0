Namespace TieBreakResolvers
    ''' <summary>
    ''' All possible out come for a team or pair
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum MatchOutcome
        ''' <summary>
        ''' NotSet is 0, the default outcome. Win, Tie and Loss follow as 1 to 3, so NotPlayed at 4
        ''' continues the sequence.
        ''' </summary>
        NotSet
        Win
        Tie
        Loss

        ''' <summary>
        ''' Not played -> no opponent. Do not include into average calculation(!!)
        ''' </summary>
        ''' <remarks></remarks>
        NotPlayed = 4 ' use standard bye value
    End Enum

    Public Interface ITieBreakResolution

        ''' <summary>
        ''' Resolve the outcome of a match; Win, Tie or Loss. Only by tiebreak check
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Resolve() As Dictionary(Of Long, TiebreakResolutionCriteria)

        Function IsResolutionComplete() As Boolean

        Function AnythingResolved() As Boolean

    End Interface
End Namespace
