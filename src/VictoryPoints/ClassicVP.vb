' Builds one victory-point table row from the loser's points, derives the winner's share, and
' widens the shared table ranges.
Imports System.Runtime.Serialization

Namespace VictoryPoints
    <DataContract(IsReference:=True)>
    Public Class ClassicVP
        Inherits VictoryPointElement

        Public Sub New(numberOfBoardsLower As Integer, numberOfBoardsUpper As Integer, impsLower As Integer, impsUpper As Integer, pointsLoser As Integer)
            MyBase.NumberOfBoardsLower = numberOfBoardsLower
            MyBase.NumberOfBoardsUpper = numberOfBoardsUpper
            MyBase.ImpsLower = impsLower
            MyBase.impsUpper = impsUpper
            MyBase.PointsLoser = pointsLoser
            ' The winner gets 30 minus the loser, capped at 25. A loser with 3 gives a winner 25;
            ' a loser with 8 gives 22.
            MyBase.PointsWinner = Math.Min(30 - pointsLoser, 25)

            MyBase.CalculateMaxMin()
        End Sub
    End Class
End Namespace
