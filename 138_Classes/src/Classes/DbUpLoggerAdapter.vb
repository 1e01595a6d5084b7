' Presents DbUp's IUpgradeLog as a Microsoft.Extensions.Logging ILogger, so code that logs through
' ILogger writes into the upgrade log; DbUpdater builds one for its replication step. Log formats
' the message and maps Error and Critical to LogError, Warning to LogWarning, and Trace, Debug and
' Information to LogInformation.
Imports Microsoft.Extensions.Logging

Namespace Classes

  Public Class DbUpLoggerAdapter
    Implements ILogger

    Private ReadOnly _logger As DbUp.Engine.Output.IUpgradeLog
    Private ReadOnly _minLogLevel As LogLevel

    Public Sub New(logger As DbUp.Engine.Output.IUpgradeLog, minLogLevel As LogLevel)
      _logger = logger
      _minLogLevel = minLogLevel
    End Sub

    Public Sub Log(Of TState)(level As LogLevel, eventId As EventId, state As TState, ex As Exception, formatter As Func(Of TState, Exception, String)) Implements ILogger.Log
      If IsEnabled(level) Then
        Dim message As String = formatter(state, ex)

        If level >= LogLevel.Error Then
          _logger.LogError(message)
        ElseIf level >= LogLevel.Warning Then
          _logger.LogWarning(message)
        Else
          _logger.LogInformation(message)
        End If
      End If
    End Sub

    Public Function IsEnabled(level As LogLevel) As Boolean Implements ILogger.IsEnabled
      ' LogLevel.None here means no filter, so every level is enabled rather than none.
      If _minLogLevel = LogLevel.None Then
        Return True
      Else
        Return level >= _minLogLevel
      End If
    End Function

    Public Function BeginScope(Of TState)(state As TState) As IDisposable Implements ILogger.BeginScope
      Return Nothing
    End Function

  End Class

End Namespace
