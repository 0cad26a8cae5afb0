Imports BellaLin.Bridge.Net5.ScoreCalculation.VictoryPoints
Imports BellaLin.Framework.Net5.Extensions

Namespace VictoryPoints

    ''' <summary>
    ''' Base class for Victorypoints calculations
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class VictoryPointsCalculatorBase
        Implements  ScoreCalculation.Interfaces.IVictorypointsCalculation

        ' Impvalue that represents a tie -> winning side gets _MidPoint points
        Protected _midPoint As Integer

        ''' <summary>
        ''' Convert an IMP value to a Victorypoint award
        ''' </summary>
        ''' <param name="numberOfBoards"></param>
        ''' <param name="imps"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public MustOverride Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal Implements  ScoreCalculation.Interfaces.IVictorypointsCalculation.ConvertImpToVp

        ''' <summary>
        ''' midPoint serves as the tie award and is what VictoryPointsForTie reads back; there is no
        ''' separate tie field.
        ''' </summary>
        Public Sub New(midPoint As Integer)
            Me._midPoint = midPoint
        End Sub

        Protected Const r As Decimal = 0.23606797749979D

        ''' <summary>
        ''' Calculate the maximum imp win given the number of boards.
        ''' </summary>
        ''' <param name="numberOfBoards"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function CalculateMaximumWin(numberOfBoards As Integer) As Decimal
            ' Math.Sqrt returns a Double, which is widened to Decimal here. For example, 16 boards
            ' give 15 * 4 = 60 imps and 9 boards give 45. The board count is expected to be
            ' non-negative.
            Return 15 * System.Math.Sqrt(numberOfBoards)
        End Function

        ''' <summary>
        ''' Default: The number of Victorypoints awarded in the case of a Tie between teams.
        ''' 
        ''' - Usually half the maximum number of Victorypoints an assigned to a win
        ''' - If not specified: Use the midpoint
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Property VictoryPointsForTie As Integer? Implements Interfaces.IVictorypointsCalculation.VictoryPointsForTie
            Get
                Return Me._midPoint
            End Get
            Set(value As Integer?)
                ' Setting the tie value overwrites the midpoint that derived calculators use.
                Me._midPoint = value.ToInteger(0)
            End Set
        End Property

    End Class


End Namespace
