Imports System.IO
Imports System.Reflection
Imports NLog
Imports BellaLin.Bridge.Net5.ScoreCalculation.VictoryPoints

Public Class VictoryPointTests

    ''' <summary>A new folder holding the three tables, written by the library.</summary>
    Private Shared Function WrittenTables() As BridgeItScoreCalculationXMLReaderWriter
        ' A folder named by a new GUID keeps each test's files apart from other tests and earlier
        ' runs.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim dataservice As New BridgeItScoreCalculationXMLReaderWriter(folder)
        Dim writer As New LegacyPattonVictorypointsCalculator(dataservice)
        ' Each of the three writes must return an empty collection, and the folder must then hold
        ' exactly the three table files.
        Assert.Empty(writer.WritePattonTable())
        Assert.Empty(writer.WriteClassicVPTable())
        Assert.Empty(writer.WriteNBBVPTable())
        Assert.Equal({"ClassicVPTable.xml", "NBBVPTable.xml", "PattonTable.xml"},
                     Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' Returned so the table-based calculators can read the tables back.
        Return dataservice
    End Function

    <Fact>
    Public Sub ContinuousScaleGivesTheMidpointForATieAndMirrorsLosses()
        Dim calculator As New ContinuousVictorypointsCalculator()
        ' With 16 boards, a margin of 0 imps gives the midpoint, 10.
        Assert.Equal(10D, calculator.ConvertImpToVp(16, 0))
        ' 10 + 10 × (1 − 0.236^(10 / 60)) / 0.764
        Assert.Equal(12.8D, calculator.ConvertImpToVp(16, 10))
        ' −10 mirrors +10 around the midpoint: 20 − 12.8 = 7.2.
        Assert.Equal(7.2D, calculator.ConvertImpToVp(16, -10))
        ' A margin of 61 either way clamps to the full 20 or to 0.
        Assert.Equal(20D, calculator.ConvertImpToVp(16, 61))
        Assert.Equal(0D, calculator.ConvertImpToVp(16, -61))
        Assert.Throws(Of ArgumentException)(Function() calculator.ConvertImpToVp(-1, 0))

        ' Raising the tie value to 15 also raises the top to 30, twice the tie value.
        calculator.VictoryPointsForTie = 15
        Assert.Equal(15, calculator.VictoryPointsForTie)
        Assert.Equal(30D, calculator.ConvertImpToVp(16, 61))
    End Sub

    <Fact>
    Public Sub DiscreteScaleStepsByWholePoints()
        Dim calculator As New DiscreteVictoryPointsCalculator()
        Assert.Equal(10D, calculator.ConvertImpToVp(16, 0))
        ' Where the continuous scale gives 12.8 and 7.2, this scale gives the whole points 13 and
        ' 7.
        Assert.Equal(13D, calculator.ConvertImpToVp(16, 10))
        Assert.Equal(7D, calculator.ConvertImpToVp(16, -10))
        Assert.Equal(20D, calculator.ConvertImpToVp(16, 61))
        Assert.Equal(0D, calculator.ConvertImpToVp(16, -61))
        Assert.Throws(Of ArgumentException)(Function() calculator.ConvertImpToVp(-1, 0))
    End Sub

    <Fact>
    Public Sub NullCalculatorsGiveNothing()
        Dim none As New NoVictoryPointsCalculator()
        Dim null As New NullVictoryPointsCalculator()
        ' Both calculators return 0 for any margin and have no tie value.
        Assert.Equal(0D, none.ConvertImpToVp(16, 30))
        Assert.Null(none.VictoryPointsForTie)
        Assert.Equal(0D, null.ConvertImpToVp(16, 30))
        Assert.Null(null.VictoryPointsForTie)
    End Sub

    <Fact>
    Public Sub PattonTableIsReadBack()
        ' Reads the Patton table written just above; board counts 9 and 3 give 0 with this table.
        Dim calculator As New LegacyPattonVictorypointsCalculator(WrittenTables())
        Assert.Equal(8D, calculator.ConvertImpToVp(6, 10))
        Assert.Equal(4D, calculator.ConvertImpToVp(6, -10))
        Assert.Equal(8D, calculator.ConvertImpToVp(4, 20))
        Assert.Equal(0D, calculator.ConvertImpToVp(9, 10))
        Assert.Equal(0D, calculator.ConvertImpToVp(3, 10))
    End Sub

    <Fact>
    Public Sub ClassicTableIsReadBack()
        Dim calculator As New ClassicVictorypointsCalculator(WrittenTables())
        ' Over 7 boards the win and the loss by 10, 18 and 12, add up to 30.
        Assert.Equal(18D, calculator.ConvertImpToVp(7, 10))
        Assert.Equal(12D, calculator.ConvertImpToVp(7, -10))
        Assert.Equal(20D, calculator.ConvertImpToVp(14, 20))
        Assert.Equal(25D, calculator.ConvertImpToVp(10, 60))
        Assert.Equal(15D, calculator.ConvertImpToVp(5, 10))
    End Sub

    <Fact>
    Public Sub NbbTableIsReadBackAndOutOfRangeWarns()
        ' An in-memory NLog target collects warnings and above. LoadConfiguration replaces the
        ' global logging configuration for the process.
        Dim warnings As New NLog.Targets.MemoryTarget()
        NLog.LogManager.Setup().LoadConfiguration(Sub(builder) builder.ForLogger().FilterMinLevel(NLog.LogLevel.Warn).WriteTo(warnings))
        Dim calculator As New NBBDiscreteVictoryPointCalculator(WrittenTables())
        Assert.Equal(10D, calculator.ConvertImpToVp(6, 0))
        Assert.Equal(14D, calculator.ConvertImpToVp(6, 10))
        Assert.Equal(6D, calculator.ConvertImpToVp(6, -10))
        Assert.Equal(17D, calculator.ConvertImpToVp(30, 50))
        Assert.Equal(10D, calculator.ConvertImpToVp(5, 10))
        ' Lookups inside the table log nothing.
        Assert.Empty(warnings.Logs)

        ' 33 boards and a margin of 1000 imps fall outside the table. Each gives 0 and logs one
        ' warning, and the first names the board count.
        Assert.Equal(0D, calculator.ConvertImpToVp(33, 10))
        Assert.Equal(0D, calculator.ConvertImpToVp(30, 1000))
        Assert.Equal(2, warnings.Logs.Count)
        Assert.Contains("NumberOfBoards (33)", warnings.Logs(0))
    End Sub

    <Fact>
    Public Sub MissingFolderOrFileRaisesErrors()
        ' A folder path of only whitespace is refused at construction.
        Assert.Throws(Of ArgumentNullException)(Function() New BridgeItScoreCalculationXMLReaderWriter(" "))

        Dim missingFolder As New BridgeItScoreCalculationXMLReaderWriter(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()))
        ' With the folder absent, writing fails on the directory while reading fails on the file.
        Assert.Throws(Of DirectoryNotFoundException)(Function() New NBBDiscreteVictoryPointCalculator(missingFolder).WriteNBBVPTable())
        Assert.Throws(Of FileNotFoundException)(Function() New NBBDiscreteVictoryPointCalculator(missingFolder).ConvertImpToVp(8, 3))

        Dim emptyFolder As New BridgeItScoreCalculationXMLReaderWriter(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName)
        ' An existing but empty folder still lacks the classic table file.
        Assert.Throws(Of FileNotFoundException)(Function() New ClassicVictorypointsCalculator(emptyFolder).ConvertImpToVp(8, 3))
    End Sub

    <Fact>
    Public Sub CheckTableFindsGapsAndOverlaps()
        ' CheckTable is private and checks only the rows passed to it, so it is reached by
        ' reflection and the calculator needs no data service.
        Dim calculator As New NBBDiscreteVictoryPointCalculator(Nothing)
        Dim checkTable = GetType(TableBasedVictoryPointsCalculator).GetMethod("CheckTable", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The reported gap at 3 shows the third and fourth arguments bound the imp range. Rows 0–2
        ' and 4–999 leave 3 uncovered, while 0–2 and 2–999 both cover 2.
        Dim gap As New List(Of VictoryPointElement) From {New NBBVP(6, 6, 0, 2, 10), New NBBVP(6, 6, 4, 999, 11)}
        Dim overlap As New List(Of VictoryPointElement) From {New NBBVP(6, 6, 0, 2, 10), New NBBVP(6, 6, 2, 999, 11)}

        Dim gapErrors = DirectCast(checkTable.Invoke(calculator, {gap}), List(Of VPRowValidationError))
        Dim overlapErrors = DirectCast(checkTable.Invoke(calculator, {overlap}), List(Of VPRowValidationError))

        Assert.Equal(VPValidationErrorCodes.MissingValuesError, Assert.Single(gapErrors).Errorcode)
        Assert.Equal(3, gapErrors(0).Imps)
        Assert.Equal(VPValidationErrorCodes.DuplicateValuesError, Assert.Single(overlapErrors).Errorcode)

        ' A board group, the first or a later one, that starts above the table's lowest imp value.
        Dim firstStartsHigh As New List(Of VictoryPointElement) From {New NBBVP(6, 6, 1, 999, 10), New NBBVP(7, 7, 0, 999, 10)}
        Dim laterStartsHigh As New List(Of VictoryPointElement) From {New NBBVP(6, 6, 0, 999, 10), New NBBVP(7, 7, 1, 999, 10)}
        ' Either table yields exactly one missing-values error.
        For Each table In {firstStartsHigh, laterStartsHigh}
            Dim errors = DirectCast(checkTable.Invoke(calculator, {table}), List(Of VPRowValidationError))
            Assert.Equal(VPValidationErrorCodes.MissingValuesError, Assert.Single(errors).Errorcode)
        Next
    End Sub

End Class
