' Holds the project positions shown in a grid and keeps the selection-related properties in step
' with them. The ProjektPositionen setter and the CollectionChanged handler hook each item's
' PropertyChanged, so adding or removing items, or changing an item's IsSelected, raises the four
' selection properties through OnSelectionPropertiesChanged. The delete, edit and select-all/clear
' commands act on those selected items and then send a RefreshMessage through the MVVM Light
' messenger, using the shared ViewModelId token, so the view redraws. GetListItems and
' SetSelectedItem use the same token to query or drive the grid. Most command and event methods
' catch their exceptions and show them through DialogService instead of rethrowing.
Imports System.Collections.ObjectModel
Imports MeldaRo.Entities
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Messages
Imports ProjektAssistent.Windows
Imports Common.Interfaces

Namespace ViewModels

Public Class ProjektPositionCollectionViewModel
    Inherits Common.Classes.PropertyChangedBase

    ''' <summary>
    ''' Shared, so every instance of this class sends its messages with this same token; a view that
    ''' registers for it receives messages from any instance.
    ''' </summary>
    Public Shared ReadOnly ViewModelId As String = Guid.NewGuid().ToString.ToUpper

#Region "Properties"

    Private _AktuelleProjektPosition As ProjektPositionViewModel
    Public Property AktuelleProjektPosition() As ProjektPositionViewModel
        Get
            Return _AktuelleProjektPosition
        End Get
        Set(value As ProjektPositionViewModel)
            ' There is no equality check, so every assignment notifies; CanEdit is raised as well
            ' because its value is computed from this property.
            _AktuelleProjektPosition = value
            OnPropertyChanged(AktuelleProjektPositionPropertyName)
            OnPropertyChanged(CanEditPropertyName)
        End Set
    End Property
    Public Const AktuelleProjektPositionPropertyName As String = "AktuelleProjektPosition"

    ''' <summary>
    ''' Only positions whose kind is Titel are editable; Cmd_Edit relies on this check because
    ''' EditCommand has no CanExecute of its own.
    ''' </summary>
    Public ReadOnly Property CanEdit() As Boolean
        Get
            If IsNothing(AktuelleProjektPosition) Then Return False
            If IsNothing(AktuelleProjektPosition.Model) Then Return False
            If AktuelleProjektPosition.Model.PosArtEnum = ProjektPosition.EnumPositionArt.Titel Then
                Return True
            End If
            Return False
        End Get
    End Property
    Public Const CanEditPropertyName As String = "CanEdit"

    ''' <summary>
    ''' The RelayCommands here are built without a CanExecute, so they are always executable and
    ''' each handler does its own checks.
    ''' </summary>
    Private _DeleteCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Delete)
    Public ReadOnly Property DeleteCommand() As RelayCommand
        Get
            Return _DeleteCommand
        End Get
    End Property

    ''' <summary>
    ''' Computed on every read from the items' IsDropTarget flag. DropTargetEinfuegen reuses the
    ''' item found here, so it moves that item instead of adding another.
    ''' </summary>
    Public ReadOnly Property DropTarget() As ProjektPositionViewModel
        Get
            If IsNothing(ProjektPositionen) Then Return Nothing
            Return ProjektPositionen.FirstOrDefault(Function(ppvm) ppvm.IsDropTarget = True)
        End Get
    End Property
    Public Const DropTargetPropertyName As String = "DropTarget"

    Private _EditCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Edit)
    Public ReadOnly Property EditCommand() As RelayCommand
        Get
            Return _EditCommand
        End Get
    End Property

    Private _IsBusy As Boolean
    ''' <summary>
    ''' Sperrt die ProjektPositionen für Änderungen bis zum Abschluss der zuletzt durchgeführten Funktion. Z.B. nach dem Einfügen von ProjektPositionen.
    ''' </summary>
    Public Property IsBusy() As Boolean
        Get
            Return _IsBusy
        End Get
        Set(value As Boolean)
            If value = _IsBusy Then Exit Property
            _IsBusy = value
            OnPropertyChanged(IsBusyPropertyName)
        End Set
    End Property
    Public Const IsBusyPropertyName As String = "IsBusy"

    ''' <summary>
    ''' Recomputes the whole selection filter on every read.
    ''' </summary>
    Public ReadOnly Property ItemsSelected() As Boolean
        Get
            Return SelektierteProjektPositionen.Count > 0
        End Get
    End Property
    Public Const ItemsSelectedPropertyName As String = "ItemsSelected"

    Private _MitAufmass As Boolean
    Public Property MitAufmass() As Boolean
        Get
            Return _MitAufmass
        End Get
        Set(value As Boolean)
            If value = _MitAufmass Then Exit Property
            _MitAufmass = value
            OnPropertyChanged(MitAufmassPropertyName)
        End Set
    End Property
    Public Const MitAufmassPropertyName As String = "MitAufmass"

    Private _NurNeuePosAnzeigen As Boolean
    ''' <summary>
    ''' Has no setter. The value is fixed in the constructor, which raises its notification by hand.
    ''' </summary>
    Public ReadOnly Property NurNeuePosAnzeigen() As Boolean
        Get
            Return _NurNeuePosAnzeigen
        End Get
    End Property
    Public Const NurNeuePosAnzeigenPropertyName As String = "NurNeuePosAnzeigen"

    Private _PositionsFarben As PositionsFarben
    Public Property PositionsFarben() As PositionsFarben
        Get
            Return _PositionsFarben
        End Get
        Set(value As PositionsFarben)
            _PositionsFarben = value
            OnPropertyChanged(PositionsFarbenPropertyName)
        End Set
    End Property
    Public Const PositionsFarbenPropertyName As String = "PositionsFarben"

    ''' <summary>
    ''' Starts as an empty collection so the setter's RemoveHandler calls have an object to work on
    ''' when ProjektPositionenAktualisieren assigns the first real collection.
    ''' </summary>
    Private _ProjektPositionen As ObservableCollection(Of ProjektPositionViewModel) = New ObservableCollection(Of ProjektPositionViewModel)
    Public Property ProjektPositionen() As ObservableCollection(Of ProjektPositionViewModel)
        Get
            Return _ProjektPositionen
        End Get
        Set(value As ObservableCollection(Of ProjektPositionViewModel))
            ' Detaches from the old collection and its items first, so replaced view models no
            ' longer call back into this instance.
            RemoveHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
            For Each ppvm As ProjektPositionViewModel In _ProjektPositionen
                RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
            Next

            _ProjektPositionen = value

            ' Removing before adding keeps the handler attached only once, even when the same
            ' collection instance is assigned again.
            RemoveHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
            AddHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
            For Each ppvm As ProjektPositionViewModel In _ProjektPositionen
                RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                AddHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
            Next

            OnPropertyChanged(ProjektPositionenPropertyName)
            ' The new collection can hold a different set of selected items, so the derived
            ' selection properties are raised too.
            OnSelectionPropertiesChanged()
        End Set
    End Property
    Public Const ProjektPositionenPropertyName As String = "ProjektPositionen"

    Private _SelectionCommand As RelayCommand = New RelayCommand(AddressOf Cmd_Selection)
    Public ReadOnly Property SelectionCommand() As RelayCommand
        Get
            Return _SelectionCommand
        End Get
    End Property

    ''' <summary>
    ''' The text matches what Cmd_Selection will do: select all when nothing is selected, otherwise
    ''' clear.
    ''' </summary>
    Public ReadOnly Property SelectionToolTip() As String
        Get
            If ItemsSelected = False Then
                Return "Alle auswählen"
            Else
                Return "Auswahl aufheben"
            End If
        End Get
    End Property
    Public Const SelectionToolTipPropertyName As String = "SelectionToolTip"

    ''' <summary>
    ''' Returns a new list on every call. Cmd_Delete reads it several times and filters again each
    ''' time.
    ''' </summary>
    Public ReadOnly Property SelektierteProjektPositionen() As List(Of ProjektPositionViewModel)
        Get
            Dim lisPPVMs As List(Of ProjektPositionViewModel)
            If IsNothing(ProjektPositionen) Then
                lisPPVMs = New List(Of ProjektPositionViewModel)
            Else
                lisPPVMs = ProjektPositionen.Where(Function(ppvm) ppvm.IsSelected = True).ToList
            End If

            Return lisPPVMs
        End Get
    End Property
    Public Const SelektierteProjektPositionenPropertyName As String = "SelektierteProjektPositionen"

    Public ReadOnly Property SelektierteProjektPositionenText() As String
        Get
            Return GetProjektPositionenText(SelektierteProjektPositionen)
        End Get
    End Property
    Public Const SelektierteProjektPositionenTextPropertyName As String = "SelektierteProjektPositionenText"

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Convenience overload that starts with an empty list of positions.
    ''' </summary>
    Sub New(pblnMitAufmass As Boolean, pPositionsFarben As PositionsFarben, pbolNurNeuePosAnzeigen As Boolean)
        Me.New(New List(Of ProjektPosition), pblnMitAufmass, pPositionsFarben, pbolNurNeuePosAnzeigen)
    End Sub

    Sub New(plisProjektPositionen As List(Of ProjektPosition), pblnMitAufmass As Boolean, pPositionsFarben As PositionsFarben, pbolNurNeuePosAnzeigen As Boolean)
        MitAufmass = pblnMitAufmass
        PositionsFarben = pPositionsFarben
        ' Set through the field because the property is read-only, so the notification is raised
        ' explicitly.
        _NurNeuePosAnzeigen = pbolNurNeuePosAnzeigen
        OnPropertyChanged(NurNeuePosAnzeigenPropertyName)
        ' Runs last, after the display settings are stored, and builds the item view models and
        ' the event wiring.
        ProjektPositionenAktualisieren(plisProjektPositionen)
    End Sub

