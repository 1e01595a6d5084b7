' Telerik Resource subclass with the same extra auto-properties as MitarbeiterResource, minus
' Nummer.
Imports Telerik.Windows.Controls

Public Class ProjektResource

    Inherits Resource

    Property Suchbegriff As String
    Property PrjNr As String
    Property Reparatur As Boolean

    Property Kunde As String
    Property Arbeitsauftrag As Boolean

End Class
