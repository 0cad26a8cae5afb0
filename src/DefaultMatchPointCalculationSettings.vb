''' <summary>
''' Exposes one lazily created, shared set of default matchpoint settings whose values are fixed.
''' Each getter returns a constant and each setter throws its value away, so any assignment is
''' silently ignored and every read gives the same result. Instance creates the object on first
''' access and returns that same object afterwards.
''' </summary>
Public Class DefaultMatchPointCalculationSettings
    Implements IMatchPointCalculationSettings

    Private Shared _instance As DefaultMatchPointCalculationSettings

    Public Shared ReadOnly Property Instance() As DefaultMatchPointCalculationSettings
        Get
            If _instance Is Nothing Then
                _instance = New DefaultMatchPointCalculationSettings()
            End If
            Return _instance
        End Get
    End Property

    Private Sub New()

    End Sub

    Public Property MatchpointsAveragePlusFactor As Decimal Implements IMatchPointCalculationSettings.MatchpointsAveragePlusFactor
        Get
            ' The Double literal 0.6 is converted to Decimal on return.
            Return 0.6
        End Get
        Set(value As Decimal)

        End Set
    End Property

    Public Property MatchpointsAverageMinusFactor As Decimal Implements IMatchPointCalculationSettings.MatchpointsAverageMinusFactor
        Get
            Return 0.4
        End Get
        Set(value As Decimal)

        End Set
    End Property

    Public Property MatchpointsAverageFactor As Decimal Implements IMatchPointCalculationSettings.MatchpointsAverageFactor
        Get
            Return 0.5
        End Get
        Set(value As Decimal)

        End Set
    End Property

    Public Property UseNeubergFormula As Boolean Implements IMatchPointCalculationSettings.UseNeubergFormula
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Property Use506070Rule As Boolean Implements IMatchPointCalculationSettings.Use506070Rule
        Get
            Return False
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public Property Use506070CutOff As Integer Implements IMatchPointCalculationSettings.Use506070CutOff
        Get
            ' The getter always returns Integer.MaxValue, whatever is assigned.
            Return Integer.MaxValue
        End Get
        Set(value As Integer)

        End Set
    End Property
End Class
