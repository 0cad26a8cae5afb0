Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

''' <summary>
''' Represents a team result for a match between one team and one opponent
''' </summary>
Public Class TeamResult
    Inherits TeamResultBase
    Implements IEquatable(Of TeamResult)

    ''' <summary>
    ''' Backing fields for the overridden properties; the base class's own fields are left at
    ''' zero by this class.
    ''' </summary>
    Private _scoreForTeam As Decimal
    Private _scoreForOpponent As Decimal

    ''' <summary>Creates an empty TeamResult</summary>
    Public Shared Function Empty() As TeamResult
        Return New TeamResult(Decimal.Zero, Decimal.Zero)
    End Function

    ''' <summary>Creates a new <see cref="TeamResult"/></summary>
    ''' <param name="scoreForTeam">The score for the team</param>
    ''' <param name="scoreForOpponent">The score for the opponent</param>
    Public Sub New(scoreForTeam As Decimal, scoreForOpponent As Decimal)
        ' Both values go through the sign-splitting AddScore; the opponent score is negated so
        ' a positive value lands on the opponent. Example: New(-5, 3) gives 0-8 and New(5, -3)
        ' gives 8-0.
        AddScore(scoreForTeam)
        AddScore(decimal.MinusOne * scoreForOpponent)
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The score for the 'Home' team.
    ''' </summary>
    ''' <remarks>The Score for the Home team minus its opponent; Negative in case its opponent scores higher.</remarks>
    Public Overrides Property ScoreForTeam As Decimal
        Get
            Return _scoreForTeam
        End Get
        Protected Set(value As Decimal)
            _scoreForTeam = value
        End Set
    End Property

    ''' <summary>
    ''' The score for the 'Out' team.
    ''' </summary>
    ''' <remarks>The Score for the Out team minus its opponent; Negative in case its opponent scores higher.</remarks>
    Public Overrides Property ScoreForOpponent As Decimal
        Get
            Return _scoreForOpponent
        End Get
        Protected Set(value As Decimal)
            _scoreForOpponent = value
        End Set
    End Property

    ''' <summary>Adds the given score to the new score</summary>
    ''' <param name="score">The new score to add</param>
    Public Function AddScore(score As Decimal) As TeamResult
        ' Positive goes to the team; zero or negative adds its absolute value to the opponent,
        ' so through this overload neither side ever decreases. Example: 10-0 followed by
        ' AddScore(-4) gives 10-4.
        If score > Decimal.Zero Then
            ScoreForTeam = ScoreForTeam + score
        Else
            ScoreForOpponent = ScoreForOpponent + decimal.MinusOne * score
        End If
        Return Me
    End Function

    ''' <summary>Adds the score of the given team result to the new score</summary>
    ''' <param name="score">The new score to add</param>
    Public Function AddScore(score As TeamResult) As TeamResult
        If score Is Nothing Then Return Me
        ' Each side passes through the sign-splitting AddScore, so a negative stored value on
        ' either side is credited to the other side.
        AddScore(score.ScoreForTeam)
        AddScore(decimal.MinusOne * score.ScoreForOpponent)
        Return Me
    End Function

    ''' <summary>Adds the score of the given team result to the new score but are only added replacing original value.</summary>
    ''' <param name="score">The new score to add</param>
    Public Function AddBamScore(score As TeamResult) As TeamResult
        If score Is Nothing Then Return Me
        ' Side to side without sign splitting, so a negative value reduces the matching side.
        ScoreForTeam = ScoreForTeam + score.ScoreForTeam
        ScoreForOpponent = ScoreForOpponent + score.ScoreForOpponent
        Return Me
    End Function

    ''' <summary>Adds the result correction to the existing results</summary>
    ''' <param name="score">The new scores to add</param>
    Public Function AddScore(score As TeamResultCorrection) As TeamResult
        If score Is Nothing Then Return Me
        ScoreForTeam = ScoreForTeam + score.ScoreForTeam
        ScoreForOpponent = ScoreForOpponent + score.ScoreForOpponent
        Return Me
    End Function

    ''' <summary>
    ''' Replaces the score for the team.
    ''' </summary>
    ''' <remarks>if the score is negative, the score will be for the opponent.</remarks>
    Public Function SetScoreForTeam(scoreForTeam As Decimal) As TeamResult
        ' Only one side is written: a negative value sets the opponent to its absolute value
        ' and leaves ScoreForTeam unchanged.
        If scoreForTeam >= Decimal.Zero Then
            Me.ScoreForTeam = scoreForTeam
        Else
            Me.ScoreForOpponent = decimal.MinusOne * scoreForTeam
        End If
        Return Me
    End Function

    ''' <summary>
    ''' Replaces the score for the opponent.
    ''' </summary>
    ''' <remarks>if the score is negative, the score will be for the team.</remarks>
    Public Function SetScoreForOpponent(scoreForOpponent As Decimal) As TeamResult
        If scoreForOpponent >= Decimal.Zero Then
            Me.ScoreForOpponent = scoreForOpponent
        Else
            Me.ScoreForTeam = decimal.MinusOne * scoreForOpponent
        End If
        Return Me
    End Function

    ''' <summary>Replaces the score with the given score</summary>
    ''' <param name="score">The score</param>
    Public Function SetScore(score As TeamResult) As TeamResult
        ' Both calls are sign-aware. If a component is negative, both calls can write the same
        ' side and the second one wins; the other side keeps its previous value.
        SetScoreForTeam(score.ScoreForTeam)
        SetScoreForOpponent(score.ScoreForOpponent)
        Return Me
    End Function

    ''' <summary>Replaces the score with the given score</summary>
    ''' <param name="score">The score</param>
    Public Function SetScore(score As TeamResultCorrection) As TeamResult
        ScoreForTeam = score.ScoreForTeam
        ScoreForOpponent = score.ScoreForOpponent
        Return Me
    End Function

    ''' <summary>Replaces the Non Swappable Scores</summary>
    ''' <param name="score">The score</param>
    Public Function SetNonSwappableScore(score As TeamResult) As TeamResult
        ' Copied verbatim, without sign handling.
        ScoreForTeam = score.ScoreForTeam
        ScoreForOpponent = score.ScoreForOpponent
        Return Me
    End Function

    ''' <summary>Replaces the Non Swappable Scores</summary>
    ''' <param name="scoreForTeam">The new score for the 'Home' team</param>
    ''' <param name="scoreForOpponent">The new score for the 'Out' team</param>
    Public Function SetNonSwappableScore(scoreForTeam As decimal, scoreForOpponent As decimal) As TeamResult
        Me.ScoreForTeam = scoreForTeam
        Me.ScoreForOpponent = scoreForOpponent
        Return Me
    End Function

    ''' <summary>Adds to the Non Swappable Scores</summary>
    ''' <param name="score">The score</param>
    Public Function AddNonSwappableScore(score As TeamResult) As TeamResult
        ScoreForTeam += score.ScoreForTeam
        ScoreForOpponent += score.ScoreForOpponent
        Return Me
    End Function

    Public Overrides Sub Reset()
        MyBase.Reset()
    End Sub

    ''' <summary> ToString override for easy debugging </summary>
    Public Overrides Function ToString() As String
        ' N1 gives one decimal and uses the current culture, e.g. 12.5-3.0.
        Return String.Format("{0:N1}-{1:N1}", ScoreForTeam, ScoreForOpponent)
    End Function

    ''' <summary>
    ''' Reverses the calculated results.
    ''' </summary>
    Public Sub SwapResult()
        ' Swaps in place, with the values copied as stored.
        Dim m = ScoreForOpponent
        Dim t = ScoreForTeam
        ScoreForTeam = m
        ScoreForOpponent = t
    End Sub

    ''' <summary>
    ''' Reverses the calculated results.
    ''' </summary>
    Public Function GetSwappedResult() As TeamResult
        ' Built through the sign-splitting constructor: with non-negative scores, 12-3 becomes
        ' 3-12, and this instance is left unchanged.
        Return New TeamResult(ScoreForOpponent, ScoreForTeam)

    End Function

    ''' <summary>
    ''' Provides a hashing number.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' Only the two scores feed the hash, matching Equals; CInt rounds the decimals, so
        ' different results can share a hash.
        Return CInt(CInt(23 * 31 + ScoreForTeam) * 31 + ScoreForOpponent)
    End Function

    ''' <summary>
    ''' Determines if the compared <paramref name="obj"/> is identical.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' TryCast gives Nothing for other types, and Equals(Nothing) returns False.
        Return Equals(TryCast(obj, TeamResult))
    End Function

    ''' <summary>
    ''' Determines if the compared <paramref name="other"/> is identical.
    ''' </summary>
    Public Overloads Function Equals(other As TeamResult) As Boolean Implements IEquatable(Of TeamResult).Equals
        If other Is Nothing Then Return False
        If ReferenceEquals(Me, other) Then Return True
        Return other.ScoreForOpponent = ScoreForOpponent AndAlso other.ScoreForTeam = ScoreForTeam
    End Function

    ''' <summary> equality operator for easy comparing </summary>
    Public Shared Operator =(left As TeamResult, right As TeamResult) As Boolean
        ' Two Nothing references are equal; Nothing compared with an instance is not.
        If ReferenceEquals(left, right) Then Return True
        If left Is Nothing Then Return False
        Return left.Equals(right)
    End Operator

    ''' <summary> inequality operator for easy comparing </summary>
    Public Shared Operator <>(left As TeamResult, right As TeamResult) As Boolean
        If ReferenceEquals(left, right) Then Return False
        If left Is Nothing Then Return True
        Return Not left.Equals(right)
    End Operator

    ''' <summary>
    ''' Provides a shallow copy of itself.
    ''' </summary>
    ''' <param name="includeId">identifies if the Id is part of the copy.</param>
    ''' <param name="skipTimeStamp">identifies if the Timestamp is part of the copy.</param>
    Public Function Clone(Optional includeId As Boolean = False, Optional skipTimeStamp As Boolean = False) As TeamResult
        ' MemberwiseClone copies every field, including both score fields, into a new
        ' instance.
        Return DirectCast(MyBase.MemberwiseClone(), TeamResult)
    End Function

    ''' <summary>
    ''' Configures the scalar properties of the current instance to the specified recipient.
    ''' </summary>
    ''' <param name="recipient">The recipient instance to which the scalar properties of the current instance will be grafted.</param>
    Public Sub GraftScalarPropertiesOn(recipient As TeamResult, Optional skipTimeStamp As Boolean = False)
        ' Writes the protected setters directly, so no sign handling is applied; a null
        ' recipient throws.
        With recipient
            .ScoreForOpponent = ScoreForOpponent
            .ScoreForTeam = ScoreForTeam
        End With
    End Sub

End Class

''' <summary>
''' The result on the match.
''' </summary>
Public Class TeamsMatchResult
    Public Property HomeResult As TeamResult
    Public Property OutResult As TeamResult
End Class
