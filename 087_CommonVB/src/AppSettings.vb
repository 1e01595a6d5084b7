''' <summary>
''' Shared properties hold one process-wide set of settings that any code can read or overwrite.
''' </summary>
Public Class AppSettings

    Public Shared Property Action As String
    Public Shared Property InvoiceDirectory As String
    Public Shared Property Modus As String
    Public Shared Property ProjektDatenXML As String
    Public Shared Property InvoiceXML As String

    Public Shared Property ShowMsgBoxes As Boolean

End Class
