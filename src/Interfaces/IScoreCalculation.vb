Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Namespace Interfaces

#Region "Enums"
    ''' <summary>
    ''' dirctions for scoring (NS or EW)
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Directions
        ''' <summary>
        ''' NS is 0 and therefore the default value of Directions.
        ''' </summary>
        NS
        EW
    End Enum

    ''' <summary>
    '''  Add a weight to the additional Date score of 1 pointscore weighing lower/higher
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DateScoreOptions
        ''' <summary>
        ''' Just add the calculated datescore
        ''' </summary>
        ''' <remarks></remarks>
        Include

        ''' <summary>
        ''' Use the calculated datevalue as percentage of a full score
        ''' </summary>
        ''' <remarks></remarks>
        Percentage

        ''' <summary>
        ''' Omit the Datescore
        ''' </summary>
        ''' <remarks></remarks>
        Omit
    End Enum

    ''' <summary>
    ''' Add option for checking calculation to see if the total board score is divisible by 2
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DateScoreRounding
        ''' <summary>
        ''' NotSet is 0, so an unset rounding option means neither ToZero nor AwayFromZero.
        ''' </summary>
        NotSet

        ''' <summary>
        ''' Round to zero when rounding is needed
        ''' </summary>
        ''' <remarks></remarks>
        ToZero

        ''' <summary>
        ''' Round away from zeero when rounding is needed
        ''' </summary>
        ''' <remarks></remarks>
        AwayFromZero
    End Enum

    ''' <summary>
    ''' Position of a team in a match
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum TeamsMatchPosition
        ''' <summary>
        ''' NotSet is 0, the default for an unassigned position.
        ''' </summary>
        NotSet
        Home
        Out
        Bye
    End Enum

    ''' <summary>
    ''' The state of a board result. Aliases name the same value: an ordinary played result, the
    ''' three adjusted scores, a serious error and a board not played each go by several names.
    ''' Default is 0, a status that was never set.
    ''' </summary>
    Public Enum BoardResultStatus
        [Default]
        Normal
        Regular = Normal
        Registered = Normal
        Played = Normal
        Average
        Avg = Average
        R = Average
        AveragePlus
        AvgPlus = AveragePlus
        AvPlus = AveragePlus
        P = AveragePlus
        AverageMinus
        AvgMin = AverageMinus
        AVMIN = AverageMinus
        A = AverageMinus
        Serious_Error
        Q = Serious_Error
        Not_Played
        O = Not_Played
        F
        L
        D
        RoundSkipped
    End Enum

    ''' <summary>
    ''' Direction of a result: None, or Direct for a result scored head to head.
    ''' </summary>
    Public Enum PairDirection
        None
        Direct
    End Enum

#End Region

#Region "BoardResult Interfaces"

    ''' <summary>
    ''' One participant's result on one board. It holds matchpoint, IMP and BAM figures side by
    ''' side, each as a Calculated, Correction and Total value.
    ''' </summary>
    Public Interface IBoardResult(Of TContestant)

        ''' <summary>
        ''' MatchScoreMethod Defines the basic score and sets the resolution of the decimals
        ''' 
        ''' Common values for calculatedMatchScore
        ''' - $ -> scale integer, precision = 2, Example 12.45 = 1245
        ''' - IMPS -> scale 0: Example +7 is stored as 7, -8 as -8
        ''' - BAM -> scale 0: 1 .. 100
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property CalculatedMatchScore As Decimal

        ''' <summary>
        ''' Calculated Matchpoints
        ''' 
        ''' Common value for calculatedMatchpoints
        ''' - 0 .. ScoresToCompareTo.count + 1
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property CalculatedMatchpoints As Decimal

        ''' <summary>
        ''' Total Matchpoints, including all weigth factors and/or corrections
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property TotalMatchpoints As Decimal

        ''' <summary>
        ''' Percentage of ScoresToCompareTo.count + 1
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property MatchpointCorrection As Decimal

        ''' <summary>
        ''' Imps calculated using Score and Datescore
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Positive Imps difference in favour of the pair, negative to the detriment</remarks>
        Property CalculatedImps As Decimal

        ''' <summary>
        ''' Calculated Imps with including the score corrections/multiply
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property TotalImps As Decimal

        ''' <summary>
        ''' Correcttion Imps
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Positive imps difference in favour of the pair, negative to the detriment</remarks>
        Property ImpCorrection As Decimal

        Property NumberOfComparableResults As Integer

        Property HasTemporaryAssignedResult As Boolean

        ''' <summary>
        ''' The originally enterd score that was adjusted as result of an error correction
        ''' </summary>
        ''' <value></value>
        ''' <remarks>Nullable: if <c>Nothing</c> the result has not been adjusted. If a value is there, the result has benn error corrected </remarks>
        Property OriginalResult As Integer?

        ''' <summary>
        ''' This always holds an Integer, so use OriginalResult to tell whether the result was
        ''' adjusted.
        ''' </summary>
        Property OriginalResultWithoutError As Integer

        ''' <summary>
        ''' Action that represents (S, U, PP or DP played against another team etc.)
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property Status As BoardResultStatus

        ''' <summary>
        ''' Read-only here; change it through SetScoreMethod.
        ''' </summary>
        ReadOnly Property ScoreMethod As ScoreMethodFlags

        ''' <summary>
        ''' SingleScoreMethod is resolved from the global Interfaces namespace, not from
        ''' ScoreCalculation.Interfaces.
        ''' </summary>
        Sub SetScoreMethod(scoreMethod As Global.Interfaces.SingleScoreMethod)

        ''' <summary>
        ''' True if matchpoints, imps or bam has been calculated
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property HasBeenProcessed As Boolean

        ''' <summary>
        ''' A result has a natural score if the status is normal (- HasResult)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property HasNaturalScore As Boolean

        ''' <summary>
        ''' Bridgeresult has a score
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property HasResult As Boolean

        ''' <summary>
        ''' Linked Participant
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Participant As TContestant

        ''' <summary>
        ''' Factor that reflect to direction of the result (NS or EW, Home or Out etc.)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Direction As PairDirection

        ''' <summary>
        ''' Average score for NS and EW
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Meanscore As Decimal

        ''' <summary>
        ''' BAM follows the same Calculated, Total and Correction pattern as matchpoints and imps.
        ''' </summary>
        Property CalculatedBamScore As Decimal

        Property TotalBamScore As Decimal

        Property BamCorrection As Decimal

        ''' <summary>
        ''' List of scores this score needs to be compared to
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property ResultsToCompareTo As HashSet(Of IBoardResult(Of TContestant))

        ''' <summary>
        ''' Represent a list of weighted scores, including the calculated pointscore (and imp value if it applies)
        ''' </summary>
        ''' <value></value>
        ''' <remarks> Most of the time there will be only 1 Weighted score for the bridgeresult. The property is for exceptional calculations only</remarks>
        ReadOnly Property WeightedScores As List(Of IWeightedScore)

        ''' <summary>
        ''' Key of the board this result belongs to
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property BoardKey As String

        ''' <summary>
        ''' BoardResultCollectionBase.Add does not read this property; it builds frequencies from
        ''' GetFractionalScores instead.
        ''' </summary>
        Property Frequency As Integer

        ''' <summary>
        ''' Add an additional weighted score for this board
        ''' </summary>
        ''' <param name="weightedScore"></param>
        ''' <remarks></remarks>
        Sub AddWeightedScore(weightedScore As IWeightedScore)


        ''' <summary>
        ''' Counterpart of AddWeightedScore for the usual case of a single weighted score per
        ''' result.
        ''' </summary>
        Sub SetSingleWeightedScore(weightedScore As IWeightedScore)

        ''' <summary>
        ''' BoardResultCollectionBase.Add calls this with forIMPS False and files each returned
        ''' PointScore and Fraction under Frequencies and Fractions.
        ''' </summary>
        Function GetFractionalScores(Optional forIMPS As Boolean = False) As IEnumerable(Of IRelativeWeightedScore)

    End Interface

