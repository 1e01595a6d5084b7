Namespace Classes.Logging
    ''' <summary>
    ''' Kapselt die Hinzufügung von TraceSource-Objekten sowie die zu ihrer Nutzung
    ''' benötigte Logik.
    ''' </summary>
    Public Class Logger

        ''' <summary>
        ''' Key for the default source; a source actually named "(Default)" would share this key.
        ''' </summary>
        Private Const DefaultTraceSourceName As String = "(Default)"

        ''' <summary>
        ''' All access to the shared dictionary goes through this lock.
        ''' </summary>
        Private Shared _SyncObj As New Object
        Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)


        ''' <summary>
        ''' Fügt das angegebene TraceSource-Objekt zu der Liste aller von der Logger-Klasse
        ''' bekannten TraceSource-Objekte hinzu.
        ''' </summary>
        ''' <param name="pTraceSource">TraceSource, welches der Logger-Klasse zur Nutzung hinzugefügt wird.</param>
        ''' <param name="pbolIsDefault">Legt fest, ob das angegebene TraceSource-Objekt als Standard-TraceSource
        ''' festgelegt werden soll. Die TraceSource-Instanzen können über ihren Namen angesprochen werden. Außerdem ist es möglich, Nachrichten
        ''' über die Logger-Klasse an die Standard-TraceSource delegieren zu lassen. Hierzu muss als TraceSourceName ein leerer String ("")
        ''' übergeben werden oder nur der Parameter pstrSeverity angegeben werden.</param>
        Public Shared Sub AddTraceSource(ByVal pTraceSource As TraceSource, ByVal pbolIsDefault As Boolean)
            SyncLock _SyncObj
                If IsNothing(pTraceSource) Then
                    Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
                ElseIf String.IsNullOrEmpty(pTraceSource.Name) Then
                    Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")
                Else
                    ' A second source with the same name replaces the first; marking one as
                    ' default keeps its named entry as well.
                    _TraceSourceDict(pTraceSource.Name) = pTraceSource
                    If pbolIsDefault Then
                        _TraceSourceDict(DefaultTraceSourceName) = pTraceSource
                    End If
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Sources stay registered after closing.
        ''' </summary>
        Public Shared Sub CloseTraceSources()
            SyncLock _SyncObj
                For Each _TraceSource As TraceSource In _TraceSourceDict.Values
                    _TraceSource.Close()
                Next
            End SyncLock
        End Sub

        Public Shared Sub WriteEntry(ByVal pstrMessage As String, ByVal penuSeverity As TraceEventType, Optional ByVal pstrTraceSourceName As String = "")
            SyncLock _SyncObj
                Dim _Logger As TraceSource = Nothing

                ' An empty or unknown name falls back to the default source.
                If String.IsNullOrEmpty(pstrTraceSourceName) OrElse Not _TraceSourceDict.TryGetValue(pstrTraceSourceName, _Logger) Then
                    _TraceSourceDict.TryGetValue(DefaultTraceSourceName, _Logger)
                End If

                ' With no default registered, the message is dropped without error.
                If Not IsNothing(_Logger) Then
                    ' The event id is the numeric severity, e.g. Error gives 2 and Warning 4.
                    _Logger.TraceEvent(penuSeverity, CInt(penuSeverity), pstrMessage)
                End If
            End SyncLock
        End Sub

    End Class
End Namespace
