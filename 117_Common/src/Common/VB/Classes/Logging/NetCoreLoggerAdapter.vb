Imports Common.VB.Classes.Logging
Imports System
Imports Microsoft.Extensions.Logging

Namespace Common.VB.Classes.Logging
	''' <summary>
	''' Laden von .NET Core Services für .NET based Applications
	''' </summary>
	Public Class NetCoreLoggerAdapter
		Implements ILogger

#Region "Fields and Properties"

		Private ReadOnly _minLogLevel As LogLevel

#End Region

#Region "Constructor and Initialization"

		''' <summary>
		''' Initialisierung des Loggers.
		''' </summary>
		Public Sub New(minLogLevel As LogLevel)
			Me._minLogLevel = minLogLevel
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Ermöglicht es, dem Satz von Bereichen einen weiteren Bereich hinzuzufügen.
		''' </summary>
		Public Function BeginScope(Of TState)(state As TState) As IDisposable Implements ILogger.BeginScope
			' Scopes are not supported, so the scope state is dropped and Nothing is returned.
			Return Nothing
		End Function

		''' <summary>
		''' Gibt an, ob die angegebene LogLevel-Option aktiviert ist.
		''' </summary>	
		Public Function IsEnabled(logLevel As LogLevel) As Boolean Implements ILogger.IsEnabled
			' LogLevel.None as the minimum enables every level. Otherwise the levels are compared
			' numerically: a minimum of Warning passes Warning, Error and Critical and drops
			' Trace, Debug and Information.
			Return _minLogLevel = LogLevel.None OrElse
			   (CInt(logLevel) >= CInt(_minLogLevel))
		End Function

		''' <summary>
		''' Schreibt einen Protokolleintrag.
		''' </summary>		
		''' <param name="logLevel">Gibt die Kritikalität des Eintrages an.</param>
		''' <param name="state">Der benutzerdefinierte Status für die Protokollmeldung.</param>
		''' <param name="eventId">Die eindeutige Kennung der Protokollmeldung.</param>
		''' <param name="exception">Eine Ausnahme zu protokollieren</param>
		''' <param name="formatter">Zum die Protokollmeldung zu erstellen.</param>
		Public Sub Log(Of TState)(logLevel As LogLevel, eventId As EventId, state As TState, exception As Exception, formatter As Func(Of TState, Exception, String)) Implements ILogger.Log
			If IsEnabled(logLevel) Then
				' The formatter runs only for enabled levels, so disabled entries cost no message
				' building.
				Dim message As String = formatter.Invoke(state, exception)
				' Error and Critical map to Error, and Warning maps to Warning. Trace, Debug and
				' Information all map to Information.
				If logLevel >= LogLevel.Error Then
					Logger.WriteEntry(message, TraceEventType.[Error], "")
				Else
					If logLevel >= LogLevel.Warning Then
						Logger.WriteEntry(message, TraceEventType.Warning, "")
					Else
						Logger.WriteEntry(message, TraceEventType.Information, "")
					End If
				End If
			End If
		End Sub

#End Region

	End Class
End Namespace
