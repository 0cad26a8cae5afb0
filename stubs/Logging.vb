' Stand-in for the outside framework's logging service; it hands on to NLog.
Namespace BellaLin.Framework.Net5.Interfaces

    Public Interface ILoggingService
        Sub Warn(format As String, ParamArray args As Object())
    End Interface

End Namespace

Namespace BellaLin.Framework.Net5.Logging

    Public Class LoggingProvider

        Public Shared Function GetClassLogger(type As Type) As Interfaces.ILoggingService
            Return New NLogLoggingService(NLog.LogManager.GetLogger(type.FullName))
        End Function

        Private Class NLogLoggingService
            Implements Interfaces.ILoggingService

            Private ReadOnly _logger As NLog.Logger

            Public Sub New(logger As NLog.Logger)
                _logger = logger
            End Sub

            Public Sub Warn(format As String, ParamArray args As Object()) Implements Interfaces.ILoggingService.Warn
                _logger.Warn(format, args)
            End Sub
        End Class

    End Class

End Namespace
