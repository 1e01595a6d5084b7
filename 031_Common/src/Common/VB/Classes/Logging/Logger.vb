Namespace Common.VB.Classes.Logging
Public Class Logger

  ''' <summary>
  ''' Name der Standard-TraceSource (wenn kein Name angegeben ist)
  ''' </summary>
  Private Shared _DefaultTraceSourceName As String = "DefaultSource"
  ''' <summary>
  ''' One lock serialises registration, writing and closing across all sources.
  ''' </summary>
  Private Shared _SyncObj As New Object
  ''' <summary>
  ''' Dict aller TraceSource-Objekte (TraceSource-Name ist Key)
  ''' </summary>
  Private Shared _TraceSourceDict As New Dictionary(Of String, TraceSource)

  ''' <summary>
  ''' Fügt das angegebene TraceSource-Objekt zur internen Verwaltung hinzu.
  ''' Über Logger.WriteEntry können dann Messages an diese TraceSource gesendet werden.
  ''' </summary>
  ''' <param name="pTraceSource">Der Logger des Controls. Darf nicht NULL sein.</param>
  ''' <param name="pbolIsDefault">Wenn TRUE, wird die TraceSource als Standard-TraceSource verwendet
  ''' (wenn kein Name angegeben ist)</param>
  Public Shared Sub AddTraceSource(pTraceSource As TraceSource,
                                   pbolIsDefault As Boolean)
    SyncLock _SyncObj
      If IsNothing(pTraceSource) Then Throw New NullReferenceException("Logger.AddTraceSource: TraceSource darf nicht NULL sein.")
      If String.IsNullOrEmpty(pTraceSource.Name) Then Throw New InvalidOperationException("Logger.AddTraceSource: TraceSource-Name darf nicht leer sein.")

      ' The indexer replaces a source with the same name instead of throwing.
      _TraceSourceDict(pTraceSource.Name) = pTraceSource

      If pbolIsDefault Then _DefaultTraceSourceName = pTraceSource.Name
    End SyncLock
  End Sub

  ''' <summary>
  ''' Die internen TraceSources werden geschlossen.
  ''' </summary>
  Public Shared Sub CloseTraceSources()
    SyncLock _SyncObj
      For Each trcSource As TraceSource In _TraceSourceDict.Values
        ' Closed sources stay in the dictionary, and a later WriteEntry still uses them.
        trcSource.Close()
      Next
    End SyncLock
  End Sub

  ''' <summary>
  ''' Hier können Messages in den Logger geschrieben werden
  ''' </summary>
  ''' <param name="pstrMessage">Die in den Logger geschriebenen Nachrichten.</param>
  ''' <param name="penuSeverity">Die Fehlerschwere dieser Nachricht.</param>
  ''' <param name="pstrTraceSourceName">Optional: Mit dieser TraceSource arbeiten</param>
  Public Shared Sub WriteEntry(pstrMessage As String, penuSeverity As TraceEventType,
                               Optional pstrTraceSourceName As String = "")
    SyncLock _SyncObj
      Dim strTraceSourceName As String = If(Not String.IsNullOrEmpty(pstrTraceSourceName),
                                            pstrTraceSourceName,
                                            _DefaultTraceSourceName)
      Dim trcSource As TraceSource = Nothing
      _TraceSourceDict.TryGetValue(strTraceSourceName, trcSource)
      If IsNothing(trcSource) Then
        ' An unknown name creates a TraceSource configured from the application config by that
        ' name. It is kept for later calls.
        trcSource = New TraceSource(strTraceSourceName)
        _TraceSourceDict.Add(strTraceSourceName, trcSource)
      End If

      ' The event id is the numeric value of the severity.
      trcSource.TraceEvent(penuSeverity, CInt(penuSeverity), pstrMessage)
    End SyncLock
  End Sub

End Class
End Namespace
