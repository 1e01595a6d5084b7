' Plain holder that pairs one date, project number and MA_Nummer with a total of hours and the
' DataObjectLohnart entries booked against it. It also carries lists of project numbers and
' DataObjectMitarbeiter for a view to choose from.
Imports System.Runtime.CompilerServices

Namespace DataObjects
    Public Class DataObjectLohnartMitarbeiter

        Public Property Datum As Date
        Public Property PrjNr As String
        Public Property PrjList As List(Of String)
        Public Property MA_Nummer As String
        Public Property Mitarbeiter As String
        Public Property MitarbeiterList As List(Of DataObjectMitarbeiter)
        Public Property StundenGesamt As Single
        Public Property StundenLohnartVerbucht As List(Of DataObjectLohnart)
        Public Property GUID As String
    End Class
End Namespace
