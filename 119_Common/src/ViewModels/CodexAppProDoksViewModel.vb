' Keeps a filterable list of documents created within a date range and groups them by the orders
' they belong to, so one order at a time can be shown with its documents. Both loads go through
' delegates supplied by the caller. A load via Refresh replaces the document cache, which reloads
' the matching orders and tries to keep the current selection. Changing SelectedAuftrag then
' rebuilds, in a fixed order, the per-order document list, a WHERE-style filter string over their
' GUIDs and a header text. Choosing a period entry sets the date range and loads at once, then the
' selector falls back to its empty entry.
Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Dokumentenmanagement.API
Imports Telerik.Windows.Controls

Namespace ViewModels
Public Class CalvarioAppProDoksViewModel
    Inherits PropertyChangedBase
#Region "Declarations"
    ''' <summary>
    ''' Called with the distinct AuftragKey values of the cached documents; a missing delegate or a
    ''' Nothing result counts as no orders.
    ''' </summary>
    Private ReadOnly _LoadAuftraegeByAuftragKeysCallback As LoadAuftraegeByAuftragKeysDelegate
    Private ReadOnly _LoadDokumenteByErstellDatumCallback As LoadDokumenteByErstellDatum
    ''' <summary>
    ''' Cache of every document from the last load; the per-order list is always filtered from here
    ''' rather than reloaded.
    ''' </summary>
    Private ReadOnly _Dokumente As New ObservableCollection(Of Dokument)
    Private ReadOnly _DokumenteBezeichnung As String
    Private _Auftraege As New ObservableCollection(Of IVormaske)
    Private _DokumenteByAuftragKey As New ObservableCollection(Of Dokument)
    ''' <summary>
    ''' Keys are days back from today; -1 is the empty entry that the selector is reset to after
    ''' each use, so it runs no load.
    ''' </summary>
    Private _ZeitraumAuswahl As New ObservableCollection(Of KeyValuePair(Of Integer, String))(New List(Of KeyValuePair(Of Integer, String))(
        {
            New KeyValuePair(Of Integer, String)(-1, ""),
            New KeyValuePair(Of Integer, String)(0, "Heute"),
            New KeyValuePair(Of Integer, String)(1, "1 Tag"),
            New KeyValuePair(Of Integer, String)(2, "2 Tage"),
            New KeyValuePair(Of Integer, String)(7, "7 Tage"),
            New KeyValuePair(Of Integer, String)(15, "15 Tage")
        }))
    Private _Zeitraum As KeyValuePair(Of Integer, String)
    Private _ErstellDatumVon As Date
    Private _ErstellDatumBis As Date
    Private _MinErstellDatum As Date
    Private _MaxErstellDatum As Date
    Private _SqlDoksFilterCondByAuftragKey As String
    Private _DokumenteHeader As String
