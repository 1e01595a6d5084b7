' Presents a list of Artikel entities as ArtikelViewModel items for a list control, tracks which
' items are selected, and drives the view through MvvmLight messages. ArtikelAktualisieren sorts
' the entities, renumbers their Reihenfolge from 1 and assigns a new Artikel collection. That
' collection's setter wires CollectionChanged and each item's PropertyChanged, so any IsSelected
' change runs UpdateSelection. UpdateSelection keeps SelektierteArtikel in step with the items'
' flags and announces the properties derived from it. Sorting, refreshing, item selection, reading
' the control's displayed items and saving are requested by messages sent under the ViewModelId
' token, so a registered recipient does that work.
Option Explicit On
Option Strict On
Imports System.Diagnostics.CodeAnalysis
Imports Common.Interfaces.LV.List
Imports System.Collections.Specialized
Imports System.Collections.ObjectModel

Imports GalaSoft.MvvmLight.Messaging
Imports GalaSoft.MvvmLight.Command

Imports MeldaRo.Entities
Imports Common.ExtensionMethods

Imports ProjektAssistent.Messages
Imports ProjektAssistent.Classes

Namespace ViewModels

    Public Class ArtikelCollectionViewModel

        Inherits Common.Classes.PropertyChangedBase


#Region " Deklarationen [Region]"


#Region " Konstanten [Region]"

        ''' <summary>
        ''' Shared, so every instance of this class sends its messages under the same token;
        ''' recipients must register with this value to receive them.
        ''' </summary>
        Public Shared ReadOnly ViewModelId As String = Guid.NewGuid.ToString.ToUpper

#End Region


#Region " Members [Region]"


#Region " Factories [Region]"

#End Region


#Region " Others [Region]"

        Private _IsBusyLoading As Boolean
        Private _IsBusySaving As Boolean

#End Region


#End Region

#End Region


#Region " Eigenschaften [Region]"


