' Stand-in for the outside bridge framework's contract and its duplicate scoring.
Namespace BellaLin.Bridge.Net5.Domain

    Public Enum Denomination
        Clubs
        Diamonds
        Hearts
        Spades
        NoTrump
    End Enum

    Public Enum Doubling
        Undoubled = 1
        Doubled = 2
        Redoubled = 4
    End Enum

    ''' <summary>A played contract: level, denomination, doubling, vulnerability and the tricks declarer took.</summary>
    Public Class BridgeContract

        Public Sub New(level As Integer, denomination As Denomination, tricks As Integer,
                       Optional doubling As Doubling = Doubling.Undoubled, Optional vulnerable As Boolean = False)
            Me.Level = level
            Me.Denomination = denomination
            Me.Tricks = tricks
            Me.Doubling = doubling
            Me.Vulnerable = vulnerable
        End Sub

        Public Property Level As Integer
        Public Property Denomination As Denomination
        Public Property Tricks As Integer
        Public Property Doubling As Doubling
        Public Property Vulnerable As Boolean

        Public Function Clone() As BridgeContract
            Return DirectCast(MemberwiseClone(), BridgeContract)
        End Function

    End Class

    ''' <summary>Scores a contract by the laws of duplicate bridge, from declarer's side.</summary>
    Public Class PointScoreCalculator

        ''' <summary>With Nothing for vulnerable, the contract's own vulnerability counts.</summary>
        Public Function CalculateScore(contract As BridgeContract, vulnerable As Boolean?) As Integer
            Dim isVulnerable = vulnerable.GetValueOrDefault(contract.Vulnerable)
            Dim factor = CInt(contract.Doubling)
            Dim overtricks = contract.Tricks - (contract.Level + 6)

            If overtricks < 0 Then Return -Penalty(-overtricks, factor, isVulnerable)

            Dim trickValue = If(contract.Denomination <= Denomination.Diamonds, 20, 30)
            Dim contractPoints = factor * (trickValue * contract.Level + If(contract.Denomination = Denomination.NoTrump, 10, 0))
            Dim score = contractPoints + If(contractPoints >= 100, If(isVulnerable, 500, 300), 50)
            If contract.Level = 6 Then score += If(isVulnerable, 750, 500)
            If contract.Level = 7 Then score += If(isVulnerable, 1500, 1000)
            If factor = 1 Then
                score += overtricks * trickValue
            Else
                score += 25 * factor + overtricks * If(isVulnerable, 100, 50) * factor
            End If
            Return score
        End Function

        Private Shared Function Penalty(undertricks As Integer, factor As Integer, vulnerable As Boolean) As Integer
            If factor = 1 Then Return undertricks * If(vulnerable, 100, 50)
            Dim doubled As Integer
            If vulnerable Then
                doubled = 200 + 300 * (undertricks - 1)
            Else
                doubled = 100 + 200 * Math.Min(undertricks - 1, 2) + 300 * Math.Max(undertricks - 3, 0)
            End If
            Return doubled * factor \ 2
        End Function

    End Class

End Namespace
