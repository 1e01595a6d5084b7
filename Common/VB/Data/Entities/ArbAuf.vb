Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' A category (Rubrik) of work orders, table ArbAuf_Rubriken (ArbAufRubrikRepository). Changes are announced, the
    ''' planner's RubrikViewModel passes them on.
    ''' </summary>
    Public Class ArbAufRubrik
        Inherits PropertyChangedBase

        Private _RecordNr As Integer
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                _RecordNr = value
                OnPropertyChanged(NameOf(RecordNr))
            End Set
        End Property

        Private _ArbAufRubrikGUID As String
        Public Property ArbAufRubrikGUID As String
            Get
                Return _ArbAufRubrikGUID
            End Get
            Set(value As String)
                _ArbAufRubrikGUID = value
                OnPropertyChanged(NameOf(ArbAufRubrikGUID))
            End Set
        End Property

        Private _Bezeichnung As String
        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                _Bezeichnung = value
                OnPropertyChanged(NameOf(Bezeichnung))
            End Set
        End Property

        Private _Farbe As String
        Public Property Farbe As String
            Get
                Return _Farbe
            End Get
            Set(value As String)
                _Farbe = value
                OnPropertyChanged(NameOf(Farbe))
            End Set
        End Property

        Private _KurzBezeichnung As String
        Public Property KurzBezeichnung As String
            Get
                Return _KurzBezeichnung
            End Get
            Set(value As String)
                _KurzBezeichnung = value
                OnPropertyChanged(NameOf(KurzBezeichnung))
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A work order (document of the DMS for an address and an order), table ArbAuf_Arbeitsauftraege
    ''' (ArbeitsauftragRepository); Datum is the day it is planned for.
    ''' </summary>
    Public Class Arbeitsauftrag
        Public Property RecordNr As Integer
        Public Property ArbeitsauftragGUID As String
        Public Property DokumentGUID As String
        Public Property ArbAufRubrikGUID As String
        Public Property AdresseKey As String
        Public Property AuftragKey As String
        Public Property Datum As Date?
    End Class

    ''' <summary>
    ''' A date of a work order, table ArbAuf_Termine (ArbAufTerminRepository).
    ''' </summary>
    Public Class ArbAufTermin
        Public Property RecordNr As Integer
        Public Property ArbAufTerminGUID As String
        Public Property ArbeitsauftragGUID As String
        Public Property DatumZeit As Date
        ''' <summary>The planner's name of DatumZeit.</summary>
        Public ReadOnly Property Datum As Date
            Get
                Return DatumZeit
            End Get
        End Property
    End Class

    ''' <summary>
    ''' An outgoing invoice of a project ("P") or repair ("R"), table Rechaus_Rechnungen (RechausRechnungRepository).
    ''' </summary>
    Public Class RechausRechnung
        Public Property RecordNr As Integer
        Public Property Datum As Date?
        Public Property RepPrj As String
        Public Property RepPrjNr As String
        Public Property Rechnungsart As String
    End Class
End Namespace
