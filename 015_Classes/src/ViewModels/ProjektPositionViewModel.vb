' Turns ProjektPosition entities into selectable item view models and tracks which of them are
' selected. ProjektPositionenAktualisieren wraps each entity in a ProjektPositionViewModel and
' passes the new collection to the ProjektPositionen setter. That setter moves the collection and
' item event subscriptions over to the new collection. Collection changes and each item's
' IsSelected changes both lead to OnSelectionPropertiesChanged, which announces the three derived
' selection properties. With single selection enabled, selecting one item deselects the others,
' and each item view model re-announces CanBeSelected when its entity's PosArt changes.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes

Namespace ViewModels

    Public Class ProjektPositionenViewModel
        Inherits PropertyChangedBase


        Public Const PositionsFarbenPropertyName As String = "PositionsFarben"
        Private _PositionsFarben As PositionsFarben
        Public Property PositionsFarben As PositionsFarben
            Get
                Return _PositionsFarben
            End Get
            Set(ByVal value As PositionsFarben)
                _PositionsFarben = value
                OnPropertyChanged(PositionsFarbenPropertyName)
            End Set
        End Property


        Public Const AktuelleProjektPositionPropertyName As String = "AktuelleProjektPosition"
        Private _AktuelleProjektPosition As ProjektPositionViewModel
        Public Property AktuelleProjektPosition As ProjektPositionViewModel
            Get
                Return _AktuelleProjektPosition
            End Get
            Set(ByVal value As ProjektPositionViewModel)
                _AktuelleProjektPosition = value
                OnPropertyChanged(AktuelleProjektPositionPropertyName)
            End Set
        End Property


        Public Const ItemsSelectedPropertyName As String = "ItemsSelected"
        Public ReadOnly Property ItemsSelected As Boolean
            Get
                ' Computed from a fresh filter over ProjektPositionen on every read; its change
                ' notice comes only from OnSelectionPropertiesChanged.
                Return Me.SelektierteProjektPositionen.Count > 0
            End Get
        End Property

        Public ReadOnly Property MengeIst As Boolean
            Get
                ' The setting must be exactly "IST" or "SOLL"; MengeIst and MengeSoll mirror each
                ' other, and any other value makes both getters throw. No change notification is
                ' raised for either property here.
                Select Case Classes.AppSettings.Instance.Menge
                    Case "IST"
                        Return True
                    Case "SOLL"
                        Return False
                    Case Else
                        Throw New Exception
                End Select
            End Get
        End Property
        Public ReadOnly Property MengeSoll As Boolean
            Get
                Select Case Classes.AppSettings.Instance.Menge
                    Case "SOLL"
                        Return True
                    Case "IST"
                        Return False
                    Case Else
                        Throw New Exception
                End Select
            End Get
        End Property

        Public Const ProjektPositionenPropertyName As String = "ProjektPositionen"
        Private _ProjektPositionen As ObjectModel.ObservableCollection(Of ProjektPositionViewModel) = New ObjectModel.ObservableCollection(Of ProjektPositionViewModel)
        Public Property ProjektPositionen As ObjectModel.ObservableCollection(Of ProjektPositionViewModel)
            Get
                Return _ProjektPositionen
            End Get
            Set(ByVal value As ObjectModel.ObservableCollection(Of ProjektPositionViewModel))
                ' Detach from the outgoing collection and its items first, so the replaced
                ' collection no longer drives this view model's selection notices.
                RemoveHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
                For Each pp In _ProjektPositionen
                    RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Next pp
                _ProjektPositionen = value
                ' Removing before adding keeps an already subscribed collection or item from being
                ' attached twice. The new value must not be Nothing, because handlers are attached
                ' to it directly.
                RemoveHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
                AddHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
                For Each pp In _ProjektPositionen
                    RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                    AddHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Next pp
                OnPropertyChanged(ProjektPositionenPropertyName)
                ' Replacing the collection usually changes the selection, so the derived selection
                ' properties are re-announced.
                OnSelectionPropertiesChanged()
            End Set
        End Property


        Public Const SelektierteProjektPositionenPropertyName As String = "SelektierteProjektPositionen"
        Public ReadOnly Property SelektierteProjektPositionen As List(Of ProjektPositionViewModel)
            Get
                ' Returns a new snapshot list on each read, so changing that list does not change
                ' the collection; without a collection the list is empty.
                If IsNothing(Me.ProjektPositionen) = False Then
                    Return Me.ProjektPositionen.Where(Function(ppvm) ppvm.IsSelected).ToList
                Else
                    Return New List(Of ProjektPositionViewModel)
                End If
            End Get
        End Property

        Public Const SelektierteProjektPositionenTextPropertyName As String = "SelektierteProjektPositionenText"
        Public ReadOnly Property SelektierteProjektPositionenText As String
            Get
                Return GetProjektPositionenText(SelektierteProjektPositionen)
            End Get
        End Property


        Private Sub Evt_ProjektPositionen_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
            Try
                ' Added items get the IsSelected watcher and removed items lose it. For a Reset,
                ' as after Clear, OldItems is Nothing, so such items stay subscribed until their
                ' next change event, where the item handler detaches them.
                If IsNothing(e.NewItems) = False Then
                    For Each ppvm As ProjektPositionViewModel In e.NewItems
                        RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                        AddHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                    Next ppvm
                End If
                If IsNothing(e.OldItems) = False Then
                    For Each ppvm As ProjektPositionViewModel In e.OldItems
                        RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                    Next ppvm
                End If
                OnSelectionPropertiesChanged()
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub


        Private Sub Evt_ProjektPositionViewModel_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            Try
                Dim ppvm = CType(sender, ProjektPositionViewModel)
                ' Lazily detaches items that are no longer in the collection, such as those
                ' dropped by a Reset, so their events cannot affect the selection.
                If Not Me.ProjektPositionen.Contains(ppvm) Then
                    RemoveHandler ppvm.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                    Exit Sub
                End If

                Select Case e.PropertyName
                    Case NameOf(ProjektPositionViewModel.IsSelected)
                        ' Only a change to True enforces single selection. Setting each item to
                        ' whether it is the sender deselects the others. Each deselection
                        ' re-enters this handler with IsSelected False, which skips the loop and
                        ' only re-announces. Example: B is selected and A gets selected; A is set
                        ' True again without a new event, while B goes False and fires once.
                        ' ToList is used to get a List, which provides ForEach.
                        If _SingleSelection And ppvm.IsSelected Then
                            Me.ProjektPositionen.ToList.ForEach(Sub(pp)
                                                                    pp.IsSelected = pp Is ppvm
                                                                End Sub)
                        End If

                        OnSelectionPropertiesChanged()
                End Select
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Assigned after the initial list is built; only the item PropertyChanged handler reads
        ''' it.
        ''' </summary>
        Private ReadOnly _SingleSelection As Boolean
        Public Sub New(ByVal pPositionsFarben As PositionsFarben, ByVal pbolSingleSelection As Boolean)
            Me.New(New List(Of ProjektPosition), pPositionsFarben, pbolSingleSelection)
        End Sub


        ''' <summary>
        ''' Sets PositionsFarben first, then builds the list, then sets _SingleSelection, which as a
        ''' ReadOnly field can only be assigned in a constructor.
        ''' </summary>
        Public Sub New(ByVal plisProjektPositionen As List(Of ProjektPosition),
                                       ByVal pPositionsFarben As PositionsFarben,
                                        ByVal pbolSingleSelection As Boolean)
            Me.PositionsFarben = pPositionsFarben
            Me.ProjektPositionenAktualisieren(plisProjektPositionen)
            _SingleSelection = pbolSingleSelection
        End Sub

        Public Sub ClearSelection()
            Try
                ' Iterates the snapshot list, so deselections that raise events cannot disturb the
                ' enumeration; each deselection triggers a selection re-announcement.
                Me.SelektierteProjektPositionen.ForEach(Sub(vm) vm.IsSelected = False)
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub

        Public Sub ProjektPositionenAktualisieren(ByVal plisProjektPositionen As List(Of ProjektPosition))
            Try
                ' Nothing is treated as an empty list. Each call builds new item view models and
                ' replaces the whole collection through the setter, so any earlier selection is
                ' dropped.
                Dim pps = If(plisProjektPositionen Is Nothing, New List(Of Common.VB.Data.Entities.ProjektPosition), plisProjektPositionen)
                Dim result = pps.Select(Function(p)
                                            Return New ProjektPositionViewModel(p)
                                        End Function).ToList
                Me.ProjektPositionen = New ObjectModel.ObservableCollection(Of ProjektPositionViewModel)(result)
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub OnSelectionPropertiesChanged()
            OnPropertyChanged(ProjektPositionenViewModel.SelektierteProjektPositionenPropertyName)
            OnPropertyChanged(ProjektPositionenViewModel.ItemsSelectedPropertyName)
            OnPropertyChanged(ProjektPositionenViewModel.SelektierteProjektPositionenTextPropertyName)
        End Sub

        ''' <summary>
        ''' Builds one line per item and joins the lines with CRLF; an empty list gives an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetProjektPositionenText(ByVal plisProjektPositionen As List(Of ProjektPositionViewModel)) As String
            Dim result As New List(Of String)
            For Each ppvm In plisProjektPositionen
                Dim bez = ppvm.Model.Bezeichnung
                ' CRLF and LF are normalized to CR so that the first line break of any style is
                ' found, and the description is cut there.
                Dim pos = bez.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).IndexOf(vbCr)
                If pos >= 0 Then bez = Left(bez, pos)
                ' Truncation applies after the cut. Example: a 35-character first line becomes its
                ' first 30 characters plus "...", while 30 characters or fewer stay unchanged.
                bez = Left(bez, 30) & If(bez.Length > 30, "...", "")
                ' Items without Nr are labeled by PosArt. Example: with Nr empty, PosArt "L" and
                ' Bezeichnung "Kabel verlegen" followed by CRLF and more text, the row is "L-Pos.
                ' - Kabel verlegen".
                Dim row_text = If(String.IsNullOrEmpty(ppvm.Model.Nr), ppvm.Model.PosArt & "-Pos.", ppvm.Model.Nr) & " - " & bez
                result.Add(row_text)
            Next
            Return String.Join(vbCrLf, result)
        End Function
    End Class


    ''' <summary>
    ''' Wraps one ProjektPosition with a selection flag and relays the entity's PosArt changes as
    ''' CanBeSelected changes.
    ''' </summary>
    Public Class ProjektPositionViewModel
        Inherits PropertyChangedBase

        Public Const CanBeSelectedPropertyName As String = "CanBeSelected"
        Public ReadOnly Property CanBeSelected As Boolean
            Get
                ' Select Case True takes the first case whose condition holds, so only PosArt "L",
                ' "M" or "A" is selectable and every other value gives False.
                Select Case True
                    Case Me.Model.PosArt = "L"
                        Return True
                    Case Me.Model.PosArt = "M"
                        Return True
                    Case Me.Model.PosArt = "A"
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Public Const IsSelectedPropertyName As String = "IsSelected"
        Private _IsSelected As Boolean
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                ' Raises only on an actual change, which lets the single-selection loop set the
                ' sender to True again without firing another event.
                If value <> _IsSelected Then
                    _IsSelected = value
                    OnPropertyChanged(IsSelectedPropertyName)
                End If
            End Set
        End Property


        Public Const ModelPropertyName As String = "Model"
        Private _Model As ProjektPosition
        Public Property Model As ProjektPosition
            Get
                Return _Model
            End Get
            Set(ByVal value As ProjektPosition)
                ' Moves the entity subscription from the old model to the new one, so only the
                ' current model's PosArt changes reach this view model.
                If _Model IsNot Nothing Then RemoveHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
                _Model = value
                If _Model IsNot Nothing Then AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
                OnPropertyChanged("")
            End Set
        End Property

        Private Sub Evt_Model_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' CanBeSelected is computed from PosArt, so a PosArt change is re-announced under
                ' that name.
                Case NameOf(ProjektPosition.PosArt)
                    OnPropertyChanged(CanBeSelectedPropertyName)
            End Select
        End Sub


        Public Sub New(ByVal pModel As ProjektPosition)
            ' Sets the field directly, bypassing the Model setter and its notification; pModel
            ' must not be Nothing, because the handler is attached unconditionally.
            _Model = pModel
            AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
        End Sub

    End Class

End Namespace
