' Provides a search box above a Telerik RadGridView, driven by a FindListUserControlViewModel
' taken from the DataContext. On Loaded it copies the view model's columns and sort descriptors
' into the grid, runs the current search and focuses the search box. Key handlers move focus
' between the text box and the grid, row activation raises the view model's selection request, and
' grid selection changes are mirrored into VM.SelectedItems. A RowStyleSelector dependency
' property is forwarded to the grid, and a lazily built view state manager ties grid settings to
' VM.StorageKey.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics.Eventing.Reader
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Common.VB.Interfaces
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Namespace Common.VB.UserControls.FindListUserControl
Public Class FindListUserControl : Implements IViewStateManagerClient

#Region "Final-editing"

    ''' <summary>
    ''' Cached instance; stays Nothing until the VSM interface property is first read.
    ''' </summary>
    Private _VSM As Classes.ViewStateManager.ViewStateManager


    ''' <summary>
    ''' Changes are not stored on the grid directly; the change callback copies each new value onto
    ''' radgrdListPosition.
    ''' </summary>
    Public Shared ReadOnly RowStyleSelectorProperty As DependencyProperty =
        DependencyProperty.Register("RowStyleSelector",
                                    GetType(StyleSelector),
                                    GetType(FindListUserControl),
                                    New PropertyMetadata(Nothing, AddressOf Evt_RowStyleSelector_DependencyPropertyChanged))

    Public Sub New()
        InitializeComponent()
        ' Seeds the property with whatever selector the XAML gave the grid, so the callback writes
        ' it back rather than the default Nothing overwriting it.
        Me.RowStyleSelector = radgrdListPosition.RowStyleSelector
    End Sub

    Public Property RowStyleSelector As StyleSelector
        Get
            Return _
                DirectCast(
                    GetValue(RowStyleSelectorProperty), StyleSelector)
        End Get
        Set(value As StyleSelector)
            SetValue(RowStyleSelectorProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Nothing while DataContext is unset, and every handler below dereferences it, so the view
    ''' model must be assigned before events fire.
    ''' </summary>
    Public ReadOnly Property VM() As FindListUserControlViewModel
        Get
            Return DirectCast(DataContext, FindListUserControlViewModel)
        End Get
    End Property

    Private ReadOnly Property _VSM_ As Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' Built once and reused; reading VM here means DataContext must already be set on
            ' first access.
            If IsNothing(_VSM) Then
                _VSM = New Classes.ViewStateManager.ViewStateManager()
                ' With an empty or missing StorageKey the manager is returned with no view states
                ' registered.
                If Not String.IsNullOrEmpty(VM.StorageKey) Then _VSM.ViewStates.Add(New Classes.ViewStateManager.RadGridViewViewState(VM.StorageKey, radgrdListPosition.Name, VM.Settings))
            End If
            Return _VSM
        End Get
    End Property

    ''' <summary>
    ''' Löscht den Inhalt des Suchbegriffs und sucht nach nichts.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Evt_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnSuchbegriffLöschen.Click
        VM.SearchTerm = String.Empty
        ' Without search-as-you-type, clearing the text does not refilter by itself, so the search
        ' is applied explicitly.
        If VM.SearchAsYouType = False Then
            VM.ApplySearchTerm()
        End If
        txtSuchbegriff.Focus()
    End Sub

    Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        VM.IsViewLoaded = True

        'Spalten dem GridView hinzufügen
        VM.Columns.ForEach(Sub(c) If Not radgrdListPosition.Columns.Contains(c) Then radgrdListPosition.Columns.Add(c))
        ' The Contains checks keep columns and sort descriptors from being added twice if Loaded
        ' fires again after the control is re-attached.
        VM.ColumnSortDescriptors.ForEach(Sub(csd) If Not radgrdListPosition.SortDescriptors.Contains(csd) Then radgrdListPosition.SortDescriptors.Add(csd))

        'Nachdem alles geladen ist, ApplySearchTerm aufrufen. 
        'Die Logik wird hier benötigt, da wir sonst beim ersten Start der Pos-Auswahl eine leere Liste angezeigt bekommen können, falls eine nicht erreichbare ExtID als Express-Suche hineingegeben wird.
        '(für RemoteDesktop-Anwendung)
        VM.ApplySearchTerm()

        txtSuchbegriff.Focus()
        ' Selecting the whole text lets the user's first keystroke replace the previous term.
        txtSuchbegriff.SelectAll()
    End Sub
    Private Sub Evt_radgrdListPosition_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles radgrdListPosition.PreviewKeyDown
        Select Case e.Key
            ' Escape returns from the grid to the search box; marking it handled keeps the grid
            ' from processing the key itself.
            Case Key.Escape
                txtSuchbegriff.Focus()
                e.Handled = True
            Case Else
        End Select
    End Sub
    Private Sub Evt_radgrdListPosition_RowActivated(sender As Object, e As RowEventArgs) Handles radgrdListPosition.RowActivated

        ' Activating a row, for example by double-click, asks the view model to complete the
        ' selection.
        VM.RaiseSelectionRequested()

    End Sub
    Private Sub Evt_radgrdListPosition_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdListPosition.SelectionChanged
        ''workaround

        If Not IsNothing(e.AddedItems) Then
            ' Additions are applied before removals, keeping VM.SelectedItems in step with the
            ' grid one change at a time.
            DirectCast(e.AddedItems, ReadOnlyCollection(Of Object)).ToList().
                ForEach(Sub(itm) VM.SelectedItems.Add(itm))
        End If

        If Not IsNothing(e.RemovedItems) Then
            DirectCast(e.RemovedItems, ReadOnlyCollection(Of Object)).ToList().
                ForEach(Sub(itm) VM.SelectedItems.Remove(itm))
        End If
    End Sub

    Private Shared Sub Evt_RowStyleSelector_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim ctrl As FindListUserControl = DirectCast(d, FindListUserControl)
        ' Runs on every change of the dependency property, including the one made in the
        ' constructor.
        ctrl.radgrdListPosition.RowStyleSelector = DirectCast(e.NewValue, StyleSelector)
    End Sub

    ''' <summary>
    ''' WENN sich ein Suchbegriff für die Suche in der PosListe befindet, wird bei dem Druck auf Enter die Suche durchgeführt und das Fokus zu RadGridView zurückgesetzt
    ''' WENN kein Suchbegriff, wird das Focus nach RadGridView gesetzt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Evt_txtSuchbegriff_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtSuchbegriff.PreviewKeyDown
        ' Every key pressed in the search box is logged at verbose level.
        Classes.Logging.Logger.WriteEntry($"FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {e.Key.ToString()}", TraceEventType.Verbose, "")
        Select Case e.Key
            Case Key.Enter, Key.Return
                If VM.SearchAsYouType Then
                    ' With search-as-you-type the list is already filtered, so Enter only moves
                    ' focus; BeginInvoke defers the focus change until the current key event has
                    ' finished.
                    Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                             If Not radgrdListPosition.Focus() Then
                                                                 Classes.Logging.Logger.WriteEntry($"FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {e.Key.ToString()} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", TraceEventType.Warning, "")
                                                             End If
                                                         End Sub))
                Else
                    ''Suchbegriff übernehmen und Suche starten
                    If IsNothing(VM.SearchTerm) Then VM.SearchTerm = String.Empty
                    ' A Nothing search term is replaced by an empty string first, so applying it
                    ' searches for everything.
                    VM.ApplySearchTerm()
                End If
                ' Handling Enter stops the text box from receiving it.
                e.Handled = True


            Case Key.Down
                ' Down arrow moves into the grid with the same deferred focus change, logging a
                ' warning if the grid refuses focus.
                Me.Dispatcher.BeginInvoke(New Action(Sub()
                                                         If Not radgrdListPosition.Focus() Then
                                                             Classes.Logging.Logger.WriteEntry($"FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {e.Key.ToString()} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", TraceEventType.Warning, "")
                                                         End If
                                                     End Sub))
                e.Handled = True

        End Select

    End Sub
#End Region

End Class
End Namespace
