' Builds a TraceSource whose level is set by a named SourceSwitch with a given default value,
' optionally without its built-in listener.
Namespace Common.VB.Classes.Logging
    Public Class TraceSourceHelper
        Public Shared Function CreateTraceSource(ByVal pstrTraceSourceName As String,
                                          ByVal pstrSwitchName As String,
                                          ByVal pstrDefaultSwitchValue As String,
                                          Optional ByVal pbolRemoveDefaultTraceListener As Boolean = True) As TraceSource


            Dim pInstance As TraceSource = New TraceSource(pstrTraceSourceName)
            pInstance.Switch = New SourceSwitch(pstrSwitchName, pstrDefaultSwitchValue)
            If pbolRemoveDefaultTraceListener Then
                ' Drops the built-in DefaultTraceListener that every new TraceSource has, which
                ' writes to the debugger output.
                pInstance.Listeners.Remove("Default")
            End If

            Return pInstance

        End Function

    End Class
End Namespace
