Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions
Imports Interfaces
Imports system.Collections.Generic

''' <summary> Structure holding the conversion table that converts a score-difference into IMPs </summary>
Public Structure ScoreToImpConversion
    ''' <summary>Creates a new <see cref="ScoreToImpConversion"/></summary>
    Public Sub New(lowerBound As Short, upperBound As Short, imps As Short)
        ' Values are stored as given; nothing here checks that LowerBound does not exceed
        ' UpperBound, or that ranges in a table do not overlap.
        Me.LowerBound = lowerBound
        Me.UpperBound = upperBound
        Me.IMPs = imps
    End Sub
    ''' <summary>The score difference that is the lower bound for this conversion</summary>
    Public Property LowerBound As Short
    ''' <summary>The score difference that is the upper bound for this conversion</summary>
    Public Property UpperBound As Short
    ''' <summary>The number of Imps belonging to the score difference</summary>
    Public Property IMPs As Short
End Structure
