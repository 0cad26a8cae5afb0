Imports BellaLin.Bridge.Net5.ScoreCalculation.VictoryPoints

Namespace Interfaces


    ''' <summary>
    ''' Patton is 0 and therefore the default table type.
    ''' </summary>
    Public Enum TableTypes

        Patton
        ClassicVP
        NBBVP
    End Enum

    Public Interface IScoreCalculationDataServing

        ''' <summary>
        ''' Rows built with the ClassicVP, PattonVP or NBBVP constructors widen the shared bounds on
        ''' VictoryPointElement, so reset those bounds before reading a table.
        ''' </summary>
        Function ReadTableFromFile(TableType As TableTypes) As List(Of VictoryPointElement)
        Sub WriteListToTable(tableToBeWritten As List(Of VictoryPointElement), TableType As TableTypes)

    End Interface


    ''' <summary>
    ''' Interface for Victory pointcalculations
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IVictorypointsCalculation
        ''' <summary>
        ''' Translates an imp value to victorypoints
        ''' </summary>
        ''' <param name="numberOfBoards"></param>
        ''' <param name="imps"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function ConvertImpToVp(numberOfBoards As Integer, imps As Decimal) As Decimal

        ''' <summary>
        ''' Number of Victory points given in case of a Tie
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property VictoryPointsForTie As Integer?
    End Interface

End Namespace
