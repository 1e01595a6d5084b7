' Keeps a process-wide dictionary of TraceSource objects keyed by name and routes messages to
' them. One lock guards the dictionary and the default name. Sources can be registered explicitly,
' and WriteEntry creates one on demand for an unknown name, so logging works without setup.
' CloseTraceSources closes every registered source.
Imports System.Diagnostics
Imports Common

Namespace Common.Classes.Logging

    Public Class Logger

        Private Shared _SyncObj As New Object
        Private Shared _DefaultTraceSourceName As String = "DefaultSource"
        Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)

        Public Shared Sub AddTraceSource(pTraceSource As TraceSource, pbolIsDefault As Boolean)
            SyncLock _SyncObj
                ' Validation runs inside the lock; SyncLock releases the lock when these
                ' exceptions leave the block.
                If IsNothing(pTraceSource) Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
                If String.IsNullOrEmpty(pTraceSource.Name) Then Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")

                ' Indexer assignment lets a second source with the same name replace the first
                ' instead of throwing.
                _TraceSourceDict(pTraceSource.Name) = pTraceSource
                If pbolIsDefault = True Then
                    _DefaultTraceSourceName = pTraceSource.Name
                End If
            End SyncLock
        End Sub

        Public Shared Sub CloseTraceSources()
            SyncLock _SyncObj
                For Each ts In _TraceSourceDict.Values
                    ts.Close()
                Next
            End SyncLock
        End Sub

        Public Shared Sub WriteEntry(pstrMessage As String, penuSeverity As TraceEventType, Optional pstrTraceSourceName As String = "")
            SyncLock _SyncObj
                ' An empty or Nothing name falls back to the current default, which is
                ' "DefaultSource" unless AddTraceSource changed it.
                Dim strTraceSourceName As String = If(String.IsNullOrEmpty(pstrTraceSourceName), _DefaultTraceSourceName, pstrTraceSourceName)
                Dim ts As TraceSource = Nothing
                _TraceSourceDict.TryGetValue(strTraceSourceName, ts)
                If IsNothing(ts) Then
                    ' A source created here takes its switch and listeners from the application
                    ' configuration under its name. It is stored so that later calls reuse it.
                    ts = New TraceSource(strTraceSourceName)
                    _TraceSourceDict.Add(strTraceSourceName, ts)
                End If
                ' The severity also serves as the event id, so Error logs id 2, Warning id 4 and
                ' Information id 8.
                ts.TraceEvent(penuSeverity, penuSeverity, pstrMessage)
            End SyncLock
        End Sub

    End Class

End Namespace