#End Region ' Konstruktor

#Region "Methoden"

    Private Sub Cmd_Delete()
        Try
            ' With an empty selection, the method warns and stops without asking for confirmation.
            If SelektierteProjektPositionen.Count = 0 Then
                DialogService.Instance.ShowMsg("Sie haben keine Projekt-Position ausgewählt.", "Projekt-Position löschen", MsgButton.OK, MsgImage.Warning,
                                               MsgResult.OK)
                Exit Sub
            End If

            Dim objRes As MsgResult
            Dim strMsg As String = ""
            If SelektierteProjektPositionen.Count = 1 Then
                strMsg = "Die folgende Projekt-Position wird gelöscht:"
            Else
                strMsg = "Die folgenden Projekt-Positionen werden gelöscht:"
            End If
            strMsg = strMsg & vbCrLf & vbCrLf & SelektierteProjektPositionenText

            ' Only an explicit Yes continues; any other result leaves the selection untouched.
            objRes = DialogService.Instance.ShowMsg(strMsg, " Projekt-Position löschen", MsgButton.YesNo, MsgImage.Information, MsgResult.OK)
            If objRes <> MsgResult.Yes Then Exit Sub

            ' Items are only flagged IsDeleted and stay in ProjektPositionen. RefreshView then
            ' lets the view re-read the collection.
            SelektierteProjektPositionen.ForEach(Sub(ppvm) ppvm.IsDeleted = True)
            RefreshView()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Cmd_Edit()
        Try
            ' Needed because EditCommand can always run. It also covers a missing current position
            ' or model.
            If CanEdit = False Then Exit Sub

            AktuelleProjektPosition.Edit()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Cmd_Selection()
        Try
            ' Acts as a toggle, matching SelectionToolTip.
            If ItemsSelected = True Then
                ClearSelection(True)
            Else
                SelectAll()
            End If
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the PropertyChanged wiring in line with membership: added items are hooked and removed
    ''' items are unhooked. The Remove before Add prevents double handlers when an item is
    ''' re-inserted, as DropTargetEinfuegen does with Remove followed by Insert.
    ''' </summary>
    Private Sub Evt_ProjektPositionen_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Try
            If IsNothing(e.NewItems) = False Then
                For Each objItem As Object In e.NewItems
                    ' A non-ProjektPositionViewModel item makes CType throw, and the Catch below
                    ' reports it.
                    Dim ppvm As ProjektPositionViewModel = CType(objItem, ProjektPositionViewModel)
                    RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                    AddHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Next
            End If

            If IsNothing(e.OldItems) = False Then
                For Each objItem As Object In e.OldItems
                    Dim ppvm As ProjektPositionViewModel = CType(objItem, ProjektPositionViewModel)
                    RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Next
            End If

            ' Any add or remove is also announced as a change of ProjektPositionen and of the
            ' selection properties.
            OnPropertyChanged(ProjektPositionenPropertyName)
            OnSelectionPropertiesChanged()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_ProjektPositionViewModel_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            ' Only IsSelected affects the derived selection properties, so other item changes are
            ' ignored.
            If e.PropertyName = "IsSelected" Then OnSelectionPropertiesChanged()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Clears IsSelected on all selected items. PropertyChangedEnabled is off during the change and
    ''' back on afterwards, and OnSelectionPropertiesChanged is then raised once explicitly, so the
    ''' derived properties are refreshed whatever the items reported.
    ''' </summary>
    Public Sub ClearSelection(pbolRefreshView As Boolean)
        Try
            ' The selection is captured once, so all three passes work on the same items even
            ' though IsSelected changes in between.
            Dim lisPPVMs As List(Of ProjektPositionViewModel) = SelektierteProjektPositionen
            lisPPVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
            lisPPVMs.ForEach(Sub(vm) vm.IsSelected = False)
            lisPPVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)
            OnSelectionPropertiesChanged()

            If pbolRefreshView = True Then RefreshView()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the drop target, or a new placeholder of kind Neu, in front of the position with the
    ''' given LfdNr, or to the end if no position has it. Example: [T,A,B] with T the target and B's
    ''' LfdNr gives an index of 2; removing T gives [A,B], the old index 0 &lt; 2 lowers it to 1,
    ''' and the result is [A,T,B].
    ''' </summary>
    Public Sub DropTargetEinfuegen(pintLfdNr As Integer)
        Try
            Dim ppvm As ProjektPositionViewModel = ProjektPositionen.FirstOrDefault(Function(vm) vm.Model.LfdNr = pintLfdNr)
            Dim intIndex As Integer = ProjektPositionen.Count
            If IsNothing(ppvm) = False Then intIndex = ProjektPositionen.IndexOf(ppvm)
            Dim ppvmTarget As ProjektPositionViewModel = Me.DropTarget
            If IsNothing(ppvmTarget) Then
                ppvmTarget = New ProjektPositionViewModel(New ProjektPosition With {.PosArtEnum = ProjektPosition.EnumPositionArt.Neu})
                ppvmTarget.IsDropTarget = True
            End If
            ' For a new placeholder, IndexOf is -1 and Remove does nothing, so the index is not
            ' shifted.
            Dim intAltIndex As Integer = ProjektPositionen.IndexOf(ppvmTarget)
            ProjektPositionen.Remove(ppvmTarget)
            ' Removing an item that sits before the insertion point moves every later item down
            ' one place, so the index is lowered to still land in front of the chosen position.
            If intAltIndex >= 0 AndAlso intAltIndex < intIndex Then intIndex -= 1
            ProjektPositionen.Insert(intIndex, ppvmTarget)
            ' DropTarget is computed, so its change is announced by hand after the move.
            OnPropertyChanged(DropTargetPropertyName)
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the view, through the messenger, for the items of the grid named radgrdProjektPos.
    ''' Messenger.Send runs its recipients synchronously, so a recipient must fill ListControlItems
    ''' during Send; if none does, an empty list is returned.
    ''' </summary>
    Public Function GetListItems() As List(Of ProjektPositionViewModel)
        Dim lisProjektPosVMs As List(Of ProjektPositionViewModel) = New List(Of ProjektPositionViewModel)

        Try
            Dim msgPPVMs As GetListControlItemsMessage(Of ProjektPositionViewModel) = New GetListControlItemsMessage(Of ProjektPositionViewModel)(Me, "radgrdProjektPos", Nothing)
            Messenger.Default.Send(Of GetListControlItemsMessage(Of ProjektPositionViewModel))(msgPPVMs, ViewModelId)
            If IsNothing(msgPPVMs.ListControlItems) = False Then lisProjektPosVMs = msgPPVMs.ListControlItems.ToList
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try

        Return lisProjektPosVMs
    End Function

    ''' <summary>
    ''' Builds one line per position in the form "Nr - name" and joins the lines with CRLF. Example:
    ''' Nr "01.002" and Bezeichnung "Erdarbeiten" followed by CRLF and more text give "01.002 -
    ''' Erdarbeiten".
    ''' </summary>
    Public Shared Function GetProjektPositionenText(plisProjektPositionen As List(Of ProjektPositionViewModel)) As String
        Dim lisNamen As List(Of String) = New List(Of String)
        Dim intPos As Integer

        For Each ppvm As ProjektPositionViewModel In plisProjektPositionen
            Dim strName As String = ppvm.Model.Bezeichnung
            ' Turns CRLF and LF into CR first, so a search for CR finds the first line break of
            ' any kind.
            intPos = strName.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).IndexOf(vbCr)
            If intPos >= 0 Then
                strName = Left(strName, intPos)
            End If
            ' Keeps at most 30 characters and adds "..." only when something was cut; a
            ' 45-character name becomes its first 30 characters plus "...".
            strName = Left(strName, 30) + If(strName.Length > 30, "...", "")
            ' A position without a number is labelled by its PosArt followed by "-Pos." instead.
            Dim strNr As String = If(String.IsNullOrEmpty(ppvm.Model.Nr) = False, ppvm.Model.Nr, ppvm.Model.PosArt & "-Pos.")
            lisNamen.Add(strNr & " - " & strName)
        Next

        Return String.Join(vbCrLf, lisNamen)
    End Function

    ''' <summary>
    ''' One point for raising every property that is derived from IsSelected; it is called after any
    ''' change to selection or membership.
    ''' </summary>
    Private Sub OnSelectionPropertiesChanged()
        OnPropertyChanged(SelektierteProjektPositionenPropertyName)
        OnPropertyChanged(SelectionToolTipPropertyName)
        OnPropertyChanged(ItemsSelectedPropertyName)
        OnPropertyChanged(SelektierteProjektPositionenTextPropertyName)
    End Sub

    ''' <summary>
    ''' The fields of a position for the caller's XML (PosArt, Nr, Bez, SollMenge, IstMenge).
    ''' </summary>
    Public Property PosDictFunc As Func(Of ProjektPositionViewModel, Dictionary(Of String, Object))

    ''' <summary>
    ''' Runs synchronously and returns an already completed task. The function is stored before the
    ''' list is rebuilt.
    ''' </summary>
    Public Function ProjektPositionenAktualisierenAsync(plisProjektPositionen As List(Of ProjektPosition), pfctPosDict As Func(Of ProjektPositionViewModel, Dictionary(Of String, Object))) As Task
        PosDictFunc = pfctPosDict
        ProjektPositionenAktualisieren(plisProjektPositionen)
        Return Task.FromResult(0)
    End Function

    ''' <summary>
    ''' A list of Nothing counts as empty. Each model gets a new view model, and assigning a new
    ''' collection goes through the setter, which rewires the events and drops the old view models
    ''' together with their selection and drop-target state.
    ''' </summary>
    Public Sub ProjektPositionenAktualisieren(plisProjektPositionen As List(Of ProjektPosition))
        Try
            Dim lisProjektPositionen As List(Of ProjektPosition) = If(IsNothing(plisProjektPositionen) = True, New List(Of ProjektPosition), plisProjektPositionen)
            Dim lisProjektPosVMs As List(Of ProjektPositionViewModel) = lisProjektPositionen.Select(Function(p) New ProjektPositionViewModel(p)).ToList

            ProjektPositionen = New ObservableCollection(Of ProjektPositionViewModel)(lisProjektPosVMs)
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The method contains no Await, so it runs to completion on the caller's thread before
    ''' returning, and its exceptions are not caught here.
    ''' </summary>
    Public Async Sub ProjektPositionenVMsEinfuegen(plisProjektPosVMs As List(Of ProjektPositionViewModel), pintIndex As Integer, Optional pbolDuplikatsAbfrage As Boolean = False)
        Dim intAnzAbrlPos As Integer = -1

        ' Die Positionen am Ziel einfügen (ohne Ziel, Index -1, am Ende), in ihrer Reihenfolge
        If pintIndex < 0 OrElse pintIndex > ProjektPositionen.Count Then pintIndex = ProjektPositionen.Count
        For Each ppvm As ProjektPositionViewModel In plisProjektPosVMs
            ProjektPositionen.Insert(pintIndex, ppvm)
            pintIndex += 1
        Next

        ' Titel umbennenen, die die Nummer "Titel" aus MultiEdit bekommen haben
        TitelNummernAnpassen()

        RefreshView()
    End Sub

    ''' <summary>
    ''' Asks the view, through the messenger token, to re-read ProjektPositionen; without a
    ''' registered recipient, nothing happens.
    ''' </summary>
    Private Sub RefreshView()
        Try
            Dim msgNotify As RefreshMessage = New RefreshMessage(Me, ProjektPositionenPropertyName, Nothing)
            Messenger.Default.Send(Of RefreshMessage)(msgNotify, ViewModelId)
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Public Sub SelectAll()
        Try
            ' Selects the items the grid reports through GetListItems rather than
            ' ProjektPositionen itself. Notifications are handled as in ClearSelection.
            Dim lisPPVMs As List(Of ProjektPositionViewModel) = GetListItems()
            lisPPVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = False)
            lisPPVMs.ForEach(Sub(vm) vm.IsSelected = True)
            lisPPVMs.ForEach(Sub(vm) vm.PropertyChangedEnabled = True)

            OnSelectionPropertiesChanged()
            RefreshView()
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Public Sub SetSelectedItem(pItemVM As ProjektPositionViewModel, Optional pbolScrollIntoView As Boolean = True)
        Try
            ' The view handles selecting the row and, if requested, scrolling it into view; this
            ' method only sends the message.
            Dim msgNotify As SetSelectedItemMessage = New SetSelectedItemMessage(Me, pItemVM, pbolScrollIntoView, Nothing)
            Messenger.Default.Send(Of SetSelectedItemMessage)(msgNotify, ViewModelId)
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Anpassung der Nummer "Titel" nach dem Einfügen von Titeln während des Editierens einer Abrechnung.
    ''' </summary>
    Public Sub TitelNummernAnpassen()
        Try
            ' Titles are counted in collection order. Only a title whose Nr is "Titel " followed
            ' by an integer is renamed to "Titel " plus its 1-based rank among all titles.
            ' Example: titles "Titel 7", "A", "Titel 1" become "Titel 1", "A", "Titel 3".
            Dim lisPPVMs As List(Of ProjektPositionViewModel) = ProjektPositionen.Where(Function(ppvm) ppvm.Model.PosArtEnum = ProjektPosition.EnumPositionArt.Titel).ToList
            Dim intTitelNr As Integer

            For intIndex As Integer = 0 To lisPPVMs.Count - 1
                Dim ppvm As ProjektPositionViewModel = lisPPVMs(intIndex)
                If ppvm.Model.Nr.StartsWith("Titel ") = True Then
                    ' Mid is 1-based, so the start of Len("Titel ")+1 = 7 skips the six-character
                    ' prefix; intTitelNr only serves the parse test.
                    Dim strPosNr As String = Mid(ppvm.Model.Nr, Len("Titel ") + 1)
                    If Integer.TryParse(strPosNr, intTitelNr) = True Then
                        ppvm.Model.Nr = "Titel " & (intIndex + 1).ToString
                    End If
                End If
            Next
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

#End Region ' Methoden

End Class

End Namespace
