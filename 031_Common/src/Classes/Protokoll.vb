' Forwards a log message with its severity to the shared logger under a fixed source name.
Namespace Classes
    Public Class Protokoll

        Public Shared Sub WriteEntry(ByVal pstrMessage As String, ByVal penuSeverity As TraceEventType)
            Common.VB.Classes.Logging.Logger.WriteEntry(pstrMessage, penuSeverity, "ProtokollSource")
        End Sub
    End Class
End Namespace
