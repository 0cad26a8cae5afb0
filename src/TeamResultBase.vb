Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

''' <summary>
''' Base class for results per team per match
''' </summary>
Public MustInherit Class TeamResultBase

    ''' <summary>
    ''' TeamResult overrides both score properties with its own fields, so for TeamResult
    ''' instances these fields are not the ones read or written.
    ''' </summary>
    Private _scoreForTeam As Decimal
    Private _scoreForOpponent As Decimal

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' The score for the 'Home' team.
    ''' </summary>
    ''' <remarks>The Score for the Home team minus its opponent; Negative in case its opponent scores higher.</remarks>
    Public Overridable Property ScoreForTeam As Decimal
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
    Public Overridable Property ScoreForOpponent As Decimal
        Get
            Return _scoreForOpponent
        End Get
        Protected Set(value As Decimal)
            _scoreForOpponent = value
        End Set
    End Property

    ''' <summary>
    ''' The surplus for the 'Home' team.
    ''' </summary>
    ''' <remarks>The Score for the Home team minus its opponent; Negative in case its opponent scores higher.</remarks>
    Public ReadOnly Property Surplus As Decimal
        Get
            ' Example: ScoreForTeam 30 and ScoreForOpponent 12 give Surplus 18 and
            ' SurplusForOpponent -18.
            Return ScoreForTeam - ScoreForOpponent
        End Get
    End Property

    ''' <summary>
    ''' The surplus for the 'Out' team.
    ''' </summary>
    ''' <remarks>The Score for the Out team minus its opponent; Negative in case its opponent scores higher.</remarks>
    Public ReadOnly Property SurplusForOpponent As Decimal
        Get
            Return decimal.MinusOne * Surplus
        End Get
    End Property

    ''' <summary>
    ''' Gets the result of the team.
    ''' </summary>
    Public Function GetScoreForTeam(matchPosition As TeamsMatchPosition) As Decimal
        ' Bye is read from the team's side, like Home; any other value throws
        ' ArgumentOutOfRangeException.
        Select Case matchPosition
            Case TeamsMatchPosition.Home : Return ScoreForTeam
            Case TeamsMatchPosition.Out : Return ScoreForOpponent
            Case TeamsMatchPosition.Bye : Return ScoreForTeam
            Case Else : Throw New ArgumentOutOfRangeException($"The match posititon value {matchPosition} is invalid to retrieve the result for the team.")
        End Select
    End Function

    ''' <summary>
    ''' Gets the result of the opponent.
    ''' </summary>
    Public Function GetScoreForOpponent(matchPosition As TeamsMatchPosition) As Decimal
        ' Mirror of GetScoreForTeam: Home and Bye return the opponent's score, Out returns the
        ' team's.
        Select Case matchPosition
            Case TeamsMatchPosition.Home : Return ScoreForOpponent
            Case TeamsMatchPosition.Out : Return ScoreForTeam
            Case TeamsMatchPosition.Bye : Return ScoreForOpponent
            Case Else : Throw New ArgumentOutOfRangeException($"The match posititon value {matchPosition} is invalid to retrieve the result for the opponent.")
        End Select
    End Function

    ''' <summary>
    ''' Determines if the result is in coherence with the other Team result.
    ''' </summary>
    Public Function IsReciprocalWith(other As TeamResultBase) As Boolean
        ' Exact decimal comparison of crossed sides, e.g. 30-12 here matches 12-30 in other. A
        ' null other throws NullReferenceException.
        Return ScoreForTeam = other.ScoreForOpponent AndAlso ScoreForOpponent = other.ScoreForTeam
    End Function

    ''' <summary>
    ''' Determines if the result is empty.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' A 0-0 result counts as empty, so a filled result with both sides zero cannot be
            ' told apart from an unfilled one.
            Return ScoreForTeam = Decimal.Zero AndAlso ScoreForOpponent = Decimal.Zero
        End Get
    End Property

    ''' <summary>
    ''' Goes through the overridable setters, so a derived class resets its own storage.
    ''' </summary>
    Public Overridable Sub Reset()
        ScoreForOpponent = Decimal.Zero
        ScoreForTeam = Decimal.Zero
    End Sub

End Class

''' <summary>
''' Represents a score correction for a match between one team and one opponent
''' </summary>
Public Class TeamResultCorrection
    Inherits TeamResultBase

    ''' <summary>Creates an empty TeamResultCorrection</summary>
    Public Shared Function Empty() As TeamResultCorrection
        ' A new instance on every call, so callers can change it without affecting other
        ' callers.
        Return New TeamResultCorrection(Decimal.Zero, Decimal.Zero)
    End Function

    ''' <summary>
    ''' For EF purposes only
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>Creates a new <see cref="TeamResultCorrection"/> instance</summary>
    ''' <param name="correctionForTeam">The correction for the 'Home' team</param>
    ''' <param name="correctionForOpponent">The correction for the 'Out' team</param>
    Public Sub New(correctionForTeam As Decimal, correctionForOpponent As Decimal)
        ' Stored as given, including negative values; no sign splitting is applied, unlike the
        ' TeamResult constructor.
        MyBase.ScoreForTeam = correctionForTeam
        MyBase.ScoreForOpponent = correctionForOpponent
    End Sub

    ''' <summary>Sets the new correction for the 'Home' team to the given value</summary>
    Public Sub SetCorrectionForTeam(correction As Decimal)
        MyBase.ScoreForTeam = correction
    End Sub

    ''' <summary>Sets the new correction for the 'Out' team to the given value</summary>
    Public Sub SetCorrectionForOpponent(correction As Decimal)
        MyBase.ScoreForOpponent = correction
    End Sub

    ''' <summary>Sets the new correction to the given value</summary>
    Public Sub SetCorrection(correction As TeamResultCorrection)
        MyBase.ScoreForTeam = correction.ScoreForTeam
        MyBase.ScoreForOpponent = correction.ScoreForOpponent
    End Sub

    ''' <summary>Add the given correction to the existing correction</summary>
    Public Sub AddCorrection(correction As TeamResultCorrection)
        ' Added side to side; e.g. 3-0 plus 0-2 gives 3-2.
        MyBase.ScoreForTeam += correction.ScoreForTeam
        MyBase.ScoreForOpponent += correction.ScoreForOpponent
    End Sub

End Class
