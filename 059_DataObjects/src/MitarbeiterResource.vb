' Telerik Resource subclass that adds plain auto-properties; nothing in this class reads or checks
' them.
Imports Telerik.Windows.Controls

Public Class MitarbeiterResource

    Inherits Resource

    Property Suchbegriff As String
    Property PrjNr As String
    Property Reparatur As Boolean

    Property Nummer As String
    Property Kunde As String
    Property Arbeitsauftrag As Boolean

End Class
