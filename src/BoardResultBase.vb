Imports BellaLin.Bridge.Net5.Domain
Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports Interfaces

''' <summary>
''' Implements the basic result structure for a pair for a single board.
''' </summary>
Public Class BoardResultBase(Of TContestant)
    Inherits BoardResultStateBase
    Implements IEquatable(Of BoardResultBase(Of TContestant)), IBoardResult(Of TContestant)

    Private _scoreMethod As ScoreMethodFlags

    ''' <summary>
    ''' Compatible scoring method (without Nationality)
    ''' </summary>
    Public Overridable ReadOnly Property ScoreMethod As ScoreMethodFlags Implements IBoardResult(Of TContestant).ScoreMethod
        Get
            Return _scoreMethod
        End Get
    End Property

    Public Sub SetScoreMethod(scoreMethod As SingleScoreMethod) Implements IBoardResult(Of TContestant).SetScoreMethod
        ' Only the ScoreMethod flags are kept from the SingleScoreMethod.
        _scoreMethod = scoreMethod.ScoreMethod
    End Sub

    ''' <summary>
    ''' Calculated matchscore (MP or IMP)
    ''' Notes
    '''   - has to be overridden for Matchpoints, BAM and IMPS when multiple values depending on one result (UP, Butler...)
    '''   - in case of direction it must be signed to Head-To-Head layer.
    ''' </summary>
    Public Overridable ReadOnly Property CalculatedMatchScore As Decimal _
      Implements IBoardResult(Of TContestant).CalculatedMatchScore
        Get
            ' Select Case matches whole values only, so a combination of ScoreMethodFlags falls
            ' into Case Else and throws. ActualType and every IMP variant read the IMP fields.
            ' This list must stay in step with MatchScoreCorrection and TotalMatchScore.
            Select Case ScoreMethod
                Case ScoreMethodFlags.Bam
                    Return Me.CalculatedBamScore
                Case ScoreMethodFlags.ImpTypeClassic
                    Return Me.CalculatedImps
                Case ScoreMethodFlags.MatchpointAnnotated
                    Throw New NotImplementedException()
                Case ScoreMethodFlags.Matchpoint
                    Return Me.CalculatedMatchpoints
                Case ScoreMethodFlags.Undefined
                    Throw New InvalidOperationException($"Invalid score method:{Me.ScoreMethod}")
                Case ScoreMethodFlags.ActualType
                    Return Me.CalculatedImps
                Case ScoreMethodFlags.Imp,
                     ScoreMethodFlags.ImpPerSet, ScoreMethodFlags.ImpTypeBuchholz
                    Return Me.CalculatedImps
                Case Else
                    Throw New InvalidOperationException($"Invalid score method:{Me.ScoreMethod}")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Correction factor(s) for missing results (depends on SectionScoreMethod).
    ''' Notes
    '''   - has to be overridden for boards with multiple results (UP, Butler, ...)
    ''' </summary>
    Public Overridable ReadOnly Property MatchScoreCorrection As Decimal
        Get
            ' Same mapping as CalculatedMatchScore, applied to the correction fields.
            Select Case ScoreMethod
                Case ScoreMethodFlags.Bam
                    Return Me.BamCorrection
                Case ScoreMethodFlags.ImpTypeClassic
                    Return Me.ImpCorrection
                Case ScoreMethodFlags.MatchpointAnnotated
                    Throw New NotImplementedException()
                Case ScoreMethodFlags.Matchpoint
                    Return Me.MatchpointCorrection
                Case ScoreMethodFlags.Undefined
                    Throw New InvalidOperationException($"Invalid score method:{Me.ScoreMethod}")
                Case ScoreMethodFlags.ActualType
                    Return Me.ImpCorrection
                Case ScoreMethodFlags.Imp,
                     ScoreMethodFlags.ImpPerSet, ScoreMethodFlags.ImpTypeBuchholz
                    Return Me.ImpCorrection
                Case Else
                    Throw New InvalidOperationException($"Invalid score method:{Me.ScoreMethod}")
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Indicates this board result has a calculated result or not
    ''' Notes
    '''   - not to be used in pair header calculation of NumberOfResults
    ''' </summary>
    ''' <value><c>true</c> if [this object has calculated result]; otherwise, <c>false</c>.</value>
    Public Overridable ReadOnly Property HasComparableResult As Boolean
        Get
            ' A result that is not naturally scored counts as comparable even when it has no
            ' results to compare to and none was assigned temporarily.
            Return Me.NumberOfComparableResults > 0 OrElse
                   Me.HasTemporaryAssignedResult OrElse
                   Not (Me.HasNaturalScore())
        End Get
    End Property

    ''' <summary>
    ''' Use this variable to indicate this boardResult has a result to compare to
    ''' This variable is used to detect missing results
    ''' </summary>
    Public Property HasTemporaryAssignedResult As Boolean Implements IBoardResult(Of TContestant).HasTemporaryAssignedResult
    ''' <summary>
    ''' indicates number of comparable Results. Usually it is 1, but it may be more than one
    ''' </summary>
    Public Overridable Property NumberOfComparableResults As Integer = 1 Implements IBoardResult(Of TContestant).NumberOfComparableResults

    Public Overrides ReadOnly Property HasCalculatableResult As Boolean
        Get
            ' Or evaluates both sides. A temporarily assigned result makes the board calculable
            ' even when the base state says it is not.
            Return MyBase.HasCalculatableResult Or Me.HasTemporaryAssignedResult
        End Get
    End Property

    Public Overrides ReadOnly Property HasBeenProcessed As Boolean Implements IBoardResult(Of TContestant).HasBeenProcessed
        Get
            Return MyBase.HasBeenProcessed
        End Get
    End Property

    ''' <summary>
    ''' Indicates this session naturally is scored as a result (without any adaption for error or for any other reason)
    ''' </summary>
    ''' <value><c>true</c> if this instance has natural score; otherwise, <c>false</c>.</value>
    ''' <note>
    ''' The default is false, but any inherited class should override in order true in case of naturally scored
    ''' </note>
    Public Overrides ReadOnly Property HasNaturalScore As Boolean Implements IBoardResult(Of TContestant).HasNaturalScore
        Get
            Return MyBase.HasNaturalScore
        End Get
    End Property

    Public Overrides ReadOnly Property HasResult As Boolean Implements IBoardResult(Of TContestant).HasResult
        Get
            Return MyBase.HasResult
        End Get
    End Property



    ''' <summary>
    ''' Total score: [Mean * Frequency * Fraction) + score Correction]
    ''' </summary>
    ''' <value>
    ''' Weighted fraction from score * board weight => matchpoints  + correction
    ''' </value>
    Public Overridable ReadOnly Property TotalMatchScore As Decimal
        Get
            ' Same mapping as CalculatedMatchScore, applied to the total fields. None of these are
            ' derived here; each Total property holds only what has been assigned to it.
            Select Case ScoreMethod
                Case ScoreMethodFlags.Bam
                    Return Me.TotalBamScore
                Case ScoreMethodFlags.ImpTypeClassic
                    Return Me.TotalImps
                Case ScoreMethodFlags.MatchpointAnnotated
                    Throw New NotImplementedException()
                Case ScoreMethodFlags.Matchpoint
                    Return Me.TotalMatchpoints
                Case ScoreMethodFlags.Undefined
                    Throw New InvalidOperationException($"Invalid score method:{Me.ScoreMethod}")
                Case ScoreMethodFlags.ActualType
                    Return Me.TotalImps
                Case ScoreMethodFlags.Imp,
                     ScoreMethodFlags.ImpPerSet, ScoreMethodFlags.ImpTypeBuchholz
                    Return Me.TotalImps
                Case Else
                    Throw New InvalidOperationException($"Invalid score method:{Me.ScoreMethod}")
            End Select
        End Get
    End Property


    Public Overridable Property CalculatedMatchpoints As Decimal _
      Implements IBoardResult(Of TContestant).CalculatedMatchpoints

    Public Overridable Property MatchpointCorrection As Decimal Implements IBoardResult(Of TContestant).MatchpointCorrection


    Public Overridable Property TotalMatchpoints As Decimal Implements IBoardResult(Of TContestant).TotalMatchpoints

    Public Overridable Property CalculatedImps As Decimal Implements IBoardResult(Of TContestant).CalculatedImps

    Public Overridable Property ImpCorrection As Decimal Implements IBoardResult(Of TContestant).ImpCorrection

    Public Overridable Property TotalImps As Decimal Implements IBoardResult(Of TContestant).TotalImps

    Public Overridable Property CalculatedBamScore As Decimal Implements IBoardResult(Of TContestant).CalculatedBamScore

    Public Overridable Property BamCorrection As Decimal Implements IBoardResult(Of TContestant).BamCorrection

    Public Overridable Property TotalBamScore As Decimal Implements IBoardResult(Of TContestant).TotalBamScore

    ''' <summary>
    '''  originalResult without artificial correction for Error (shortage)
    '''   - used for scoring Butler
    '''   - and for printing the results
    ''' </summary>
    ''' <value>the original result (before correction for error)</value>
    ''' <note>
    ''' - can be the same as <see cref="OriginalResult"/>
    ''' -- for natural results (no error)
    ''' -- for Ols (the original result is used and no error is corrected)
    ''' </note>
    Public Overridable Property OriginalResultWithoutError As Integer Implements IBoardResult(Of TContestant).OriginalResultWithoutError

    Public Overridable Property OriginalResult As Integer? Implements IBoardResult(Of TContestant).OriginalResult
    ''' <summary>
    ''' use to compare to another result on board level, basic order: D2H
    ''' </summary>
    Public Overridable Property CompareToSelection As Boolean

    Private _direction As PairDirection

    ''' <summary>
    ''' IMP when D2H - matchpoints when H2H
    ''' </summary>
    Public Overridable ReadOnly Property Direction As PairDirection Implements IBoardResult(Of TContestant).Direction
        Get
            Return _direction
        End Get
    End Property




    ''' <summary>
    ''' The set is replaceable. A new set drops the links on this side only; the other results still
    ''' point back here.
    ''' </summary>
    Public Property ResultsToCompareTo As HashSet(Of IBoardResult(Of TContestant)) = New HashSet(Of IBoardResult(Of TContestant)) _
      Implements IBoardResult(Of TContestant).ResultsToCompareTo

    Private _meanScore As Decimal?

    Public ReadOnly Property Meanscore As Decimal Implements IBoardResult(Of TContestant).Meanscore
        Get
            ' The cached mean is cleared only in AddWeightedScore. Changing Frequency, or editing
            ' the list returned by WeightedScores, does not reset it.
            Return If(_meanScore,
                      Me.CalculateMeanScore)
        End Get
    End Property

    ''' <summary>
    ''' Weighted mean of the point scores; Frequency cancels out because the fractions already carry
    ''' it. Example: scores 60 (weight 1) and 40 (weight 3) with Frequency 2 give fractions 0.5 and
    ''' 1.5, so (30 + 60) / 2 = 45, the same as (60 + 3 × 40) / 4.
    ''' </summary>
    Private Function CalculateMeanScore() As Decimal
        Dim result As Decimal
        ' With no scores the result is 0 and GetFractionalScores is never called. With scores
        ' present, Frequency must not be zero.
        If Me._weightedScores.Any() Then
            result = GetFractionalScores() _
                          .Sum(Function(score) score.PointScore * score.Fraction) / Me.Frequency
        Else
            result = Decimal.Zero
        End If

        Me._meanScore = result
        Return Me._meanScore.Value
    End Function

    Private _weightedScores As List(Of IWeightedScore) = New List(Of IWeightedScore)

    Public ReadOnly Property WeightedScores As List(Of IWeightedScore) Implements IBoardResult(Of TContestant).WeightedScores
        Get
            Return _weightedScores
        End Get
    End Property

    Public Overrides Property Status As BoardResultStatus Implements IBoardResult(Of TContestant).Status
        Get
            Return MyBase.Status
        End Get
        Set(value As BoardResultStatus)
            MyBase.Status = value
        End Set
    End Property


    Public Overridable Property BoardKey As String Implements IBoardResult(Of TContestant).BoardKey
    Public Overridable Property Frequency As Integer Implements IBoardResult(Of TContestant).Frequency
    Public Overridable Property Participant As TContestant Implements IBoardResult(Of TContestant).Participant

    Public Sub New(key As String, direction As PairDirection, scoreMethod As SingleScoreMethod,
                   Optional frequency As Integer = 1,
                   Optional status As BoardResultStatus = BoardResultStatus.Registered)
        Me.BoardKey = key
        Me.Frequency = frequency
        Me.Status = status
        Me._direction = direction
        ' The score method is set last. Until then, ScoreMethod is the default value, which the
        ' Select Case blocks reject or treat as Undefined.
        Me.SetScoreMethod(scoreMethod)
    End Sub

    Public Sub New(key As String, direction As PairDirection, weightedScore As IWeightedScore, scoremethod As SingleScoreMethod,
                   Optional frequency As Integer = 1,
                   Optional status As BoardResultStatus = BoardResultStatus.Registered)
        Me.New(key, direction, scoremethod, frequency, status)
        ' A Nothing score is skipped, so the result starts empty and Meanscore is 0.
        If weightedScore IsNot Nothing Then Me.AddWeightedScore(weightedScore)
    End Sub


    Public Sub New(key As String, direction As PairDirection, weightedScore As IWeightedScore,
                   Optional frequency As Integer = 1,
                   Optional status As BoardResultStatus = BoardResultStatus.Registered)
        ' Without an explicit score method, this overload scores by matchpoints.
        Me.New(key, direction, SingleScoreMethod.MatchPoint(), frequency, status)

        If weightedScore IsNot Nothing Then Me.AddWeightedScore(weightedScore)
    End Sub

    Public Sub New(key As String, weightedScore As IWeightedScore, scoreMethod As SingleScoreMethod,
                   Optional frequency As Integer = 1,
                   Optional status As BoardResultStatus = BoardResultStatus.Registered)
        ' Without an explicit direction, the result is Direct.
        Me.New(key, PairDirection.Direct, scoreMethod, frequency, status)

        If weightedScore IsNot Nothing Then Me.AddWeightedScore(weightedScore)
    End Sub

    Public Sub New(key As String, direction As PairDirection, weightedScores As IEnumerable(Of IWeightedScore),
                   scoreMethod As SingleScoreMethod,
                   Optional frequency As Integer = 1,
                   Optional status As BoardResultStatus = BoardResultStatus.Registered)
        Me.New(key, direction, scoreMethod, frequency, status)
        ' A Nothing sequence leaves the result without scores. Nothing entries inside the sequence
        ' are still added.
        If weightedScores IsNot Nothing Then
            For Each score As IWeightedScore In weightedScores
                Me.AddWeightedScore(score)
            Next
        End If

    End Sub


    Public Sub New(key As String, weightedScores As IEnumerable(Of IWeightedScore), scoreMethod As SingleScoreMethod,
                   Optional frequency As Integer = 1,
                   Optional status As BoardResultStatus = BoardResultStatus.Registered)
        Me.New(key, PairDirection.Direct, scoreMethod, frequency, status)
        If weightedScores IsNot Nothing Then
            For Each score As IWeightedScore In weightedScores
                Me.AddWeightedScore(score)
            Next
        End If

    End Sub


    Public Overridable Sub AddWeightedScore(weightedScore As IWeightedScore) Implements IBoardResult(Of TContestant).AddWeightedScore

        ' Nothing is not rejected here (only the constructors skip it), and a Nothing entry makes
        ' the later sums throw.
        Me._weightedScores.Add(weightedScore)
        Me._meanScore = Nothing
    End Sub

    Public Overridable Sub SetSingleWeightedScore(weightedScore As IWeightedScore) _
      Implements IBoardResult(Of TContestant).SetSingleWeightedScore
        ' Replaces every existing score with this one and resets the cached mean through
        ' AddWeightedScore.
        Me._weightedScores.Clear()
        Me.AddWeightedScore(weightedScore)
    End Sub

    ''' <summary>
    ''' Add a result to the collection of results for comparison
    ''' Also register this result to the opponent registration
    ''' basic order: D2H, D2D, D2micro
    ''' allowable after D2H only
    ''' </summary>
    ''' <param name="result">The result.</param>
    Public Overridable Sub AddResultToCompareTo(result As IBoardResult(Of TContestant))
        ' The link is made in both directions, so each side sees the other in its
        ' ResultsToCompareTo.
        If Not (Me.ResultsToCompareTo.Contains(result)) Then
            Me.ResultsToCompareTo.Add(result)
        End If
        If Not (result.ResultsToCompareTo.Contains(Me)) Then
            result.ResultsToCompareTo.Add(Me)
        End If
    End Sub

    ''' <summary>
    ''' Without forIMPS each fraction is Frequency × Weight / totalWeight, so the fractions add up
    ''' to Frequency. With forIMPS the fractions add up to 1, which makes the weighted sum an
    ''' average score. Example: weights 1 and 3, Frequency 2 give 0.5 and 1.5, or 0.25 and 0.75 for
    ''' IMPs.
    ''' </summary>
    Public Overridable Function GetFractionalScores(Optional forIMPS As Boolean = False) As IEnumerable(Of IRelativeWeightedScore) _
      Implements IBoardResult(Of TContestant).GetFractionalScores
        'Gets the list relativized and adapted to frequency
        'when calculating points, unknown scores or known scores are assigned a weight of 1.
        '   - Important is the value in total.

        'When working with IMPS, the average points is used = totalPoints / frequency, which gives a fraction
        '    => for IMPS the fraction is assigned the meaning of average points
        Dim totalWeight As Decimal = Me._weightedScores.Sum(Function(relativeScore As IWeightedScore)
                                                                Return relativeScore.Weight
                                                            End Function)

        Dim actualResult As IEnumerable(Of RelativeWeightedScore) = Me.
            _weightedScores.Select(Function(relativeScore)
                                       'Problem - when calculating Imps, you dedicate the weight to each score = average
                                       Return New With {Key .relativeScore = relativeScore,
                                                        .fraction = (If(forIMPS, 1, Me.Frequency) * relativeScore.Weight) / totalWeight}
                                   End Function).
            Select(Function(r) New RelativeWeightedScore() With {
                .Weight = r.relativeScore.Weight,
                .PointScore = r.relativeScore.PointScore, .Fraction = r.fraction})

        'If forImps, the score has to be divided by the Frequency - returning the actual average score


        Return actualResult
    End Function

    ''' <summary>
    ''' Equality and the hash use BoardKey only. In ResultsToCompareTo, or any other hash set, two
    ''' results with the same BoardKey count as one entry. BoardKey must not be Nothing here.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.BoardKey.GetHashCode()
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Any object that is not a BoardResultBase of the same TContestant compares as unequal.
        Return Me.Equals(TryCast(obj, BoardResultBase(Of TContestant)))
    End Function

    Public Overloads Function Equals(other As BoardResultBase(Of TContestant)) As Boolean _
Implements IEquatable(Of BoardResultBase(Of TContestant)).Equals
        If ReferenceEquals(other, Nothing) Then
            Return False
        End If
        If (ReferenceEquals(Me, other)) Then
            Return True
        Else
            'Compare should include Key and Type
            Return Me.BoardKey.Equals(other.BoardKey)
        End If
    End Function

    Public Shared Operator =(left As BoardResultBase(Of TContestant), right As BoardResultBase(Of TContestant)) As Boolean
        ' Two Nothing operands are equal. A Nothing on only one side is unequal, through the check
        ' below or through Equals.
        If ReferenceEquals(left, right) Then
            Return True
        End If
        If ReferenceEquals(left, Nothing) Then
            Return False
        End If
        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(left As BoardResultBase(Of TContestant), right As BoardResultBase(Of TContestant)) As Boolean
        ' Mirrors operator = so that <> always returns the opposite result.
        If ReferenceEquals(left, right) Then
            Return False
        End If
        If ReferenceEquals(left, Nothing) Then
            Return True
        End If
        Return Not left.Equals(right)
    End Operator

End Class
