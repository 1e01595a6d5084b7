' A WPF search-list control that runs a Telerik grid from the view model held in its DataContext.
' On load it copies the view model's columns and sort descriptors into radgrdListPosition, applies
' the search term and focuses txtSuchbegriff. Key handlers move focus between the text box and the
' grid, and grid selection changes are mirrored into VM.SelectedItems. VSM is built lazily and,
' when a storage key exists, registers a grid view state. A FindListUserControlViewModel must be
' the DataContext before Loaded or any handler runs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces
Imports Telerik.Windows.Controls

Namespace Common.VB.UserControls.FindListUserControl
''' <summary>
''' FindList UserControl MainView
''' </summary>
Partial Public Class FindListUserControl
  Implements IViewStateManagerClient

#Region "ViewStateManager"
  Private _VSM As ViewStateManager.ViewStateManager
  Private ReadOnly Property VSM As ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
    Get
      ' The manager is created once and then reused, so a StorageKey set after the first read is
      ' never registered.
      If Not IsNothing(_VSM) Then
        Return _VSM

      Else
        _VSM = New ViewStateManager.ViewStateManager()

        ' With a Nothing or empty key, no view state is added and the manager stays empty.
        If Not String.IsNullOrEmpty(VM.StorageKey) Then
          _VSM.ViewStates.Add(New ViewStateManager.RadGridViewViewState(VM.StorageKey, radgrdListPosition.Name, VM.Settings))
        End If

        Return _VSM

      End If
    End Get
  End Property
#End Region

#Region "RowStyleSelector"
  ''' <summary>
  ''' The change callback pushes each new value straight into the grid, so setting this property
  ''' restyles the grid's rows.
  ''' </summary>
  Public Shared ReadOnly RowStyleSelectorProperty As DependencyProperty =
    DependencyProperty.Register("RowStyleSelector", GetType(StyleSelector), GetType(FindListUserControl), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf Evt_RowStyleSelector_DependencyPropertyChanged)))
  Public Property RowStyleSelector() As StyleSelector
    Get
      Return GetValue(RowStyleSelectorProperty)
    End Get
    Set(ByVal value As StyleSelector)
      SetValue(RowStyleSelectorProperty, value)
    End Set
  End Property

#End Region

#Region "ViewModel"
  Public ReadOnly Property VM() As FindListUserControlViewModel
    Get
      ' This is an implicit cast, so a DataContext of any other type throws on access, and a
      ' missing one makes every VM call fail.
      Return DataContext
    End Get
  End Property
#End Region

#Region "Events"
  Private Sub Evt_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnSuchbegriffLöschen.Click
    VM.SearchTerm = String.Empty
    ' The search is applied here only when search-as-you-type is off. Otherwise, clearing the term
    ' is left to the view model.
    If Not VM.SearchAsYouType Then VM.ApplySearchTerm()
    txtSuchbegriff.Focus()
  End Sub
  Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    VM.IsViewLoaded = True

    ' Loaded can fire more than once, so the Contains checks stop columns and sort descriptors
    ' from being added twice.
    VM.Columns.ForEach(Sub(c)
                         If Not radgrdListPosition.Columns.Contains(c) Then radgrdListPosition.Columns.Add(c)
                       End Sub)

    VM.ColumnSortDescriptors.ForEach(Sub(csd)
                                       If Not radgrdListPosition.SortDescriptors.Contains(csd) Then radgrdListPosition.SortDescriptors.Add(csd)
                                     End Sub)

    VM.ApplySearchTerm()

    txtSuchbegriff.Focus()
    txtSuchbegriff.SelectAll()
  End Sub
  Private Sub Evt_radgrdListPosition_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles radgrdListPosition.PreviewKeyDown
    Select Case e.Key
      ' Escape sends focus back to the search box and is consumed so the grid does not act on it.
      Case Key.Escape
        txtSuchbegriff.Focus()
        e.Handled = True
    End Select
  End Sub
  Private Sub Evt_radgrdListPosition_RowActivated(sender As Object, e As Telerik.Windows.Controls.GridView.RowEventArgs) Handles radgrdListPosition.RowActivated
    VM.RaiseSelectionRequested()
  End Sub
  Private Sub Evt_radgrdListPosition_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdListPosition.SelectionChanged
    ' Only the added and removed items are applied, so VM.SelectedItems matches the grid only if
    ' both start from the same selection.
    If Not IsNothing(e.AddedItems) Then
      e.AddedItems.ToList().ForEach(Sub(itm)
                                      VM.SelectedItems.Add(itm)
                                    End Sub)
    End If

    If Not IsNothing(e.RemovedItems) Then
      e.RemovedItems.ToList().ForEach(Sub(itm)
                                        VM.SelectedItems.Remove(itm)
                                      End Sub)
    End If
  End Sub
  Private Shared Sub Evt_RowStyleSelector_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
    ' This assigns NewValue to the grid's own selector, keeping the grid in step with this
    ' property.
    CType(d, FindListUserControl).radgrdListPosition.RowStyleSelector = e.NewValue
  End Sub
  Private Sub Evt_txtSuchbegriff_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtSuchbegriff.PreviewKeyDown
    Logger.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0}", e.Key.ToString()),
                      Diagnostics.TraceEventType.Verbose, "")

    Select Case e.Key
      Case Key.Enter
        If VM.SearchAsYouType Then
          ' BeginInvoke defers the focus change until the current key event has finished. If the
          ' grid refuses focus, a warning is logged.
          Dispatcher.BeginInvoke(Sub()
                                   If Not radgrdListPosition.Focus() Then Logger.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", e.Key.ToString()), Diagnostics.TraceEventType.Warning, "")
                                 End Sub)
        Else
          ' A Nothing term becomes an empty string before the search is applied.
          If IsNothing(VM.SearchTerm) Then VM.SearchTerm = String.Empty
          VM.ApplySearchTerm()
        End If
        ' Marking Enter as handled keeps the text box from processing it.
        e.Handled = True

      Case Key.Down

        Dispatcher.BeginInvoke(Sub()
                                 If Not radgrdListPosition.Focus() Then Logger.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", e.Key.ToString()), Diagnostics.TraceEventType.Warning, "")
                               End Sub)
        e.Handled = True

    End Select
  End Sub
#End Region

  Public Sub New()
    InitializeComponent()
    ' The selector set on the grid in XAML is copied into the dependency property. The change
    ' callback then writes that same value back to the grid.
    RowStyleSelector = radgrdListPosition.RowStyleSelector
  End Sub

End Class
End Namespace
