' Per-company planner settings as bindable properties. Each setter compares the new value with its
' backing field and, only when they differ, stores it and raises OnPropertyChanged, which the
' class gets through EinstellungenBase. Assigning the same value again does nothing, so listeners
' that save on change see one event per real change. Event names come from NameOf, so they follow
' a property rename.
Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' Settings of the planner (WinPlaner) per company, stored by XPlanerEinstellungenRepository under DBName "XPLANER".
    ''' A changed value raises PropertyChanged with its name (the planner saves that setting then).
    ''' </summary>
    Public Class XPlanerEinstellungen
        Inherits EinstellungenBase

        ''' <summary>
        ''' Only OutlookKalender has an initialiser. The Boolean settings start as False and the
        ''' Integer ones as 0 until they are loaded or set.
        ''' </summary>
        Private _BTBArbeitsfortschritteAnzeigen As Boolean
        Public Property BTBArbeitsfortschritteAnzeigen As Boolean
            Get
                Return _BTBArbeitsfortschritteAnzeigen
            End Get
            Set(value As Boolean)
                ' In a single-line If, every statement after Then belongs to the Then part,
                ' including the one after the colon. The event is therefore raised only together
                ' with the assignment, and splitting the line into a block must keep both
                ' statements inside it.
                If _BTBArbeitsfortschritteAnzeigen <> value Then _BTBArbeitsfortschritteAnzeigen = value : OnPropertyChanged(NameOf(BTBArbeitsfortschritteAnzeigen))
            End Set
        End Property
        Private _BTBArbeitsnotizenAnzeigen As Boolean
        Public Property BTBArbeitsnotizenAnzeigen As Boolean
            Get
                Return _BTBArbeitsnotizenAnzeigen
            End Get
            Set(value As Boolean)
                If _BTBArbeitsnotizenAnzeigen <> value Then _BTBArbeitsnotizenAnzeigen = value : OnPropertyChanged(NameOf(BTBArbeitsnotizenAnzeigen))
            End Set
        End Property
        Private _BTBProjektnotizenAnzeigen As Boolean
        Public Property BTBProjektnotizenAnzeigen As Boolean
            Get
                Return _BTBProjektnotizenAnzeigen
            End Get
            Set(value As Boolean)
                If _BTBProjektnotizenAnzeigen <> value Then _BTBProjektnotizenAnzeigen = value : OnPropertyChanged(NameOf(BTBProjektnotizenAnzeigen))
            End Set
        End Property
        Private _BTBTätigkeitenAnzeigen As Boolean
        Public Property BTBTätigkeitenAnzeigen As Boolean
            Get
                Return _BTBTätigkeitenAnzeigen
            End Get
            Set(value As Boolean)
                If _BTBTätigkeitenAnzeigen <> value Then _BTBTätigkeitenAnzeigen = value : OnPropertyChanged(NameOf(BTBTätigkeitenAnzeigen))
            End Set
        End Property
        ''' <summary>
        ''' The Integer setters store any value, negative ones included, with no range check. For
        ''' example, with BTBVariante at 2, setting 2 raises nothing, while setting 3 stores 3 and
        ''' raises "BTBVariante" once.
        ''' </summary>
        Private _BTBVariante As Integer
        Public Property BTBVariante As Integer
            Get
                Return _BTBVariante
            End Get
            Set(value As Integer)
                If _BTBVariante <> value Then _BTBVariante = value : OnPropertyChanged(NameOf(BTBVariante))
            End Set
        End Property
        Private _InAktivWochen As Integer
        Public Property InAktivWochen As Integer
            Get
                Return _InAktivWochen
            End Get
            Set(value As Integer)
                If _InAktivWochen <> value Then _InAktivWochen = value : OnPropertyChanged(NameOf(InAktivWochen))
            End Set
        End Property
        ''' <summary>
        ''' The two auto-upload flags are independent of each other, and setting one raises an event
        ''' only for its own name.
        ''' </summary>
        Private _TagesplanungAutoUploadToSelreVex As Boolean
        Public Property TagesplanungAutoUploadToSelreVex As Boolean
            Get
                Return _TagesplanungAutoUploadToSelreVex
            End Get
            Set(value As Boolean)
                If _TagesplanungAutoUploadToSelreVex <> value Then _TagesplanungAutoUploadToSelreVex = value : OnPropertyChanged(NameOf(TagesplanungAutoUploadToSelreVex))
            End Set
        End Property
        Private _TagesplanungAutoUploadToOutlook As Boolean
        Public Property TagesplanungAutoUploadToOutlook As Boolean
            Get
                Return _TagesplanungAutoUploadToOutlook
            End Get
            Set(value As Boolean)
                If _TagesplanungAutoUploadToOutlook <> value Then _TagesplanungAutoUploadToOutlook = value : OnPropertyChanged(NameOf(TagesplanungAutoUploadToOutlook))
            End Set
        End Property
        Private _TagesplanungUploadZeitraumTage As Integer
        Public Property TagesplanungUploadZeitraumTage As Integer
            Get
                Return _TagesplanungUploadZeitraumTage
            End Get
            Set(value As Integer)
                If _TagesplanungUploadZeitraumTage <> value Then _TagesplanungUploadZeitraumTage = value : OnPropertyChanged(NameOf(TagesplanungUploadZeitraumTage))
            End Set
        End Property
        ''' <summary>
        ''' Starts as "" rather than Nothing. VB's &lt;&gt; treats Nothing and "" as equal, so
        ''' assigning Nothing while the value is "" neither stores it nor raises an event. Assigning
        ''' Nothing over a non-empty name does store Nothing.
        ''' </summary>
        Private _OutlookKalender As String = ""
        Public Property OutlookKalender As String
            Get
                Return _OutlookKalender
            End Get
            Set(value As String)
                If _OutlookKalender <> value Then _OutlookKalender = value : OnPropertyChanged(NameOf(OutlookKalender))
            End Set
        End Property
        Private _UrlaubsplanerMitarbStatusAnzeigen As Boolean
        Public Property UrlaubsplanerMitarbStatusAnzeigen As Boolean
            Get
                Return _UrlaubsplanerMitarbStatusAnzeigen
            End Get
            Set(value As Boolean)
                If _UrlaubsplanerMitarbStatusAnzeigen <> value Then _UrlaubsplanerMitarbStatusAnzeigen = value : OnPropertyChanged(NameOf(UrlaubsplanerMitarbStatusAnzeigen))
            End Set
        End Property
    End Class
End Namespace
