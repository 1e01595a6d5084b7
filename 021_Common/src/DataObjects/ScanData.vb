' Carries the fields of one scanned check-out; PropertyChangedBase supplies OnPropertyChanged.
' Setting ListIndexMitarbeiter also copies the number and name of the matching employee from
' Classes.ProjektData.Mitarbeiter and raises notifications for those two. The match uses each
' entry's Index, not its list position. Plain properties changed in code raise no notification of
' their own.
Imports BaseDataAccess
Imports Common.VB.Classes

Namespace DataObjects
    ''' <summary>
    ''' Data for one scanned check-out. Only the two list indices raise change notifications; the
    ''' other properties are plain.
    ''' </summary>
    Public Class ScanData
        Inherits PropertyChangedBase

        Public Property Aktion As String
        Public Property AktionFullText As String
        Public Property GeräteNummer As Integer
        Public Property GeräteBezeichnung As String
        Public Property BildPfad As String
        Public Property MitarbeiterNummer As String
        Public Property MitarbeiterName As String
        Public Property Info As String
        Private _ListIndexProjekt As Integer
        Public Property ListIndexProjekt As Integer
            Get
                Return _ListIndexProjekt
            End Get
            Set(value As Integer)
                ' The notification is raised on every set, even when the value is unchanged.
                _ListIndexProjekt = value
                OnPropertyChanged(NameOf(ListIndexProjekt))
            End Set
        End Property
        Private _ListIndexMitarbeiter As Integer
        Public Property ListIndexMitarbeiter As Integer
            Get
                Return _ListIndexMitarbeiter
            End Get
            Set(value As Integer)
                ' The index is stored and announced before the lookup, so handlers see the new
                ' index while name and number still hold their old values.
                _ListIndexMitarbeiter = value
                OnPropertyChanged(NameOf(ListIndexMitarbeiter))
                ' Looks the employee up by Index in ProjektData.Mitarbeiter. When nothing matches,
                ' MitarbeiterNummer and MitarbeiterName keep their earlier values.
                Dim _Maarb As Mitarbeiter = Classes.ProjektData.Mitarbeiter.Find(Function(ma) ma.Index = value)
                If Not IsNothing(_Maarb) Then
                    MitarbeiterNummer = _Maarb.Nummer
                    ' Both properties are plain, so their notifications are raised here by hand.
                    OnPropertyChanged(NameOf(MitarbeiterNummer))
                    MitarbeiterName = _Maarb.Name1
                    OnPropertyChanged(NameOf(MitarbeiterName))
                End If
            End Set
        End Property
        Public Property GUID As String
        Public Property ScanTypSingle As String
        Public Property IsValid As Boolean
        Public Property Warning As String
        Public Property EntnahmeScheinID As String
        Public Property EntnahmeNr As Integer
        Public Property Datum As Date
        Public Property Notizen As String
        Public Property Projekt As String
        Public Property PrjNrFromScanBuffer As String

    End Class

End Namespace
