Namespace Interfaces

    ''' <summary>
    ''' One point score on a board: how often it was scored, by whom, and the match score it earned.
    ''' </summary>
    Public Interface IBoardMatchScore(Of TContestant)
        Property Score As Integer
        Property Frequency As Decimal
        Property MatchScore As Decimal
        Property Participants As List(Of TContestant)
        Property BoardResults As List(Of IBoardResult(Of TContestant))
    End Interface

    ''' <summary>
    ''' What a board calculator tells about itself.
    ''' </summary>
    Public Interface ICalculation(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
        ReadOnly Property ScoreMethod As Global.Interfaces.SingleScoreMethod
        Property ExpectedScores As Integer
        ReadOnly Property DigitsBehindComma As Short
        ReadOnly Property Frequencies As SortedDictionary(Of Integer, TMatchScore)
        Property DateScoreCalculator As IDateScore(Of TContestant)
    End Interface

    ''' <summary>
    ''' The BAM settings of a BAM calculator.
    ''' </summary>
    Public Interface IBamCalculation(Of TContestant, TBoardResult As IBoardResult(Of TContestant), TMatchScore As {IBoardMatchScore(Of TContestant), New})
        Property BamDigitsBehindComma As Short
        Property BamTop As Decimal
        Property BamBottom As Decimal
        Property BamTreshold As Short
        Property IsPatton As Boolean
    End Interface

End Namespace
