' Scores and ranks the participants of a calculation group from their per-board match scores. A
' calculator groups the incoming IMatchScore results by participant and keeps as its ranked set
' only the participants that both appear in the given list and have results. On Calculate it first
' lets the subclass fill in scores for special statuses; ImpCalculationGroupCalculator gives
' AvPlus, AVMIN and AVG results fixed configured values. It then sums each participant's scores
' into its rankable property and ranks them in descending order. CalculationGroupMatchScore is the
' mutable score record the calculator works on, and CalculationGroupBoardResult describes one
' board played at a section, table and round, identified and ordered by those four numbers.
Imports System.ComponentModel
Imports BellaLin.Framework.Net5.Extensions
Imports BellaLin.Framework.Ranking

Namespace CalculationGroupResults
    ''' <summary>
    ''' Mutable score of one participant for one result; MatchScore may stay Nothing for a special
    ''' status until a calculator fills it in.
    ''' </summary>
    Public Class CalculationGroupMatchScore(of  TParticipant as {IRankable(of Decimal), IEquatable(of TParticipant)})
        Implements IMatchScore(Of TParticipant)
        Public Property MatchScore As Decimal? Implements IMatchScore(of TParticipant).MatchScore
        Public Property SpecialScore As Interfaces.BoardResultStatus Implements IMatchScore(of TParticipant).SpecialScore
        Public Property Scoremethod As Global.Interfaces.SingleScoreMethod Implements IMatchScore(Of TParticipant).Scoremethod
        Public Property Participant As TParticipant implements IMatchScore(Of TParticipant).Participant

        ''' <summary>
        ''' Sets status and score in one step, which is how ApplyAverageMinusAndPlus gives a special
        ''' status its value.
        ''' </summary>
        public Sub SetSpecialScore(specialScore As Interfaces.BoardResultStatus, matchScore As Decimal) Implements IMatchScore(Of TParticipant).SetSpecialScore
            Me.SpecialScore = specialScore
            Me.MatchScore = matchScore
        End Sub

        public Function HasSpecialScore() As Boolean Implements IMatchScore(Of TParticipant).HasSpecialScore
            ' Every status other than Normal counts as special, including statuses the Imp
            ' calculator gives no value.
            Return SpecialScore<>Interfaces.BoardResultStatus.Normal
        End Function

        ''' <summary>
        ''' Defaults to a Normal status with no score; unlike CalculationGroupBoardResult, nothing
        ''' here rejects a Normal result without a score.
        ''' </summary>
        Public Sub New(participant As TParticipant, Optional matchScore As Decimal? = Nothing, Optional specialScore As Interfaces.BoardResultStatus = Interfaces.BoardResultStatus.Normal)
            Me.Participant = participant
            Me.MatchScore = matchScore
            Me.SpecialScore = specialScore
        End Sub

    End Class

    ''' <summary>
    ''' Values special results from three fixed amounts passed in at construction rather than from
    ''' the other scores.
    ''' </summary>
    Public Class ImpCalculationGroupCalculator(of  TParticipant as {IRankable(of Decimal), IEquatable(of TParticipant)})
        Inherits CalculationGroupCalculator(of TParticipant)
        Public Sub New(participants As IEnumerable(Of TParticipant), results As IEnumerable(Of IMatchScore(Of TParticipant)), avMinus As Decimal,average as Decimal, avPLus as Decimal)
            MyBase.New(participants, results)
            Me.averageMinus = avMinus
            Me.average =average
            Me.averagePlus = avPLus
        End Sub

        Private ReadOnly averageMinus as Decimal 
        Private ReadOnly average as Decimal 
        Private ReadOnly averagePlus as Decimal

        ''' <summary>
        ''' Walks every participant's results and overwrites the score of each AvPlus, AVMIN or AVG
        ''' result with its configured amount. The status is passed back unchanged, so only the
        ''' score changes. Normal results and any other special status keep whatever score they
        ''' already had.
        ''' </summary>
        Public Overrides Sub ApplyAverageMinusAndPlus()
            For Each kvp As KeyValuePair(Of TParticipant, MatchResultCollection(Of TParticipant)) In MyBase.ResultsByParticipant
                Dim results As MatchResultCollection(Of TParticipant) = kvp.Value
                For Each m As IMatchScore(Of TParticipant) In results
                    If m.HasSpecialScore() Then
                        If m.SpecialScore = Interfaces.BoardResultStatus.AvPlus
                            m.SetSpecialScore(interfaces.BoardResultStatus.AvPlus,averagePlus)
                        ElseIf m.SpecialScore = interfaces.BoardResultStatus.AVMIN
                            m.SetSpecialScore(interfaces.BoardResultStatus.AVMIN, averageMinus)
                        ElseIf m.SpecialScore = interfaces.BoardResultStatus.AVG 
                            m.SetSpecialScore(interfaces.BoardResultStatus.Avg, average)
                        End If
                    End If
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Result of one board for one participant and scoring side, located by section, round, table
    ''' and board, with either pair numbers or four seat numbers.
    ''' </summary>
    Public Class CalculationGroupBoardResult(of TParticipant as {IRankable(of Decimal), IEquatable(of TParticipant)})
        Implements IEquatable(of CalculationGroupBoardResult(Of TParticipant)), IComparable(Of CalculationGroupBoardResult(Of TParticipant))
        Public ReadOnly Participant As TParticipant
        Public ReadOnly ScoringSide As Interfaces.PairDirection
        Private _Scoremethod As Global.Interfaces.SingleScoreMethod
        Private _matchScoreType As Interfaces.BoardResultStatus

        Public ReadOnly Property Scoremethod As Global.Interfaces.SingleScoreMethod
            Get
                Return _Scoremethod
            End Get
        End Property
        Public Property MatchScoreType As Interfaces.BoardResultStatus
            Get
                Return _matchScoreType
            End Get
            Protected Set
                _matchScoreType = Value
            End Set
        End Property
        ''' <summary>
        ''' Protected so derived classes can write the score directly as well as through the
        ''' protected setter.
        ''' </summary>
        Protected _matchScore As Decimal?

        Public Property MatchScore As Decimal?
            Get
                Return _matchScore
            End Get
            Protected Set
                _matchScore = Value
            End Set
        End Property
        Private _IsIndividual As Boolean
        Private _SectionNumber As Integer
        Public ReadOnly Property IsIndividual As Boolean
            Get
                Return _IsIndividual
            End Get
        End Property

        Public Overloads ReadOnly Property SectionNumber As Integer
            Get
                Return Me._SectionNumber
            End Get
        End Property

        Private _TableNumber As Integer
        Public Overloads ReadOnly Property TableNumber As Integer
            Get
                Return _TableNumber
            End Get
        End Property

        Private _RoundNumber As Integer
        Public Overloads ReadOnly Property RoundNumber As Integer
            Get
                Return _RoundNumber
            End Get
        End Property

        Private _BoardNumber As Integer
        Public Overloads ReadOnly Property BoardNumber As Integer
            Get
                Return _BoardNumber
            End Get
        End Property
        Private _NorthSouthPairNumber As Integer?
        Private _EastWestPairNumber As Integer?
        Private _NorthPlayerNumber As Integer?
        Private _EastPlayerNumber As Integer?
        Private _SouthPlayerNumber As Integer?
        Private _WestPlayerNumber As Integer?

        Public ReadOnly Property NorthSouthPairNumber As Integer?
            Get
                Return _NorthSouthPairNumber
            End Get
        End Property
        Public ReadOnly Property EastWestPairNumber As Integer?
            Get
                Return _EastWestPairNumber
            End Get
        End Property

        Public ReadOnly Property NorthPlayerNumber As Integer?
            Get
                Return _NorthPlayerNumber
            End Get
        End Property

        Public ReadOnly Property EastPlayerNumber As Integer?
            Get
                Return _EastPlayerNumber
            End Get
        End Property

        Public ReadOnly Property SouthPlayerNumber As Integer?
            Get
                Return _SouthPlayerNumber
            End Get
        End Property
        Public ReadOnly Property WestPlayerNumber As Integer?
            Get
                Return _WestPlayerNumber
            End Get
        End Property

        Public Function HasSpecialScore() As Boolean
            Return MatchScoreType <> Interfaces.BoardResultStatus.Normal
        End Function

        ''' <summary>
        ''' Changes type and score together, mirroring IMatchScore.SetSpecialScore; both setters are
        ''' protected, so this is the public way to change them.
        ''' </summary>
        Public Sub SetSpecialScore(type As Interfaces.BoardResultStatus, value As Decimal)
            Me.MatchScoreType = type
            Me.MatchScore = value
        End Sub

        ''' <summary>
        ''' Pair form: sets the North-South and East-West pair numbers, leaves the four player
        ''' numbers Nothing and marks the result as not individual.
        ''' </summary>
        Public Sub New(participant As TParticipant, scoringSide As Interfaces.PairDirection, sectionNumber As Integer,
                       roundNumber As Integer, tableNumber As Integer, boardNumber As Integer, type As Interfaces.BoardResultStatus,
                       scoreMethod As Global.Interfaces.SingleScoreMethod, northSouth As Integer, eastWest As Integer,
                       Optional matchScore As Decimal? = Nothing)
            Me.New(participant, scoringSide, sectionNumber, roundNumber, tableNumber, boardNumber, type, scoreMethod, matchScore)
            Me._NorthSouthPairNumber = northSouth
            Me._EastWestPairNumber = eastWest
            Me._IsIndividual = False
        End Sub

        ''' <summary>
        ''' Individual form: sets one player number per seat, leaves both pair numbers Nothing and
        ''' marks the result as individual.
        ''' </summary>
        Public Sub New(participant As TParticipant, scoringSide As Interfaces.PairDirection, sectionNumber As Integer, roundNumber As Integer, tableNumber As Integer, boardNumber As Integer, type As Interfaces.BoardResultStatus, scoreMethod As Global.Interfaces.SingleScoreMethod, north As Integer, east As Integer, south As Integer, west As Integer, Optional matchScore As Decimal? = Nothing)
            Me.New(participant, scoringSide, sectionNumber, roundNumber, tableNumber, boardNumber, type, scoreMethod, matchScore)
            Me._NorthPlayerNumber = north
            Me._EastPlayerNumber = east
            Me._SouthPlayerNumber = south
            Me._WestPlayerNumber = west
            Me._IsIndividual = True
        End Sub

        ''' <summary>
        ''' Shared by both public constructors. A Normal result must carry a score; a special status
        ''' may omit it so the score can be supplied later through SetSpecialScore.
        ''' </summary>
        Private Sub New(participant As TParticipant, scoringSide As Interfaces.PairDirection, sectionNumber As Integer, roundNumber As Integer, tableNumber As Integer, boardNumber As Integer, type As Interfaces.BoardResultStatus, scoreMethod As Global.Interfaces.SingleScoreMethod, matchscore As Decimal?)
            If Not matchScore.HasValue Then
                If type = Interfaces.BoardResultStatus.Normal Then Throw New ArgumentException("For a normal result a matchscore must be provided.")
            End If
            Me.Participant = participant
            Me.ScoringSide = scoringSide
            Me._SectionNumber = sectionNumber
            Me._TableNumber = tableNumber
            Me._RoundNumber = roundNumber
            Me._BoardNumber = boardNumber
            Me._Scoremethod = scoreMethod
            Me.MatchScoreType = type
            Me.MatchScore = matchScore
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Within an instance call Me is never Nothing, so a Nothing argument yields False; an
            ' object of any other type makes DirectCast throw InvalidCastException.
            If obj is Nothing then Return Me Is Nothing
            Return Equals(DirectCast(obj, CalculationGroupBoardResult(of TParticipant)))
        End Function
        Public overrides Function GetHashCode() As Integer
            ' Mixes the same four numbers that Equals compares, so equal results share a hash.
            ' Example: section 1, table 2, round 3, board 4 gives 7, then 7+7*7*2=105, then
            ' 105+7*105*3=2310, then 2310+7*2310*4=66990. A section of 0 makes every step 0.
            dim hash as Integer = 7*sectionNumber
            hash = hash + 7*hash*tableNumber
            hash = hash + 7*hash*roundNumber
            hash = hash + 7*hash*boardNumber
            Return Hash
        End Function

        ''' <summary>
        ''' Equality uses only board, table, round and section; participant, scoring side, score and
        ''' seat numbers are ignored, so both sides' results on the same board compare equal.
        ''' </summary>
        Public Overloads Function Equals(other As CalculationGroupBoardResult(Of TParticipant)) As Boolean Implements IEquatable(Of CalculationGroupBoardResult(Of TParticipant)).Equals
            If other is Nothing then Return Me Is Nothing
            Return BoardNumber=other.BoardNumber AndAlso TableNumber=other.TableNumber AndAlso RoundNumber=Other.RoundNumber AndAlso SectionNumber=other.SectionNumber
        End Function
        Public Shared Operator =(first As CalculationGroupBoardResult(Of TParticipant), second As CalculationGroupBoardResult(Of TParticipant)) As Boolean
            ' Calls Equals on the first operand, so a Nothing left operand throws
            ' NullReferenceException instead of comparing.
            Return first.Equals(second)
        End Operator

        Public Shared Operator <>(first As CalculationGroupBoardResult(Of TParticipant), second As CalculationGroupBoardResult(Of TParticipant)) As Boolean
            Return Not first.Equals(second)
        End Operator
        ''' <summary>
        ''' Orders by section, then table, then round, then board. Example: section 1 table 2 round
        ''' 5 sorts before section 1 table 3 round 1, because the table decides before the round is
        ''' looked at.
        ''' </summary>
        Public Function CompareTo(other As CalculationGroupBoardResult(Of TParticipant)) As Integer Implements IComparable(Of CalculationGroupBoardResult(Of TParticipant)).CompareTo
            If SectionNumber=other.SectionNumber Then
                If TableNumber = other.TableNumber Then
                    If RoundNumber = other.RoundNumber then
                        return BoardNumber.CompareTo(other.BoardNumber)
                    Else
                        return RoundNumber.CompareTo(other.RoundNumber)
                    End If
                Else
                    Return Tablenumber.CompareTo(Other.TableNumber)
                End If
            Else
                Return SectionNumber.CompareTo(other.SectionNumber)
            End If

        End Function

        ''' <summary>
        ''' The four comparison operators all delegate to CompareTo, so they follow the same
        ''' section, table, round, board order.
        ''' </summary>
        Public Shared Operator >=(first As CalculationGroupBoardResult(Of TParticipant), second As CalculationGroupBoardResult(Of TParticipant)) As Boolean
            Return first.CompareTo(second)>=0
        End Operator

        Public Shared Operator <=(first As CalculationGroupBoardResult(Of TParticipant), second As CalculationGroupBoardResult(Of TParticipant)) As Boolean
            Return first.CompareTo(second)<=0
        End Operator

        Public Shared Operator >(first As CalculationGroupBoardResult(Of TParticipant), second As CalculationGroupBoardResult(Of TParticipant)) As Boolean
            Return first.CompareTo(second)>0
        End Operator

        Public Shared Operator <(first As CalculationGroupBoardResult(Of TParticipant), second As CalculationGroupBoardResult(Of TParticipant)) As Boolean
            Return first.CompareTo(second)<0
        End Operator
    End Class

    ''' <summary>
    ''' Base for calculators; a subclass supplies only how special-status scores are valued before
    ''' totals are summed and ranked.
    ''' </summary>
    Public MustInherit Class CalculationGroupCalculator(of  TParticipant as {IRankable(of Decimal), IEquatable(of TParticipant)})
        Private _participants as HashSet (of TParticipant)

    ''' <summary>
    ''' Results are grouped with Group By on Participant, so grouping relies on TParticipant's own
    ''' equality.
    ''' </summary>
    Protected Sub New(participants As IEnumerable(Of TParticipant), results As IEnumerable(Of IMatchScore(Of TParticipant)))
            Dim grouped = From result In results
                          Group result By result.Participant Into Group
                          Select Participant, ParticipantResults = Group
            ' Each group becomes a MatchResultCollection built from an array of that participant's
            ' results, keyed by participant.
            _ResultsByParticipant = grouped.ToDictionary(Function(el) el.Participant, Function(el) New MatchResultCollection(Of TParticipant)(el.ParticipantResults.ToArray()))
            ' Keeps only participants that have at least one result and also appear in the given
            ' list. Results of participants outside the list stay in ResultsByParticipant and are
            ' still summed, but they are not ranked.
            Me.Participants = (From key In ResultsByParticipant.Keys Where participants.Contains(key)).ToHashSet()

        End Sub

        Public MustOverride Sub ApplyAverageMinusAndPlus()
        ''' <summary>
        ''' Order matters: special statuses are valued first, because a special result may still
        ''' have no score until then; only afterwards are scores summed and ranked.
        ''' </summary>
        Public Overridable Sub Calculate(Optional defaultMatchScore as Decimal? = Nothing)
                ApplyAverageMinusAndPlus()

                For Each kvp In Me.ResultsByParticipant
                    Dim part As TParticipant = kvp.Key
                    Dim MatchResults As MatchResultCollection (of TParticipant) = kvp.Value
                    ' The sum is rounded to one decimal with midpoints away from zero. Example:
                    ' 3.25 + 4.0 = 7.25 becomes 7.3.
                    part.RankableProperty = Math.Round(MatchResults.Sum(Function(value) value.MatchScore.ToDecimal()),1,MidPointRounding.AwayFromZero)
                Next
            ApplyRank()

        End Sub

        Protected Overridable Sub ApplyRank()
            ' Replaces the participant set with the set RankApplicator returns, sorted descending
            ' so the highest total comes first.
            dim ranker = new Framework.Ranking.RankApplicator(of TParticipant, Decimal)
            _participants= ranker.ApplyRank(_participants, ListSortDirection.Descending,1,0).ToHashSet
        End Sub
        
        Public Property Participants As HashSet (Of TParticipant)
            Get
                Return _participants
            End Get
            Protected Set
                _participants = Value
            End Set
        End Property

        ''' <summary>
        ''' Built once in the constructor and never reassigned; the read-only property hands out
        ''' this same dictionary, so callers can still change its contents.
        ''' </summary>
        Private _ResultsByParticipant as Dictionary (Of TParticipant, MatchResultCollection (of TParticipant))

        Public ReadOnly Property ResultsByParticipant as Dictionary (Of TParticipant, MatchResultCollection (of TParticipant))
            Get 
                Return _ResultsByParticipant
            End GEt
        End Property
    End Class
End Namespace
