' Keeps a process-wide table of TraceSource objects by name and writes messages through them. All
' three methods lock one shared object, so registering, closing and writing do not interleave.
' WriteEntry uses the default name when none is given, and creates and registers a plain
' TraceSource for a name it has not seen.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Diagnostics

Namespace Common.VB.Classes.Logging
    Public Class Logger

#Region "Private Member"

        Private Shared _DefaultTraceSourceName As String = "DefaultSource"

        Private Shared _SyncObj As Object = New Object()
        Private Shared _TraceSourceDict As Dictionary(Of String, TraceSource) = New Dictionary(Of String, TraceSource)

#End Region

#Region "Public Methods"

        Public Shared Sub AddTraceSource(pTraceSource As TraceSource, pbolIsDefault As Boolean)
            SyncLock (_SyncObj)
                If (IsNothing(pTraceSource)) Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
                If (String.IsNullOrEmpty(pTraceSource.Name)) Then Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")
                ' A source whose name is already present replaces the earlier one; with
                ' pbolIsDefault it also becomes the target of WriteEntry calls without a name.
                _TraceSourceDict(pTraceSource.Name) = pTraceSource
                If (pbolIsDefault) Then _DefaultTraceSourceName = pTraceSource.Name
            End SyncLock
        End Sub

        Public Shared Sub CloseTraceSources()
            SyncLock (_SyncObj)
                For Each traceSource As TraceSource In _TraceSourceDict.Values
                    traceSource.Close()
                Next
            End SyncLock
        End Sub

        Public Shared Sub WriteEntry(pstrMessage As String, penuSeverity As System.Diagnostics.TraceEventType, Optional pstrTraceSourceName As String = "")
            SyncLock (_SyncObj)
                Dim strTraceSourceName As String = If(Not (String.IsNullOrEmpty(pstrTraceSourceName)), pstrTraceSourceName, _DefaultTraceSourceName)
                Dim traceSource As TraceSource = Nothing
                _TraceSourceDict.TryGetValue(strTraceSourceName, traceSource)
                If (IsNothing(traceSource)) Then
                    traceSource = New TraceSource(strTraceSourceName)
                    _TraceSourceDict.Add(strTraceSourceName, traceSource)
                End If
                ' The event id is the numeric value of the severity, for example 4 for
                ' TraceEventType.Warning.
                traceSource.TraceEvent(penuSeverity, CInt(penuSeverity), pstrMessage)
            End SyncLock
        End Sub

#End Region

    End Class
End Namespace
