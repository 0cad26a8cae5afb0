' Converts an IMP margin to a whole number of victory points on a scale from 0 to twice the
' midpoint. For each VP step above the midpoint, it inverts the continuous curve halfway between
' steps to get an IMP threshold. It then lowers thresholds until no second difference is negative,
' and scores by finding the first threshold the margin does not exceed. Margins above the maximum
' win score 0 or the full scale.
Namespace VictoryPoints

	Public Class DiscreteVictoryPointsCalculator : Inherits VictoryPointsCalculatorBase

    Public Sub New(Optional midPoint As Integer = 10)
        MyBase.New(midPoint)
    End Sub

	Public Overrides Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal

    If numberOfBoards < 0 Then Throw New ArgumentException("Number of boards must be greater than or equal to zero.")

    Dim VPMatchScore As Decimal
    Dim maximumWin As Decimal
    Dim negativeElementIndex As Integer
    ' Index _midPoint + 1 stays zero; it gives the search below a stopping slot and absorbs the +1
    ' update when index _midPoint is corrected.
    Dim ImpLevels() As Integer = New Integer(_midPoint + 1) {}
    Dim i As Integer
    Dim DoubleDiffArray() As Integer = New Integer(_midPoint + 1) {}
    Dim impAbs As Decimal
    Dim meanVpValue As Decimal
    Dim value As Decimal

    negativeElementIndex = 2

    impAbs = Math.Abs(imps)

    maximumWin = CalculateMaximumWin(numberOfBoards)

    If impAbs > maximumWin Then
      If imps > 0 Then
        value = 2 * _midPoint
      Else
        value = 0
      End If
    Else
      For i = 1 To _midPoint
        ' Halfway points between VP steps, e.g. midpoint 10 gives 10.5 for i = 1 and 19.5 for i =
        ' 10.
        meanVpValue = _midPoint - 0.5 + i
        ImpLevels(i) = Math.Floor(ConvertVPtoIMP(numberOfBoards, meanVpValue))
      Next
      ' Mirrors the first threshold below zero, e.g. ImpLevels(1) = 2 gives ImpLevels(0) = -3, so
      ' the second difference at index 2 has a base point.
      ImpLevels(0) = -ImpLevels(1) - 1

      DoubleDiffArray(0) = 0
      DoubleDiffArray(1) = 0
      For i = 2 To _midPoint
        DoubleDiffArray(i) = ImpLevels(i - 2) + ImpLevels(i) - (2 * ImpLevels(i - 1))
      Next

      While negativeElementIndex <> -1
        negativeElementIndex = FirstNegativeElement(DoubleDiffArray)
        If negativeElementIndex <> -1 Then
          ' Lowering level k-1 by one changes the second differences at k-1 by -1, at k by +2 and
          ' at k+1 by -1, so the array is updated without recomputing it; the loop repeats until
          ' no index from 2 up has a negative entry.
          ImpLevels(negativeElementIndex - 1) -= 1

          DoubleDiffArray(negativeElementIndex - 1) -= 1
          DoubleDiffArray(negativeElementIndex) += 2
          DoubleDiffArray(negativeElementIndex + 1) -= 1
        End If
      End While

      Dim thresholdReached As Boolean
      thresholdReached = False
      i = 0

      While thresholdReached = False
        i += 1
        If ImpLevels(i) >= impAbs Or i = _midPoint + 1 Then
          thresholdReached = True
        End If
      End While

      ' The index becomes the score, e.g. midpoint 10: a margin within ImpLevels(1) gives i = 1
      ' and 10 VPs, while a margin beyond every threshold gives i = 11 and 20 VPs.
      VPMatchScore = i + _midPoint - 1
      If imps < 0 Then
        'Return negative value if difference is in negative range
        VPMatchScore = (2 * _midPoint) - VPMatchScore
      End If
      value = VPMatchScore
    End If

    Return value

	End Function

  Private Function ConvertVPtoIMP(numberOfBoards As Integer, vps As Decimal) As Decimal

    Dim maximumWin As Decimal = CalculateMaximumWin(numberOfBoards)

    ' Solves vp = midpoint + midpoint * (1 - r^(x / maximumWin)) / (1 - r) for the IMP margin x.
    Return CDec(Math.Log(1 - ((1 - r) * ((vps / _midPoint) - 1))) / Math.Log(r) * maximumWin)

  End Function

  ''' <summary>
  ''' Returns the first index from 2 to _midPoint holding a negative value, or -1 if there is none.
  ''' </summary>
  Private Function FirstNegativeElement(InputArray() As Integer) As Integer

    Dim i As Integer
    Dim ReturnNumber As Integer = -1

    For i = 2 To _midPoint
      If InputArray(i) < 0 Then
        ReturnNumber = i
        Exit For
      End If
    Next

    Return ReturnNumber

  End Function

End Class
End Namespace
