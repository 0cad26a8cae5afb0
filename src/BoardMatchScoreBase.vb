' Holds one board score with its frequency and match score, plus the contestants and board results
' that share that score.
Imports System.Collections.Generic
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Public Class BoardMatchScoreBase(Of TContestant)
    Implements IBoardMatchScore(Of TContestant)
    ''' <summary>
    ''' Both lists are created here, and the public constructor chains to this one, so a newly built
    ''' instance never has Nothing lists.
    ''' </summary>
    Protected Sub New()
        Participants = New List(Of TContestant)
        BoardResults = New List(Of IBoardResult(Of TContestant))
    End Sub
    Public Sub New(score As Integer, frequency As Decimal, Optional mps As Decimal = 0D)
        Me.New
        Me.Score = score
        Me.Frequency = frequency
        ' When mps is omitted, the match score starts at 0.
        Me.MatchScore = mps
    End Sub
    Public Overridable Property Score As Integer Implements IBoardMatchScore(Of TContestant).Score
    Public Overridable Property Frequency As Decimal Implements IBoardMatchScore(Of TContestant).Frequency
    Public Overridable Property MatchScore As Decimal Implements IBoardMatchScore(Of TContestant).MatchScore
    Public Property Participants As List(Of TContestant) Implements IBoardMatchScore(Of TContestant).Participants
    Public Property BoardResults As List(Of IBoardResult(Of TContestant)) Implements IBoardMatchScore(Of TContestant).BoardResults
End Class
