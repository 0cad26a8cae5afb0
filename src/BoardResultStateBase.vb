''' <summary>
''' The state of a board result, derived from its Status.
''' </summary>
Public MustInherit Class BoardResultStateBase

    Public Overridable Property Status As BoardResultStatus

    ''' <summary>
    ''' An ordinary played result, a serious error and a skipped round carry a natural score;
    ''' adjusted, forfeited and not-played results do not.
    ''' </summary>
    Public Overridable ReadOnly Property HasNaturalScore As Boolean
        Get
            Select Case Status
                Case BoardResultStatus.Normal, BoardResultStatus.Serious_Error, BoardResultStatus.RoundSkipped
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Every status that was set carries a score, natural or assigned, except a board not played.
    ''' </summary>
    Public Overridable ReadOnly Property HasResult As Boolean
        Get
            Return Status <> BoardResultStatus.Default AndAlso Status <> BoardResultStatus.Not_Played
        End Get
    End Property

    Public Overridable ReadOnly Property HasCalculatableResult As Boolean
        Get
            Return HasNaturalScore
        End Get
    End Property

    ''' <summary>
    ''' A result counts as processed once a status has been set.
    ''' </summary>
    Public Overridable ReadOnly Property HasBeenProcessed As Boolean
        Get
            Return Status <> BoardResultStatus.Default
        End Get
    End Property

End Class
