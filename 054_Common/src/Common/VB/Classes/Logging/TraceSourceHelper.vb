' Builds a TraceSource with its own SourceSwitch, whose default value string sets the level, and
' by default removes the "Default" listener that TraceSource adds, so output reaches only
' listeners added later.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Diagnostics

Namespace Common.VB.Classes.Logging
    Public Class TraceSourceHelper
        Public Shared Function CreateTraceSource(pstrTraceSourceName As String, pstrSwitchName As String, pstrDefaultSwitchValue As String, Optional pbolRemoveDefaultTraceListener As Boolean = True) As TraceSource
            Dim traceSource As New TraceSource(pstrTraceSourceName) With {.Switch = New SourceSwitch(pstrSwitchName, pstrDefaultSwitchValue)}
            If (pbolRemoveDefaultTraceListener) Then traceSource.Listeners.Remove("Default")
            Return traceSource
        End Function
    End Class
End Namespace