#End Region 'Declarations
#Region "Properties"

    Public ReadOnly Property Auftraege As ObservableCollection(Of IVormaske)
        Get
            Return _Auftraege
        End Get
    End Property
    Public ReadOnly Property DokumenteByAuftragKey As ObservableCollection(Of Dokument)
        Get
            Return _DokumenteByAuftragKey
        End Get
    End Property
    Public ReadOnly Property ZeitraumAuswahl As ObservableCollection(Of KeyValuePair(Of Integer, String))
        Get
            Return _ZeitraumAuswahl
        End Get
    End Property
    Public Property Zeitraum As KeyValuePair(Of Integer, String)
        Get
            Return _Zeitraum
        End Get
        Set(value As KeyValuePair(Of Integer, String))
            If Not value.Key = _Zeitraum.Key Then
                _Zeitraum = value
                OnPropertyChanged(NameOf(Zeitraum))
                RefreshZeitraum()
            End If
        End Set
    End Property
    Public Property ErstellDatumVon As Date
        Get
            Return _ErstellDatumVon
        End Get
        Set(value As Date)
            If value <> _ErstellDatumVon Then
                _ErstellDatumVon = value
                OnPropertyChanged(NameOf(ErstellDatumVon))
            End If
        End Set
    End Property
    Public Property ErstellDatumBis As Date
        Get
            Return _ErstellDatumBis
        End Get
        Set(value As Date)
            If value <> _ErstellDatumBis Then
                _ErstellDatumBis = value
                OnPropertyChanged(NameOf(ErstellDatumBis))
            End If
        End Set
    End Property
    Public Property MinErstellDatum As Date
        Get
            Return _MinErstellDatum
        End Get
        Set(value As Date)
            If value <> _MinErstellDatum Then
                _MinErstellDatum = value
                OnPropertyChanged(NameOf(MinErstellDatum))
            End If
        End Set
    End Property
    Public Property MaxErstellDatum As Date
        Get
            Return _MaxErstellDatum
        End Get
        Set(value As Date)
            If value <> _MaxErstellDatum Then
                _MaxErstellDatum = value
                OnPropertyChanged(NameOf(MaxErstellDatum))
            End If
        End Set
    End Property
    Public Property SqlDoksFilterCondByAuftragKey As String
        Get
            Return _SqlDoksFilterCondByAuftragKey
        End Get
        Private Set(value As String)
            If Not String.Equals(value, _SqlDoksFilterCondByAuftragKey) Then
                _SqlDoksFilterCondByAuftragKey = value
                OnPropertyChanged(NameOf(SqlDoksFilterCondByAuftragKey))
            End If
        End Set
    End Property
    Public Property DokumenteHeader As String
        Get
            Return _DokumenteHeader
        End Get
        Private Set(value As String)
            If Not String.Equals(value, _DokumenteHeader) Then
                _DokumenteHeader = value
                OnPropertyChanged(NameOf(DokumenteHeader))
            End If
        End Set
    End Property
    Private _SelectedAuftrag As IVormaske
    Public Property SelectedAuftrag As IVormaske
        Get
            Return _SelectedAuftrag
        End Get
        Set(value As IVormaske)
            If value IsNot _SelectedAuftrag Then
                _SelectedAuftrag = value
                OnPropertyChanged(NameOf(SelectedAuftrag))
                RefreshDokumenteByAuftragKey()
                RefreshSqlDoksFilterCondByAuftragKey()
                RefreshDokumenteHeader()
            End If
        End Set
    End Property
#End Region 'Properties
#Region "Constructor"
    Public Sub New(pLoadAuftraegeByAuftragKeysCallback As LoadAuftraegeByAuftragKeysDelegate,
                   pLoadDokumenteByErstellDatumCallback As LoadDokumenteByErstellDatum,
                   Optional pstrDokumenteBezeichnung As String = "Dokumente")
        _LoadAuftraegeByAuftragKeysCallback = pLoadAuftraegeByAuftragKeysCallback
        _LoadDokumenteByErstellDatumCallback = pLoadDokumenteByErstellDatumCallback
        _DokumenteBezeichnung = pstrDokumenteBezeichnung
        ' _Zeitraum starts as a default pair with key 0, so assigning the -1 entry passes the key
        ' check in the setter; RefreshZeitraum then ignores the negative key and no load happens
        ' while constructing.
        Zeitraum = ZeitraumAuswahl(0)
    End Sub
