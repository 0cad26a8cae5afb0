' Describes one fault found while checking a victory-point table. It holds a code for the kind of
' fault and the board count where it occurred, and it can also hold the imp value and the upper
' board bounds of the previous and current rows.
Namespace VictoryPoints

    Public Enum VPValidationErrorCodes
        NotSet
        DuplicateValuesError
        MissingValuesError
        IntervalErrorNumberOfBoards
        IntervalErrorImps
        DifferentIntervalError
    End Enum

    Public Structure VPRowValidationError

        Public Property Errorcode As VPValidationErrorCodes
        Public Property Imps As Integer?
        Public Property NumberOfBoards As Integer
        Public Property NumberOfBoardsUpperPrevious As Integer?
        Public Property NumberOfBoardsUpperCurrent As Integer?

        ''' <summary>
        ''' Only the error code and the board count are required. The imps and both upper bounds
        ''' stay Nothing unless the caller passes them.
        ''' </summary>
        Public Sub New(errorCode As VPValidationErrorCodes, numberOfBoards As Integer, Optional imps As Integer? = Nothing, Optional numberOfBoardsUpperPrevious As Integer? = Nothing, Optional numberOfBoardsUpperCurrent As Integer? = Nothing)
            Me.Errorcode = errorCode
            Me.Imps = imps
            Me.NumberOfBoards = numberOfBoards
            Me.NumberOfBoardsUpperPrevious = numberOfBoardsUpperPrevious
            Me.NumberOfBoardsUpperCurrent = numberOfBoardsUpperCurrent
        End Sub

    End Structure
End Namespace
