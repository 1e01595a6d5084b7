' Exposes a COM-visible logging entry point that passes a message, severity and optional trace
' source name to the shared logger in the Common library. The severity cast keeps the numeric
' value, so EnumSeverity members map to TraceEventType by number. Failures are never thrown to the
' COM caller. Instead their text is stored in LastError, which each call clears first.
Imports System.Runtime.InteropServices

Namespace CdLog
<ComClass(Logger.ClassId, Logger.InterfaceId, Logger.EventsId),
 ComVisible(True)>
Public Class Logger

    Public Const ClassId As String = "996ff5af-345b-4d99-baa6-9dcb1b49f019"
    Public Const EventsId As String = "266b452f-2781-4351-8cb6-cf2fb5b0d966"
    Public Const InterfaceId As String = "8d284d9a-a03d-428f-9974-198ad0f95539"

    Private _LastError As String
    Public ReadOnly Property LastError As String
        Get
            Return _LastError
        End Get
    End Property

    Private _TraceListener As Common.VB.Classes.Logging.CdTraceListener

    Public Sub WriteEntry(pstrMessage As String,
                          penuSeverity As EnumSeverity,
                          Optional pstrTraceSourceName As String = "")
        _LastError = ""

        Try

            Common.VB.Classes.Logging.Logger.WriteEntry(pstrMessage, CType(penuSeverity, TraceEventType), pstrTraceSourceName)

        Catch ex As Exception
            _LastError = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

End Class

End Namespace