#End Region 'Constructor
#Region "Methods"
    Public Sub Refresh()
        ' A missing delegate or a Nothing result both end in an empty list, which still clears the
        ' orders and the selection.
        Dim lisDokumente = _LoadDokumenteByErstellDatumCallback?.Invoke(ErstellDatumVon, ErstellDatumBis)
        SetDokumente(If(lisDokumente, New List(Of Dokument)))
    End Sub

    Private Sub SetDokumente(plisDokumente As List(Of Dokument))
        _Dokumente.Clear()
        If Not IsNothing(plisDokumente) Then
            _Dokumente.AddRange(plisDokumente)
        End If
        RefreshAuftraege()
    End Sub
    Private Sub RefreshAuftraege()
        ' AuftragKey values are passed on unchanged; duplicates are removed with the default
        ' case-sensitive comparison.
        Dim lisAuftragKeys = _Dokumente.Select(Function(x) x.AuftragKey).Distinct.ToList
        Dim lisAuftraege = If(_LoadAuftraegeByAuftragKeysCallback?.Invoke(lisAuftragKeys), New List(Of IVormaske))
        ' The old selection is kept so the same order can be found again among the newly loaded
        ' instances.
        Dim ls As IVormaske = SelectedAuftrag
        _Auftraege.Clear()
        _Auftraege.AddRange(lisAuftraege)
        ' Clearing first makes the setter fire even if the match found below is the same instance,
        ' so the document list, filter and header are always rebuilt after a load.
        SelectedAuftrag = Nothing
        If Not IsNothing(ls) Then
            ' Orders are matched by type and number, not by reference, because the reload returns
            ' new objects.
            SelectedAuftrag = _Auftraege.FirstOrDefault(Function(x) x.IstReparatur = ls.IstReparatur AndAlso
                                                            x.PrjRepNr = ls.PrjRepNr)
        End If
        If IsNothing(SelectedAuftrag) Then
            ' Falls back to the first order; with no orders the selection stays Nothing.
            SelectedAuftrag = _Auftraege.FirstOrDefault
        End If
    End Sub
    Private Sub RefreshDokumenteByAuftragKey()
        DokumenteByAuftragKey.Clear()
        If Not IsNothing(SelectedAuftrag) Then
            ' The key is "R" for a repair or "P" otherwise, followed by the number, e.g. a repair
            ' 4711 gives "R4711", and it is compared ignoring case.
            Dim strAuftragKey = $"{If(SelectedAuftrag.IstReparatur, "R", "P")}{SelectedAuftrag.PrjRepNr}"
            Dim lisDokumente = _Dokumente.Where(Function(x) String.Equals(x.AuftragKey, strAuftragKey, StringComparison.OrdinalIgnoreCase)).ToList
            DokumenteByAuftragKey.AddRange(lisDokumente)
        End If
    End Sub
    ''' <summary>
    ''' Must run after RefreshDokumenteByAuftragKey because the count shown comes from that list.
    ''' </summary>
    Private Sub RefreshDokumenteHeader()
        If IsNothing(SelectedAuftrag) Then
            ' With no selection the text tells an empty load apart from a load where nothing is
            ' selected.
            If Auftraege.Count = 0 Then
                DokumenteHeader = $"Keine {_DokumenteBezeichnung} vorhanden"
            Else
                DokumenteHeader = $"Kein Projekt ausgewählt"
            End If
        Else
            DokumenteHeader = $"{DokumenteByAuftragKey.Count} {_DokumenteBezeichnung} zu {If(SelectedAuftrag.IstReparatur, "Reparatur", "Projekt")} {SelectedAuftrag.PrjRepNr} {SelectedAuftrag.Suchbegriff}"
        End If
    End Sub
    ''' <summary>
    ''' Reads DokumenteByAuftragKey, so it also depends on that list being rebuilt first.
    ''' </summary>
    Private Sub RefreshSqlDoksFilterCondByAuftragKey()
        SqlDoksFilterCondByAuftragKey = ""
        Dim lisDokumentGUIDs = DokumenteByAuftragKey.Select(Function(x) x.DokumentGUID).Distinct.ToList
        Dim strSeparator As String = " OR "
        ' Single quotes inside a GUID are doubled to keep each value within its quoted literal;
        ' two GUIDs a and b give "d.DokumentGUID = 'a' OR d.DokumentGUID = 'b'".
        Dim strSql As String = String.Join(strSeparator, lisDokumentGUIDs.Select(Function(x) $"d.DokumentGUID = '{Replace(x, "'", "''")}'"))
        ' The sort clause is only added when there is at least one condition, so an empty list
        ' yields "".
        If Not String.IsNullOrEmpty(strSql) Then
            strSql &= " ORDER BY ErstelltAm DESC"
        End If
        SqlDoksFilterCondByAuftragKey = strSql
    End Sub
    Private Sub RefreshZeitraum()
        Dim intZeitraum = Zeitraum.Key
        ' Example: key 7 sets ErstellDatumVon to today minus seven days and ErstellDatumBis to
        ' today, then loads.
        If intZeitraum >= 0 Then
            ErstellDatumVon = Date.Today.AddDays(-1 * intZeitraum)
            ErstellDatumBis = Date.Today
            Refresh()
            ' Resetting to the -1 entry re-enters the setter, which calls this method again but
            ' stops at the negative key; the reset lets the user pick the same period again later.
            Zeitraum = ZeitraumAuswahl(0)
        End If
    End Sub
#End Region 'Methods
#Region "Delegates"
    Public Delegate Function LoadDokumenteByErstellDatum(pdatErstellDatumVon As Date, pdatErstellDatumBis As Date) As List(Of Dokument)
    Public Delegate Function LoadAuftraegeByAuftragKeysDelegate(plisAuftragKeys As List(Of String)) As List(Of IVormaske)
#End Region 'Delegates
End Class
End Namespace
