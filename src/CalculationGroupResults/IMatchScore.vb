Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Framework.Ranking

Namespace CalculationGroupResults

    ''' <summary>
    ''' Interface for a class that collect the number of Matchpoints for a pair/team for an aggregate
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IMatchScore(Of TParticipant As {IRankable(Of Decimal), IEquatable(Of TParticipant)})

        Property MatchScore As Decimal?
        Property SpecialScore As BoardResultStatus
        Property Scoremethod As Global.Interfaces.SingleScoreMethod
        Property Participant As TParticipant

        ''' <summary>
        ''' The <see cref="BoardResultStatus"/> not equal to 'normal' represent an automatic achieved Matchpointscore.
        ''' 
        ''' Default handling is to use the average score of the board:
        ''' - If participant has No Lead: calculate the average of all cooperating results
        ''' - If participant has the lead: The highest result is the average reached by the team not having the lead
        ''' 
        ''' It is possible to use a non-standard matchpointscore. This will represent this situation
        ''' </summary>
        ''' <param name="specialScore"></param>
        ''' <param name="matchScore"></param>
        ''' <remarks></remarks>
        Sub SetSpecialScore(specialScore As BoardResultStatus, matchScore As Decimal)

        ''' <summary>
        ''' True is a special scorevalue has been set
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function HasSpecialScore() As Boolean
    End Interface

End Namespace