#Region " Public [Region]"

        Public Const AktuellerArtikelPropertyName As String = "AktuellerArtikel"

        Private _AktuellerArtikel As ArtikelViewModel

        ''' <summary>
        ''' Raises PropertyChanged on every assignment, even when the same item is assigned again.
        ''' </summary>
        Public Property AktuellerArtikel As ArtikelViewModel
            Get
                Return _AktuellerArtikel
            End Get

            Set(ByVal value As ArtikelViewModel)
                _AktuellerArtikel = value
                OnPropertyChanged(AktuellerArtikelPropertyName)
            End Set
        End Property

        Public ReadOnly Property SelectionCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Selection)

        ''' <summary>
        ''' Toggles the selection: with at least one item selected, everything is deselected and the
        ''' view refreshed; otherwise every item is selected.
        ''' </summary>
        Private Sub Cmd_Selection()
            Try
                If ItemsSelected Then
                    ClearSelection(True)
                Else
                    SelectAll()
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        Public Const ItemsSelectedPropertyName As String = "ItemsSelected"

        ''' <summary>
        ''' Derived from SelektierteArtikel, so it is only current after UpdateSelection has run,
        ''' which also announces its change.
        ''' </summary>
        Public ReadOnly Property ItemsSelected As Boolean
            Get
                Return SelektierteArtikel.Count > 0
            End Get
        End Property

        Public Const SelectionToolTipPropertyName As String = "SelectionToolTip"

        ''' <summary>
        ''' Follows ItemsSelected and so names what the selection command will do next, e.g. "Alle
        ''' auswählen" while nothing is selected.
        ''' </summary>
        Public ReadOnly Property SelectionToolTip As String
            Get
                If Not ItemsSelected Then
                    Return "Alle auswählen"
                Else
                    Return "Auswahl aufheben"
                End If
            End Get
        End Property

#End Region

#Region " Artikel [Region]"

#Region " Artikel [Property Region]"

        ' the running load's cancellation (set by MainWindowViewModel.ArtikelAktualisierenAsync)
        Public Property CancellationTokenSource As System.Threading.CancellationTokenSource

        Public Const ArtikelPropertyName As String = "Artikel"

        Private _Artikel As New ObservableCollection(Of ArtikelViewModel)

        Public Property Artikel As ObservableCollection(Of ArtikelViewModel)
            Get
                Return _Artikel
            End Get

            Set(ByVal value As ObservableCollection(Of ArtikelViewModel))
                ' Handlers are taken off the old collection and its items before replacing it, so
                ' old items no longer trigger UpdateSelection; each RemoveHandler before
                ' AddHandler keeps a handler from being attached twice.
                RemoveHandler _Artikel.CollectionChanged, AddressOf Evt_Artikel_CollectionChanged
                For Each avm As ArtikelViewModel In _Artikel
                    RemoveHandler avm.PropertyChanged, AddressOf Evt_ArtikelViewModel_PropertyChanged
                Next

                _Artikel = value
                RemoveHandler _Artikel.CollectionChanged, AddressOf Evt_Artikel_CollectionChanged
                AddHandler _Artikel.CollectionChanged, AddressOf Evt_Artikel_CollectionChanged
                For Each avm As ArtikelViewModel In _Artikel
                    RemoveHandler avm.PropertyChanged, AddressOf Evt_ArtikelViewModel_PropertyChanged
                    AddHandler avm.PropertyChanged, AddressOf Evt_ArtikelViewModel_PropertyChanged
                Next
                ' Items in the new collection may already have IsSelected set, so the selection
                ' list is rebuilt at once.
                UpdateSelection()

                OnPropertyChanged(ArtikelPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Keeps the per-item IsSelected hook in step with the collection: new items get the
        ''' handler and removed items lose it. The selection is resynchronised afterwards because an
        ''' added item may already be selected, or a removed one may have been.
        ''' </summary>
        Private Sub Evt_Artikel_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
            Try
                If Not IsNothing(e.NewItems) Then
                    For Each obj As Object In e.NewItems
                        Dim avm As ArtikelViewModel = DirectCast(obj, ArtikelViewModel)
                        RemoveHandler avm.PropertyChanged, AddressOf Evt_ArtikelViewModel_PropertyChanged
                        AddHandler avm.PropertyChanged, AddressOf Evt_ArtikelViewModel_PropertyChanged
                    Next obj
                End If
                If Not IsNothing(e.OldItems) Then
                    For Each objOld As Object In e.OldItems
                        Dim avmold As ArtikelViewModel = DirectCast(objOld, ArtikelViewModel)
                        RemoveHandler avmold.PropertyChanged, AddressOf Evt_ArtikelViewModel_PropertyChanged
                    Next objOld
                End If
                UpdateSelection()

                OnPropertyChanged(ArtikelPropertyName)
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only IsSelected changes affect the selection list; other item property changes are
        ''' ignored.
        ''' </summary>
        Private Sub Evt_ArtikelViewModel_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            Try
                If e.PropertyName = NameOf(ArtikelViewModel.IsSelected) Then
                    UpdateSelection()

                End If
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

