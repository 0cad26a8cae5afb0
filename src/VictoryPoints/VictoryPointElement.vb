' Holds one row of a victory-point table: a range of board counts, a range of imp values, and the
' points given to the winner and the loser. The six instance fields are the serialized data
' members. The minimum and maximum imps and board counts are shared by all rows and are not
' serialized. Each row that calls CalculateMaxMin widens those shared ranges, and they keep
' growing until resetMaxAndMinValues restores their starting values. The subclasses set all six
' bounds first and only then call CalculateMaxMin.
Imports System.Runtime.Serialization

Namespace VictoryPoints

    ''' <summary>
    ''' A single row of a victorypoints table
    ''' </summary>
    ''' <remarks></remarks>
    <DataContract(IsReference:=True)>
    Public Class VictoryPointElement

        ''' <summary>
        ''' These six fields are the only data members, so a serialized row carries its own bounds
        ''' and points but not the shared ranges.
        ''' </summary>
        <DataMember>
        Private _numberOfBoardsLower As Integer
        <DataMember>
        Private _numberOfBoardsUpper As Integer
        <DataMember>
        Private _impsLower As Integer
        <DataMember>
        Private _impsUpper As Integer
        <DataMember>
        Private _pointsWinner As Integer
        <DataMember>
        Private _pointsLoser As Integer

        ''' <summary>
        ''' These fields are shared by every row in the process. The minimums start at
        ''' Integer.MaxValue and the maximums at 0, so the first CalculateMaxMin call replaces them.
        ''' </summary>
        Private Shared _minImps As Integer = Integer.MaxValue
        Private Shared _maxImps As Integer = 0
        Private Shared _minNumberOfBoards As Integer = Integer.MaxValue
        Private Shared _maxNumberOfBoards As Integer = 0

        ''' <summary>
        ''' The parameterless constructor leaves every bound and point value at zero and does not
        ''' change the shared ranges.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property NumberOfBoardsLower As Integer
            Get
                Return _numberOfBoardsLower
            End Get
            Set(value As Integer)
                ' The assignment is skipped when the value is unchanged, so the result is the same
                ' as a plain store. The other setters follow this pattern.
                If value <> _numberOfBoardsLower Then
                    _numberOfBoardsLower = value
                End If
            End Set
        End Property

        Public Property NumberOfBoardsUpper As Integer
            Get
                Return _numberOfBoardsUpper
            End Get
            Set(value As Integer)
                If value <> _numberOfBoardsUpper Then
                    _numberOfBoardsUpper = value
                End If
            End Set
        End Property

        Public Property ImpsLower As Integer
            Get
                Return _impsLower
            End Get
            Set(value As Integer)
                If value <> _impsLower Then
                    _impsLower = value
                End If
            End Set
        End Property

        Public Property ImpsUpper As Integer
            Get
                Return _impsUpper
            End Get
            Set(value As Integer)
                If value <> _impsUpper Then
                    _impsUpper = value
                End If
            End Set
        End Property

        Public Property PointsWinner As Integer
            Get
                Return _pointsWinner
            End Get
            Set(value As Integer)
                If value <> _pointsWinner Then
                    _pointsWinner = value
                End If
            End Set
        End Property

        Public Property PointsLoser As Integer
            Get
                Return _pointsLoser
            End Get
            Set(value As Integer)
                If value <> _pointsLoser Then
                    _pointsLoser = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The shared setters are public, so any caller can overwrite the accumulated ranges
        ''' directly.
        ''' </summary>
        Public Shared Property MinImps As Integer
            Get
                Return _minImps
            End Get
            Set(value As Integer)
                If value <> _minImps Then
                    _minImps = value
                End If
            End Set
        End Property

        Public Shared Property MaxImps As Integer
            Get
                Return _maxImps
            End Get
            Set(value As Integer)
                If value <> _maxImps Then
                    _maxImps = value
                End If
            End Set
        End Property

        Public Shared Property MinNumberOfBoards As Integer
            Get
                Return _minNumberOfBoards
            End Get
            Set(value As Integer)
                If value <> _minNumberOfBoards Then
                    _minNumberOfBoards = value
                End If
            End Set
        End Property

        Public Shared Property MaxNumberOfBoards As Integer
            Get
                Return _maxNumberOfBoards
            End Get
            Set(value As Integer)
                If value <> _maxNumberOfBoards Then
                    _maxNumberOfBoards = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Puts the shared ranges back to their starting values so that rows from an earlier table
        ''' do not widen the ranges of the next one.
        ''' </summary>
        Public Shared Sub resetMaxAndMinValues()
            MaxNumberOfBoards = 0
            MinNumberOfBoards = Integer.MaxValue
            MaxImps = 0
            MinImps = Integer.MaxValue
        End Sub

        ''' <summary>
        ''' Takes the minimums from this row's lower bounds and the maximums from its upper bounds.
        ''' It reads the instance properties, so they must be set before the call. For example, rows
        ''' with imps 0 to 2 and 3 to 6 leave MinImps at 0 and MaxImps at 6.
        ''' </summary>
        Protected Sub CalculateMaxMin()
            MinImps = Math.Min(ImpsLower, MinImps)
            MaxImps = Math.Max(ImpsUpper, MaxImps)
            MinNumberOfBoards = Math.Min(NumberOfBoardsLower, MinNumberOfBoards)
            MaxNumberOfBoards = Math.Max(NumberOfBoardsUpper, MaxNumberOfBoards)
        End Sub

    End Class
End Namespace
