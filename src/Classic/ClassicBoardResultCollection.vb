' Ties the board-result collection base to string contestants and the classic result types.
Namespace Classic

Public Class ClassicBoardResultCollection
  Inherits BoardResultCollectionBase(Of String, BoardResult, BoardMatchScore)
End Class

End Namespace
