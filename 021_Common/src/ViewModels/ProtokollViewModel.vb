' Holds the selections of a protocol screen, turns them into a ProtokollFilter, and shows the
' result through a Telerik QueryableCollectionView over an ObservableCollection. The ProtokollArt
' given to the constructor decides whether StartSearch calls GetDataGeräteProtokoll with the
' constructor's device list or GetDataAuslagerungsProtokoll. The view model listens to its own
' PropertyChanged, so every change except one to IsDirty marks it dirty. StartSearch and
' AuswahlReset clear that flag, and Print searches again first when the flag is set or nothing is
' listed. Most selection setters also recompute InfoSichtbar.
Imports Common.VB.Classes
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports DataObjects
Imports Classes
Imports Common.VB.ExtensionMethods
Imports Telerik.Windows.Data
Namespace ViewModels
    Public Class ProtokollViewModel
        Inherits PropertyChangedBase

        Public Enum EnumProtokollArt
            Auslagerungen
            Geräte
        End Enum

        ''' <summary>
        ''' Both lists are set only by the constructor. AlleGeräte is the device list that the
        ''' Geräte protocol filters.
        ''' </summary>
        Public ReadOnly Property AlleGeräte As List(Of Gerät)
        Public ReadOnly Property AlleMitarbeiter As List(Of Mitarbeiter)

        Public Const DatumBisPropertyName As String = "DatumBis"
        Public Property DatumBis As Date?
            Get
                Return _DatumBis
            End Get
            Set(value As Date?)
                _DatumBis = value
                OnPropertyChanged(DatumBisPropertyName)
            End Set
        End Property
        Private _DatumBis As Date?

        Public Const DatumBisEnabledPropertyName As String = "DatumBisEnabled"
        ''' <summary>
        ''' Both Enabled properties follow ZeitKriteriumSelected, whose setter raises their
        ''' notifications. With Kein the date fields are disabled and emptied.
        ''' </summary>
        Public ReadOnly Property DatumBisEnabled As Boolean
            Get
                Return ZeitKriteriumSelected <> EnumProtokollZeitKriterium.Kein
            End Get
        End Property

        Public Const DatumVonPropertyName As String = "DatumVon"
        Public Property DatumVon As Date?
            Get
                Return _DatumVon
            End Get
            Set(value As Date?)
                _DatumVon = value
                OnPropertyChanged(DatumVonPropertyName)
            End Set
        End Property
        Private _DatumVon As Date?

        Public Const DatumVonEnabledPropertyName As String = "DatumVonEnabled"
        Public ReadOnly Property DatumVonEnabled As Boolean
            Get
                Return ZeitKriteriumSelected <> EnumProtokollZeitKriterium.Kein
            End Get
        End Property

        Public Const GeräteZustandSelectedPropertyName As String = "GeräteZustandSelected"
        Public Property GeräteZustandSelected As EnumGeräteZustandsFilter
            Get
                Return _GeräteZustandSelected
            End Get
            Set(value As EnumGeräteZustandsFilter)
                _GeräteZustandSelected = value
                OnPropertyChanged(GeräteZustandSelectedPropertyName)
                InfoSichtbarkeitAktualisieren()
            End Set
        End Property
        ''' <summary>
        ''' The default InklDefekte matches what AuswahlReset restores and what
        ''' InfoSichtbarkeitAktualisieren treats as no selection.
        ''' </summary>
        Private _GeräteZustandSelected As EnumGeräteZustandsFilter = EnumGeräteZustandsFilter.InklDefekte

        Public ReadOnly Property GeräteZustände As Dictionary(Of EnumGeräteZustandsFilter, String)
            Get
                ' Built once on first read, with one entry per enum member and GetEnumDescription
                ' as its text. Later reads return the same dictionary.
                If IsNothing(_GeräteZustände) Then
                    _GeräteZustände = New Dictionary(Of EnumGeräteZustandsFilter, String)
                    'Schleife: Alle Infos in Dictionary übertragen
                    [Enum].GetValues(GetType(EnumGeräteZustandsFilter)).Cast(Of EnumGeräteZustandsFilter).ToList.ForEach(Sub(enu)
                                                                                                                            _GeräteZustände.Add(enu, enu.GetEnumDescription)
                                                                                                                        End Sub)
                End If
                Return _GeräteZustände
            End Get
        End Property
        Private _GeräteZustände As Dictionary(Of EnumGeräteZustandsFilter, String)

        Public Const GerätSelectedPropertyName As String = "GerätSelected"
        Public Property GerätSelected As Gerät
            Get
                Return _GerätSelected
            End Get
            Set(value As Gerät)
                _GerätSelected = value
                OnPropertyChanged(GerätSelectedPropertyName)
                InfoSichtbarkeitAktualisieren()
            End Set
        End Property
        Private _GerätSelected As Gerät

        Public Const GerätSuchbegriffPropertyName As String = "GerätSuchbegriff"
        Public Property GerätSuchbegriff As String
            Get
                Return _GerätSuchbegriff
            End Get
            Set(value As String)
                _GerätSuchbegriff = value
                OnPropertyChanged(GerätSuchbegriffPropertyName)
                InfoSichtbarkeitAktualisieren()
            End Set
        End Property
        Private _GerätSuchbegriff As String

        Public Const InfoSichtbarPropertyName As String = "InfoSichtbar"
        Public Property InfoSichtbar As Boolean
            Get
                Return _InfoSichtbar
            End Get
            Set(value As Boolean)
                _InfoSichtbar = value
                OnPropertyChanged(InfoSichtbarPropertyName)
            End Set
        End Property
        ''' <summary>
        ''' Starts True so the hint shows before any search; StartSearch hides it.
        ''' </summary>
        Private _InfoSichtbar As Boolean = True


        Private Sub Evt_ProtokollViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' IsDirty is excluded because setting it raises PropertyChanged for IsDirty again,
            ' which would re-enter this handler on every set. Every other name, including
            ' InfoSichtbar and the Enabled flags, sets the flag.
            If e.PropertyName <> IsDirtyPropertyName Then
                IsDirty = True
            End If
        End Sub

        Public Const IsDirtyPropertyName As String = "IsDirty"
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(value As Boolean)
                _IsDirty = value
                OnPropertyChanged(IsDirtyPropertyName)
            End Set
        End Property
        Private _IsDirty As Boolean


        Public Const MitarbeiterSelectedPropertyName As String = "MitarbeiterSelected"
        Public Property MitarbeiterSelected As Mitarbeiter
            Get
                Return _MitarbeiterSelected
            End Get
            Set(value As Mitarbeiter)
                _MitarbeiterSelected = value
                OnPropertyChanged(MitarbeiterSelectedPropertyName)
                InfoSichtbarkeitAktualisieren()
            End Set
        End Property
        Private _MitarbeiterSelected As Mitarbeiter

        Public Const ProjekteSelectedPropertyName As String = "ProjekteSelected"
        Public Property ProjekteSelected As List(Of Projekt)
            Get
                Return _ProjekteSelected
            End Get
            Set(value As List(Of Projekt))
                _ProjekteSelected = value
                OnPropertyChanged(ProjekteSelectedPropertyName)
                InfoSichtbarkeitAktualisieren()
            End Set
        End Property
        Private _ProjekteSelected As List(Of Projekt)
        Private _PrjNrVon As String
        Private _PrjNrBis As String

        ''' <summary>
        ''' Refreshes the view and returns its items in displayed order. When the view is grouped,
        ''' the items are flattened group by group, so printing follows the user's sorting and
        ''' grouping.
        ''' </summary>
        Public ReadOnly Property ProtokollEinträge As List(Of ProtokollEintrag)
            Get
                ProtokollEinträgeQCV.Refresh()
                If IsNothing(ProtokollEinträgeQCV.Groups) OrElse ProtokollEinträgeQCV.Groups.Count = 0 Then
                    Return ProtokollEinträgeQCV.OfType(Of ProtokollEintrag).ToList
                Else
                    Return ProtokollEinträgeQCV.Groups.OfType(Of QueryableCollectionViewGroup).ToList.SelectMany(Function(g) g.Items.OfType(Of ProtokollEintrag)).ToList
                End If
            End Get
        End Property
        ''' <summary>
        ''' The QueryableCollectionView wraps the backing field of this collection, so Clear and Add
        ''' calls here show up in the view.
        ''' </summary>
        Private ReadOnly Property ProtokollEinträgeObs As ObservableCollection(Of ProtokollEintrag) = New ObservableCollection(Of ProtokollEintrag)
        Public ReadOnly Property ProtokollEinträgeQCV As QueryableCollectionView
            Get
                ' Created on first read over the same collection; every later read returns that
                ' instance.
                If IsNothing(_ProtokollEinträgeQCV) Then
                    _ProtokollEinträgeQCV = New QueryableCollectionView(_ProtokollEinträgeObs)
                End If

                Return _ProtokollEinträgeQCV
            End Get
        End Property
        Private _ProtokollEinträgeQCV As QueryableCollectionView

        Public Const ProtokollArtPropertyName As String = "ProtokollArt"
        Public ReadOnly Property ProtokollArt As EnumProtokollArt

        Public ReadOnly Property ZeitKriterien As Dictionary(Of EnumProtokollZeitKriterium, String)
            Get
                If IsNothing(_ZeitKriterien) Then
                    _ZeitKriterien = New Dictionary(Of EnumProtokollZeitKriterium, String)
                    'Schleife: Alle Infos in Dictionary übertragen
                    [Enum].GetValues(GetType(EnumProtokollZeitKriterium)).Cast(Of EnumProtokollZeitKriterium).ToList.ForEach(Sub(enu)
                                                                                                                                 _ZeitKriterien.Add(enu, enu.GetEnumDescription)
                                                                                                                             End Sub)
                End If
                Return _ZeitKriterien
            End Get
        End Property
        Private _ZeitKriterien As Dictionary(Of EnumProtokollZeitKriterium, String)

        Public Const ZeitKriteriumSelectedPropertyName As String = "ZeitKriteriumSelected"
        Public Property ZeitKriteriumSelected As EnumProtokollZeitKriterium
            Get
                Return _ZeitKriteriumSelected
            End Get
            Set(value As EnumProtokollZeitKriterium)
                _ZeitKriteriumSelected = value
                ' Kein empties both dates. Any other criterion with no date set fills DatumVon
                ' with today minus seven days and leaves DatumBis empty, so the search keeps
                ' records from midnight a week ago onward. A date already set by the user is kept.
                If _ZeitKriteriumSelected = EnumProtokollZeitKriterium.Kein Then
                    DatumVon = Nothing
                    DatumBis = Nothing
                ElseIf Not DatumVon.HasValue And Not DatumBis.HasValue Then
                    DatumVon = Date.Today.AddDays(-7)
                End If
                ' The Enabled notifications are raised here because those properties have no
                ' setter of their own.
                OnPropertyChanged(ZeitKriteriumSelectedPropertyName)
                OnPropertyChanged(DatumVonEnabledPropertyName)
                OnPropertyChanged(DatumBisEnabledPropertyName)
                InfoSichtbarkeitAktualisieren()
            End Set
        End Property
        Private _ZeitKriteriumSelected As EnumProtokollZeitKriterium = EnumProtokollZeitKriterium.Kein


        ''' <summary>
        ''' _IsDirty is set through the field and the handler is attached last, so construction
        ''' itself never marks the model dirty.
        ''' </summary>
        Public Sub New(penuProtokollArt As EnumProtokollArt,
                       pMitarbeiter As List(Of Mitarbeiter),
                       pGeräte As List(Of Gerät))
            _ProtokollArt = penuProtokollArt
            _AlleMitarbeiter = pMitarbeiter
            _AlleGeräte = pGeräte
            _IsDirty = False
            AddHandler Me.PropertyChanged, AddressOf Evt_ProtokollViewModel_PropertyChanged
        End Sub

        Public Sub AuswahlReset()
            ' Results are cleared first so the setters below, which recompute InfoSichtbar,
            ' already see an empty list. IsDirty is reset last because each setter before it marks
            ' the model dirty.
            ProtokollEinträgeObs.Clear()
            MitarbeiterSelected = Nothing
            GerätSelected = Nothing
            GerätSuchbegriff = Nothing
            ProjekteSelected = Nothing
            ZeitKriteriumSelected = EnumProtokollZeitKriterium.Kein
            GeräteZustandSelected = EnumGeräteZustandsFilter.InklDefekte
            DatumVon = Nothing
            DatumBis = Nothing
            IsDirty = False
        End Sub
        Private Sub InfoSichtbarkeitAktualisieren()
            ' The hint shows only when there are no results, no employee, no device, no time
            ' criterion and the default device state. GerätSuchbegriff and ProjekteSelected do not
            ' affect it, even though their setters call this method.
            InfoSichtbar = ProtokollEinträgeObs.Count = 0 And
                           IsNothing(MitarbeiterSelected) And
                           IsNothing(GerätSelected) And
                           ZeitKriteriumSelected = EnumProtokollZeitKriterium.Kein And
                           GeräteZustandSelected = EnumGeräteZustandsFilter.InklDefekte
        End Sub

        Public Sub Print()
            ' A dirty model or an empty list triggers a new search first, and printing is skipped
            ' when that search still finds nothing. Each read of ProtokollEinträge refreshes the
            ' view.
            If IsDirty Or ProtokollEinträge.Count = 0 Then
                StartSearch()
            End If
            If ProtokollEinträge.Count > 0 Then
                Reporting.PrintProtokoll(ProtokollEinträge, ZeitKriteriumSelected, DatumVon, DatumBis)
            End If
        End Sub
        Public Sub StartSearch()
            ' Setting InfoSichtbar marks the model dirty through its own PropertyChanged handler,
            ' which the final IsDirty = False undoes.
            InfoSichtbar = False

            ' Selections left Nothing pass through ?. as Nothing, so FM_Index and AuftragKeys then
            ' apply no restriction. Each selected project becomes a key of R for a repair or P
            ' otherwise, followed by PrjNr, for example R1234.
            Dim _Filter As ProtokollFilter = New ProtokollFilter With {.MitarbNr = MitarbeiterSelected?.Nummer,
                                                                       .FM_Index = GerätSelected?.FM_Index,
                                                                       .GerätSuchbegriff = GerätSuchbegriff,
                                                                       .ZeitKriterium = ZeitKriteriumSelected,
                                                                       .DatumVon = DatumVon,
                                                                       .DatumBis = DatumBis,
                                                                       .GeräteZustand = GeräteZustandSelected,
                                                                       .AuftragKeys = ProjekteSelected?.Select(Function(p) $"{If(p.Reparatur, "R", "P")}{p.PrjNr}").ToList}

            Dim _Protokoll As List(Of ProtokollEintrag)
            If ProtokollArt = EnumProtokollArt.Geräte Then
                _Protokoll = ProjektData.GetDataGeräteProtokoll(AlleGeräte, _Filter)
            Else
                _Protokoll = ProjektData.GetDataAuslagerungsProtokoll(_Filter)
            End If

            ' New results replace the previous ones rather than being appended, and each Add
            ' notifies the view.
            ProtokollEinträgeObs.Clear()
            _Protokoll.ForEach(Sub(p)
                                   ProtokollEinträgeObs.Add(p)
                               End Sub)

            IsDirty = False
        End Sub

    End Class
End Namespace
