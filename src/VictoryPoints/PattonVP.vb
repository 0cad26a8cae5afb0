' Builds a victory-point row that covers exactly one board count, with both bounds set to it.
Imports System.Runtime.Serialization

Namespace VictoryPoints
    <DataContract(IsReference:=True)>
    Public Class PattonVP
        Inherits VictoryPointElement

        Public Sub New(numberOfBoards As Integer, impsLower As Integer, impsUpper As Integer, pointsWinner As Integer)
            MyBase.NumberOfBoardsLower = numberOfBoards
            MyBase.NumberOfBoardsUpper = numberOfBoards
            MyBase.ImpsLower = impsLower
            MyBase.ImpsUpper = impsUpper
            MyBase.PointsWinner = pointsWinner
            ' The sides share two points per board. With 4 boards and 5 to the winner, the loser
            ' gets 8 - 5 = 3.
            MyBase.PointsLoser = 2 * numberOfBoards - pointsWinner

            MyBase.CalculateMaxMin()
        End Sub
    End Class
End Namespace
