' Provides a search list: a search text box above a Telerik RadGridView, with columns, sort
' descriptors, selection and search term held by the view model taken from DataContext. FieldInfo
' is a separate column-description object whose setters raise change notification only when a
' value really changes. On Loaded the control copies the view model's columns and sort descriptors
' into the grid without duplicates, applies the search term and focuses the text box. Key handlers
' move focus between the text box and the grid, grid selection changes are mirrored into
' VM.SelectedItems, and a ViewStateManager is created on first use and keyed by VM.StorageKey.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.Data
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces


Namespace Common.VB.UserControls.FindListUserControl

  ''' <summary>
  ''' Every property follows one pattern: compare the new value with the backing field and call
  ''' OnPropertyChanged with the matching name constant only on a difference, so assigning the same
  ''' value twice raises one notification at most.
  ''' </summary>
  Public Class FieldInfo
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' These strings are what OnPropertyChanged receives, so each must match its property's name
    ''' exactly for bindings and listeners to react.
    ''' </summary>
    Public Const DataFormatStringPropertyName As String = "DataFormatString"
    Public Const FieldNamePropertyName As String = "FieldName"
    Public Const HeaderPropertyName As String = "Header"
    Public Const IsFilterablePropertyName As String = "IsFilterable"
    Public Const IsFilterActivePropertyName As String = "IsFilterActive"
    Public Const IsReadOnlyPropertyName As String = "IsReadOnly"
    Public Const IsSortablePropertyName As String = "IsSortable"
    Public Const IsVisiblePropertyName As String = "IsVisible"
    Public Const MaxWidthPropertyName As String = "MaxWidth"
    Public Const SortDirectionPropertyName As String = "SortDirection"
    Public Const SortOrderPropertyName As String = "SortOrder"
    Public Const TextAlignmentPropertyName As String = "TextAlignment"
    Public Const WidthPropertyName As String = "Width"

    Private _DataFormatString As String = ""
    Public Property DataFormatString() As String
      Get
        Return _DataFormatString
      End Get
      Set(ByVal value As String)
        ' Nothing is turned into an empty string, so the getter never returns Nothing and
        ' assigning Nothing while the value is already empty raises no notification.
        If value Is Nothing Then value = ""
        ' String.Equals with two strings compares ordinally, so a change of letter case alone
        ' counts as a change and is announced.
        If Not String.Equals(value, _DataFormatString) Then
          _DataFormatString = value
          OnPropertyChanged(DataFormatStringPropertyName)
        End If
      End Set
    End Property

    Private _FieldName As String = ""
    Public Property FieldName() As String
      Get
        Return _FieldName
      End Get
      Set(ByVal value As String)
        If value Is Nothing Then value = ""
        If Not String.Equals(value, _FieldName) Then
          _FieldName = value
          OnPropertyChanged(FieldNamePropertyName)
        End If
      End Set
    End Property

    Private _Header As String = ""
    Public Property Header() As String
      Get
        Return _Header
      End Get
      Set(ByVal value As String)
        If value Is Nothing Then value = ""
        If Not String.Equals(value, _Header) Then
          _Header = value
          OnPropertyChanged(HeaderPropertyName)
        End If
      End Set
    End Property

    Private _IsFilterable As Boolean = False
    Public Property IsFilterable() As Boolean
      Get
        Return _IsFilterable
      End Get
      Set(ByVal value As Boolean)
        If Not value = _IsFilterable Then
          _IsFilterable = value
          OnPropertyChanged(IsFilterablePropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Unlike the other flags this one starts True, so a new FieldInfo reports an active filter
    ''' until it is switched off.
    ''' </summary>
    Private _IsFilterActive As Boolean = True
    Public Property IsFilterActive() As Boolean
      Get
        Return _IsFilterActive
      End Get
      Set(ByVal value As Boolean)
        If Not value = _IsFilterActive Then
          _IsFilterActive = value
          OnPropertyChanged(IsFilterActivePropertyName)
        End If
      End Set
    End Property

    Private _IsReadOnly As Boolean = False
    Public Property IsReadOnly() As Boolean
      Get
        Return _IsReadOnly
      End Get
      Set(ByVal value As Boolean)
        If Not value = _IsReadOnly Then
          _IsReadOnly = value
          OnPropertyChanged(IsReadOnlyPropertyName)
        End If
      End Set
    End Property

    Private _IsSortable As Boolean = False
    Public Property IsSortable() As Boolean
      Get
        Return _IsSortable
      End Get
      Set(ByVal value As Boolean)
        If Not value = _IsSortable Then
          _IsSortable = value
          OnPropertyChanged(IsSortablePropertyName)
        End If
      End Set
    End Property

    Private _IsVisible As Boolean = False
    Public Property IsVisible() As Boolean
      Get
        Return _IsVisible
      End Get
      Set(ByVal value As Boolean)
        If Not value = _IsVisible Then
          _IsVisible = value
          OnPropertyChanged(IsVisiblePropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' PositiveInfinity is WPF's usual value for no upper width limit.
    ''' </summary>
    Private _MaxWidth As Double = Double.PositiveInfinity
    Public Property MaxWidth() As Double
      Get
        Return _MaxWidth
      End Get
      Set(ByVal value As Double)
        If Not value = _MaxWidth Then
          _MaxWidth = value
          OnPropertyChanged(MaxWidthPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Nothing is the starting value; Nullable.Equals treats two Nothing values as equal and
    ''' Nothing versus a direction as different, so clearing a set direction raises exactly one
    ''' notification.
    ''' </summary>
    Private _SortDirection As Nullable(Of ListSortDirection) = Nothing
    Public Property SortDirection() As Nullable(Of ListSortDirection)
      Get
        Return _SortDirection
      End Get
      Set(ByVal value As Nullable(Of ListSortDirection))
        If Not Nullable.Equals(value, _SortDirection) Then
          _SortDirection = value
          OnPropertyChanged(SortDirectionPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Starts at -1; any integer is accepted and compared directly.
    ''' </summary>
    Private _SortOrder As Integer = -1
    Public Property SortOrder() As Integer
      Get
        Return _SortOrder
      End Get
      Set(ByVal value As Integer)
        If Not value = _SortOrder Then
          _SortOrder = value
          OnPropertyChanged(SortOrderPropertyName)
        End If
      End Set
    End Property

    Private _TextAlignment As System.Windows.TextAlignment = System.Windows.TextAlignment.Left
    Public Property TextAlignment() As System.Windows.TextAlignment
      Get
        Return _TextAlignment
      End Get
      Set(ByVal value As System.Windows.TextAlignment)
        If Not value = _TextAlignment Then
          _TextAlignment = value
          OnPropertyChanged(TextAlignmentPropertyName)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Starts as the structure's default value; the comparison in the setter uses GridViewLength's
    ''' own = operator.
    ''' </summary>
    Private _Width As Telerik.Windows.Controls.GridViewLength
    Public Property Width() As Telerik.Windows.Controls.GridViewLength
      Get
        Return _Width
      End Get
      Set(ByVal value As Telerik.Windows.Controls.GridViewLength)
        If Not value = _Width Then
          _Width = value
          OnPropertyChanged(WidthPropertyName)
        End If
      End Set
    End Property

  End Class


  Partial Public Class FindListUserControl
    Implements IViewStateManagerClient

#Region "Private Fields"

    ''' <summary>
    ''' Created on the first read of VSM and then reused for the control's lifetime.
    ''' </summary>
    Private _VSM As ViewStateManager

#End Region

#Region "Dependency Properties"

    ''' <summary>
    ''' Default is Nothing; the change callback forwards each new value to the inner grid, so a
    ''' selector set on this control reaches radgrdListPosition.
    ''' </summary>
    Public Shared ReadOnly RowStyleSelectorProperty As DependencyProperty = DependencyProperty.Register(
        "RowStyleSelector",
        GetType(StyleSelector),
        GetType(FindListUserControl),
        New PropertyMetadata(Nothing, AddressOf Evt_RowStyleSelector_DependencyPropertyChanged))

#End Region

#Region "Public Events"

#End Region

#Region "Public Properties"

    Public Property RowStyleSelector As StyleSelector
      Get
        Return GetValue(RowStyleSelectorProperty)
      End Get
      Set(ByVal value As StyleSelector)
        SetValue(RowStyleSelectorProperty, value)
      End Set
    End Property

    ''' <summary>
    ''' DataContext is returned as the view model without a check, so every handler below needs
    ''' DataContext to be a FindListUserControlViewModel before it runs.
    ''' </summary>
    Public ReadOnly Property VM As FindListUserControlViewModel
      Get
        Return Me.DataContext
      End Get
    End Property

#End Region

#Region "Interface Implementation"

    ' IViewStateManagerClient
    Private ReadOnly Property VSM() As ViewStateManager Implements Interfaces.IViewStateManagerClient.VSM
      Get
        ' VM.StorageKey and VM.Settings are read only at this first access; a StorageKey set
        ' afterwards is not picked up by the cached manager.
        If IsNothing(_VSM) Then
          _VSM = New ViewStateManager
          ' Without a storage key the manager holds no view states, so nothing is registered for
          ' the grid.
          If Not String.IsNullOrEmpty(VM.StorageKey) Then
            _VSM.ViewStates.Add(New RadGridViewViewState(VM.StorageKey, radgrdListPosition.Name, VM.Settings))
          End If
        End If
        Return _VSM
      End Get
    End Property

#End Region

#Region "Public Methods"

#End Region

#Region "Event Handling"

    Private Sub Evt_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnSuchbegriffLöschen.Click
      VM.SearchTerm = String.Empty
      ' ApplySearchTerm is called explicitly only when SearchAsYouType is False; with it True,
      ' only the property is cleared here.
      If VM.SearchAsYouType = False Then VM.ApplySearchTerm()
      ' Focus goes back to the text box so a new term can be typed at once.
      txtSuchbegriff.Focus()
    End Sub

    Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
      VM.IsViewLoaded = True
      ' WPF raises Loaded again whenever the control re-enters the visual tree, so the Contains
      ' checks keep columns from being added twice.
      Me.VM.Columns.ForEach(Sub(c)
                              If Not Me.radgrdListPosition.Columns.Contains(c) Then Me.radgrdListPosition.Columns.Add(c)
                            End Sub)
      ' Sort descriptors are copied after the columns, with the same duplicate check.
      Me.VM.ColumnSortDescriptors.ForEach(Sub(csd)
                                            If Not Me.radgrdListPosition.SortDescriptors.Contains(csd) Then Me.radgrdListPosition.SortDescriptors.Add(csd)
                                          End Sub)
      ' The term is applied once columns and sorting are in place; selecting all text afterwards
      ' lets the next keystroke replace the old term.
      VM.ApplySearchTerm()
      txtSuchbegriff.Focus()
      txtSuchbegriff.SelectAll()
    End Sub

    ''' <summary>
    ''' As a tunnelling event this runs before the grid handles Escape; marking it handled keeps the
    ''' grid from acting on the key while focus returns to the search box.
    ''' </summary>
    Private Sub Evt_radgrdListPosition_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles radgrdListPosition.PreviewKeyDown
      Select Case e.Key
        Case Key.Escape
          txtSuchbegriff.Focus()
          e.Handled = True
      End Select
    End Sub

    ''' <summary>
    ''' The event args are not passed on; only the request itself reaches the view model.
    ''' </summary>
    Private Sub Evt_radgrdListPosition_RowActivated(sender As Object, e As RowEventArgs) Handles radgrdListPosition.RowActivated
      VM.RaiseSelectionRequested()
    End Sub

    Private Sub Evt_radgrdListPosition_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles radgrdListPosition.SelectionChanged
      ' The grid's selection is mirrored step by step: added items first, then removed ones.
      ' Example: moving a single selection from A to B gives AddedItems {B} and RemovedItems {A},
      ' so SelectedItems goes {A}, then {A, B}, then {B}.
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
    ''' Shared callback required by the property metadata; d is the control whose property changed,
    ''' and the new value goes to its grid unchanged.
    ''' </summary>
    Private Shared Sub Evt_RowStyleSelector_DependencyPropertyChanged(d As System.Windows.DependencyObject, e As System.Windows.DependencyPropertyChangedEventArgs)
      CType(d, FindListUserControl).radgrdListPosition.RowStyleSelector = e.NewValue
    End Sub

    Private Sub Evt_txtSuchbegriff_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles txtSuchbegriff.PreviewKeyDown
      ' Every key reaching the search box is logged at Verbose level before any handling.
      Common.VB.Classes.Logging.Logger.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0}", e.Key.ToString), TraceEventType.Verbose, "")
      Select Case e.Key
        Case Key.Enter
          ' With SearchAsYouType on, Enter only moves focus to the grid; otherwise a Nothing term
          ' is made empty and then applied.
          If VM.SearchAsYouType Then
            ' BeginInvoke defers the focus change until after the current key event has been
            ' processed; a failed Focus call is logged as a warning rather than raised.
            Me.Dispatcher.BeginInvoke(Sub()
                                        If Not Me.radgrdListPosition.Focus Then
                                          Common.VB.Classes.Logging.Logger.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", e.Key.ToString), TraceEventType.Warning, "")
                                        End If
                                      End Sub)
          Else
            If IsNothing(VM.SearchTerm) Then VM.SearchTerm = String.Empty
            VM.ApplySearchTerm()
          End If
          ' Marking Enter handled keeps the text box from processing the key itself.
          e.Handled = True
        ' Down arrow moves to the grid in either search mode, deferred and logged on failure the
        ' same way.
        Case Key.Down
          Me.Dispatcher.BeginInvoke(Sub()
                                      If Not Me.radgrdListPosition.Focus Then
                                        Common.VB.Classes.Logging.Logger.WriteEntry(String.Format("FindListUserControl.Evt_txtSuchbegriff_PreviewKeyDown, Taste: {0} --> Focus auf radgrdListPosition setzen fehlgeschlagen!", e.Key.ToString), TraceEventType.Warning, "")
                                      End If
                                    End Sub)
          e.Handled = True
      End Select
    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' InitializeComponent must run first so radgrdListPosition exists. Copying the grid's XAML
    ''' value into the dependency property makes the change callback write that same value back, so
    ''' a selector set on the grid in XAML is kept instead of being replaced by Nothing.
    ''' </summary>
    Public Sub New()

      ' Dieser Aufruf ist für den Designer erforderlich.
      InitializeComponent()

      ' Initialize Dependency Properties
      Me.RowStyleSelector = radgrdListPosition.RowStyleSelector

    End Sub

#End Region

#Region "Destructor"

#End Region

#Region "Private Methods"

#End Region

  End Class


End Namespace
