' Keeps process-wide settings as shared properties with no logic or defaults, so every caller
' reads and writes the same values, including the supplier identity and the DATANORM version text.
Imports Common.VB.Classes

Namespace Classes
    Public Class AppSettings

        Public Shared Property DataAccess As DataAccess

        Public Shared Property Pfad As String

        Public Shared Property Modus As String

#Region "Methoden zum Bestimmen des Datanorm-Lieferanten"
        Public Shared Property LieferantName As String

        Public Shared Property LieferantNr As String

#End Region

        Public Shared Property DatanormKz As String

        Public Shared Property DatanormVersion As String

    End Class
End Namespace
