''' <summary>
''' Provides one lazily created, shared set of default IMP scoring settings: symmetric plus and
''' minus average bands for Butler, cross and team IMPs, plus the BAM top, bottom, factors and
''' threshold. The constructor is private, so Instance is the only way to reach an object. Every
''' property is a read-write auto-property, so a value changed through Instance is seen by every
''' later caller of Instance.
''' </summary>
Public Class DefaultImpScoreCalculationSettings
    Implements IIMPScoreCalculationSettings

    Private Shared _instance As DefaultImpScoreCalculationSettings

    Public Shared ReadOnly Property Instance() As DefaultImpScoreCalculationSettings
        Get
            ' The object is created on the first read of Instance, and every later read returns
            ' that same object.
            If _instance Is Nothing Then
                _instance = New DefaultImpScoreCalculationSettings()
            End If
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Being private, this constructor can only run from Instance, and that happens once.
    ''' </summary>
    Private Sub New()
        ' use the properties to really set the Values to start with
        Me.ButlerImpAveragePlus = 2
        Me.ButlerImpAverage = 0
        Me.ButlerImpAverageMinus = -2

        Me.CrossImpAveragePlus = 3
        Me.CrossImpAverage = 0
        Me.CrossImpAverageMinus = -3

        Me.TeamImpAveragePlus = 3
        Me.TeamImpAverage = 0
        Me.TeamImpAverageMinus = -3

        ' The BAM factors run from 0.6 for above average, through 0.5 for average, to 0.4 for
        ' below average, between a top of 1 and a bottom of -1.
        Me.BamTop = 1D
        Me.BamBottom = -1D
        Me.BamAveragePlusFactor = 0.6D
        Me.BamAverageFactor = 0.5D
        Me.BamAverageMinusFactor = 0.4D
        Me.BamThreshold = 0
    End Sub

    Public Property ButlerImpAveragePlus As Integer Implements IIMPScoreCalculationSettings.ButlerImpAveragePlus

    Public Property ButlerImpAverage As Integer Implements IIMPScoreCalculationSettings.ButlerImpAverage

    Public Property ButlerImpAverageMinus As Integer Implements IIMPScoreCalculationSettings.ButlerImpAverageMinus

    Public Property CrossImpAveragePlus As Integer Implements IIMPScoreCalculationSettings.CrossImpAveragePlus

    Public Property CrossImpAverage As Integer Implements IIMPScoreCalculationSettings.CrossImpAverage

    Public Property CrossImpAverageMinus As Integer Implements IIMPScoreCalculationSettings.CrossImpAverageMinus

    ''' <summary>
    ''' This property is not set in the constructor, so it keeps the Boolean default of False.
    ''' </summary>
    Public Property CrossImpUseTotalScore As Boolean Implements IIMPScoreCalculationSettings.CrossImpUseTotalScore

    Public Property TeamImpAveragePlus As Integer Implements IIMPScoreCalculationSettings.TeamImpAveragePlus

    Public Property TeamImpAverage As Integer Implements IIMPScoreCalculationSettings.TeamImpAverage

    Public Property TeamImpAverageMinus As Integer Implements IIMPScoreCalculationSettings.TeamImpAverageMinus

    Public Property BamTop As Decimal Implements IIMPScoreCalculationSettings.BamTop
    Public Property BamBottom As Decimal Implements IIMPScoreCalculationSettings.BamBottom

    Public Property BamAveragePlusFactor As Decimal Implements IIMPScoreCalculationSettings.BamAveragePlusFactor
    Public Property BamAverageFactor As Decimal Implements IIMPScoreCalculationSettings.BamAverageFactor
    Public Property BamAverageMinusFactor As Decimal Implements IIMPScoreCalculationSettings.BamAverageMinusFactor

    Public Property BamThreshold As Short Implements IIMPScoreCalculationSettings.BamThreshold

End Class
