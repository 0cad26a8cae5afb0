' Extends a weighted score with a Fraction that Clone carries over to the copy.
Imports BellaLin.Bridge.Net5.Interfaces

Public Class RelativeWeightedScore
    Inherits WeightedScore
    Implements IRelativeWeightedScore

    Public Overridable Property Fraction() As Decimal Implements IRelativeWeightedScore.Fraction

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies Weight and PointScore from any IWeightedScore but starts Fraction at zero.
    ''' </summary>
    Public Sub New(ByVal weightedScore As IWeightedScore)
        Me.Weight = weightedScore.Weight
        Me.PointScore = weightedScore.PointScore
        Me.Fraction = 0
    End Sub

    Public Overloads Function Clone() As IRelativeWeightedScore Implements IRelativeWeightedScore.Clone
        ' Sets Fraction after the copy constructor has zeroed it.
        Return New RelativeWeightedScore(MyBase.Clone()) With {.Fraction = Me.Fraction}
    End Function
End Class
