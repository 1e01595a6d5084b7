' Keeps a bindable list of service entries (Leistungen) for a grid view, with a parallel list of
' the selected entries, a delete command guarded by user rights, and insertion of copied entries
' at a given position. The view is never touched directly: sorting resets, refreshes, current-item
' changes, save and delete requests, and the question of which rows the grid shows are all sent
' through the MVVM Light Messenger with ViewModelId as token. Selection state flows one way: each
' LeistungViewModel's IsSelected change, or a change to the collection, triggers UpdateSelection,
' which rebuilds SelektierteLeistungen and raises the derived properties. Sequence numbers
' (ReihenfolgeNr) are set to 1..n on load, and the grid's displayed order is later compared
' against them to detect reordering.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Common
Imports Common.Classes
Imports Common.Classes.Logging
Imports Common.Interfaces
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports MeldaRo.Entities
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Messages

Namespace ViewModels
''' <summary>
''' This class contains properties that a View can data bind to.
''' 
''' Use the mvvminpc snippet to add bindable properties to this ViewModel.
''' </summary>
Public Class LeistungCollectionViewModel
    Inherits Common.Classes.PropertyChangedBase

#Region "Properties"

    ''' <summary>
    ''' Messenger token for every message this class sends; being Shared, it is created once per
    ''' process, so all instances of this class send under the same token.
    ''' </summary>
    Public Shared ReadOnly ViewModelId As String = Guid.NewGuid.ToString.ToUpper()

    Public Const AktuelleLeistungPropertyName As String = "AktuelleLeistung"
    Private _AktuelleLeistung As LeistungViewModel
    Public Property AktuelleLeistung As LeistungViewModel
        Get
            Return _AktuelleLeistung
        End Get
        Set(value As LeistungViewModel)
            _AktuelleLeistung = value
            ' Raises the change notification on every assignment, even when the same item is
            ' assigned again.
            OnPropertyChanged(AktuelleLeistungPropertyName)
        End Set
    End Property

    Public Const BenutzerRechtePropertyName As String = "BenutzerRechte"
    Private _BenutzerRechte As Velvelor_Passwd
    Public Property BenutzerRechte As Velvelor_Passwd
        Get
            Return _BenutzerRechte
        End Get
        Set(value As Velvelor_Passwd)
            _BenutzerRechte = value
            OnPropertyChanged(BenutzerRechtePropertyName)
        End Set
    End Property

    Public Const BusyInfoPropertyName As String = "BusyInfo"
    ''' <summary>
    ''' Saving takes precedence over loading when both flags are set; returns an empty string when
    ''' neither is set.
    ''' </summary>
    Public ReadOnly Property BusyInfo As String
        Get
            If IsBusySaving Then
                Return "Speichervorgang läuft..."
            ElseIf IsBusyLoading Then
                Return "Ladevorgang läuft..."
            End If
            Return ""
        End Get
    End Property

    Private _SelectionCommand As New RelayCommand(AddressOf Cmd_Selection)
    Public ReadOnly Property SelectionCommand As RelayCommand
        Get
            Return _SelectionCommand
        End Get
    End Property

    Public Const ItemsSelectedPropertyName As String = "ItemsSelected"
    ''' <summary>
    ''' Reads the cached list, so it is only current after UpdateSelection has run.
    ''' </summary>
    Public ReadOnly Property ItemsSelected As Boolean
        Get
            Return SelektierteLeistungen.Count > 0
        End Get
    End Property

    Public Const SelectionToolTipPropertyName As String = "SelectionToolTip"
    Public ReadOnly Property SelectionToolTip As String
        Get
            ' Tooltip for the toggle button run by Cmd_Selection: with nothing selected the button
            ' selects all, otherwise it clears the selection.
            If Not ItemsSelected Then Return "Alle auswählen"
            Return "Auswahl aufheben"
        End Get
    End Property

    Public Const IsBusyLoadingPropertyName As String = "IsBusyLoading"
    Private _IsBusyLoading As Boolean
    Public Property IsBusyLoading As Boolean
        Get
            Return _IsBusyLoading
        End Get
        Set(ByVal value As Boolean)
            If value = _IsBusyLoading Then Return
            _IsBusyLoading = value
            OnPropertyChanged(IsBusyLoadingPropertyName)
            ' IsBusy and BusyInfo are computed from both busy flags, so their notifications are
            ' raised here as well.
            OnPropertyChanged(IsBusyPropertyName)
            OnPropertyChanged(BusyInfoPropertyName)
        End Set
    End Property

    Public Const IsBusySavingPropertyName As String = "IsBusySaving"
    Private _IsBusySaving As Boolean
    Public Property IsBusySaving As Boolean
        Get
            Return _IsBusySaving
        End Get
        Set(value As Boolean)
            If value = _IsBusySaving Then Return
            _IsBusySaving = value
            OnPropertyChanged(IsBusySavingPropertyName)
            OnPropertyChanged(IsBusyPropertyName)
            OnPropertyChanged(BusyInfoPropertyName)
        End Set
    End Property

    Public Const IsBusyPropertyName As String = "IsBusy"
    Public ReadOnly Property IsBusy As Boolean
        Get
            ' True while either flag is set.
            Return IsBusyLoading Or IsBusySaving
        End Get
    End Property

    Public Const IsWatermarkVisiblePropertyName As String = "IsWatermarkVisible"
    Public ReadOnly Property IsWatermarkVisible As Boolean
        Get
            Return Not String.IsNullOrEmpty(WatermarkText)
        End Get
    End Property

    ' the running load's cancellation (set by MainWindowViewModel.LeistungenAktualisierenAsync)
    Public Property CancellationTokenSource As System.Threading.CancellationTokenSource

    Public Const LeistungenPropertyName As String = "Leistungen"
    ''' <summary>
    ''' Starts as an empty collection so that the setter can always detach handlers from the old
    ''' value.
    ''' </summary>
    Private _Leistungen As New ObservableCollection(Of LeistungViewModel)
    Public Property Leistungen As ObservableCollection(Of LeistungViewModel)
        Get
            Return _Leistungen
        End Get
        Set(ByVal value As ObservableCollection(Of LeistungViewModel))
            ' Detaches from the old collection and its items first, so the replaced objects no
            ' longer call back into this instance.
            RemoveHandler _Leistungen.CollectionChanged, AddressOf Evt_Leistungen_CollectionChanged
            For Each LeistungVM As LeistungViewModel In _Leistungen
                RemoveHandler LeistungVM.PropertyChanged, AddressOf Evt_LeistungViewModel_PropertyChanged
            Next
            _Leistungen = value
            ' Removing before adding means each handler is attached only once, even when the new
            ' collection or one of its items is already subscribed.
            RemoveHandler _Leistungen.CollectionChanged, AddressOf Evt_Leistungen_CollectionChanged
            AddHandler _Leistungen.CollectionChanged, AddressOf Evt_Leistungen_CollectionChanged
            For Each LeistungVM As LeistungViewModel In _Leistungen
                RemoveHandler LeistungVM.PropertyChanged, AddressOf Evt_LeistungViewModel_PropertyChanged
                AddHandler LeistungVM.PropertyChanged, AddressOf Evt_LeistungViewModel_PropertyChanged
            Next
            ' The new items may arrive already selected, so the selection list is rebuilt before
            ' the view is notified.
            UpdateSelection()
            ' The stopwatch times only the change notification, i.e. how long the bound view takes
            ' to react to the new collection; 1234 ms is logged as 1.23 seconds.
            Dim swProfiling As New Stopwatch
            swProfiling.Restart()
            OnPropertyChanged(LeistungenPropertyName)
            swProfiling.Stop()
            Logger.WriteEntry("LeistungCollectionViewModel.Leistungen.OnPropertyChanged() benötigte " & (swProfiling.ElapsedMilliseconds / 1000).ToString("F2") & " Sek.", Diagnostics.TraceEventType.Verbose)
        End Set
    End Property

    Public Const MitAufmassPropertyName As String = "MitAufmass"
    Private _MitAufmass As Boolean
    Public Property MitAufmass As Boolean
        Get
            Return _MitAufmass
        End Get
        Set(value As Boolean)
            If value = _MitAufmass Then Return
            _MitAufmass = value
            OnPropertyChanged(MitAufmassPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Detects an unsaved reordering by comparing the order shown in the grid with the stored
    ''' sequence numbers. Example: the grid shows entries numbered 1, 3, 2; at index 1 the value 3
    ''' differs from 2, so the result is True. When the view returns no items, the result is False.
    ''' </summary>
    Public ReadOnly Property ReihenfolgeGeaendert As Boolean
        Get
            Dim iCount As Integer
            Dim bolGeändert As Boolean = False
            Dim lisVMs As List(Of LeistungViewModel) = GetListItems()
            For iCount = 0 To lisVMs.Count - 1
                If lisVMs(iCount).Model.Reihenfolge.ReihenfolgeNr <> iCount + 1 Then
                    bolGeändert = True
                    Exit For
                End If
            Next
            Return bolGeändert
        End Get
    End Property

    Private _ReihenfolgeSpeichernCommand As New RelayCommand(AddressOf Cmd_ReihenfolgeSpeichern)
    Public ReadOnly Property ReihenfolgeSpeichernCommand As RelayCommand
        Get
            Return _ReihenfolgeSpeichernCommand
        End Get
    End Property

    Private _DeleteCommand As New RelayCommand(AddressOf Cmd_Delete)
    Public ReadOnly Property DeleteCommand As RelayCommand
        Get
            Return _DeleteCommand
        End Get
    End Property

    Public Const SelektierteLeistungenPropertyName As String = "SelektierteLeistungen"
    ''' <summary>
    ''' A plain List that sends no notifications of its own; OnSelectionPropertiesChanged raises its
    ''' property change after every rebuild.
    ''' </summary>
    Private _SelektierteLeistungen As New List(Of LeistungViewModel)
    Public ReadOnly Property SelektierteLeistungen As List(Of LeistungViewModel)
        Get
            Return _SelektierteLeistungen
        End Get
    End Property

    Public Const SelektierteLeistungenTextPropertyName As String = "SelektierteLeistungenText"
    Public ReadOnly Property SelektierteLeistungenText As String
        Get
            Return LeistungCollectionViewModel.GetLeistungenText(SelektierteLeistungen)
        End Get
    End Property

    Public Const WatermarkTextPropertyName As String = "WatermarkText"
    Private _WatermarkText As String
    Public Property WatermarkText As String
        Get
            Return _WatermarkText
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and "" as equal, so changing between those two
            ' values raises no notification.
            If value = _WatermarkText Then Return
            _WatermarkText = value
            OnPropertyChanged(WatermarkTextPropertyName)
            ' IsWatermarkVisible is computed from the text, so it is notified together with it.
            OnPropertyChanged(IsWatermarkVisiblePropertyName)
        End Set
    End Property

#End Region

#Region "Eventhandler"

    Private Sub Cmd_ReihenfolgeSpeichern()
        ' Only requests the save. Whoever receives the SaveMessage under ViewModelId performs it.
        Try

            ' Sende Message zum Speichern der Sortierreihenfolge
            Messenger.Default.Send(Of SaveMessage)(New SaveMessage(Me, Nothing), ViewModelId)

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Cmd_Delete()
        Try

            ' All three rights are required, and a missing rights object denies access. The
            ' non-short-circuit Or evaluates every flag, but the outcome is the same.
            If IsNothing(BenutzerRechte) OrElse (Not BenutzerRechte.AufrufStammdaten Or
                Not BenutzerRechte.AufrufLeistungen Or
                Not BenutzerRechte.ArtLeistÄndern) Then
                ' Der Benutzer ist nicht berechtigtLeistungen zu löschen
                DialogService.Instance.ShowMsg("Sie sind nicht berechtigt Leistungen aus dem Leistungs-Stamm zu löschen.", "Leistungen löschen", MsgButton.OK,
                                                MsgImage.Warning, MsgResult.None)
                Exit Sub
            End If

            ' Nothing selected ends the command with a warning, before any confirmation or
            ' message.
            If SelektierteLeistungen.Count = 0 Then
                DialogService.Instance.ShowMsg("Sie haben keine Leistung ausgewählt.", "Leistungen löschen", MsgButton.OK,
                                                MsgImage.Warning, MsgResult.None)
                Exit Sub
            Else
                Dim strFrage As String = ""
                ' Chooses the prompt header by count: exactly one entry, more than 20 entries
                ' (header includes the number), or 2 to 20 entries.
                If SelektierteLeistungen.Count = 1 Then
                    strFrage = "Die folgende Leistung wird in der Datenbank aus dem Leistungs-Stamm gelöscht:"
                ElseIf SelektierteLeistungen.Count > 20 Then
                    strFrage = SelektierteLeistungen.Count.ToString & " Leistungen werden in der Datenbank aus dem Leistungs-Stamm gelöscht:"
                Else
                    strFrage = "Die folgenden Leistungen werden in der Datenbank aus dem Leistungs-Stamm gelöscht:"
                End If
                ' At most the first 20 entries are listed. Example: with 25 selected, 20 lines are
                ' shown, followed by "und weitere 5 Leistungen ...".
                Dim strLeistungenText = LeistungCollectionViewModel.GetLeistungenText(SelektierteLeistungen. _
                                                                                          Take(20).ToList())
                If SelektierteLeistungen.Count > 20 Then
                    strLeistungenText &= $"{vbNewLine}und weitere {SelektierteLeistungen.Count - 20} Leistungen ..."
                End If
                strFrage &= $"{vbNewLine}{vbNewLine}{strLeistungenText}"
                ' Two separate confirmations are required; cancelling either one ends the command
                ' before anything is sent.
                If Classes.DialogService.Instance.ShowMsg(strFrage, " Leistungen löschen", MsgButton.OKCancel,
                                                    MsgImage.Information, MsgResult.None) <> MsgResult.OK Then Exit Sub
                strFrage = "Die Leistungen werden nun in der Datenbank aus dem Leistungs-Stamm gelöscht, drücken Sie OK um fortzufahren, oder Abbrechen, um die Leistungen nicht zu löschen." & vbNewLine & vbNewLine & "Dieser Vorgang kann nicht rückgängig gemacht werden!"
                If Classes.DialogService.Instance.ShowMsg(strFrage, " Leistungen löschen", MsgButton.OKCancel,
                                                    MsgImage.Information, MsgResult.None) <> MsgResult.OK Then Exit Sub
            End If

            ' The delete message carries the entity models, not the view models.
            Dim lisLeistungen As List(Of Leistung) = SelektierteLeistungen.Select(Function(vm As LeistungViewModel) vm.Model).ToList
            ' Sende Message zum Löschen der Leistungen
            Dim DeleteMsg As New DeleteMessage(Me, lisLeistungen)
            Messenger.Default.Send(Of DeleteMessage)(DeleteMsg, ViewModelId)
            ' The receiver of the DeleteMessage can set Cancel, in which case the list in the view
            ' stays as it is.
            If DeleteMsg.Cancel Then Exit Sub

            ' Captured before removal, because removing rows changes the grid order that
            ' ReihenfolgeGeaendert reads.
            Dim bolReihenfolgeGeändert = ReihenfolgeGeaendert
            ' Aus der View Leistung aus der View entfernen
            SelektierteLeistungen.ToList.ForEach(Sub(vm As LeistungViewModel) Leistungen.Remove(vm))
            ' If the order had not been changed, the remaining entries are renumbered without gaps
            ' (1, 2, 3, 4 with entry 2 deleted becomes 1, 2, 3), so no reorder is reported
            ' afterwards. An existing unsaved reorder keeps its numbers so it stays detectable.
            If Not bolReihenfolgeGeändert Then
                For I As Integer = 0 To Leistungen.Count - 1
                    Leistungen(I).Model.Reihenfolge.ReihenfolgeNr = I + 1
                Next
            End If

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Cmd_Selection()
        Try

            ' Toggle: any selection is cleared together with a view refresh; otherwise every entry
            ' is selected.
            If ItemsSelected Then
                ClearSelection(True)
            Else
                SelectAll()
            End If

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_Leistungen_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Try

            ' Added items get the IsSelected listener; remove-then-add prevents a second
            ' subscription when an item is re-inserted.
            If Not IsNothing(e.NewItems) Then
                For Each NewItem As Object In e.NewItems
                    Dim LeistungVM As LeistungViewModel = NewItem
                    RemoveHandler LeistungVM.PropertyChanged, AddressOf Evt_LeistungViewModel_PropertyChanged
                    AddHandler LeistungVM.PropertyChanged, AddressOf Evt_LeistungViewModel_PropertyChanged
                Next
            End If

            ' Removed items lose the listener so they no longer drive this selection.
            If Not IsNothing(e.OldItems) Then
                For Each OldItem As Object In e.OldItems
                    Dim LeistungVM As LeistungViewModel = OldItem
                    RemoveHandler LeistungVM.PropertyChanged, AddressOf Evt_LeistungViewModel_PropertyChanged
                Next
            End If
            ' Inserts and removals can add or drop selected items, so the selection list is
            ' rebuilt before the collection change is announced.
            UpdateSelection()
            OnPropertyChanged(LeistungenPropertyName)

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_LeistungViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try

            ' Only selection changes matter here; all other item properties are ignored.
            If e.PropertyName = "IsSelected" Then UpdateSelection()

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "Konstruktor"

    Public Sub New(plisLeistungen As List(Of Leistung), pblnMitAufmass As Boolean, pBenutzerRechte As Velvelor_Passwd)
        ' Flags and rights are set before loading so they are in place once the collection exists.
        MitAufmass = pblnMitAufmass
        BenutzerRechte = pBenutzerRechte
        LeistungenAktualisieren(plisLeistungen)
    End Sub

#End Region

#Region "Methoden"

    Public Sub ClearSelection(pbolRefreshView As Boolean)
        Try

            ' Notifications are switched off while IsSelected is changed and switched back on
            ' afterwards. SelektierteLeistungen is left untouched until UpdateSelection rebuilds
            ' it once after the three passes.
            SelektierteLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.PropertyChangedEnabled = False)
            SelektierteLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.IsSelected = False)
            SelektierteLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.PropertyChangedEnabled = True)
            UpdateSelection()
            ' Callers that refresh the view themselves after further changes pass False to avoid a
            ' second refresh.
            If pbolRefreshView Then RefreshView()

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one line per entry as "LeistNr - text". The short text is cut at its first line break
    ''' (CRLF, LF and CR are all mapped to CR before the search) and then limited to 30 characters
    ''' plus "...". Example: a 45-character first line shows its first 30 characters followed by
    ''' "...". An empty list gives an empty string.
    ''' </summary>
    Public Shared Function GetLeistungenText(plisLeistungen As List(Of LeistungViewModel)) As String
        Dim lisTexte As New List(Of String)
        For Each item As LeistungViewModel In plisLeistungen
            Dim strKurztext As String = item.Model.Kurztext
            Dim intNewlinePos As Integer = strKurztext.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr).IndexOf(vbCr)
            If intNewlinePos >= 0 Then strKurztext = Left(strKurztext, intNewlinePos)
            strKurztext = Left(strKurztext, 30) & If(strKurztext.Length > 30, "...", "")
            lisTexte.Add(item.Model.LeistNr & " - " & strKurztext)
        Next
        Return String.Join(vbNewLine, lisTexte)
    End Function

    Public Sub SelectAll()
        Try

            ' Works on a snapshot of the collection and sets IsSelected in bulk, in the same way
            ' as ClearSelection, followed by one selection rebuild and one view refresh.
            Dim lisLeistungen = Leistungen.ToList
            lisLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.PropertyChangedEnabled = False)
            lisLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.IsSelected = True)
            lisLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.PropertyChangedEnabled = True)
            UpdateSelection()

            RefreshView()

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The filter is an expression tree so that it can be applied to the collection through
    ''' AsQueryable. The earlier selection is cleared first without a refresh; the single refresh at
    ''' the end covers both steps.
    ''' </summary>
    Public Sub SelectByLINQ(pFilter As Expressions.Expression(Of Func(Of LeistungViewModel, Boolean)))
        Try

            ClearSelection(False)
            Dim lisLeistungen = Leistungen.AsQueryable.Where(pFilter).ToList
            lisLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.PropertyChangedEnabled = False)
            lisLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.IsSelected = True)
            lisLeistungen.ForEach(Sub(vm As LeistungViewModel) vm.PropertyChangedEnabled = True)
            UpdateSelection()

            RefreshView()

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub ClearSorting()
        Try

            ' Sende Message zum Löschen der Sortierung im RadGridView der View
            Messenger.Default.Send(Of ClearSortingMessage)(New ClearSortingMessage(Me, Nothing), ViewModelId)

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the view, through a message naming the grid control, for its items in displayed order.
    ''' Returns an empty list when no recipient fills ListControlItems or when an error occurs.
    ''' </summary>
    Public Function GetListItems() As List(Of LeistungViewModel)
        Dim lisVMs As New List(Of LeistungViewModel)
        Try

            Dim GetLeistungenMsg As New GetListControlItemsMessage(Of LeistungViewModel)(Me, "radgrdLeistungen")
            ' Elemente des ListControl in der View erfragen
            Messenger.Default.Send(Of GetListControlItemsMessage(Of LeistungViewModel))(GetLeistungenMsg, ViewModelId)
            If Not IsNothing(GetLeistungenMsg.ListControlItems) Then
                lisVMs = GetLeistungenMsg.ListControlItems.ToList()
            End If

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
        Return lisVMs
    End Function

    ''' <summary>Übergabe einer Liste von Leistungen, um die Leistungen neu in die RadGridView zu laden.</summary>
    ''' <param name="plisLeistungen">Liste von Leistungen</param>
    Public Sub LeistungenAktualisieren(plisLeistungen As List(Of Leistung))
        Dim swProfiling As New Stopwatch
        swProfiling.Restart()
        Try

            ' Sortierung entfernen
            ClearSorting()

            ' A null argument is treated as an empty list, which leaves the view with no rows.
            Dim lisLeistungen As IEnumerable(Of Leistung) = If(Not IsNothing(plisLeistungen), plisLeistungen, New List(Of Leistung))
            ' Sorts by the stored sequence number, with a missing Reihenfolge counted as 0 so
            ' those entries come first, then by LeistNr. The numbers are then rewritten as 1..n.
            ' Example: numbers 5, none, 2 become none, 2, 5, renumbered 1, 2, 3.
            lisLeistungen = lisLeistungen.OrderBy(Function(l) If(IsNothing(l.Reihenfolge), 0, l.Reihenfolge.ReihenfolgeNr)). _
                                                        ThenBy(Function(l) l.LeistNr).ToList
            For I As Integer = 0 To lisLeistungen.Count - 1
                ' The passed-in entity objects are changed here: a missing Reihenfolge is created
                ' and every ReihenfolgeNr is overwritten.
                If IsNothing(lisLeistungen(I).Reihenfolge) Then lisLeistungen(I).Reihenfolge = New LeistungReihenfolge
                lisLeistungen(I).Reihenfolge.ReihenfolgeNr = I + 1
            Next
            Dim lisVMs As List(Of LeistungViewModel) = (From l As Leistung In lisLeistungen Select
                                                        New LeistungViewModel(l)).ToList

            ' Assigned through the property so the setter wires up the handlers, rebuilds the
            ' selection and notifies the view.
            Leistungen = New ObservableCollection(Of LeistungViewModel)(lisVMs)

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        Finally
            swProfiling.Stop()
            Logger.WriteEntry("LeistungCollectionViewModel.LeistungenAktualisieren() benötigte " & (swProfiling.ElapsedMilliseconds / 1000).ToString("F2") & " Sek.", Diagnostics.TraceEventType.Verbose)
        End Try
    End Sub

    Public Sub LeistungenVMsEinfuegen(plisLeistungenVMs As List(Of LeistungViewModel), pintIndex As Integer)
        Try

            If IsNothing(plisLeistungenVMs) OrElse plisLeistungenVMs.Count = 0 Then Exit Sub
            Dim intIndex As Integer      ' Einfügeindex
            ' The requested index is clamped to 0..Count; an empty or missing input list returns
            ' earlier without changes.
            intIndex = Math.Max(0, Math.Min(Leistungen.Count, pintIndex))
            Dim bolIndexHochsetzen As Boolean = False
            ' Checks the rows directly before the insert point, as many rows as are being
            ' inserted. Example: Count 10, pintIndex 5, two items to insert: rows 3 and 4 are
            ' checked, and if both are selected the insertion moves to index 6.
            If intIndex - plisLeistungenVMs.Count >= 0 Then
                ' Nachsehen, ob im Bereich vor dem Einfügeindex ursprüngliche Liste die die einzufügenden Elemente angehängt werden sollen
                ' bereits Elemente selektiert sind. Wenn nicht, wird der Einfügeindex um 1 erhöht, um ein Bewegen der Datensätze zu vermeiden.
                ' Das ist aber nur der Fall, wenn die Elemente vorher alle nicht selektiert waren.
                bolIndexHochsetzen = True
                For I As Integer = intIndex - plisLeistungenVMs.Count To intIndex - 1
                    If Not Leistungen(I).IsSelected Then
                        bolIndexHochsetzen = False
                        Exit For
                    End If
                Next
            End If
            If bolIndexHochsetzen Then
                ' Recomputed from pintIndex + 1 and clamped again, so the index never goes past
                ' Count.
                intIndex = Math.Max(0, Math.Min(Leistungen.Count, pintIndex + 1))
            End If
            ' Objecte in der Source-Liste klonen, da die Vorlagen-PosVMs nicht in die Datenbank gespeichert werden sollen
            Dim lisVMsClone As List(Of LeistungViewModel) = Common.VB.ExtensionMethods.ObjectExtensions.Copy(plisLeistungenVMs)
            ' Inserting in reverse at a fixed index keeps the copies in their original order.
            For I As Integer = lisVMsClone.Count - 1 To 0 Step -1
                Leistungen.Insert(intIndex, lisVMsClone(I))
            Next
            ' Die ursprünglichen VMs aus der Liste entfernen
            plisLeistungenVMs.ForEach(Sub(lvm As LeistungViewModel) Leistungen.Remove(lvm))
            ClearSelection(False)
            ' The first copy becomes the current item and is scrolled into view; this one view
            ' refresh follows the whole operation.
            SetSelectedItem(lisVMsClone(0), True)
            RefreshView()

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' All four properties are derived from SelektierteLeistungen, which gives no notifications of
    ''' its own, so they are raised together.
    ''' </summary>
    Private Sub OnSelectionPropertiesChanged()
        OnPropertyChanged(SelektierteLeistungenPropertyName)
        OnPropertyChanged(SelectionToolTipPropertyName)
        OnPropertyChanged(ItemsSelectedPropertyName)
        OnPropertyChanged(SelektierteLeistungenTextPropertyName)
    End Sub

    Public Sub RefreshView()
        Try

            ' The message names the Leistungen property so the grid in the view can reload its
            ' items.
            Dim RefreshMsg As New Messages.RefreshMessage(Me, LeistungenPropertyName)
            ' Aktualisiere die RadGridView in der View
            Messenger.Default.Send(Of Messages.RefreshMessage)(RefreshMsg, ViewModelId)

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Sub SetSelectedItem(pItemVM As LeistungViewModel, pbolScrollIntoView As Boolean)
        ' Times how long the view takes to handle the message and logs it at Verbose level, even
        ' when the send fails.
        Dim swProfiling As New Stopwatch
        swProfiling.Restart()
        Try

            ' Das angegebene Item soll als CurrentItem in der View ausgewählt werden.
            Dim MsgSetCurrentItem As New SetSelectedItemMessage(Me, pItemVM, pbolScrollIntoView)
            Messenger.Default.Send(Of SetSelectedItemMessage)(MsgSetCurrentItem, ViewModelId)

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        Finally
            swProfiling.Stop()
            Logger.WriteEntry("LeistungCollectionViewModel.SetSelectedItem() benötigte " & (swProfiling.ElapsedMilliseconds / 1000).ToString("F2") & " Sek.", Diagnostics.TraceEventType.Verbose)
        End Try
    End Sub

    ''' <summary>Aktualisiert die Liste der SelektierteLeistungen. Alle Leistungen, die in der collLeistungen selektiert
    ''' sind, aber nicht in SelektierteLeistungen enhalten sind, werden hinzugefügt. Alle Leistungen, die nicht mehr
    ''' selektiert sind, werden aus der Liste der SelektierteLeistungen entfernt. Die Eigenschaften ItemsSelected
    ''' und SelektierteLeistungenText werden aktualisiert</summary>
    Public Sub UpdateSelection()

        Try

            ' Ausgewählte Leistungen in der Datenhaltung aktualisieren
            Dim lisItems = Leistungen.Where(Function(vm As LeistungViewModel) vm.IsSelected).ToList()
            ' Walks backwards so that removing an entry does not skip the next one.
            For I As Integer = SelektierteLeistungen.Count - 1 To 0 Step -1
                Dim vm = SelektierteLeistungen.Item(I)
                If Not lisItems.Contains(vm) Then
                    SelektierteLeistungen.Remove(vm)
                End If
            Next
            ' Entries that stay selected keep their position; newly selected entries are appended
            ' in collection order, so the list reflects the order in which entries were selected.
            For Each vm In lisItems
                If Not SelektierteLeistungen.Contains(vm) Then
                    SelektierteLeistungen.Add(vm)
                End If
            Next
            ' Eigenschaft SelectedItems der ListBox aktualisieren
            OnSelectionPropertiesChanged()

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex)
        End Try

    End Sub

#End Region

End Class
End Namespace
