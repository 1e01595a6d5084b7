' Plain data holder with no logic. Text properties start as "" so an object that was never filled
' reads as empty rather than Nothing, and the three date properties are nullable so a missing date
' stays Nothing instead of becoming a default date.
Namespace Common.VB.Data.Entities
''' <summary>
''' Vehicle or machine of the planner (table Plan_Fahrzeuge_Maschinen), as PlanFahrzeugeMaschinenRepository
''' reads and writes it.
''' </summary>
Public Class PlanFahrzeugeMaschinen
    Public Property FM_Index As Integer
    Public Property Bezeichnung As String = ""
    Public Property FahrerNummer As String = ""
    Public Property TomTomID As String = ""
    Public Property Anzeigen As Boolean
    Public Property Nummer As Integer
    Public Property Notizen As String = ""
    Public Property Defekt As Boolean
    Public Property Erinnerung As Date?
    Public Property BildPfad As String = ""
    Public Property Anschaffungsdatum As Date?
    Public Property SerienNr As String = ""
    Public Property BezugsQuelle As String = ""
    Public Property GarantieEnde As Date?
    Public Property Zubehör As String = ""
End Class
End Namespace
