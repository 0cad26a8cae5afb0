' Stand-in for the outside bridge framework's interfaces: only the members the library uses.
Imports BellaLin.Bridge.Net5.Domain

Namespace BellaLin.Bridge.Net5.Interfaces

    ''' <summary>A point score with its weight and the contract it was made with.</summary>
    Public Interface IWeightedScore
        Property PointScore As Integer
        Property Weight As Integer
        Property Contract As BridgeContract
        Function Clone() As IWeightedScore
    End Interface

    ''' <summary>A weighted score with its share of the result's frequency.</summary>
    Public Interface IRelativeWeightedScore
        Inherits IWeightedScore
        Property Fraction As Decimal
        Overloads Function Clone() As IRelativeWeightedScore
    End Interface

    ''' <summary>The ways a board can be scored; a result holds one of them.</summary>
    <Flags>
    Public Enum ScoreMethodFlags
        Undefined = 0
        Matchpoint = 1
        MatchpointAnnotated = 2
        Imp = 4
        ImpPerSet = 8
        ImpTypeClassic = 16
        ImpTypeBuchholz = 32
        ActualType = 64
        Bam = 128
        BamIPatton = 256
    End Enum

End Namespace

Namespace Interfaces

    ''' <summary>One score method, as handed to a board result.</summary>
    Public Class SingleScoreMethod

        Public Sub New(scoreMethod As BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags)
            Me.ScoreMethod = scoreMethod
        End Sub

        Public ReadOnly Property ScoreMethod As BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags

        Public Shared Function MatchPoint() As SingleScoreMethod
            Return New SingleScoreMethod(BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags.Matchpoint)
        End Function

        Public Shared Function TeamImp() As SingleScoreMethod
            Return New SingleScoreMethod(BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags.Imp)
        End Function

        Public Shared Function ButlerImp() As SingleScoreMethod
            Return New SingleScoreMethod(BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags.ImpTypeClassic)
        End Function

        Public Shared Function CrossImp() As SingleScoreMethod
            Return New SingleScoreMethod(BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags.ImpPerSet)
        End Function

        Public Shared Widening Operator CType(scoreMethod As BellaLin.Bridge.Net5.Interfaces.ScoreMethodFlags) As SingleScoreMethod
            Return New SingleScoreMethod(scoreMethod)
        End Operator

    End Class

End Namespace
