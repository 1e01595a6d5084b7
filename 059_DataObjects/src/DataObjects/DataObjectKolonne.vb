' Plain holder for a group record: an Int32 KO_Index, a long and a short label, and a list of
' DataObjectMitarbeiter.
Imports System.Runtime.CompilerServices

Namespace DataObjects
    Public Class DataObjectKolonne

        Public Property KO_Index As Int32
        Public Property Bezeichnung As String
        Public Property Kurzbezeichnung As String
        Public Property Mitarbeiter As List(Of DataObjectMitarbeiter)
    End Class
End Namespace
