' Routes log messages to named TraceSource objects kept in one shared dictionary, with every
' access guarded by a single lock. Sources can be registered up front and one can be made the
' default used when WriteEntry gets no name. An unknown name makes WriteEntry create and cache a
' new TraceSource of that name on first use.
Imports System.Collections.Generic

Namespace Common.VB.Classes.Logging
Public Class Logger
    Private Shared _DefaultTraceSourceName As String = "DefaultSource"
    Private Shared _SyncObj As New Object
    Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)

    Public Shared Sub AddTraceSource(pTraceSource As TraceSource, pbolIsDefault As Boolean)
        SyncLock _SyncObj
            If IsNothing(pTraceSource) Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
            If String.IsNullOrEmpty(pTraceSource.Name) Then Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")

            ' Re-adding a name replaces the earlier source without closing it.
            _TraceSourceDict(pTraceSource.Name) = pTraceSource
            If pbolIsDefault Then _DefaultTraceSourceName = pTraceSource.Name
        End SyncLock
    End Sub

    Public Shared Sub CloseTraceSources()
        SyncLock _SyncObj
            For Each ltrcTraceSource In _TraceSourceDict.Values
                ' Sources stay in the dictionary after closing, so later WriteEntry calls reuse
                ' the closed instances.
                ltrcTraceSource.Close()
            Next
        End SyncLock
    End Sub

    Public Shared Sub WriteEntry(pstrMessage As String, penuSeverity As TraceEventType, Optional pstrTraceSourceName As String = "")
        SyncLock _SyncObj
            Dim lstrTraceSourceName As String = If(Not String.IsNullOrEmpty(pstrTraceSourceName), pstrTraceSourceName, _DefaultTraceSourceName)
            Dim ltrcTraceSource As TraceSource = Nothing

            _TraceSourceDict.TryGetValue(lstrTraceSourceName, ltrcTraceSource)
            If IsNothing(ltrcTraceSource) Then
                ltrcTraceSource = New TraceSource(lstrTraceSourceName)
                _TraceSourceDict.Add(lstrTraceSourceName, ltrcTraceSource)
            End If

            ' The severity doubles as the event id, so e.g. Warning is logged with id 4.
            ltrcTraceSource.TraceEvent(penuSeverity, penuSeverity, pstrMessage)
        End SyncLock
    End Sub

End Class
End Namespace
