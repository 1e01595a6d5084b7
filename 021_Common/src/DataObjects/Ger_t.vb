' Plain mutable record for one device: where it belongs, issue and return dates, employee and
' project, repair and defect flags, and purchase details. It raises no change notifications, so
' bound views do not see updates made after binding.
Namespace DataObjects
Public Class Gerät


    Public Property IsSelected As Boolean  'ListBox

    Public Property FM_Index As Integer 'zugehöriger Mitarbeiter
    ''' <summary>
    ''' StyleSelectorLager reads this flag: True gives a light green cell, False a salmon one.
    ''' </summary>
    Public Property Lager As Boolean 'Lager (True) od Fahrzeug(False)

    Public Property Nummer As Integer
    Public Property Bezeichnung As String = String.Empty
    Public Property NummerBezeichnung As String = String.Empty

    ''' <summary>
    ''' Not derived from Nummer and Bezeichnung here; whoever fills the object must set it, as with
    ''' NummerBezeichnung.
    ''' </summary>
    Public Property BtnText As String = String.Empty '(Nummer) Bezeichnung

    Public Property Ausgabe As String = String.Empty 'Auftrag
    ''' <summary>
    ''' The nullable dates stay Nothing until a date is assigned.
    ''' </summary>
    Public Property AusgabeDatum As Date?
    Public Property RückgabeDatum As Date?
    Public Property Mitarbeiter As String = String.Empty 'Name
    ''' <summary>
    ''' MitarbNr and EinAuslagerungsNotizen have no initializer and start as Nothing, unlike the
    ''' other strings, which start empty.
    ''' </summary>
    Public Property MitarbNr As String
    Public Property PrjNr As String = String.Empty
    Public Property Suchbegriff As String = String.Empty
    Public Property PrjNrSB As String = String.Empty
    Public Property Reparatur As Boolean
    Public Property BildPfad As String = String.Empty
    Public Property QRCode As String = String.Empty
    Public Property ImageInOut As String = String.Empty
    Public Property Defekt As Boolean
    Public Property Notizen As String = String.Empty
    Public Property EinAuslagerungsNotizen As String 'nicht speichern
    Public Property Anschaffungsdatum As Date?
    Public Property SerienNr As String = String.Empty
    Public Property BezugsQuelle As String = String.Empty
    Public Property GarantieEnde As Date?
    Public Property Zubehör As String = String.Empty
    Public Property TomTomID As String = String.Empty

    Public Property Exist As Boolean

End Class
End Namespace
