Imports Telerik.Windows.Controls

''' <summary>
''' Row of the project overview timeline (one project, or the collective row for repairs), with what its header shows.
''' </summary>
Public Class ProjektÜbersichtResource
    Inherits Resource

    Public Property Aktiviert As Boolean
    Public Property AnsichtRechnungen As System.Windows.Visibility = System.Windows.Visibility.Collapsed
    Public Property BauleiterName As String = ""
    Public Property Kunde As String = ""
    Public Property PrjBez As String = ""
    Public Property PrjEndeFix As Date?
    Public Property PrjNr As String = ""
    Public Property ProzentStatus As String = ""
    Public Property StatusInfo As String = ""

End Class

''' <summary>
''' Row of the crew planning timeline (one crew, or "ohne Zuordnung" with KO_Index 0).
''' </summary>
Public Class KolonneÜbersichtResource
    Inherits Resource

    Public Property KO_Index As Integer
    Public Property MitarbeiterInfo As String = ""

End Class

''' <summary>
''' Row of the equipment overview timeline (one vehicle or machine).
''' </summary>
Public Class GeräteÜbersichtResource
    Inherits Resource

    Public Property FMIndex As Long
    Public Property GerätBez As String = ""

End Class

''' <summary>
''' Row of the staff overview timeline (one employee).
''' </summary>
Public Class MitarbeiterÜbersichtResource
    Inherits Resource

    Public Property Name As String = ""
    Public Property Nummer As String = ""

End Class

''' <summary>
''' Staff utilisation of one day, as Main computes it for the crew planning.
''' </summary>
Public Class MitarbeiterAuslastungDatum

    Public Property AnzahlMitarbeiter As Integer
    Public Property AuslastungTag As Integer
    Public Property Datum As Date
    Public Property MitarbeiterMehrfachzuordnung As String = ""
    Public Property MitarbeiterPersNr As String = ""

End Class

''' <summary>
''' The utilisation days of the last computation (Main stores them when it has finished).
''' </summary>
Public Class MitarbeiterAuslastung

    Public Shared Property MitarbeiterAuslastungDatum As List(Of MitarbeiterAuslastungDatum) = New List(Of MitarbeiterAuslastungDatum)

End Class
