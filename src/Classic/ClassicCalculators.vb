' Binds the generic scoring bases to string contestants and string board keys for classic scoring.
' BoardResult carries the keys of the results it is compared with. The team IMP and BAM
' calculators resolve those keys against the same batch, link each result to its counterpart and
' then hand the batch to the base class. The matchpoint classes only fix the generic arguments and
' pass constructor arguments through.
Imports BellaLin.Bridge.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Classic

Namespace Classic

Public Class BoardMatchScore
    Inherits BoardMatchScoreBase(Of String)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(score As Integer, frequency As Decimal, Optional mps As Decimal = Nothing)
        MyBase.New(score, frequency, mps)
    End Sub

    ''' <summary>
    ''' Copies participants, frequency, match score and score from an existing base score into a new
    ''' instance.
    ''' </summary>
    Public Sub New(baseScore As BoardMatchScoreBase(Of String))
        Me.Participants = baseScore.Participants
        Me.Frequency = baseScore.Frequency
        Me.MatchScore = baseScore.MatchScore
        Me.Score = baseScore.Score
    End Sub

End Class

Public Class BoardResult
    Inherits BoardResultBase(Of String)

    ''' <summary>
    ''' Overloads without a direction pass PairDirection.None, and those without a score method pass
    ''' SingleScoreMethod.MatchPoint; frequency defaults to 1 and status to Regular.
    ''' </summary>
    Public Sub New(key As String, direction As PairDirection, scoreMethod As Global.Interfaces.SingleScoreMethod, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, direction, scoreMethod, frequency, status)
    End Sub

    Public Sub New(key As String, direction As PairDirection, weightedScore As IWeightedScore, scoreMethod As Global.Interfaces.SingleScoreMethod, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, direction, weightedScore, scoreMethod, frequency, status)
    End Sub

    Public Sub New(key As String, direction As PairDirection, weightedScore As IWeightedScore, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, direction, weightedScore, Global.Interfaces.SingleScoreMethod.MatchPoint, frequency, status)
    End Sub

    Public Sub New(key As String, direction As PairDirection, weightedScores As IEnumerable(Of IWeightedScore), scoreMethod As Global.Interfaces.SingleScoreMethod, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, direction, weightedScores, scoreMethod, frequency, status)
    End Sub

    Public Sub New(key As String, direction As PairDirection, weightedScores As IEnumerable(Of IWeightedScore), Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, direction, weightedScores, Global.Interfaces.SingleScoreMethod.MatchPoint, frequency, status)
    End Sub


    Public Sub New(key As String, scoreMethod As Global.Interfaces.SingleScoreMethod, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, PairDirection.None, scoreMethod, frequency, status)
    End Sub

    Public Sub New(key As String, weightedScore As IWeightedScore, scoreMethod As Global.Interfaces.SingleScoreMethod, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, PairDirection.None, weightedScore, scoreMethod, frequency, status)
    End Sub

    Public Sub New(key As String, weightedScore As IWeightedScore, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, PairDirection.None, weightedScore, Global.Interfaces.SingleScoreMethod.MatchPoint, frequency, status)
    End Sub

    Public Sub New(key As String, weightedScores As IEnumerable(Of IWeightedScore), scoreMethod As Global.Interfaces.SingleScoreMethod, Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, PairDirection.None, weightedScores, scoreMethod, frequency, status)
    End Sub

    Public Sub New(key As String, weightedScores As IEnumerable(Of IWeightedScore), Optional frequency As Integer = 1, Optional status As BoardResultStatus = BoardResultStatus.Regular)
        MyBase.New(key, PairDirection.None, weightedScores, Global.Interfaces.SingleScoreMethod.MatchPoint, frequency, status)
    End Sub

    ''' <summary>
    ''' Starts empty; the calculators below call Single on it, which throws unless exactly one key
    ''' is set, so a result that needs a key lookup must carry exactly one key.
    ''' </summary>
    Public Property ResultKeysToCompareTo As IEnumerable(Of String) = New List(Of String)

End Class

