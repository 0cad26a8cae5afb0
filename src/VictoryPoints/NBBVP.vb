' Builds one victory-point table row from the winner's points, then widens the shared table
' ranges.
Imports System.Runtime.Serialization

Namespace VictoryPoints
    <DataContract(IsReference:=True)>
    Public Class NBBVP
        Inherits VictoryPointElement

        Public Sub New(numberOfBoardsLower As Integer, numberOfBoardsUpper As Integer, impsLower As Integer, impsUpper As Integer, pointsWinner As Integer)
            MyBase.NumberOfBoardsLower = numberOfBoardsLower
            MyBase.NumberOfBoardsUpper = numberOfBoardsUpper
            MyBase.ImpsLower = impsLower
            MyBase.ImpsUpper = impsUpper
            MyBase.PointsWinner = pointsWinner
            ' The two sides always share 20 points, so a winner with 14 leaves the loser 6.
            MyBase.PointsLoser = 20 - pointsWinner

            MyBase.CalculateMaxMin()
        End Sub
    End Class
End Namespace