#End Region

#Region "MatchScoreMethodCalculation Interfaces"


    ''' <summary>
    ''' Common interface for devolpping a tornament matchscore including:
    ''' - a pairs standard matchpoint/Imp-/Percentagescores
    ''' - a collection of resutls for boards
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IMatchScoreCalculation(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})

        ''' <summary>
        ''' Add a collection of BoardResults to the scorhistory
        ''' </summary>
        ''' <param name="results"></param>
        ''' <remarks></remarks>
        Sub AddBoardResults(results As IEnumerable(Of TBoardResult))

        ''' <summary>
        ''' Prepare for a new calculation. IF a value was given the count is used to evaluate if the collected boardresults is the expected number
        ''' </summary>
        ''' <param name="expectedScores"></param>
        ''' <remarks></remarks>
        Sub Reset(Optional expectedScores As Integer? = Nothing)


        ''' <summary>
        ''' Calculate the results for the collection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function Calculate() As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)

    End Interface

    ''' <summary>
    ''' Common interface for daily datescores
    ''' </summary>
    ''' <typeparam name="TContestant"></typeparam>
    ''' <remarks></remarks>
    Public Interface IDateScore(Of TContestant)

        ''' <summary>
        '''Ask for datescore calculation
        ''' </summary>
        ''' <returns>the date score</returns>
        ''' <remarks>Only the boardresults passed are used to calculate the dateScore</remarks>
        Function Calculate(results As IEnumerable(Of IBoardResult(Of TContestant))) As Integer

        Property Rounding As DateScoreRounding

    End Interface
#End Region

#Region "MatchScoreIMP"

    ''' <summary>
    ''' Adds IMP conversion to the general calculation contract.
    ''' </summary>
    Public Interface IIMPScoreCalculation(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
        Inherits IMatchScoreCalculation(Of TContestant, TBoardResult, TMatchScore)

        ''' <summary>
        ''' Score, datum and result are all Short.
        ''' </summary>
        Function GetIMPs(score As Short, datumScore As Short) As Short


    End Interface
#End Region

#Region "MatchScoreButler"

    ''' <summary>
    ''' Adds a Calculate overload that takes a datum calculator; the parameterless Calculate is
    ''' still inherited.
    ''' </summary>
    Public Interface IButlerScoreCalculation(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
        Inherits IIMPScoreCalculation(Of TContestant, TBoardResult, TMatchScore)

        ''' <summary>
        ''' By the IDateScore contract, the calculator only uses the board results it is handed.
        ''' </summary>
        Overloads Function Calculate(datumScoreCalculator As IDateScore(Of TContestant)) As IBoardResultCollection(Of TContestant, TBoardResult, TMatchScore)

    End Interface
#End Region

End Namespace
