Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' Settings of the planner for all companies, stored by XPlanerGlobalEinstellungenRepository under DBName "XPlanerGlobal".
    ''' </summary>
    Public Class XPlanerGlobalEinstellungen
        Inherits EinstellungenBase

        Public Property Letzte_Firma As Integer
        Public Property BilderAnzahlAnzeigen As Boolean
    End Class
End Namespace