#End Region

        Public Sub New(plisArtikel As List(Of Artikel), pblnMitAufmass As Boolean)
            MyBase.New()
            Me.MitAufmass = pblnMitAufmass

            ' The initial list goes through the same path as later reloads.
            ArtikelAktualisieren(plisArtikel)
        End Sub

        ''' <summary>
        ''' Replaces the whole item list from entities and writes new ReihenfolgeNr values into
        ''' those entities. A null list yields an empty collection.
        ''' </summary>
        Public Sub ArtikelAktualisieren(plisArtikel As List(Of Artikel))
            Dim stw As New Stopwatch
            stw.Restart()
            Try

                ' Sent first, so ClearSortingMessage reaches the view before the renumbered items
                ' are assigned.
                ClearSorting()

                Dim lisArtikel As IEnumerable(Of Artikel) = If(plisArtikel, New List(Of Artikel))
                ' Articles without a Reihenfolge sort as 0, before any numbered ones, with
                ' ArtikelNr breaking ties. Example: numbers 5, none and 2 give the order none, 2,
                ' 5.
                lisArtikel = lisArtikel.OrderBy(Function(a) If(IsNothing(a.Reihenfolge), 0, a.Reihenfolge.ReihenfolgeNr)).ThenBy(Function(a) a.ArtikelNr).ToList

                ' Each article then gets its position plus one, so the example becomes 1, 2, 3; a
                ' missing Reihenfolge object is created first.
                For i As Integer = 0 To lisArtikel.Count - 1
                    If IsNothing(lisArtikel.ElementAtOrDefault(i).Reihenfolge) Then lisArtikel.ElementAtOrDefault(i).Reihenfolge = New ArtikelReihenfolge
                    lisArtikel.ElementAtOrDefault(i).Reihenfolge.ReihenfolgeNr = i + 1
                Next

                Dim lisArtikelVM As List(Of ArtikelViewModel) = lisArtikel.Select(Function(a) New ArtikelViewModel(a)).ToList

                ' Goes through the Artikel setter, which wires the handlers, rebuilds the
                ' selection and notifies.
                Artikel = New ObservableCollection(Of ArtikelViewModel)(lisArtikelVM)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            Finally
                stw.Stop()
                ' Runs even when loading failed; logs the duration in seconds with two decimals,
                ' e.g. 1234 ms as 1.23 with the current culture's decimal separator.
                Common.Classes.Logging.Logger.WriteEntry("ArtikelCollectionViewModel.ArtikelAktualisieren() benötigte " &
                                $"{(stw.ElapsedMilliseconds / 1000).ToString("F2")} Sek.", Diagnostics.TraceEventType.Verbose)
            End Try
        End Sub

        ''' <summary>
        ''' Places the given items at pintIndex by inserting the list from plisArtikelVMs.Copy and
        ''' then removing each given item with Collection.Remove, which drops its first matching
        ''' occurrence. Afterwards only the first inserted item is selected in the view and scrolled
        ''' into view.
        ''' </summary>
        Public Sub ArtikelVMsEinfuegen(plisArtikelVMs As List(Of ArtikelViewModel), pintIndex As Integer)
            Try
                If IsNothing(plisArtikelVMs) OrElse plisArtikelVMs.Count = 0 Then Exit Sub

                ' Clamps the index to 0..Count, e.g. 15 with 10 items becomes 10 and -3 becomes 0.
                pintIndex = Math.Max(0, Math.Min(Artikel.Count, pintIndex))
                Dim blnPasteAfter As Boolean = False
                ' If the plisArtikelVMs.Count items directly before the index are all selected,
                ' the target moves one further. Example: index 5 with two items, positions 3 and 4
                ' selected, becomes 6, clamped again.
                If pintIndex - plisArtikelVMs.Count >= 0 Then
                    blnPasteAfter = True
                    For i As Integer = pintIndex - plisArtikelVMs.Count To pintIndex - 1
                        If Not Artikel(i).IsSelected Then
                            blnPasteAfter = False
                            Exit For
                        End If
                    Next
                End If
                If blnPasteAfter Then
                    pintIndex = Math.Max(0, Math.Min(Artikel.Count, pintIndex + 1))
                End If

                Dim lisInsert As List(Of ArtikelViewModel) = plisArtikelVMs.Copy
                ' Inserting from last to first at the same index keeps the block in its original
                ' order.
                For i As Integer = lisInsert.Count - 1 To 0 Step -1
                    Artikel.Insert(pintIndex, lisInsert(i))
                Next i

                plisArtikelVMs.ForEach(Sub(avm) Artikel.Remove(avm))

                ' No refresh here, since RefreshView runs once at the end.
                ClearSelection(False)
                SetSelectedItem(lisInsert(0), True)

                RefreshView()

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' PropertyChangedEnabled is switched off on each selected item while IsSelected is reset,
        ''' then switched back on. A single UpdateSelection call then rebuilds SelektierteArtikel
        ''' and announces the selection properties.
        ''' </summary>
        Public Sub ClearSelection(pbolRefreshView As Boolean)
            Try
                SelektierteArtikel.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
                SelektierteArtikel.ForEach(Sub(vm) vm.IsSelected = False)
                SelektierteArtikel.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)

                UpdateSelection()
                If pbolRefreshView Then
                    RefreshView()
                End If
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as ClearSelection, applied to every item through a snapshot taken with
        ''' ToList.
        ''' </summary>
        Public Sub SelectAll()
            Try
                Dim lisVMs As List(Of ArtikelViewModel) = Artikel.ToList
                lisVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
                lisVMs.ForEach(Sub(vm) vm.IsSelected = True)
                lisVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)
                UpdateSelection()

                RefreshView()
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the selection with the items matching pFilter; AsQueryable over the in-memory
        ''' collection evaluates the expression against those items. With no match, nothing stays
        ''' selected.
        ''' </summary>
        Public Sub SelectByLINQ(pFilter As System.Linq.Expressions.Expression(Of Func(Of ArtikelViewModel, Boolean)))
            Try
                ClearSelection(False)
                Dim lisVMs As List(Of ArtikelViewModel) = Artikel.AsQueryable.Where(pFilter).ToList
                lisVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
                lisVMs.ForEach(Sub(vm) vm.IsSelected = True)
                lisVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)
                UpdateSelection()

                RefreshView()
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Only sends ClearSortingMessage; what happens is up to the recipient registered under
        ''' ViewModelId.
        ''' </summary>
        Public Sub ClearSorting()
            Try
                Dim rmsg As New ClearSortingMessage(Me, Nothing)
                Messenger.Default.Send(Of ClearSortingMessage)(rmsg, ViewModelId)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds one line per item as "ArtikelNr - text", using only the first line of Kurztext,
        ''' and joins the lines with CRLF.
        ''' </summary>
        Public Shared Function GetArtikelText(plisArtikel As List(Of ArtikelViewModel)) As String
            Dim lisErg As New List(Of String)
            Dim i As Integer
            Dim strKurztext As String
            For Each avm As ArtikelViewModel In plisArtikel
                strKurztext = avm.Model.Kurztext
                ' Line endings are unified to CR only to find where the first line ends. Nothing
                ' before the first break changes, so the index is also valid in the original text
                ' passed to Left.
                i = strKurztext.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).IndexOf(vbCr)
                If i >= 0 Then
                    strKurztext = Left(strKurztext, i)
                End If
                ' The length test sees the untruncated first line, e.g. 40 characters become the
                ' first 30 plus "...", while 30 or fewer stay unchanged.
                strKurztext = Left(strKurztext, 30) & If(strKurztext.Length > 30, "...", "")
                lisErg.Add(avm.Model.ArtikelNr & " - " & strKurztext)
            Next
            Return String.Join(vbCrLf, lisErg)
        End Function

        ''' <summary>
        ''' Asks the list control named radgrdArtikel for its items. Messenger.Send delivers
        ''' synchronously, so any answer is in Msg.ListControlItems when Send returns. Without an
        ''' answer, or on error, an empty list is returned.
        ''' </summary>
        Public Function GetListItems() As List(Of ArtikelViewModel)
            Dim lisErg As New List(Of ArtikelViewModel)
            Try
                Dim Msg As New GetListControlItemsMessage(Of ArtikelViewModel)(Me, "radgrdArtikel", Nothing)

                Messenger.Default.Send(Of GetListControlItemsMessage(Of ArtikelViewModel))(Msg, ViewModelId)
                If Not IsNothing(Msg.ListControlItems) Then
                    lisErg = Msg.ListControlItems.ToList()
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
            Return lisErg
        End Function

        ''' <summary>
        ''' These four properties all derive from SelektierteArtikel, whose list instance is edited
        ''' in place rather than replaced, so they have to be announced explicitly.
        ''' </summary>
        Private Sub OnSelectionPropertiesChanged()
            OnPropertyChanged(SelektierteArtikelPropertyName)
            OnPropertyChanged(SelectionToolTipPropertyName)
            OnPropertyChanged(ItemsSelectedPropertyName)
            OnPropertyChanged(SelektierteArtikelTextPropertyName)
        End Sub

        ''' <summary>
        ''' Sends RefreshMessage naming the Artikel property to the recipients registered under
        ''' ViewModelId.
        ''' </summary>
        Private Sub RefreshView()
            Try
                Dim msg As New RefreshMessage(Me, ArtikelPropertyName, Nothing)
                Messenger.Default.Send(Of RefreshMessage)(msg, ViewModelId)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Requests through SetSelectedItemMessage that the view select pItemVM, optionally
        ''' scrolling it into view; the duration is logged the same way as in ArtikelAktualisieren.
        ''' </summary>
        Public Sub SetSelectedItem(pItemVM As ArtikelViewModel, pbolScrollIntoView As Boolean)
            Dim stw As New Stopwatch
            stw.Restart()
            Try

                Dim msg As New SetSelectedItemMessage(Me, pItemVM, pbolScrollIntoView, Nothing)
                Messenger.Default.Send(Of SetSelectedItemMessage)(msg, ViewModelId)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            Finally
                stw.Stop()
                Common.Classes.Logging.Logger.WriteEntry("ArtikelCollectionViewModel.SetSelectedItem() benötigte " &
                                $"{(stw.ElapsedMilliseconds / 1000).ToString("F2")} Sek.", Diagnostics.TraceEventType.Verbose)
            End Try
        End Sub

#End Region


#Region " Busy [Region]"

#Region " BusyLoading [Property Region]"

        Public Const BusyInfoPropertyName As String = "BusyInfo"

        Public ReadOnly Property BusyInfo As String
            Get
                ' Saving takes priority when both flags are set; with neither set, the text is
                ' empty.
                If IsBusySaving Then Return "Speichervorgang läuft..."
                If IsBusyLoading Then Return "Ladevorgang läuft..."
                Return ""
            End Get
        End Property

        Public Const IsBusyLoadingPropertyName As String = "IsBusyLoading"

        Public Property IsBusyLoading() As Boolean
            Get
                Return _IsBusyLoading
            End Get

            Set(ByVal value As Boolean)
                ' Equal values exit early, so IsBusy and BusyInfo, which derive from this flag,
                ' are only announced on a real change; IsBusySaving follows the same rule.
                If value = _IsBusyLoading Then Exit Property
                _IsBusyLoading = value
                OnPropertyChanged(IsBusyLoadingPropertyName)
                OnPropertyChanged(IsBusyPropertyName)
                OnPropertyChanged(BusyInfoPropertyName)
            End Set
        End Property

#End Region

#Region " BusySaving [Property Region]"

        Public Const IsBusySavingPropertyName As String = "IsBusySaving"

        Public Property IsBusySaving() As Boolean
            Get
                Return _IsBusySaving
            End Get

            Set(ByVal value As Boolean)
                If value = _IsBusySaving Then Exit Property
                _IsBusySaving = value
                OnPropertyChanged(IsBusySavingPropertyName)
                OnPropertyChanged(IsBusyPropertyName)
                OnPropertyChanged(BusyInfoPropertyName)
            End Set
        End Property

#End Region

#Region " BusyAny [Property Region]"

        Public Const IsBusyPropertyName As String = "IsBusy"

        Public ReadOnly Property IsBusy() As Boolean
            Get
                Return IsBusyLoading Or IsBusySaving
            End Get
        End Property

#End Region

#End Region


#Region " Sonstige Eigenschaften [Region]"

#Region " MitAufmass [Property Region]"

        Public Const MitAufmassPropertyName As String = "MitAufmass"

        Private _MitAufmass As Boolean
        Public Property MitAufmass As Boolean
            Get
                Return _MitAufmass
            End Get

            Set(ByVal value As Boolean)
                If value = _MitAufmass Then Exit Property
                _MitAufmass = value
                OnPropertyChanged(MitAufmassPropertyName)
            End Set
        End Property

#End Region

#Region " ReihenfolgeGeaendert [Property Region]"

        ''' <summary>
        ''' Compares the order the list control currently shows with the stored numbers and returns
        ''' True as soon as the item at position i lacks ReihenfolgeNr i + 1. After
        ''' ArtikelAktualisieren the numbers run 1..n, so a display of 2, 1, 3 returns True at the
        ''' first item. Each read sends a message to the view.
        ''' </summary>
        Public ReadOnly Property ReihenfolgeGeaendert As Boolean
            Get
                Dim lisListItems As List(Of ArtikelViewModel)
                Dim blnGeaendert As Boolean = False
                lisListItems = GetListItems()
                For i As Integer = 0 To lisListItems.Count - 1
                    If lisListItems(i).Model.Reihenfolge.ReihenfolgeNr <> i + 1 Then
                        blnGeaendert = True
                        Exit For
                    End If
                Next
                Return blnGeaendert
            End Get
        End Property

#End Region


#End Region

#End Region


#Region " Commands [Region]"


#Region " ReihenfolgeSpeichern [Command Region]"

        Public ReadOnly Property ReihenfolgeSpeichernCommand As RelayCommand = New RelayCommand(AddressOf Cmd_ReihenfolgeSpeichern)

        ''' <summary>
        ''' Saving is left to whichever recipient handles SaveMessage under ViewModelId.
        ''' </summary>
        Private Sub Cmd_ReihenfolgeSpeichern()
            Try

                Dim Msg As New SaveMessage(Me, Nothing)
                Messenger.Default.Send(Of SaveMessage)(Msg, ViewModelId)

            Catch ex As Exception
                DialogService.Instance().ShowErr(ex)
            End Try
        End Sub