Public Class ClassicTeamIMPCalculator
    Inherits TeamIMPCalculatorBase(Of String, BoardResult, BoardMatchScore)

    Public Sub New(settings As IIMPScoreCalculationSettings, Optional digitsBehindComma As Short = 0)
        MyBase.New(settings, digitsBehindComma)
    End Sub

    ''' <summary>
    ''' Each result is linked before the base class sees the batch, so the base receives results
    ''' that already know their counterpart.
    ''' </summary>
    Public Overrides Sub AddBoardResults(results As IEnumerable(Of BoardResult))
        For Each thisResult In results
            ' A counterpart that is already linked is used first, and SingleOrDefault throws if
            ' more than one is linked. Otherwise the single key is matched against BoardKey within
            ' this batch, e.g. result "A" with key "B" is paired with the result whose BoardKey is
            ' "B".
            Dim resultToCompareTo = thisResult.ResultsToCompareTo.SingleOrDefault
            If resultToCompareTo Is Nothing Then resultToCompareTo = results.FirstOrDefault(Function(otherResult) thisResult.ResultKeysToCompareTo.Single = otherResult.BoardKey)

            ' Reached when no result in the batch has the expected key; the base method is then
            ' not called, though results earlier in the loop are already linked.
            If resultToCompareTo Is Nothing Then _
                Throw New InvalidOperationException($"No result to compare to was defined for result with id {thisResult.BoardKey}. The result to compare to should have id {thisResult.ResultKeysToCompareTo.Single}")

            thisResult.AddResultToCompareTo(resultToCompareTo)
        Next

        MyBase.AddBoardResults(results)
    End Sub

End Class

Public Class BamCalculator
    Inherits BamCalculatorBase(Of String, BoardResult, BoardMatchScore)

    ''' <summary>
    ''' Passes False and the threshold through to BamCalculatorBase; the two digit counts are passed
    ''' separately for the BAM and team results.
    ''' </summary>
    Public Sub New(settings As IIMPScoreCalculationSettings, bamDigitsBehindComma As Short, teamDigitsBehindComma As Short, bamTreshold As Short)
        MyBase.New(settings, bamDigitsBehindComma, teamDigitsBehindComma, False, bamTreshold)
    End Sub

    Public Overrides Sub AddBoardResults(results As IEnumerable(Of BoardResult))
        For Each thisResult In results
            ' Unlike the team IMP calculator, an existing link is ignored and the counterpart is
            ' always looked up by key in this batch; an empty key list makes Single throw before
            ' the check below.
            Dim resultToCompareTo = results.FirstOrDefault(Function(otherResult) thisResult.ResultKeysToCompareTo.Single = otherResult.BoardKey)

            If resultToCompareTo Is Nothing Then _
                Throw New InvalidOperationException($"No result to compare to was defined for result with id {thisResult.BoardKey}. The result to compare to should have id {thisResult.ResultKeysToCompareTo.Single}")

            thisResult.AddResultToCompareTo(resultToCompareTo)
        Next

        MyBase.AddBoardResults(results)
    End Sub

End Class

''' <summary>
''' Abstract, so only subclasses can be created; both constructors pass their arguments straight to
''' MatchpointCalculatorBase.
''' </summary>
Public MustInherit Class ClassicMPCalculator
    Inherits MatchpointCalculatorBase(Of String, BoardResult, BoardMatchScore)

    Public Sub New(Optional expectedScores As Integer = NotSet, Optional digitsAfterComma As Short = 1)
        MyBase.New(expectedScores, digitsAfterComma)
    End Sub

    Public Sub New(results As IEnumerable(Of BoardResult), Optional expectedScores As Integer = NotSet)
        MyBase.New(results, expectedScores)
    End Sub
End Class

''' <summary>
''' Fixes the generic arguments only; all behaviour comes from the Neuberg base.
''' </summary>
Public Class ClassicNeubergMPCalculator
    Inherits NeubergMatchpointCalculatorBase(Of String, BoardResult, BoardMatchScore)
End Class

Public Class ClassicPreNeubergMPCalculator
    Inherits PreNeubergMatchpointCalculatorBase(Of String, BoardResult, BoardMatchScore)
End Class

End Namespace
