' Builds, validates and looks up victory-point conversion tables, where each row maps a range of
' board counts and a range of IMP margins to winner and loser points. Each Write method fills a
' fresh list through TableFillMethods, runs CheckTable over it, and passes it to the data service
' only when validation found no errors; the error list goes back to the caller either way.
' CheckTable sorts the rows and walks them pairwise to report gaps, overlaps and mismatched board
' intervals. Derived classes supply the actual IMP-to-VP conversion and can look up a single row
' with ScoreFromTable. The range limits live in Shared members of VictoryPointElement, so every
' table and instance sees the same bounds.
Option Explicit On
Option Strict On

Imports BellaLin.Framework.Net5.Logging
Imports BellaLin.Framework.Net5.Interfaces
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces

Namespace VictoryPoints
Public MustInherit Class TableBasedVictoryPointsCalculator
    Implements Interfaces.IVictorypointsCalculation
    ''' <summary>
    ''' Receives tables that passed validation; it is Protected, so derived classes can use it as
    ''' well.
    ''' </summary>
    Protected _dataservice As Interfaces.IScoreCalculationDataServing
    ''' <summary>
    ''' Shared by all instances; ScoreFromTable uses it to warn about out-of-range lookups.
    ''' </summary>
    Private Shared Logger As ILoggingService = LoggingProvider.GetClassLogger(GetType(TableBasedVictoryPointsCalculator))
    ''' <summary>
    ''' Backing fields for the three table properties; this class only stores and returns them,
    ''' while ScoreFromTable works on whatever list it is handed.
    ''' </summary>
    Private _pattonScoreTableInMemory As List(Of VictoryPointElement)
    Private _nbbVpTableInMemory As List(Of VictoryPointElement)
    Private _classicVpTableInMemory As List(Of VictoryPointElement)

    Sub New(dataservice As Interfaces.IScoreCalculationDataServing)
        _dataservice = dataservice
    End Sub

    Public Property PattonScoreTableInMemory() As List(Of VictoryPointElement)
        Get
            Return _pattonScoreTableInMemory
        End Get
        Set(ByVal value As List(Of VictoryPointElement))
            If value IsNot _pattonScoreTableInMemory Then
                _pattonScoreTableInMemory = value
            End If
        End Set
    End Property

    Public Property NbbVpTableInMemory() As List(Of VictoryPointElement)
        Get
            Return _nbbVpTableInMemory
        End Get
        Set(ByVal value As List(Of VictoryPointElement))
            If value IsNot _nbbVpTableInMemory Then
                _nbbVpTableInMemory = value
            End If
        End Set
    End Property

    Public Property ClassicVpTableInMemory() As List(Of VictoryPointElement)
        Get
            Return _classicVpTableInMemory
        End Get
        Set(ByVal value As List(Of VictoryPointElement))
            If value IsNot _classicVpTableInMemory Then
                _classicVpTableInMemory = value
            End If
        End Set
    End Property

    Public Function WritePattonTable() As List(Of VPRowValidationError)
        Dim pattonTable As New PattonVPTable
        ' The bounds live in Shared state on VictoryPointElement, so they are reset before
        ' filling; ScoreFromTable later reads the same shared bounds.
        VictoryPointElement.resetMaxAndMinValues()
        TableFillMethods.FillPattonTableRecords(pattonTable)
        ' Validate the table and obtain the list of errors
        Dim errorList = CheckTable(pattonTable)
        ' A table with any error is not written, so this call leaves the stored table untouched.
        If errorList.Count = 0 Then
            _dataservice.WriteListToTable(pattonTable, TableTypes.Patton)
        End If
        Return errorList
    End Function

    ''' <summary>
    ''' Same fill, validate and conditional write sequence as WritePattonTable, keyed by
    ''' TableTypes.ClassicVP.
    ''' </summary>
    Public Function WriteClassicVPTable() As List(Of VPRowValidationError)
        Dim classicVPTable As New ClassicVPTable
        VictoryPointElement.resetMaxAndMinValues()
        TableFillMethods.FillClassicVPTableRecords(classicVPTable)
        ' Validate the table and obtain the list of errors
        Dim errorList = CheckTable(classicVPTable)
        If errorList.Count = 0 Then
            _dataservice.WriteListToTable(classicVPTable, TableTypes.ClassicVP)
        End If
        Return errorList
    End Function

    ''' <summary>
    ''' Same sequence again, keyed by TableTypes.NBBVP.
    ''' </summary>
    Public Function WriteNBBVPTable() As List(Of VPRowValidationError)
        Dim nbbVPTable As New NBBVPTable
        VictoryPointElement.resetMaxAndMinValues()
        TableFillMethods.FillNBBVPTableRecords(nbbVPTable)
        ' Validate the table and obtain the list of errors
        Dim errorList = CheckTable(nbbVPTable)
        If errorList.Count = 0 Then
            _dataservice.WriteListToTable(nbbVPTable, TableTypes.NBBVP)
        End If
        Return errorList
    End Function


    ''' <summary>
    ''' These nested types add no members to List(Of VictoryPointElement); they only give each fill
    ''' routine a distinctly typed table.
    ''' </summary>
    Private Class PattonVPTable
        Inherits List(Of VictoryPointElement)
    End Class

    Private Class ClassicVPTable
        Inherits List(Of VictoryPointElement)
    End Class

    Private Class NBBVPTable
        Inherits List(Of VictoryPointElement)
    End Class

    ''' <summary>
    ''' Compares each row with the previous one after sorting. Rows sharing NumberOfBoardsLower form
    ''' a group. Within a group, the IMP ranges must run without gaps from the table-wide minimum
    ''' ImpsLower to the table-wide maximum ImpsUpper, and consecutive groups must have adjacent
    ''' board ranges. Each problem found adds one VPRowValidationError, and an empty result means
    ''' the table passed.
    ''' </summary>
    Private Function CheckTable(pointsTable As List(Of VictoryPointElement)) As List(Of VPRowValidationError)

        Dim previousTableRecord As VictoryPointElement = Nothing
        Dim errorList As New List(Of VPRowValidationError)


        ' Sorting changes the caller's list in place, and that sorted list is what gets written.
        ' The pairwise checks below depend on each board group being consecutive and ordered by
        ' ImpsLower.
        pointsTable.Sort(AddressOf CompareByNumberOfBoardsImps)

        ' On an empty table, Max throws InvalidOperationException, so validation never reaches the
        ' loop.
        Dim maxImpsUpper As Integer = pointsTable.Select(Function(vpRecord) vpRecord.ImpsUpper).Max
        Dim minImpsLower As Integer = pointsTable.Select(Function(vpRecord) vpRecord.ImpsLower).Min

        For Each tableRecord As VictoryPointElement In pointsTable

            ' First check that the lower and upper bounds are given in the right order
            If tableRecord.NumberOfBoardsUpper < tableRecord.NumberOfBoardsLower Then
                errorList.Add(
                    New VPRowValidationError(VPValidationErrorCodes.IntervalErrorNumberOfBoards,
                                tableRecord.NumberOfBoardsLower, tableRecord.ImpsLower, Nothing, Nothing))
            End If
            If tableRecord.ImpsUpper < tableRecord.ImpsLower Then
                errorList.Add(
                    New VPRowValidationError(VPValidationErrorCodes.IntervalErrorImps,
                                tableRecord.NumberOfBoardsLower, tableRecord.ImpsLower, Nothing, Nothing))
            End If

            ' The first row has no predecessor, so only its IMP start is checked against the table
            ' minimum.
            If previousTableRecord Is Nothing Then
                ' Check that first imp value encountered is low enough
                If tableRecord.ImpsLower > minImpsLower Then
                    errorList.Add(
                        New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                tableRecord.NumberOfBoardsLower - 1, tableRecord.ImpsLower, Nothing, Nothing))
                End If
            Else
                If tableRecord.NumberOfBoardsLower = previousTableRecord.NumberOfBoardsLower Then
                    If tableRecord.NumberOfBoardsUpper <> previousTableRecord.NumberOfBoardsUpper Then
                        'For the same start of interval of Nr boards, another end of interval is found. 
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.DifferentIntervalError,
                                tableRecord.NumberOfBoardsLower, Nothing, tableRecord.NumberOfBoardsUpper,
                                    previousTableRecord.NumberOfBoardsUpper))
                    Else
                        ' Rows in a group must be adjacent, e.g. a previous row 0-2 followed by
                        ' 3-5 passes, but 0-2 followed by 5-7 reports IMP 3 as missing.
                        If previousTableRecord.ImpsUpper + 1 < tableRecord.ImpsLower Then
                            errorList.Add(
                                New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                tableRecord.NumberOfBoardsLower, previousTableRecord.ImpsUpper + 1, Nothing, Nothing))
                        End If
                        ' An overlap such as 0-4 followed by 3-5 (4 + 1 > 3) is reported at the
                        ' previous row's ImpsUpper, 4.
                        If previousTableRecord.ImpsUpper + 1 > tableRecord.ImpsLower Then
                            errorList.Add(
                                New VPRowValidationError(VPValidationErrorCodes.DuplicateValuesError,
                                tableRecord.NumberOfBoardsLower, previousTableRecord.ImpsUpper, Nothing, Nothing))
                        End If
                    End If
                Else
                    ' A new board group starts here. With a previous range of 1-8, a next range
                    ' starting at 10 leaves 9 uncovered, while one starting at 8 overlaps.
                    If previousTableRecord.NumberOfBoardsUpper + 1 < tableRecord.NumberOfBoardsLower Then
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                tableRecord.NumberOfBoardsLower, tableRecord.ImpsLower + 1, Nothing, Nothing))
                    End If
                    If previousTableRecord.NumberOfBoardsUpper + 1 > tableRecord.NumberOfBoardsLower Then
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.DuplicateValuesError,
                                tableRecord.NumberOfBoardsLower, tableRecord.ImpsLower + 1, Nothing, Nothing))
                    End If

                    ' The group that just ended must reach the table's maximum ImpsUpper;
                    ' otherwise the first uncovered IMP value of that group is reported.
                    If previousTableRecord.ImpsUpper < maxImpsUpper Then
                        ' We have not yet reached the bottom of the table
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                previousTableRecord.NumberOfBoardsLower, previousTableRecord.ImpsUpper + 1, Nothing,
                                Nothing))
                    End If

                    If tableRecord.ImpsLower > minImpsLower Then
                        ' We have reached the start of the table
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                tableRecord.NumberOfBoardsLower, tableRecord.ImpsUpper + 1, Nothing, Nothing))
                    End If

                    ' A board gap detected here is reported at the row just before the new group,
                    ' NumberOfBoardsLower - 1, together with the group's first ImpsLower.
                    If previousTableRecord.NumberOfBoardsUpper + 1 < tableRecord.NumberOfBoardsLower Then
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                tableRecord.NumberOfBoardsLower - 1, tableRecord.ImpsLower, Nothing, Nothing))
                    End If
                    If previousTableRecord.NumberOfBoardsUpper + 1 > tableRecord.NumberOfBoardsLower Then
                        errorList.Add(
                            New VPRowValidationError(VPValidationErrorCodes.DuplicateValuesError,
                                tableRecord.NumberOfBoardsLower, tableRecord.ImpsLower + 1, Nothing, Nothing))
                    End If
                End If
            End If

            previousTableRecord = tableRecord
        Next

        ' Each earlier group's end was checked when the next group began, so only the last group's
        ' end remains to be checked after the loop.
        If previousTableRecord.ImpsUpper < maxImpsUpper Then
            ' We have reached the bottom of the table
            errorList.Add(
                New VPRowValidationError(VPValidationErrorCodes.MissingValuesError,
                                previousTableRecord.NumberOfBoardsLower, previousTableRecord.ImpsUpper + 1, Nothing,
                                Nothing))
        End If

        Return errorList

    End Function

    ''' <summary>
    ''' Orders rows by NumberOfBoardsLower, then NumberOfBoardsUpper, then ImpsLower, then
    ''' ImpsUpper, returning 0 only when all four keys are equal.
    ''' </summary>
    Private Shared Function CompareByNumberOfBoardsImps(x As VictoryPointElement, y As VictoryPointElement) As Integer

        Dim result As Integer
        If x.NumberOfBoardsLower < y.NumberOfBoardsLower Then
            result = -1
        Else
            If x.NumberOfBoardsLower > y.NumberOfBoardsLower Then
                result = 1
            Else
                ' Comparison from here only to sort to enhance readability of error messages
                ' not really need to sort table itself
                If x.NumberOfBoardsUpper < y.NumberOfBoardsUpper Then
                    result = -1
                Else
                    If x.NumberOfBoardsUpper > y.NumberOfBoardsUpper Then
                        result = 1
                    Else
                        If x.ImpsLower < y.ImpsLower Then
                            result = -1
                        Else
                            If x.ImpsLower > y.ImpsLower Then
                                result = 1
                            Else
                                If x.ImpsUpper < y.ImpsUpper Then
                                    result = -1
                                Else
                                    If x.ImpsUpper > y.ImpsUpper Then
                                        result = 1
                                    Else
                                        result = 0
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Validates the inputs against the shared bounds, then filters the given table for rows whose
    ''' board range contains numberOfBoards and whose IMP range contains the absolute IMP value, and
    ''' returns that single row's points.
    ''' </summary>
    Protected Function ScoreFromTable(pointsTable As List(Of VictoryPointElement), numberOfBoards As Integer, 
                                      imps As Integer) As Integer
        Dim minNumberOfBoards As Integer = VictoryPointElement.MinNumberOfBoards
        Dim maxNumberOfBoards As Integer = VictoryPointElement.MaxNumberOfBoards
        Dim minImps As Integer = VictoryPointElement.MinImps
        Dim maxImps As Integer = VictoryPointElement.MaxImps

        ' Inputs outside the shared bounds are logged and score 0 rather than throwing.
        If numberOfBoards > VictoryPointElement.MaxNumberOfBoards Then
            Logger.Warn("NumberOfBoards ({0}) above the range ({1}) of the table", CStr(numberOfBoards), CStr(maxNumberOfBoards))
            Return 0
        ElseIf numberOfBoards < VictoryPointElement.MinNumberOfBoards Then
            Logger.Warn("NumberOfBoards ({0}) below the range ({1}) of the table", CStr(numberOfBoards), CStr(minNumberOfBoards))
            Return 0
        ElseIf Math.Abs(imps) < VictoryPointElement.MinImps Then
            Logger.Warn("Imps ({0}) above the range ({1}) of the table", CStr(imps), CStr(minImps))
            Return 0
        ElseIf Math.Abs(imps) > VictoryPointElement.MaxImps Then
            Logger.Warn("Imps ({0}) below the range ({1}) of the table", CStr(imps), CStr(maxImps))
            Return 0
        End If
        ' Math.Abs of Integer.MinValue throws OverflowException; this happens already in the range
        ' checks above.
        Dim absImps As Integer = Math.Abs(imps)
        Dim score As Integer
        ' The sign selects the column, e.g. imps = -5 looks up the row covering 5 and returns
        ' PointsLoser. An imps value of 0 also takes PointsLoser. IIf returns Object, hence the
        ' CInt below.
        Dim matchingPoints = (From tablerecord As VictoryPointElement In pointsTable
                        Where (tablerecord.NumberOfBoardsLower <= numberOfBoards _
            AndAlso tablerecord.NumberOfBoardsUpper >= numberOfBoards _
            AndAlso tablerecord.ImpsLower <= absImps _
            AndAlso tablerecord.ImpsUpper >= absImps)
                        Select IIf(imps > 0, tablerecord.PointsWinner, tablerecord.PointsLoser)).ToList

        ' A valid table has exactly one row for each board and IMP combination, so zero or several
        ' matches throw ArgumentException instead of returning a score.
        If matchingPoints.Count = 1 Then
            score = CInt(matchingPoints(0))
        ElseIf matchingPoints.Count = 0 Then
            Throw New ArgumentException($"No result found in the table for this combination numberOfBoards = {CStr(numberOfBoards)} and imps = {CStr(imps)}.")
        ElseIf matchingPoints.Count > 1 Then
            Throw New ArgumentException($"More than one result found in the table for this combination numberOfBoards = {CStr(numberOfBoards)} and imps ={CStr(imps)}.")
        End If
        Return score
    End Function

    ''' <summary>
    ''' Derived classes decide which table and scaling to apply, and may use ScoreFromTable for the
    ''' row lookup.
    ''' </summary>
    Public MustOverride Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal Implements _
        Interfaces.IVictorypointsCalculation.ConvertImpToVp
    Public MustOverride Property VictoryPointsForTie() As Integer? Implements IVictorypointsCalculation.VictoryPointsForTie
End Class
End Namespace