#End Region


#End Region


#Region " Selektierte Artikel [Region]"


#Region " SelektierteArtikel [Property Region]"

        Public Const SelektierteArtikelPropertyName As String = "SelektierteArtikel"

        ''' <summary>
        ''' One list instance for the lifetime of the object; changes made to it from outside are
        ''' overwritten by the next UpdateSelection.
        ''' </summary>
        Private _SelektierteArtikel As New List(Of ArtikelViewModel)

        Public ReadOnly Property SelektierteArtikel As List(Of ArtikelViewModel)
            Get
                Return _SelektierteArtikel
            End Get

        End Property
#End Region


#Region " SelektierteArtikelText [Property Region]"

        Public Const SelektierteArtikelTextPropertyName As String = "SelektierteArtikelText"

        Public ReadOnly Property SelektierteArtikelText As String
            Get
                Return GetArtikelText(SelektierteArtikel)
            End Get
        End Property

#End Region


#Region " UpdateSelection "

        ''' <summary>
        ''' Edits SelektierteArtikel in place. First it removes entries that are no longer selected,
        ''' walking backwards so removals do not shift indexes still to be visited. Then it appends
        ''' newly selected items in collection order. Existing entries keep their place, so the list
        ''' follows selection order rather than display order. Example: selecting A, then C, then B
        ''' gives A, C, B.
        ''' </summary>
        Public Sub UpdateSelection()
            Try
                Dim lisSel As List(Of ArtikelViewModel) = Artikel.Where(Function(vm) vm.IsSelected).ToList

                For i As Integer = SelektierteArtikel.Count - 1 To 0 Step -1
                    Dim vm As ArtikelViewModel = SelektierteArtikel(i)
                    If Not lisSel.Contains(vm) Then SelektierteArtikel.Remove(vm)
                Next

                For Each vm As ArtikelViewModel In lisSel
                    If Not SelektierteArtikel.Contains(vm) Then SelektierteArtikel.Add(vm)
                Next
                OnSelectionPropertiesChanged()

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try
        End Sub

#End Region


#End Region

    End Class

End Namespace
