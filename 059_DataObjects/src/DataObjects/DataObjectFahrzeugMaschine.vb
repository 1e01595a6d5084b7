' Holds, as plain auto-properties with no logic of their own, a label, an FM_Index and type, a
' GUID string, a project assignment with a repair flag, a list of project references, and a driver
' number, driver list and selected driver index.
Imports System.Runtime.CompilerServices

Namespace DataObjects
    Public Class DataObjectFahrzeugMaschine

        Public Property Bezeichnung As String
        Public Property FM_Index As Integer
        Public Property Typ As Integer
        Public Property GUID As String
        Public Property Projektzuordnung As String
        Public Property ProjektzuordnungReparatur As Boolean
        Public Property Projektbezüge As List(Of String)
        Public Property FahrerNummer As String
        Public Property FahrerList As List(Of DataObjectMitarbeiter)
        Public Property FahrerIndex As Integer
        Public Property Anzeigen As Boolean

    End Class
End Namespace
