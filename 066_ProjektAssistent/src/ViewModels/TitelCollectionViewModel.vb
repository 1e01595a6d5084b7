' Holds the titles shown in a grid as TitelViewModel items and keeps SelektierteTitel in step with
' each item's IsSelected flag. Collection and item change events both lead into UpdateSelection,
' which rebuilds that list and re-announces the selection-related properties. The view is never
' touched directly. Sorting, refreshing, selecting a row, saving and reading the grid's current
' row order all go out as MvvmLight messages under the shared ViewModelId token.
' TitelAktualisieren loads a new list and numbers each item by position, so ReihenfolgeGeaendert
' can later detect a reordered grid.
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports Common.Classes
Imports Common.Interfaces
Imports Common.ExtensionMethods
Imports MeldaRo.Entities
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Messages

Namespace ViewModels
Public Class TitelCollectionViewModel
	Inherits PropertyChangedBase

#Region " Private Properties "
	Private ReadOnly _SelectionCommand As New RelayCommand(AddressOf Cmd_Selection)
	Private ReadOnly _ReihenfolgeSpeichernCommand As New RelayCommand(AddressOf Cmd_ReihenfolgeSpeichern)
#End Region

#Region " Public-Properties "
	''' <summary>
	''' Shared, so all instances use one token, generated once per process; every message of this
	''' class is sent with it and reaches only recipients registered under that token.
	''' </summary>
	Public Shared ReadOnly ViewModelId As String = Guid.NewGuid().ToString().ToUpper()

	Public Const AktuellerTitelPropertyName As String = "AktuellerTitel"
	Private _AktuellerTitel As TitelViewModel
	Public Property AktuellerTitel() As TitelViewModel
		Get
			Return _AktuellerTitel
		End Get
		Set(value As TitelViewModel)
			' There is no equality check, so every assignment raises the notification, even for
			' the same item.
			_AktuellerTitel = value
			Me.OnPropertyChanged(AktuellerTitelPropertyName)
		End Set
	End Property

	Public ReadOnly Property SelectionCommand() As RelayCommand
		Get
			Return _SelectionCommand
		End Get
	End Property

	Public Const ItemsSelectedPropertyName As String = "ItemsSelected"
	Public ReadOnly Property ItemsSelected As Boolean
		Get
			' Reads the cached SelektierteTitel, which is only as current as the last
			' UpdateSelection call.
			Return Me.SelektierteTitel.Count > 0
		End Get
	End Property

	Public Const SelectionToolTipPropertyName As String = "SelectionToolTip"
	Public ReadOnly Property SelectionToolTip As String
		Get
			If Me.ItemsSelected = False Then
				Return "Alle auswählen"
			Else
				Return "Auswahl aufheben"
			End If
		End Get
	End Property

	''' <summary>
	''' Compares the grid's displayed order, taken from GetListItems, with the numbers set by
	''' TitelAktualisieren. For example, if the grid shows items numbered 0, 2, 1, then index 1
	''' holds ReihenfolgeNr 2 and the result is True. An empty or unanswered grid gives False.
	''' </summary>
	Public ReadOnly Property ReihenfolgeGeaendert As Boolean
		' alle Einträge durchlaufen und testen, ob die ReihenfolgeNr mit dem Index übereinstimmt
		Get
			Dim blnResult As Boolean = False

			Dim lisTitelVM As List(Of TitelViewModel) = Me.GetListItems
			For ix As Integer = 0 To lisTitelVM.Count - 1
				Dim objTitelVM As TitelViewModel = lisTitelVM(ix)

				If objTitelVM.ReihenfolgeNr <> ix Then
					' Reihenfolge ist anders an der Oberfläche
					blnResult = True
					Exit For
				End If
			Next

			Return blnResult
		End Get
	End Property
	Public ReadOnly Property ReihenfolgeSpeichernCommand() As RelayCommand
		Get
			Return _ReihenfolgeSpeichernCommand
		End Get
	End Property

	Public Const SelektierteTitelPropertyName As String = "SelektierteTitel"
	Private ReadOnly _SelektierteTitel As New List(Of TitelViewModel)
	Public ReadOnly Property SelektierteTitel As List(Of TitelViewModel)
		Get
			Return _SelektierteTitel
		End Get
	End Property

	Public Const SelektierteTitelTextPropertyName As String = "SelektierteTitelText"
	Public ReadOnly Property SelektierteTitelText As String
		Get
			Return GetTitelText(Me.SelektierteTitel)
		End Get
	End Property

	Public Const TitelPropertyName As String = "Titel"
	Private _Titel As New ObjectModel.ObservableCollection(Of TitelViewModel)
	''' <summary>
	''' The setter moves both the collection handler and every item's handler from the old
	''' collection to the new one, so discarded items stop triggering UpdateSelection here.
	''' </summary>
	Public Property Titel As ObjectModel.ObservableCollection(Of TitelViewModel)
		Get
			Return _Titel
		End Get
		Set(value As ObjectModel.ObservableCollection(Of TitelViewModel))
			' Eventhandler entfernen
			RemoveHandler _Titel.CollectionChanged, AddressOf Evt_Titel_CollectionChanged
			For Each tvm As TitelViewModel In _Titel
				RemoveHandler tvm.PropertyChanged, AddressOf Evt_TitelViewModel_PropertyChanged
			Next

			_Titel = value

			' Eventhandler setzen und vorhandene Objekte binden
			RemoveHandler _Titel.CollectionChanged, AddressOf Evt_Titel_CollectionChanged
			' Removing before adding keeps each handler attached only once, even if the same
			' collection or items are assigned again.
			AddHandler _Titel.CollectionChanged, AddressOf Evt_Titel_CollectionChanged
			For Each tvm As TitelViewModel In _Titel
				RemoveHandler tvm.PropertyChanged, AddressOf Evt_TitelViewModel_PropertyChanged
				AddHandler tvm.PropertyChanged, AddressOf Evt_TitelViewModel_PropertyChanged
			Next
			' SelektierteTitel is rebuilt from the new items, so no item of the old collection
			' stays in it.
			Me.UpdateSelection()
			Me.OnPropertyChanged(TitelPropertyName)
		End Set
	End Property
#End Region

#Region " Commands "
	Private Sub Cmd_ReihenfolgeSpeichern()

		Try
			' The message carries no data; the saving itself is done by whichever recipient
			' handles SaveMessage under this token.
			Dim msg As New SaveMessage(Me, Nothing)
			Messenger.Default.Send(Of SaveMessage)(msg, ViewModelId)

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

	End Sub
	Private Sub Cmd_Selection()

		Try
			' Acts as a toggle: with any item selected it clears the selection, otherwise it
			' selects all, matching the text of SelectionToolTip.
			If Me.ItemsSelected = True Then
				Me.ClearSelection(True)
			Else
				Me.SelectAll()
			End If
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

	End Sub
#End Region

#Region " Eventhandler "
	Private Sub Evt_Titel_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
		' ObservableCollection für Source 'Titel' hat sich verändert

		Try
			' New items are subscribed, with a remove first to avoid a double handler, and old
			' items are unsubscribed; the selection is then rebuilt, because removed items may
			' have been selected.
			If Not IsNothing(e.NewItems) Then
				For Each obj In e.NewItems
					Dim objTitelVM As TitelViewModel = obj
					RemoveHandler objTitelVM.PropertyChanged, AddressOf Evt_TitelViewModel_PropertyChanged
					AddHandler objTitelVM.PropertyChanged, AddressOf Evt_TitelViewModel_PropertyChanged
				Next
			End If
			If Not IsNothing(e.OldItems) Then
				For Each obj In e.OldItems
					Dim objTitelVM As TitelViewModel = obj
					RemoveHandler objTitelVM.PropertyChanged, AddressOf Evt_TitelViewModel_PropertyChanged
				Next
			End If
			Me.UpdateSelection()
			Me.OnPropertyChanged(TitelPropertyName)

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

	End Sub

	Private Sub Evt_TitelViewModel_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
		' PropertyChanged-Eventhandler des ViewModels

		Try
			Select Case e.PropertyName
				' Only IsSelected matters here; other item property changes are ignored.
				Case TitelViewModel.IsSelectedPropertyName
					Me.UpdateSelection()
			End Select

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

#End Region

#Region " Konstruktion "
	Public Sub New()
		' An empty list still goes through TitelAktualisieren, so handlers and numbering are set
		' up the same way.
		Me.New(New List(Of Titel))
	End Sub
	Sub New(ByVal plisTitel As List(Of Titel))

		Me.TitelAktualisieren(plisTitel)
	End Sub
#End Region

#Region " Methoden "
	Public Const BusyInfoPropertyName As String = "BusyInfo"
	Public ReadOnly Property BusyInfo As String
		Get
			If Me.IsBusySaving = True Then
				Return "Speichervorgang läuft..."
			Else
				Return ""
			End If
		End Get
	End Property

	Public Sub ClearSorting()
		' ein vorhandenes Sorting auflösen, bevor die Itemsource neu gebunden wird

		Try
			Dim msg As New ClearSortingMessage(Me, Nothing)
			Messenger.Default.Send(Of ClearSortingMessage)(msg, ViewModelId)

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	''' <summary>
	''' Builds the multi-line text for the selected titles, one shortened line per item, joined with
	''' CRLF.
	''' </summary>
	Shared Function GetTitelText(plisTitel As List(Of TitelViewModel)) As String
		' Text aufbauen mit Zeilenumbrüchen nach jedem Titel

		Dim lisText As New List(Of String)
		Dim intCrPos As Integer
		For Each objTitelVM As TitelViewModel In plisTitel
			Dim strTitel As String = objTitelVM.DisplayName
			' CRLF and LF are first turned into CR, which leaves the position of the first break
			' unchanged, so Left cuts the original text at its first line break. The line is then
			' kept to 30 characters, with "..." added only when it was longer; for example, a
			' 42-character first line becomes 30 characters plus "...".
			intCrPos = strTitel.Replace(vbCrLf, vbCr). _
				Replace(vbLf, vbCr).IndexOf(vbCr)
			' die erste Zeile ist entscheident
			If intCrPos >= 0 Then
				strTitel = Left(strTitel, intCrPos)
			End If
			' auf maximal 30 Zeichen kürzen
			strTitel = Left(strTitel, 30) + If(strTitel.Length > 30, "...", "")
			lisText.Add(strTitel)
		Next

		Return String.Join(vbCrLf, lisText)
	End Function

	Public Const IsBusySavingPropertyName As String = "IsBusySaving"
	Private _IsBusySaving As Boolean
	Public Property IsBusySaving() As Boolean
		Get
			Return _IsBusySaving
		End Get
		Set(value As Boolean)
			If value = _IsBusySaving Then Return

			' IsBusy and BusyInfo both derive from this flag, so a change re-announces all three.
			_IsBusySaving = value
			' Update bindings
			Me.OnPropertyChanged(IsBusySavingPropertyName)
			Me.OnPropertyChanged(IsBusyPropertyName)
			Me.OnPropertyChanged(BusyInfoPropertyName)
		End Set
	End Property

	Public Const IsBusyPropertyName As String = "IsBusy"
	Public ReadOnly Property IsBusy As Boolean
		Get
			Return Me.IsBusySaving
		End Get
	End Property

	Public Sub TitelAktualisieren(plisTitel As List(Of Titel))
		' neue Titelliste erhalten

		Try
			' Sorting is cleared first, so the grid is unsorted when the new collection is bound.
			Me.ClearSorting()

			Dim ienmTitel As IEnumerable(Of Titel)
			' Nothing is treated as an empty list.
			If Not IsNothing(plisTitel) Then
				ienmTitel = plisTitel
			Else
				ienmTitel = New List(Of Titel)()
			End If

			Dim lisTitelVM As List(Of TitelViewModel) = (From t In ienmTitel Select New TitelViewModel(t)).ToList()

			' ObservableCollection mit Viewmodels erzeugen
			Me.Titel = New ObjectModel.ObservableCollection(Of TitelViewModel)(lisTitelVM)

			' neue ReihenfolgeNr eintragen
			For ix As Integer = 0 To Me.Titel.Count - 1
				' Each item's position becomes its ReihenfolgeNr, the baseline that
				' ReihenfolgeGeaendert compares against.
				Me.Titel(ix).ReihenfolgeNr = ix
			Next

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

	End Sub

	Public Sub TitelVMsEinfuegen(plisTitelVMs As List(Of TitelViewModel), pintIndex As Integer)
		' neue Titel einfügen ab angegebenen Index

		Try
			If IsNothing(plisTitelVMs) OrElse plisTitelVMs.Count = 0 Then
				Return
			End If

			' Neue Objekte übernehmen, Templates rausfiltern
			Dim lisNewTitelVMs As List(Of TitelViewModel) = plisTitelVMs.Where(Function(tvm) tvm.IsInsertTemplate = False).ToList()

			If lisNewTitelVMs.Count = 0 Then
				Return
			End If

			' Index der Rows ermitteln
			Dim objInsertTemplateVM As TitelViewModel = Me.Titel.FirstOrDefault(Function(tvm) tvm.IsInsertTemplate = True)
			' IndexOf gives -1 when there is no insert template, and then any pintIndex of 0 or
			' more is used as is. With the template at row 0, pintIndex 0 gives 1 and pintIndex 4
			' gives 4, so inserts never land above the template; the result is then clamped into
			' 0..Count.
			Dim intTemplateIdx As Integer = Me.Titel.IndexOf(objInsertTemplateVM)

			Dim intIndex As Integer
			If pintIndex > intTemplateIdx Then
				' Index liegt hinter Insert-Template
				intIndex = pintIndex
			Else
				intIndex = intTemplateIdx + 1
			End If
			intIndex = Math.Max(0, Math.Min(Me.Titel.Count, intIndex))


			' prüfen ob Erst- oder Letzteinfügung, alle Selected sein müssen
			Dim blnMoveSelection As Boolean = False
			' If the rows directly above the insertion point, as many as are being inserted, are
			' all selected, the target moves to pintIndex + 1. For example, with two items and
			' intIndex 4, rows 2 and 3 are checked; if both are selected, the target becomes
			' pintIndex + 1, clamped.
			If intIndex - lisNewTitelVMs.Count >= 0 Then
				blnMoveSelection = True
				For ix As Integer = intIndex - lisNewTitelVMs.Count To intIndex - 1
					If Me.Titel(ix).IsSelected = False Then
						blnMoveSelection = False
						Exit For
					End If
				Next
			End If
			If blnMoveSelection = True Then
				intIndex = Math.Max(0, Math.Min(Me.Titel.Count, pintIndex + 1))
			End If


			' Objekte einfügen in umgekehrter Reihenfolge,
			' so dass die Reihnfolge erhalten bleibt
			Dim lisTempTitelVMs As List(Of TitelViewModel) = lisNewTitelVMs.Copy()
			' Inserting at a fixed index from the last item back keeps the order: for A and B at
			' index 3, B goes in first, then A pushes it to 4.
			For ix As Integer = lisTempTitelVMs.Count - 1 To 0 Step -1
				Me.Titel.Insert(intIndex, lisTempTitelVMs(ix))
			Next

			' ursprüngliche Objekte aus der Liste entfernen
			' (nötiges Entfernen, wenn sich bereits alles in der Liste befunden hat)
			lisNewTitelVMs.ForEach(Sub(tvm) Me.Titel.Remove(tvm))

			' The Remove above deletes only the first occurrence of each object, so an item that
			' already sat before the insertion point loses its old row and keeps the new one.
			' Afterwards the flags are cleared without a refresh, and the first inserted item is
			' made the grid's selected row and scrolled into view.
			Me.ClearSelection(False)

			Me.SetSelectedItem(lisTempTitelVMs(0), True)

			Me.RefreshView()

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	Public Sub ClearSelection(pbolRefreshView As Boolean)
		' Clears the current selection
		Try
			' Only items currently listed in SelektierteTitel are reset. Their flags change with
			' PropertyChangedEnabled off, followed by a single UpdateSelection. Passing False lets
			' callers such as SelectByLINQ and TitelVMsEinfuegen send their own refresh later.
			Me.SelektierteTitel.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
			Me.SelektierteTitel.ForEach(Sub(vm) vm.IsSelected = False)
			Me.SelektierteTitel.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)
			Me.UpdateSelection()

			If pbolRefreshView = True Then
				Me.RefreshView()
			End If
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	Public Sub SelectAll()
		' Selects all entities in the grid
		Try
			Dim lstVMs As List(Of TitelViewModel) = Me.Titel.ToList()
			lstVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
			lstVMs.ForEach(Sub(vm) vm.IsSelected = True)
			lstVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)
			Me.UpdateSelection()

			Me.RefreshView()
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	Public Sub SelectByLINQ(pFilter As Linq.Expressions.Expression(Of Func(Of TitelViewModel, Boolean)))
		' Selects specific entity in the grid (Expression)
		Try
			ClearSelection(False)

			' Any earlier selection has been cleared first; the expression is applied to the
			' current Titel items through AsQueryable, and only the matching items end up
			' selected.
			Dim lstVMs As List(Of TitelViewModel) = Me.Titel.AsQueryable().Where(pFilter).ToList()
			lstVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
			lstVMs.ForEach(Sub(vm) vm.IsSelected = True)
			lstVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)
			Me.UpdateSelection()

			Me.RefreshView()
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	Function GetListItems() As List(Of TitelViewModel)
		' get all items from grid view

		Dim lisTitelViewModels As New List(Of TitelViewModel)

		Try
			' MvvmLight's Send runs recipients synchronously, so ListControlItems is read right
			' after they return; if no recipient fills it, or an error occurs, an empty list is
			' returned.
			Dim msg As New GetListControlItemsMessage(Of TitelViewModel)(Me, "radgrdTitel", Nothing)
			Messenger.Default.Send(Of GetListControlItemsMessage(Of TitelViewModel))(msg, ViewModelId)

			If Not IsNothing(msg.ListControlItems) Then
				lisTitelViewModels = msg.ListControlItems.ToList()
			End If

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

		Return lisTitelViewModels
	End Function

	Private Sub OnSelectionPropertiesChanged()
		' Updates the bindings associated with selection
		Me.OnPropertyChanged(SelektierteTitelPropertyName)
		Me.OnPropertyChanged(SelectionToolTipPropertyName)
		Me.OnPropertyChanged(ItemsSelectedPropertyName)
		Me.OnPropertyChanged(SelektierteTitelTextPropertyName)
	End Sub

	Private Sub RefreshView()
		' Sends a refresh message
		Try
			Dim msg As New RefreshMessage(Me, TitelPropertyName, Nothing)
			Messenger.Default.Send(Of RefreshMessage)(msg, ViewModelId)
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	Public Sub SetSelectedItem(pItemVM As TitelViewModel, pbolScrollIntoView As Boolean)
		' Sends a SetSelectedItemMessage message

		Try
			Dim msg1 As New SetSelectedItemMessage(Me, pItemVM, pbolScrollIntoView, Nothing)
			Messenger.Default.Send(Of SetSelectedItemMessage)(msg1, ViewModelId)
		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try
	End Sub

	Public Sub UpdateSelection()
		' Updates the selected status of all viewmodels.
		Try
			' SelektierteTitel is a read-only field, so it is reconciled in place. Items that are
			' still selected keep their order, and newly selected ones are appended in Titel
			' order. The removal loop runs backwards, so removing an entry does not shift indices
			' it has yet to visit.
			Dim lisSelectedVMs As List(Of TitelViewModel) = (From tvm In Me.Titel Where tvm.IsSelected).ToList()

			' Remove all deselected entities
			For ix As Integer = Me.SelektierteTitel.Count - 1 To 0 Step -1
				Dim vm As TitelViewModel = Me.SelektierteTitel(ix)
				If (Not lisSelectedVMs.Contains(vm)) Then
					Me.SelektierteTitel.Remove(vm)
				End If
			Next

			' Add all selected entities.
			For Each vm As TitelViewModel In lisSelectedVMs
				If (Not Me.SelektierteTitel.Contains(vm)) Then
					Me.SelektierteTitel.Add(vm)
				End If
			Next

			' Update bindings
			Me.OnSelectionPropertiesChanged()

		Catch ex As Exception
			DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
		End Try

	End Sub

#End Region

End Class
End Namespace
