' Gives the opposite side of a team match position: Home and Out swap with each other, while
' NotSet and Bye map to themselves.
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Namespace Extensions
Public Module Extensions

  ''' <summary>
  ''' Gets the opposite team match position.
  ''' </summary>
  Public Function Opposite(ByVal matchPosition As TeamsMatchPosition) As TeamsMatchPosition
    Select Case matchPosition
      Case TeamsMatchPosition.Home
        Return TeamsMatchPosition.Out
      Case TeamsMatchPosition.Out
        Return TeamsMatchPosition.Home
      Case TeamsMatchPosition.NotSet
        Return TeamsMatchPosition.NotSet
      Case TeamsMatchPosition.Bye
        Return TeamsMatchPosition.Bye
      Case Else
        ' Any other value, such as an integer cast to the enum that it does not define, throws
        ' instead of being returned unchanged.
        Throw New ArgumentOutOfRangeException(
          String.Format("The value {0} is invalid and cannot be reversed.", matchPosition))
    End Select
  End Function

End Module
End Namespace
