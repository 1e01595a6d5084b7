' Code-behind for a search box above a Telerik grid. DataContext is treated as a
' FindListUserControlViewModel that supplies columns, sort descriptors, the search term and the
' selection list. On Loaded, the view model's columns and sort descriptors are copied into
' radgrdListPosition, the search term is applied and the search box gets focus with its text
' selected. Keys move focus: Return or Down in the search box go to the grid, and Escape in the
' grid goes back. Grid selection changes are mirrored into VM.SelectedItems, and row activation
' asks the view model to raise its selection request. The grid's saved view state is exposed
' lazily through VSM, keyed by VM.StorageKey.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.Classes
Imports Common.Classes.ViewStateManager
Imports Common.Interfaces
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports logr = Common.Classes.Logging.Logger

Namespace Common.UserControls.FindListUserControl
Public Class FindListUserControl
    Implements IViewStateManagerClient

#Region "Public Properties"

    ''' <summary>
    ''' Default is Nothing. Every change is forwarded by the callback to the inner grid, so
    ''' consumers style rows without touching the grid directly.
    ''' </summary>
    Public Shared ReadOnly RowStyleSelectorProperty As DependencyProperty =
                         DependencyProperty.Register("RowStyleSelector", GetType(StyleSelector), GetType(FindListUserControl), New PropertyMetadata(Nothing, AddressOf Evt_RowStyleSelector_DependencyPropertyChanged))

    Public Property RowStyleSelector() As StyleSelector
        Get
            Return GetValue(RowStyleSelectorProperty)
        End Get
        Set(value As StyleSelector)
            SetValue(RowStyleSelectorProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Precondition: DataContext must be a FindListUserControlViewModel before any handler runs.
    ''' Another type makes the cast throw, and Nothing makes the following member access fail.
    ''' </summary>
    Public ReadOnly Property VM As FindListUserControlViewModel
        Get
            Return DataContext
        End Get
    End Property

#End Region

#Region "Private Fields"

    Private _VSM As Classes.ViewStateManager.ViewStateManager

#End Region

#Region "Interface Implementations"

    Private ReadOnly Property VSM As Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get

            ' Built once on first access, and StorageKey is read only then. If the key is empty,
            ' the manager is still cached with no view state, so a key assigned later is not
            ' picked up.
            If IsNothing(_VSM) Then
                _VSM = New Classes.ViewStateManager.ViewStateManager
                ' Check GUID (sometimes the platform provides an empty GUID?!)
                If Not String.IsNullOrEmpty(VM.StorageKey) Then
                    With _VSM.ViewStates
                        .Add(New RadGridViewViewState(VM.StorageKey, radgrdListPosition.Name, VM.Settings))
                    End With
                End If
            End If

            Return _VSM
        End Get
    End Property

#End Region

#Region "Private Methods - Event Handlers"

    ''' <summary>
    ''' In search-as-you-type mode no explicit apply happens here. Otherwise the cleared term is
    ''' applied immediately, and the box gets focus back for new input.
    ''' </summary>
    Private Sub Evt_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnSuchbegriffLöschen.Click
        VM.SearchTerm = String.Empty
        If Not VM.SearchAsYouType Then
            VM.ApplySearchTerm()

        End If
        txtSuchbegriff.Focus()
    End Sub

    ''' <summary>
    ''' Loaded can fire more than once in WPF. The Contains checks keep a repeated load from adding
    ''' the same column or sort descriptor twice.
    ''' </summary>
    Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The flag is set before ApplySearchTerm runs further down, so the view model already
        ' knows the view is loaded.
        VM.IsViewLoaded = True

        ' Die Spalten dynamisch zum RadGridView hinzufügen
        VM.Columns.ForEach(Sub(c As GridViewDataColumn)
                               If Not radgrdListPosition.Columns.Contains(c) Then radgrdListPosition.Columns.Add(c)
                           End Sub)

        ' Die aktuellen Sortierungen im VM setzen die SortDescriptor der Datenquelle
        VM.ColumnSortDescriptors.ForEach(Sub(csd As ColumnSortDescriptor)
                                             If Not radgrdListPosition.SortDescriptors.Contains(csd) Then radgrdListPosition.SortDescriptors.Add(csd)
                                         End Sub)

        ' Die Suchwörter in den Spalten markieren
        VM.ApplySearchTerm()

        ' Prio 1
        ' Focus auf das Suchfeld damit gleich darin getippt werden kann
        txtSuchbegriff.Focus()

        ' Prio 2
        ' Alles im Suchfeld vor erstem Tipp markieren um ein Überschreiben zu ermöglichen
        txtSuchbegriff.SelectAll()
    End Sub

    ''' <summary>
    ''' Handled in the preview phase and marked Handled, so the grid itself never processes Escape.
    ''' </summary>
    Private Sub Evt_radgrdListPosition_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles radgrdListPosition.PreviewKeyDown
        Select Case e.Key

            Case Key.Escape
                ' Focus auf das Suchfeld damit gleich darin weitergetippt werden kann
                txtSuchbegriff.Focus()
                e.Handled = True

        End Select
    End Sub

    Private Sub Evt_radgrdListPosition_RowActivated(sender As Object, e As RowEventArgs) Handles radgrdListPosition.RowActivated
        VM.RaiseSelectionRequested()
    End Sub

    ''' <summary>
    ''' Added items are copied before removed items are taken out. Either collection may be Nothing
    ''' and is then skipped.
    ''' </summary>
    Private Sub Evt_radgrdListPosition_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdListPosition.SelectionChanged
        If Not IsNothing(e.AddedItems) Then
            e.AddedItems.ToList.ForEach(Sub(itm)
                                            VM.SelectedItems.Add(itm)
                                        End Sub)

        End If

        If Not IsNothing(e.RemovedItems) Then
            e.RemovedItems.ToList.ForEach(Sub(itm)
                                              VM.SelectedItems.Remove(itm)
                                          End Sub)
        End If

    End Sub

    ''' <summary>
    ''' The property is registered on FindListUserControl, so d is always an instance of it and the
    ''' cast holds.
    ''' </summary>
    Private Shared Sub Evt_RowStyleSelector_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim fluc As FindListUserControl = CType(d, FindListUserControl)
        fluc.radgrdListPosition.RowStyleSelector = e.NewValue
    End Sub

    Private Sub Evt_txtSuchbegriff_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtSuchbegriff.PreviewKeyDown
        logr.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0}", e.Key.ToString), TraceEventType.Verbose)

        Select Case e.Key

            Case Key.Return
                If VM.SearchAsYouType Then
                    ' Queued on the dispatcher so the focus change runs after this key event
                    ' finishes. If Focus returns False, the failure is only logged.
                    Dispatcher.BeginInvoke(Sub()
                                               If Not radgrdListPosition.Focus Then
                                                   logr.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", e.Key.ToString), TraceEventType.Warning)
                                               End If

                                           End Sub)
                Else

                    ' A Nothing term is replaced with an empty string before it is applied.
                    If IsNothing(VM.SearchTerm) Then
                        VM.SearchTerm = String.Empty
                    End If

                    VM.ApplySearchTerm()
                End If

                ' Marking Return handled stops the text box from acting on it further.
                e.Handled = True

            Case Key.Down
                ' Down uses the same deferred focus move as Return in search-as-you-type mode,
                ' whatever the mode is.
                Dispatcher.BeginInvoke(Sub()
                                           If Not radgrdListPosition.Focus Then
                                               logr.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", e.Key.ToString), TraceEventType.Warning)
                                           End If

                                       End Sub)

                e.Handled = True
        End Select

    End Sub

#End Region

#Region "Constructors"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Seeds the dependency property with the selector the grid received from
        ' InitializeComponent. The property then reflects the grid's value until a consumer sets
        ' its own.
        RowStyleSelector = radgrdListPosition.RowStyleSelector
    End Sub

#End Region

End Class
End Namespace
