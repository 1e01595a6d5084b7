' Plain employee record with no behaviour of its own; AppSettings.Mitarbeiter holds a list of
' these. The list and nullable date properties start as Nothing.
Namespace DataObjects
Public Class DataObjectMitarbeiter

    Public Property [RecordNr] As Long

    ''' <summary>
    ''' _Aktiv is itself a public auto-property, and Aktiv reads and writes through it, so both
    ''' names expose the same value.
    ''' </summary>
    Public Property _Aktiv As Boolean

    Public Property Aktiv As Boolean
        Get
            Return _Aktiv
        End Get
        Set(value As Boolean)
            _Aktiv = value
        End Set
    End Property

    Public Property [Name1] As String

    Public Property Nummer As String
    Public Property Typ As Integer

    Public Property GUID As String

    Public Property Projektzuordnung As String

    Public Property ProjektzuordnungReparatur As Boolean

    Public Property Projektbezüge As List(Of String)

    Public Property KO_Indices As List(Of Integer)

    Public Property DatumEintritt As DateTime?

    Public Property DatumAustritt As DateTime?
    Public Property Geburtstag As DateTime?

    Public Property StatusIndex As Integer

    Public Property Status As Integer

    Public Property IsReadOnly As Boolean

    Public Property Checked As Boolean

    Public Property Index As Integer

    Public Property BildPfad As String

End Class


End Namespace
