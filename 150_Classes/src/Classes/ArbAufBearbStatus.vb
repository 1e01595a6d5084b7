Namespace Classes
    ''' <summary>
    ''' The processing states (BearbStatus) a work order's document goes through on the planning board; AppDataService.GetBearbStatus
    ''' lists them for the status filter and the configuration.
    ''' </summary>
    Public Class ArbAufBearbStatus
        Public Const Ungeplant As String = "ungeplant"
        Public Const Geplant As String = "geplant"
        Public Const Ausgefuehrt As String = "ausgeführt"
        Public Const Unberechnet As String = "unberechnet"
        Public Const Berechnet As String = "berechnet"
        Public Const Storniert As String = "storniert"
    End Class
End Namespace
