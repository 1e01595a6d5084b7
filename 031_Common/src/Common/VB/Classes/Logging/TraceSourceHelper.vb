' Builds a TraceSource whose level comes from a named SourceSwitch, using the given default value
' when configuration sets none, and by default drops the listener named Default.
Imports System.Diagnostics

Namespace Common.VB.Classes.Logging
Public Class TraceSourceHelper

    Public Shared Function CreateTraceSource(pstrTraceSourceName As String, pstrSwitchName As String, pstrDefaultSwitchValue As String, Optional pbolRemoveDefaultTraceListener As Boolean = True) As TraceSource

        Dim lobjTraceSource As New TraceSource(pstrTraceSourceName)
        lobjTraceSource.Switch = New SourceSwitch(pstrSwitchName, pstrDefaultSwitchValue)
        If pbolRemoveDefaultTraceListener Then
            lobjTraceSource.Listeners.Remove("Default") 'remove unwanted DefaultTraceListener
        End If

        Return lobjTraceSource

    End Function

End Class
End Namespace
