Namespace Classes.Logging
''' <summary>
''' Keeps named trace sources for the whole process. Every access to the dictionary and to the
''' default name goes through _SyncObj, because Dictionary is not safe for concurrent use.
''' </summary>
Public Class Logger

	' Statische Felder
	Private Shared _SyncObj As New Object()
	Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)()
	Private Shared _DefaultTraceSourceName As String = "DefaultSource"

	''' <summary>
	''' Hinzufügen einer TraceSource.
	''' </summary>
	''' <param name="pTraceSource">Eine Instanz der TraceSource</param>
	Public Shared Sub AddTraceSource(pTraceSource As TraceSource, pbolIsDefault As Boolean)

		SyncLock _SyncObj

			If IsNothing(pTraceSource) = True Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
			If String.IsNullOrEmpty(pTraceSource.Name) = True Then Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")

			' A source with an existing name replaces the earlier entry.
			_TraceSourceDict(pTraceSource.Name) = pTraceSource

			If pbolIsDefault = True Then _DefaultTraceSourceName = pTraceSource.Name

		End SyncLock

	End Sub

	''' <summary>
	''' Schließen aller konfigurierter TraceSources.
	''' Es sollte im Laufe eines Programms nur einmal vor dem Ende gerufen werden.
	''' </summary>
	Public Shared Sub CloseTraceSources()

		SyncLock _SyncObj

			' The sources stay in the dictionary after Close.
			For Each lTraceSource As TraceSource In _TraceSourceDict.Values
				lTraceSource.Close()
			Next

		End SyncLock

	End Sub

	''' <summary>
	''' Ermitteln bzw. Anlegen der TraceSource für eine Meldung.
	''' </summary>
	''' <param name="pstrMessage">Auszugebende Meldung</param>
	''' <param name="penuSeverity">Schweregrad</param>
	''' <param name="pstrTraceSourceName">Optionaler Name der TraceSource</param>
	Public Shared Sub WriteEntry(pstrMessage As String, penuSeverity As System.Diagnostics.TraceEventType, Optional pstrTraceSourceName As String = "")
		SyncLock _SyncObj
			' An empty or missing name falls back to the default, which starts as DefaultSource.
			Dim lstrTraceSourceName = If(Not String.IsNullOrEmpty(pstrTraceSourceName), pstrTraceSourceName, _DefaultTraceSourceName)
			Dim lTraceSource As TraceSource = Nothing
			_TraceSourceDict.TryGetValue(lstrTraceSourceName, lTraceSource)
			' An unknown name gets a new TraceSource that is kept, so later calls with that name
			' reuse it.
			If IsNothing(lTraceSource) = True Then
				lTraceSource = New TraceSource(lstrTraceSourceName)
				_TraceSourceDict.Add(lstrTraceSourceName, lTraceSource)
			End If
			lTraceSource.TraceEvent(penuSeverity, 0, pstrMessage)
		End SyncLock
	End Sub

End Class
End Namespace
