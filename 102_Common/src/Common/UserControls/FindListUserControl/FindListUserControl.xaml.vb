' Code-behind for a grid-based find list with a search box, driven by a
' FindListUserControlViewModel set as DataContext. When the control loads, it copies the view
' model's columns and sort descriptors into the grid and applies the current search term. Keyboard
' handling moves focus between the search box and the grid. Activating a row raises the view
' model's SelectionRequested event, which the FindList dialog handles to close with the selection.
' The RowStyleSelector dependency property is forwarded to the inner grid through its change
' callback.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports System.Windows.Input
Imports Common.Interfaces
Imports Common.Classes.ViewStateManager

Namespace Common.UserControls.FindListUserControl

  ''' <summary>
  ''' A user control representing a find list.
  ''' </summary>
  Partial Public Class FindListUserControl

    Implements Common.Interfaces.IViewStateManagerClient

#Region "Dependency Properties"

    Public Shared ReadOnly RowStyleSelectorProperty As DependencyProperty = DependencyProperty.Register("RowStyleSelector", GetType(Windows.Controls.StyleSelector), GetType(FindListUserControl), New PropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf Evt_RowStyleSelector_DependencyPropertyChanged)))
    ''' <summary>
    ''' Gets or sets the row style selector.
    ''' </summary>
    ''' <value>
    ''' The row style selector.
    ''' </value>
    Public Property RowStyleSelector As Windows.Controls.StyleSelector
      Get
        Return CType(GetValue(RowStyleSelectorProperty), StyleSelector)
      End Get
      Set(value As Windows.Controls.StyleSelector)
        SetValue(RowStyleSelectorProperty, value)
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Gets the data context as view model.
    ''' </summary>
    Public ReadOnly Property VM As FindListUserControlViewModel
      Get
        ' DirectCast throws if DataContext holds another type. The handlers below assume a
        ' FindListUserControlViewModel is set before they run.
        Return DirectCast(Me.DataContext, FindListUserControlViewModel)
      End Get
    End Property

#Region "Private Methods"

    Private Sub Evt_btnSuchbegriffLöschen_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnSuchbegriffLöschen.Click
      Me.VM.SearchTerm = String.Empty
      ' The search is applied explicitly only when search-as-you-type is off. Focus then returns
      ' to the search box.
      If Not Me.VM.SearchAsYouType Then
        Me.VM.ApplySearchTerm()
      End If
      Me.txtSuchbegriff.Focus()
    End Sub

    Private Sub Evt_FindList_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
      Me.VM.IsViewLoaded = True
      '-- add columns/sort descriptors from view model to grid
      Me.VM.Columns.ForEach(Sub(c) If Not Me.radgrdListPosition.Columns.Contains(c) Then Me.radgrdListPosition.Columns.Add(c))
      Me.VM.ColumnSortDescriptors.ForEach(Sub(csd) If Not Me.radgrdListPosition.SortDescriptors.Contains(csd) Then Me.radgrdListPosition.SortDescriptors.Add(csd))
      ' Applying the term at load makes a search term preset by the caller filter the list
      ' immediately.
      Me.VM.ApplySearchTerm()
      Me.txtSuchbegriff.Focus()
      Me.txtSuchbegriff.SelectAll()
    End Sub

    Private Sub Evt_radgrdListPosition_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles radgrdListPosition.PreviewKeyDown
      Select Case e.Key
        ' Escape inside the grid returns focus to the search box. Handled stops the grid from
        ' processing the key further.
        Case Key.Escape
          Me.txtSuchbegriff.Focus()
          e.Handled = True
      End Select
    End Sub

    Private Sub Evt_radgrdListPosition_RowActivated(sender As Object, e As Telerik.Windows.Controls.GridView.RowEventArgs) Handles radgrdListPosition.RowActivated
      ' Row activation (for example a double-click or Enter on a row) asks the host to take the
      ' current selection.
      Me.VM.RaiseSelectionRequested()
    End Sub

    Private Shared Sub Evt_RowStyleSelector_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
      Dim ctrl = DirectCast(d, FindListUserControl)
      ' Pushes every new value of the dependency property down to the inner grid, which is the
      ' grid that actually uses it.
      ctrl.radgrdListPosition.RowStyleSelector = DirectCast(e.NewValue, StyleSelector)
    End Sub

    Private Sub Evt_txtSuchbegriff_PreviewKeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles txtSuchbegriff.PreviewKeyDown
      Select Case e.Key
        Case Key.Enter
          ' With search-as-you-type the list is already filtered, so Enter only moves focus to the
          ' grid. Otherwise a Nothing term is replaced by an empty string before the search is
          ' applied.
          If Me.VM.SearchAsYouType Then
            '-- as the user types the list filters automatically and the focus can be set to the list
            Me.radgrdListPosition.Focus()
          Else
            '-- apply the search term
            If IsNothing(Me.VM.SearchTerm) Then Me.VM.SearchTerm = String.Empty
            Me.VM.ApplySearchTerm()
          End If
          e.Handled = True

        ' Down arrow moves focus from the search box into the grid.
        Case Key.Down
          '-- the focus can be set to the list
          Me.radgrdListPosition.Focus()
          e.Handled = True
      End Select
    End Sub

#End Region

#Region "Public Constructors"

    Public Sub New()
      '-- initialize
      Me.InitializeComponent()

      '-- sync row style selector
      Me.RowStyleSelector = Me.radgrdListPosition.RowStyleSelector

    End Sub

#End Region

#Region "Implementation of IViewStateManagerClient"

    Private _VSM As ViewStateManager

    ''' <summary>
    ''' Gets the view state manager (VSM).
    ''' </summary>
    Private ReadOnly Property VSM As ViewStateManager Implements IViewStateManagerClient.VSM
      Get
        ' Created lazily and reused. The grid's state is stored under the view model's storage key
        ' and the grid's name; an empty key leaves the manager with no view states.
        If IsNothing(Me._VSM) Then
          Me._VSM = New ViewStateManager()
          '-- assign storage key
          If Not String.IsNullOrEmpty(Me.VM.StorageKey) Then
            Me._VSM.ViewStates.Add(New RadGridViewViewState(Me.VM.StorageKey, Me.radgrdListPosition.Name, Me.VM.Settings))
          End If
        End If
        Return Me._VSM
      End Get
    End Property

#End Region


  End Class

End Namespace
