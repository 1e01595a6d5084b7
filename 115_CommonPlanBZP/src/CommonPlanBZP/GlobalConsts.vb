' Shared constants for placeholder staff, invoice status texts, customer type codes, a
' site-manager status and a default project number.
Namespace CommonPlanBZP
Public Class GlobalConsts
    Public Const MitarbeiterVorplanungName As String = "Vorplanung"
    ''' <summary>
    ''' Same value as the placeholder staff number that the XML import writes for unnamed staff.
    ''' </summary>
    Public Const MitarbeiterVorplanungNummer As String = "9999"
    Public Const StatusRechnung As String = "Rechnung gedruckt"
    Public Const StatusSchlussrechnung As String = "Schlußrechnung gedruckt"
    Public Const TypInteressent As String = "I"
    Public Const TypKunde As String = "K"
    Public Const TypManuell As String = "M"

    ' #Bauzeitenplan
    Public Const StatusBauleiter As Integer = 2
    Public Const ProjektNrStandard As String = "99999999"
End Class
End Namespace
