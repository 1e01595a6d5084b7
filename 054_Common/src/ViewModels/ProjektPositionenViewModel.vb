' Wraps a list of ProjektPosition entities in ProjektPositionViewModel items held in an observable
' collection, and derives the current selection from each item's IsSelected flag. The
' ProjektPositionen setter and the CollectionChanged handler keep every contained item subscribed
' to the item PropertyChanged handler, and detach items that leave. That handler enforces single
' selection when it is enabled, then raises the three derived selection properties together.
' Public entry points catch exceptions and show them through CdMsgBox.ShowErr instead of passing
' them on.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs

Namespace ViewModels
Public Class ProjektPositionenViewModel
    Inherits PropertyChangedBase

    '################################################################################

    Public Const AktuelleProjektPositionPropertyName As String = "AktuelleProjektPosition"
    Public Const ItemsSelectedPropertyName As String = "ItemsSelected"
    Public Const PositionsFarbenPropertyName As String = "PositionsFarben"
    Public Const ProjektPositionenPropertyName As String = "ProjektPositionen"
    Public Const SelektierteProjektPositionenPropertyName As String = "SelektierteProjektPositionen"
    Public Const SelektierteProjektPositionenTextPropertyName As String = "SelektierteProjektPositionenText"

    ''' <summary>
    ''' Fixed in the constructor; when True, selecting one item deselects all others.
    ''' </summary>
    Private ReadOnly _SingleSelection As Boolean
    Private _AktuelleProjektPosition As ProjektPositionViewModel
    Private _PositionsFarben As PositionsFarben
    ''' <summary>
    ''' Starts as an empty collection so the setter's first RemoveHandler calls have an instance to
    ''' work on.
    ''' </summary>
    Private _ProjektPositionen As New ObservableCollection(Of ProjektPositionViewModel)

    '################################################################################
    Public Property AktuelleProjektPosition As ProjektPositionViewModel
        Get
            Return _AktuelleProjektPosition
        End Get
        Set(value As ProjektPositionViewModel)
            _AktuelleProjektPosition = value
            OnPropertyChanged(AktuelleProjektPositionPropertyName)
        End Set
    End Property

    Public ReadOnly Property ItemsSelected As Boolean
        Get
            ' Rebuilds the selected list on each read, so the value always reflects the items'
            ' current IsSelected flags.
            Return SelektierteProjektPositionen.Count > 0
        End Get
    End Property

    Public Property PositionsFarben As PositionsFarben
        Get
            Return _PositionsFarben
        End Get
        Set(value As PositionsFarben)
            _PositionsFarben = value
            OnPropertyChanged(PositionsFarbenPropertyName)
        End Set
    End Property

    Public Property ProjektPositionen As ObservableCollection(Of ProjektPositionViewModel)
        Get
            Return _ProjektPositionen
        End Get
        Set(value As ObservableCollection(Of ProjektPositionViewModel))
            ' Detaches the old collection and its items first, so items that are no longer shown
            ' stop raising selection notifications here.
            RemoveHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
            ' PropertyChanged aller PP-VMs entfernen
            For Each pp In _ProjektPositionen
                RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
            Next
            _ProjektPositionen = value
            ' Removing before adding keeps exactly one subscription even if the same collection or
            ' item is assigned again.
            RemoveHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
            AddHandler _ProjektPositionen.CollectionChanged, AddressOf Evt_ProjektPositionen_CollectionChanged
            ' PropertyChanged hinzufügen
            For Each pp In _ProjektPositionen
                RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                AddHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
            Next
            OnPropertyChanged(ProjektPositionenPropertyName)
            ' A new collection can change the selection, so the derived selection properties are
            ' refreshed as well.
            OnSelectionPropertiesChanged()
        End Set
    End Property

    Public ReadOnly Property SelektierteProjektPositionen As List(Of ProjektPositionViewModel)
        Get
            Dim result As List(Of ProjektPositionViewModel)
            ' A missing collection yields an empty list, so Count and the text builder still work.
            If Not IsNothing(ProjektPositionen) Then
                result = (From ppvm In ProjektPositionen
                          Where ppvm.IsSelected).ToList
            Else
                result = New List(Of ProjektPositionViewModel)
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property SelektierteProjektPositionenText As String
        Get
            Return GetProjektPositionenText(SelektierteProjektPositionen)
        End Get
    End Property

    '################################################################################
    Private Sub Evt_ProjektPositionen_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        Try
            ' PropertyChanged hinzufügen
            If Not IsNothing(e.NewItems) Then
                ' Items added to the collection are hooked here; Remove before Add prevents double
                ' handling of an item that is inserted again.
                For Each pp As ProjektPositionViewModel In e.NewItems
                    RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                    AddHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Next
            End If
            ' PropertyChanged entfernen
            If Not IsNothing(e.OldItems) Then
                For Each pp As ProjektPositionViewModel In e.OldItems
                    RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Next
            End If
            ' Notification falls sich Items-Selected-Eigenschaften geändert haben
            OnSelectionPropertiesChanged()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    '################################################################################
    Private Sub Evt_ProjektPositionViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Dim pp As ProjektPositionViewModel = CType(sender, ProjektPositionViewModel)
            ' A notification from an item that is no longer in the collection only unsubscribes it
            ' and is otherwise ignored.
            If Not ProjektPositionen.Contains(pp) Then
                RemoveHandler pp.PropertyChanged, AddressOf Evt_ProjektPositionViewModel_PropertyChanged
                Exit Sub
            End If
            Select Case e.PropertyName
                Case ProjektPositionViewModel.IsSelectedPropertyName
                    ' wenn im Single-Selection-Modus die Selektion gesetzt wurde müssen bei allen
                    ' anderen selektierten Items die Selection freigegeben werden
                    If _SingleSelection And pp.IsSelected Then
                        ' Each other item is set to False, which re-enters this handler; because
                        ' their IsSelected is then False, those calls only raise the selection
                        ' notifications.
                        ProjektPositionen.ToList.ForEach(Sub(p) p.IsSelected = p Is pp)
                    End If
                    ' Notification falls sich Items-Selected-Eigenschaften geändert haben
                    OnSelectionPropertiesChanged()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    '################################################################################
    Public Sub New(pPositionsFarben As PositionsFarben, pbolSingleSelection As Boolean)
        ' Starts with no positions; they can be loaded later through
        ' ProjektPositionenAktualisieren.
        Me.New(New List(Of ProjektPosition), pPositionsFarben, pbolSingleSelection)
    End Sub

    '################################################################################
    Public Sub New(plisProjektPositionen As List(Of ProjektPosition), pPositionsFarben As PositionsFarben, pbolSingleSelection As Boolean)
        PositionsFarben = pPositionsFarben
        ' Goes through the ProjektPositionen setter, so handlers are wired and notifications
        ' raised. Single selection only takes effect on later IsSelected changes; the loaded items
        ' are left as they are.
        ProjektPositionenAktualisieren(plisProjektPositionen)
        _SingleSelection = pbolSingleSelection
    End Sub

    '################################################################################
    Public Sub ClearSelection()
        Try
            ' Works on a snapshot list, so clearing flags, which fires the item handler, does not
            ' change the sequence being enumerated.
            SelektierteProjektPositionen.ForEach(Sub(vm) vm.IsSelected = False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    '################################################################################
    Public Shared Function GetProjektPositionenText(plisProjektPositionen As List(Of ProjektPositionViewModel)) As String
        Dim AusgabeText As New List(Of String)
        For Each pp In plisProjektPositionen
            ' Nur die erste Zeile der Bezeichnung verwenden
            Dim bezeichnung As String = pp.Model.Bezeichnung
            ' CRLF and LF are both turned into CR to find the first line break. The index also
            ' holds for the original text, because replacements only shorten it after that break.
            ' Example: "Wand" CRLF "Decke" gives 4, so "Wand" is kept.
            Dim iZeilenumbruchIndex As Integer = bezeichnung.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).IndexOf(vbCr)
            If iZeilenumbruchIndex >= 0 Then
                bezeichnung = Left(bezeichnung, iZeilenumbruchIndex)
            End If
            ' A 45-character first line becomes its first 30 characters plus "..."; exactly 30
            ' characters get no ellipsis.
            bezeichnung = Left(bezeichnung, 30) & If(bezeichnung.Length > 30, "...", "")
            ' Nr wenn möglich verwenden, andernfalls "Pos-PosArt"
            Dim Nr As String = If(Not String.IsNullOrEmpty(pp.Model.Nr), pp.Model.Nr, pp.Model.PosArt & "-Pos.")
            AusgabeText.Add(Nr & " - " & bezeichnung)
        Next
        ' One line per position, in collection order; with no positions, no lines are produced.
        Return String.Join(vbCrLf, AusgabeText)
    End Function

    '################################################################################
    Private Sub OnSelectionPropertiesChanged()
        ' All three derived properties depend on the IsSelected flags, so they are always raised
        ' together.
        OnPropertyChanged(SelektierteProjektPositionenPropertyName)
        OnPropertyChanged(ItemsSelectedPropertyName)
        OnPropertyChanged(SelektierteProjektPositionenTextPropertyName)
    End Sub

    '################################################################################
    Public Sub ProjektPositionenAktualisieren(plisProjektPositionen As List(Of ProjektPosition))
        Try
            ' Nothing is treated as an empty list, which leaves an empty collection.
            If plisProjektPositionen Is Nothing Then
                plisProjektPositionen = New List(Of ProjektPosition)
            End If
            Dim plisProjektPositionenViewModels As List(Of ProjektPositionViewModel) =
                (From pp In plisProjektPositionen
                 Select New ProjektPositionViewModel(pp)).ToList
            ' Replacing the whole collection through the setter detaches the old view models, so
            ' reloading does not leave stale subscriptions.
            ProjektPositionen = New ObservableCollection(Of ProjektPositionViewModel)(plisProjektPositionenViewModels)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
