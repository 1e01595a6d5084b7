' Holds one project as the planner uses it: identification, customer and location data, site
' manager number, activation state with a nullable date from which inactivity applies, an optional
' fixed end date, imported hours, and pin and work-order flags.
Namespace CommonPlanBZP.DataObjects
Public Class DataObjectProjektPlanBZP

    Public Property Aktiviert As Boolean
    Public Property BauleiterPersNr As String
    Public Property InAktivGültigAb As Date?
    Public Property Kunde As String
    Public Property KundenNr As String
    Public Property LKZ As String
    Public Property NachtragSchlüssel As String
    Public Property PLZ As String
    Public Property PrjBezeichnung As String
    Public Property PrjEndeFix As Date?
    Public Property PrjNr As String
    Public Property Reparatur As Boolean
    Public Property Sonderfall As Integer
    Public Property StundenImport As Double
    Public Property Suchbegriff As String
    Public Property Telefon As String
    Public Property Pinned As Boolean
    Public Property Arbeitsauftrag As Boolean

End Class
End Namespace
