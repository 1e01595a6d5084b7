Imports System
Imports System.Collections.Generic
Imports System.Diagnostics

Namespace Common.VB.Classes.Logging
    ''' <summary>Log-Class to be used with the System.Diagnostics library</summary>
    ''' <remarks>Configuration for the Listeners must be done in the cfg-file!</remarks>
    Public Class Logger

        ''' <summary>
        ''' Used when WriteEntry gets no source name. AddTraceSource with pbolIsDefault replaces it.
        ''' </summary>
        Private Shared _DefaultTraceSourceName As String = "DefaultSource"
        Private Shared _SyncObj As Object = New Object()
        Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)

        ''' <summary>Adds a new TraceEventSource</summary>
        ''' <param name="pTraceSource">The new TraceEventSource</param>
        ''' <param name="pbolIsDefault">If the new TraceEventSource should become the new Default, pass TRUE in this argument.</param>
        Public Shared Sub AddTraceSource(pTraceSource As TraceSource, pbolIsDefault As Boolean)
            SyncLock _SyncObj
                If IsNothing(pTraceSource) = True Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
                If String.IsNullOrEmpty(pTraceSource.Name) = True Then Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")
                ' A source already stored under the same name is replaced in the dictionary.
                _TraceSourceDict(pTraceSource.Name) = pTraceSource
                If pbolIsDefault = True Then _DefaultTraceSourceName = pTraceSource.Name
            End SyncLock
        End Sub

        ''' <summary>Closes all the TraceSources added by <c>AddTraceSource</c>.</summary>
        Public Shared Sub CloseTraceSources()
            SyncLock _SyncObj
                For Each ts As TraceSource In _TraceSourceDict.Values
                    ts.Close()
                Next
            End SyncLock
        End Sub

        ''' <summary>Adds a new log entry with a given severity to an existing Trace Source or to the default one</summary>
        ''' <param name="penuSeverity">May be <c>TraceEventType.Information, Error, Verbose, Warning</c> or <c>Debug</c></param>
        ''' <param name="pstrTraceSourceName">The name of a Trace Source added with AddTraceSource before. If left blank the default tracesource will be used</param>
        Public Shared Sub WriteEntry(ByVal pstrMessage As String, Optional ByVal penuSeverity As TraceEventType = TraceEventType.Error, Optional pstrTraceSourceName As String = "")
            ' The lock covers lookup, creation and writing, so concurrent calls never add the same
            ' name twice.
            SyncLock _SyncObj
                Dim name As String = If(String.IsNullOrEmpty(pstrTraceSourceName), _DefaultTraceSourceName, pstrTraceSourceName)
                Dim ts As TraceSource = Nothing
                _TraceSourceDict.TryGetValue(name, ts)
                ' An unknown name gets a new TraceSource whose listeners and switch come from the
                ' configuration file. It is kept for later calls.
                If IsNothing(ts) = True Then
                    ts = New TraceSource(name)
                    _TraceSourceDict.Add(name, ts)
                End If
                ' The numeric event type is used as the event id, so Error gives 2, Warning 4 and
                ' Information 8.
                ts.TraceEvent(penuSeverity, CInt(penuSeverity), pstrMessage)
            End SyncLock
        End Sub

    End Class
End Namespace
