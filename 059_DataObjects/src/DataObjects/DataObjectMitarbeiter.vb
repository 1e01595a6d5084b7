' Plain holder for a DataObjectMitarbeiter record: identity and type fields, an active flag, a
' project assignment, a list of KO_Indices, optional dates and several Urlaub figures.
' System.Windows is imported only for the Visibility type of SaldoVisibility, so a WPF view can
' bind to that value directly.
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace DataObjects
    Public Class DataObjectMitarbeiter

        Public Property RecordNr As Int64
        Public Property Aktiv As Boolean
        Public Property Name1 As String
        Public Property Nummer As String
        Public Property Typ As Int32
        Public Property GUID As String
        Public Property Projektzuordnung As String
        Public Property ProjektzuordnungReparatur As Boolean
        Public Property Projektbezüge As List(Of String)
        Public Property KO_Indices As List(Of Integer)
        ''' <summary>
        ''' Nullable, so a date that is not known is stored as Nothing rather than as a default Date
        ''' value.
        ''' </summary>
        Public Property DatumEintritt As Date?
        Public Property DatumAustritt As Date?
        Public Property Geburtstag As Date?
        Public Property Status As Integer
        Public Property Checked As Boolean
        Public Property Index As Integer
        '--- Bildpfad von dem Mitarbeiter
        Public Property Bildpfad As String
        Public Property UrlaubGesamt As Double
        Public Property UrlaubGenommen As Double
        Public Property UrlaubRestVorjahr As Double
        Public Property UrlaubGebuchtAktJahr As Double
        Public Property UrlaubSaldo As Double
        Public Property UrlaubInfoString As String
        Public Property SaldoVisibility As Visibility

    End Class
End Namespace
