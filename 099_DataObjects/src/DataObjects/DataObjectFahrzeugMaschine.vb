' Holds one entry's data as plain auto-properties with no logic, so filling and checking values
' happens in the calling code.
Namespace DataObjects
''' <summary>
''' One type serves both AppSettings.Fahrzeuge and AppSettings.Maschinen.
''' </summary>
Public Class DataObjectFahrzeugMaschine

    Public Property Bezeichnung As String
    Public Property FM_Index As Integer
    Public Property Typ As Integer

    Public Property [GUID] As String

    Public Property Projektzuordnung As String

    Public Property ProjektzuordnungReparatur As Boolean

    Public Property Projektbezüge As List(Of String)

    Public Property FahrerNummer As String

    ''' <summary>
    ''' Starts as Nothing until a caller assigns a list, so check it before iterating.
    ''' </summary>
    Public Property FahrerList As List(Of DataObjectMitarbeiter)

    Public Property FahrerIndex As Integer

    Public Property Anzeigen As Boolean
End Class
End Namespace
