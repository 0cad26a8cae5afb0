Public Interface IMatchPointCalculationSettings

    ''' <summary>
    ''' The extra percentage given to pairs that score higher than average on non-average boards
    ''' </summary>
    ''' <value>Percentage value, not yet divided by 100</value>
    ''' <remarks>Default: See <see cref="{ScoreSettingsManager.ExtraPercentageMatchpoint}"/></remarks>
    Property MatchpointsAveragePlusFactor As Decimal
    ''' <summary>
    ''' The percentage taken away from  pairs when the score was less than average
    ''' </summary>
    ''' <value>Percentage value, not yet divided by 100</value>
    ''' <remarks>Default: See <see cref="{ScoreSettingsManager.ExtraPercentageMatchpoint}"/></remarks>
    Property MatchpointsAverageMinusFactor As Decimal
    Property MatchpointsAverageFactor As Decimal
    ''' <summary>
    ''' UseNeubergFormula and Use506070Rule are independent flags; nothing here prevents both
    ''' from being set.
    ''' </summary>
    Property UseNeubergFormula As Boolean
    Property Use506070Rule As Boolean
    Property Use506070CutOff As Integer
End Interface

Public Interface IIMPScoreCalculationSettings
    ''' <summary>
    ''' Butler, cross-IMP and team IMP each keep their own plus, plain and minus average values,
    ''' all in whole imps.
    ''' </summary>
    Property ButlerImpAveragePlus As Integer
    Property ButlerImpAverage As Integer
    Property ButlerImpAverageMinus As Integer

    Property CrossImpAveragePlus As Integer
    Property CrossImpAverage As Integer
    Property CrossImpAverageMinus As Integer
    Property CrossImpUseTotalScore As Boolean

    Property TeamImpAveragePlus As Integer
    Property TeamImpAverage As Integer
    Property TeamImpAverageMinus As Integer

    ''' <summary>
    ''' The BAM values are Decimal, unlike the Integer IMP averages, and BamThreshold is a
    ''' Short.
    ''' </summary>
    Property BamTop As Decimal
    Property BamBottom As Decimal
    Property BamAveragePlusFactor As Decimal
    Property BamAverageFactor As Decimal
    Property BamAverageMinusFactor As Decimal
    Property BamThreshold As Short
End Interface
