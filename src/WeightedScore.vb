' Pairs a point score with an integer weight and, optionally, the contract the score came from.
' Both public constructors end in the three-argument constructor. The contract-only form first
' computes the score from the contract.
Imports BellaLin.Bridge.Net5.Domain
Imports BellaLin.Bridge.Net5.Interfaces

''' <summary>
''' A pointscore with its weight and the contract it was made with
''' </summary>
''' <remarks></remarks>
Public Class WeightedScore
    Implements IWeightedScore

    Private _Score As Integer

    Public Overridable Property PointScore As Integer Implements IWeightedScore.PointScore
        Get
            Return _Score
        End Get
        Set(value As Integer)
            _Score = value
        End Set
    End Property

    Public Overridable Property Weight As Integer Implements IWeightedScore.Weight

    Public Overridable Property Contract As BridgeContract Implements IWeightedScore.Contract

    ''' <summary>
    ''' This protected constructor lets subclasses start with default values.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Sub New(score As Integer, Optional weight As Integer = 1, Optional Contract As BridgeContract = Nothing)
        Me.PointScore = score
        Me.Weight = weight
        ' The stored Contract is the result of Clone, not the caller's reference. Passing Nothing
        ' leaves Contract unset.
        If Contract IsNot Nothing Then
            Me.Contract = Contract.Clone()
        End If
    End Sub

    Public Sub New(contract As BridgeContract, Optional weight As Integer = 1)
        ' PointScoreCalculator produces the score from the contract, with Nothing as its second
        ' argument.
        Me.New(New PointScoreCalculator().CalculateScore(contract, Nothing), weight, contract)
    End Sub

    ''' <summary>
    ''' Passes Contract back through the main constructor, so the copy holds a fresh Clone result of
    ''' the contract.
    ''' </summary>
    Public Overridable Function Clone() As IWeightedScore Implements IWeightedScore.Clone
        Return New WeightedScore(Me.PointScore, Me.Weight, Me.Contract)
    End Function

End Class
