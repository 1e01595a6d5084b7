' Creates a TraceSource whose level filter is a SourceSwitch built from the given switch name and
' default value, and by default drops the built-in listener.
Namespace Classes.Logging
    Public Class TraceSourceHelper

        Public Shared Function CreateTraceSource(ByVal pstrTraceSourceName As String, _
                                                 ByVal pstrSwitchName As String, _
                                                 ByVal pstrDefaultSwitchValue As String, _
                                                 Optional ByVal pbolRemoveDefaultTraceListener As Boolean = True) As TraceSource

            Dim _TraceSource As TraceSource = New TraceSource(pstrTraceSourceName) With {.Switch = New SourceSwitch(pstrSwitchName, pstrDefaultSwitchValue)}

            If pbolRemoveDefaultTraceListener Then
                ' Remove by name does nothing when no listener called Default is attached.
                _TraceSource.Listeners.Remove("Default")
            End If

            Return _TraceSource
        End Function

    End Class
End Namespace
