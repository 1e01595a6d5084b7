' Backs a searchable, sortable and groupable list. A list of FieldInfo descriptions is turned into
' grid columns and sort descriptors, and the Items list is wrapped in a lazily built
' QueryableCollectionView that carries a single text-search filter. A search term in SearchTerm is
' applied either by calling ApplySearchTerm or, with SearchAsYouType on, 500 ms after its last
' change through a restarted DispatcherTimer. The filter descriptor only comes into being once
' IsViewLoaded is true and Items is set, so no term takes effect before that. Replacing Items
' discards the view, the filter and the selection, which are rebuilt on the next access.
' SearchAsYouType and HighlightingEnabled are read from and written to ISettings under a key
' derived from the constructor argument.
Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data


Namespace Common.VB.UserControls.FindListUserControl

    Public Class FindListUserControlViewModel
        Inherits PropertyChangedBase
        Implements IFindListViewModel

#Region "Member"

        ''' <summary>
        ''' Debounce timer for search-as-you-type; its Tick is wired through WithEvents and Handles,
        ''' and SearchTerm restarts it on every change.
        ''' </summary>
        Private WithEvents _ApplySearchTermTimer As New DispatcherTimer
        Private _CanUserSelect As Boolean = True
        Private _Columns As List(Of GridViewDataColumn)
        Private _ColumnSortDescriptors As List(Of ColumnSortDescriptor)
        Private _DisplayGrouping As Boolean = True
        Private _DisplayHighlighting As Boolean = True
        Private _DisplaySearchAsYouType As Boolean = True
        Private _DisplaySearchTerm As Boolean = True
        Private _ExtraSettingsVM As Object = Nothing
        Private _FieldInfos As List(Of FieldInfo)
        Private _HighlightColor As Color = Colors.Red
        Private _HighlightFontWeight As FontWeight = FontWeights.Bold
        Private _HighlightingEnabled As Boolean = False
        Private _IsFilterEnabled As Boolean = True
        Private _IsGroupingEnabled As Boolean = False
        Private _IsViewLoaded As Boolean = False
        Private _Items As IList
        ''' <summary>
        ''' Built on demand from _Items by the ItemsQCV getter and reset to Nothing whenever Items
        ''' is replaced.
        ''' </summary>
        Private _ItemsQCV As QueryableCollectionView
        Private _SearchAsYouType As Boolean = False
        Private _SearchTerm As String = Nothing
        Private _SelectedItem As Object
        Private _SelectedItems As ObservableCollection(Of Object)
        Private _SelectionMode As System.Windows.Controls.SelectionMode = System.Windows.Controls.SelectionMode.Single
        Private _Settings As ISettings
        Private _StorageKey As String
        ''' <summary>
        ''' The one text filter placed on ItemsQCV; Nothing until the view is loaded and items
        ''' exist, and reset together with _ItemsQCV.
        ''' </summary>
        Private _TextSearchFilterDescriptor As TextSearchFilterDescriptor
        Private _Title As String = ""

#End Region 'Member

#Region "Construction"

        Public Sub New(pSettings As ISettings, pstrStorageKey As String)
            ' 500 ms is the quiet period after the last keystroke before a search-as-you-type term
            ' is applied.
            _ApplySearchTermTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)

            _Settings = pSettings
            ' Example: "Customers" becomes "Customers_FindList"; a null or empty key leaves
            ' StorageKey empty.
            If Not (String.IsNullOrEmpty(pstrStorageKey)) Then
                _StorageKey = pstrStorageKey & "_FindList"
            Else
                _StorageKey = String.Empty
            End If
        End Sub

#End Region 'Construction

#Region "Events"
        '''<summary>
        '''    Event definition.
        '''</summary>
        Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

#End Region 'Events

#Region "Properties"

        Public ReadOnly Property ActiveColumns As IEnumerable(Of GridViewDataColumn)
            Get
                ' Each column's DataContext is the FieldInfo it was built from in CreateColumns,
                ' so the cast holds for columns made there; this is a deferred query, evaluated
                ' each time it is enumerated.
                Return Columns.Where(Function(c) DirectCast(c.DataContext, FieldInfo).IsFilterActive)
            End Get
        End Property

        Public Property CanUserSelect As Boolean
            Get
                Return _CanUserSelect
            End Get
            Set(value As Boolean)
                If value = _CanUserSelect Then Exit Property
                _CanUserSelect = value
                OnPropertyChanged(CanUserSelectPropertyName)
            End Set
        End Property

        Public Const CanUserSelectPropertyName = "CanUserSelect"

        Public ReadOnly Property Columns As List(Of GridViewDataColumn)
            Get
                If IsNothing(_Columns) Then
                    _Columns = New List(Of GridViewDataColumn)
                End If
                Return _Columns
            End Get
        End Property

        Public Const ColumnsPropertyName = "Columns"
        Public Const ActiveColumnsPropertyName = "ActiveColumns"

        Public ReadOnly Property ColumnSortDescriptors As List(Of ColumnSortDescriptor)
            Get
                If IsNothing(_ColumnSortDescriptors) Then
                    _ColumnSortDescriptors = New List(Of ColumnSortDescriptor)
                End If
                Return _ColumnSortDescriptors
            End Get
        End Property

        Public Const ColumnSortDescriptorsPropertyName = "ColumnSortDescriptors"

        ''' <summary>
        '''     Sets and gets the DisplayGrouping property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property DisplayGrouping As Boolean
            Get
                Return _DisplayGrouping
            End Get
            Set(value As Boolean)
                If value = _DisplayGrouping Then Exit Property
                _DisplayGrouping = value
                OnPropertyChanged(DisplayGroupingPropertyName)
                ' ShowGroupPanel is derived from this flag, so its listeners are told as well.
                OnPropertyChanged(ShowGroupPanelPropertyName)
            End Set
        End Property

        Public Const DisplayGroupingPropertyName = "DisplayGrouping"

        ''' <summary>
        '''     Sets and gets the DisplayHighlighting property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property DisplayHighlighting As Boolean
            Get
                Return _DisplayHighlighting
            End Get
            Set(value As Boolean)
                If value = _DisplayHighlighting Then Exit Property
                _DisplayHighlighting = value
                OnPropertyChanged(DisplayHighlightingPropertyName)
            End Set
        End Property

        Public Const DisplayHighlightingPropertyName = "DisplayHighlighting"

        ''' <summary>
        '''     Sets and gets the DisplaySearchAsYouType property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property DisplaySearchAsYouType As Boolean
            Get
                Return _DisplaySearchAsYouType
            End Get
            Set(value As Boolean)
                If value = _DisplaySearchAsYouType Then Exit Property
                _DisplaySearchAsYouType = value
                OnPropertyChanged(DisplaySearchAsYouTypePropertyName)
            End Set
        End Property

        Public Const DisplaySearchAsYouTypePropertyName = "DisplaySearchAsYouType"

        ''' <summary>
        '''     Sets and gets the DisplaySearchTerm property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property DisplaySearchTerm As Boolean
            Get
                Return _DisplaySearchTerm
            End Get
            Set(value As Boolean)
                If value = _DisplaySearchTerm Then Exit Property
                _DisplaySearchTerm = value
                OnPropertyChanged(DisplaySearchTermPropertyName)
            End Set
        End Property

        Public Const DisplaySearchTermPropertyName = "DisplaySearchTerm"

        ''' <summary>
        '''     Sets and gets the ExtraSettingsVM property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property ExtraSettingsVM As Object
            Get
                Return _ExtraSettingsVM
            End Get
            Set(value As Object)
                ' No equality check: every assignment raises both notifications, including
                ' HasExtraSettings, which is derived from this value.
                _ExtraSettingsVM = value
                OnPropertyChanged(ExtraSettingsVMPropertyName)
                OnPropertyChanged(HasExtraSettingsPropertyName)
            End Set
        End Property

        Public Const ExtraSettingsVMPropertyName = "ExtraSettingsVM"

        ''' <summary>
        '''     Sets and gets the FieldInfos property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property FieldInfos As List(Of FieldInfo)
            Get
                Return _FieldInfos
            End Get
            Set(value As List(Of FieldInfo))
                ' Detach from the old FieldInfos first, so FieldInfos that are no longer shown
                ' stop driving the filter.
                If Not (IsNothing(_FieldInfos)) Then
                    For Each FI As FieldInfo In _FieldInfos
                        RemoveHandler FI.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
                    Next
                End If

                _FieldInfos = value
                ' Columns must be built before the sort descriptors, because
                ' CreateColumnSortDescriptors finds each column by its DataContext. Nothing gives no
                ' columns.
                CreateColumns()
                CreateColumnSortDescriptors()

                If Not (IsNothing(_FieldInfos)) Then
                    For Each FI As FieldInfo In _FieldInfos
                        ' Removing before adding keeps one subscription per instance, even if the
                        ' same FieldInfo appears twice in the list.
                        RemoveHandler FI.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
                        AddHandler FI.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
                    Next
                End If

                OnPropertyChanged(FieldInfosPropertyName)
            End Set
        End Property

        Public Const FieldInfosPropertyName = "FieldInfos"

        ''' <summary>
        '''     Gets the HasExtraSettings property.
        ''' </summary>
        Public ReadOnly Property HasExtraSettings As Boolean
            Get
                Return Not (IsNothing(ExtraSettingsVM))
            End Get
        End Property

        Public Const HasExtraSettingsPropertyName = "HasExtraSettings"

        ''' <summary>
        '''     Sets and gets the HighlightColor property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property HighlightColor As Color
            Get
                Return _HighlightColor
            End Get
            Set(value As Color)
                If value = _HighlightColor Then Exit Property
                _HighlightColor = value
                OnPropertyChanged(HighlightColorPropertyName)
            End Set
        End Property

        Public Const HighlightColorPropertyName = "HighlightColor"

        ''' <summary>
        '''     Sets and gets the HighlightFontWeight property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property HighlightFontWeight As FontWeight
            Get
                Return _HighlightFontWeight
            End Get
            Set(value As FontWeight)
                If Equals(value, _HighlightFontWeight) Then Exit Property
                _HighlightFontWeight = value
                OnPropertyChanged(HighlightFontWeightPropertyName)
            End Set
        End Property

        Public Const HighlightFontWeightPropertyName = "HighlightFontWeight"

        ''' <summary>
        '''     Sets and gets the HighlightingEnabled property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property HighlightingEnabled As Boolean
            Get
                Return _HighlightingEnabled
            End Get
            Set(value As Boolean)
                If value = _HighlightingEnabled Then Exit Property
                _HighlightingEnabled = value
                ' Re-applies the current term at once so the view reflects the new setting; this
                ' does nothing while the filter descriptor does not yet exist.
                ApplySearchTerm()
                OnPropertyChanged(HighlightingEnabledPropertyName)
            End Set
        End Property

        Public Const HighlightingEnabledPropertyName = "HighlightingEnabled"

        ''' <summary>
        '''     Sets and gets the IsFilterEnabled property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property IsFilterEnabled As Boolean
            Get
                Return _IsFilterEnabled
            End Get
            Set(value As Boolean)
                If value = _IsFilterEnabled Then Exit Property
                _IsFilterEnabled = value
                ' Reading TextSearchFilterDescriptor may create the descriptor here; a new one
                ' already takes IsEnabled from the field set just above.
                If Not (IsNothing(TextSearchFilterDescriptor)) Then TextSearchFilterDescriptor.IsEnabled = _IsFilterEnabled
                OnPropertyChanged(IsFilterEnabledPropertyName)
            End Set
        End Property

        Public Const IsFilterEnabledPropertyName = "IsFilterEnabled"

        ''' <summary>
        '''     Sets and gets the IsGroupingEnabled property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property IsGroupingEnabled As Boolean
            Get
                Return _IsGroupingEnabled
            End Get
            Set(value As Boolean)
                If value = _IsGroupingEnabled Then Exit Property
                _IsGroupingEnabled = value
                ' Turning grouping off drops any existing groups, so ItemsGefiltert falls back to
                ' the flat, ungrouped order.
                If Not (_IsGroupingEnabled) Then
                    If Not (IsNothing(ItemsQCV)) AndAlso Not (IsNothing(ItemsQCV.GroupDescriptors)) Then ItemsQCV.GroupDescriptors.Clear()
                End If
                OnPropertyChanged(IsGroupingEnabledPropertyName)
                OnPropertyChanged(ShowGroupPanelPropertyName)
            End Set
        End Property

        Public Const IsGroupingEnabledPropertyName = "IsGroupingEnabled"

        Public ReadOnly Property IsTextSearchLocked As Boolean
            Get
                ' True for Nothing and for an empty list, so the search box can be locked until
                ' there is something to search.
                Return IsNothing(Items) OrElse Items.OfType(Of Object).Count = 0
            End Get
        End Property

        Public Const IsTextSearchLockedPropertyName = "IsTextSearchLocked"

        ''' <summary>
        '''     Sets and gets the IsViewLoaded property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property IsViewLoaded As Boolean
            Get
                Return _IsViewLoaded
            End Get
            Set(value As Boolean)
                If value = _IsViewLoaded Then Exit Property
                _IsViewLoaded = value
                OnPropertyChanged(IsViewLoadedPropertyName)
            End Set
        End Property

        Public Const IsViewLoadedPropertyName = "IsViewLoaded"


        Public Property Items As IList
            Get
                Return _Items
            End Get
            Set(value As IList)
                ' The old view and filter are discarded rather than updated; both are rebuilt
                ' lazily from the new list on next access, and the new filter starts empty until
                ' ApplySearchTerm runs again.
                _Items = value
                If Not (IsNothing(_ItemsQCV)) Then RemoveHandler _ItemsQCV.PropertyChanged, AddressOf Evt_ItemsQCV_PropertyChanged
                _ItemsQCV = Nothing
                _TextSearchFilterDescriptor = Nothing

                OnPropertyChanged(ItemsPropertyName)
                OnPropertyChanged(IsTextSearchLockedPropertyName)
                OnPropertyChanged(ItemsQCVPropertyName)
                OnPropertyChanged(ItemsGefiltertPropertyName)

                ' The old selection refers to rows of the previous list, so it is cleared;
                ' SelectedItems is recreated empty on next access.
                _SelectedItems = Nothing
                _SelectedItem = Nothing

                OnPropertyChanged(SelectedItemsPropertyName)
                OnPropertyChanged(SelectedItemPropertyName)
            End Set
        End Property

        Public Const ItemsPropertyName = "Items"

        ''' <summary>
        '''     Gets the ItemsGefiltert property.
        ''' </summary>
        Public ReadOnly Property ItemsGefiltert As List(Of Object)
            Get
                ' Without a view there is nothing to filter, so an empty list is returned instead
                ' of Nothing.
                If IsNothing(ItemsQCV) Then Return New List(Of Object)
                ' Refresh makes the view re-run its filter, sort and grouping before it is read,
                ' so the result matches the term just set.
                ItemsQCV.Refresh()
                ' With groups present the rows are read in group order. Example: group A with
                ' subgroups A1 (2 rows) and A2 (1 row), then group B (3 rows), yields 6 rows: A1,
                ' A2, B.
                If Not (IsNothing(ItemsQCV.Groups)) AndAlso ItemsQCV.Groups.Count > 0 Then
                    Dim d As List(Of QueryableCollectionViewGroup) = ItemsQCV.Groups.OfType(Of QueryableCollectionViewGroup).ToList
                    Return d.SelectMany(Function(g) GroupRows(g)).ToList
                Else
                    Return ItemsQCV.OfType(Of Object).ToList
                End If
            End Get
        End Property
        Public Const ItemsGefiltertPropertyName = "ItemsGefiltert"

        Public ReadOnly Property ItemsQCV As QueryableCollectionView
            Get
                ' Created only once per Items assignment; the handler keeps WindowTitle current as
                ' the filtered count changes.
                If IsNothing(_ItemsQCV) AndAlso Not (IsNothing(_Items)) Then
                    _ItemsQCV = New QueryableCollectionView(CType(_Items, IEnumerable))
                    AddHandler _ItemsQCV.PropertyChanged, AddressOf Evt_ItemsQCV_PropertyChanged
                End If
                Return _ItemsQCV
            End Get
        End Property
        Public Const ItemsQCVPropertyName = "ItemsQCV"

        Private Sub Evt_ItemsQCV_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' WindowTitle shows ItemsQCV.Count, so a change in the item count must refresh it.
                Case "ItemCount"
                    OnPropertyChanged(WindowTitlePropertyName)

            End Select
        End Sub

        ''' <summary>
        '''     Sets and gets the SearchAsYouType property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property SearchAsYouType As Boolean
            Get
                Return _SearchAsYouType
            End Get
            Set(value As Boolean)
                If value = _SearchAsYouType Then Exit Property
                _SearchAsYouType = value
                ' Turning the option on applies the pending term at once; turning it off cancels
                ' any pending tick, so later terms wait for an explicit ApplySearchTerm.
                If _SearchAsYouType Then ApplySearchTerm() Else _ApplySearchTermTimer.Stop()
                OnPropertyChanged(SearchAsYouTypePropertyName)
            End Set
        End Property

        Public Const SearchAsYouTypePropertyName = "SearchAsYouType"

        ''' <summary>
        '''     Sets and gets the SearchTerm property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property SearchTerm As String
            Get
                Return _SearchTerm
            End Get
            Set(value As String)
                If String.Equals(value, _SearchTerm) Then Exit Property
                _SearchTerm = value
                ' Stop then Start restarts the full interval. Typing "a", "ab", "abc" less than
                ' 500 ms apart gives one tick, 500 ms after "abc", which applies "abc" once.
                If SearchAsYouType Then
                    _ApplySearchTermTimer.Stop()
                    _ApplySearchTermTimer.Start()
                End If
                OnPropertyChanged(SearchTermPropertyName)
            End Set
        End Property

        Public ReadOnly Property SearchTermApplied As String
            Get
                ' Appending "" turns a Nothing term into an empty string, so callers never get
                ' Nothing from this property.
                If IsNothing(TextSearchFilterDescriptor) Then Return String.Empty Else Return TextSearchFilterDescriptor.SearchTerm & ""
            End Get
        End Property
        Public Const SearchTermAppliedPropertyName = "SearchTermApplied"

        Public ReadOnly Property SearchTermsApplied As String()
            Get
                ' Both a missing descriptor and a Nothing SearchTerms yield an empty array rather
                ' than Nothing.
                If IsNothing(TextSearchFilterDescriptor) Then Return New String() {} Else Return If(TextSearchFilterDescriptor.SearchTerms, New String() {})
            End Get
        End Property
        Public Const SearchTermsAppliedPropertyName = "SearchTermsApplied"

        Public Const SearchTermPropertyName = "SearchTerm"

        ''' <summary>
        '''     Sets and gets the SelectedItem property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property SelectedItem As Object
            Get
                Return _SelectedItem
            End Get
            Set(value As Object)
                _SelectedItem = value
                OnPropertyChanged(SelectedItemPropertyName)
            End Set
        End Property

        Public Const SelectedItemPropertyName = "SelectedItem"

        ''' <summary>
        '''     Gets the SelectedItems property.
        ''' </summary>
        Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
            Get
                If IsNothing(_SelectedItems) Then
                    _SelectedItems = New ObservableCollection(Of Object)
                End If
                Return _SelectedItems
            End Get
        End Property

        Public Const SelectedItemsPropertyName = "SelectedItems"

        ''' <summary>
        '''     Sets and gets the SelectionMode property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property SelectionMode As System.Windows.Controls.SelectionMode
            Get
                Return _SelectionMode
            End Get
            Set(value As System.Windows.Controls.SelectionMode)
                If value = _SelectionMode Then Exit Property
                _SelectionMode = value
                OnPropertyChanged(SelectionModePropertyName)
            End Set
        End Property

        Public Const SelectionModePropertyName = "SelectionMode"

        Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
            Get
                Return _Settings
            End Get
        End Property

        ''' <summary>
        '''     Gets the ShowGroupPanel property.
        ''' </summary>
        Public ReadOnly Property ShowGroupPanel As Boolean
            Get
                Return DisplayGrouping And IsGroupingEnabled
            End Get
        End Property

        Public Const ShowGroupPanelPropertyName = "ShowGroupPanel"

        Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
            Get
                Return _StorageKey
            End Get
        End Property

        Private ReadOnly Property TextSearchFilterDescriptor As TextSearchFilterDescriptor
            Get
                If IsNothing(_TextSearchFilterDescriptor) Then
                    ' Both operands of And are evaluated, so reading this property also builds
                    ' ItemsQCV when Items is set, even before the view is loaded.
                    If IsViewLoaded And Not (IsNothing(ItemsQCV)) Then
                        ' Search starts on the columns whose FieldInfo has IsFilterActive set; the
                        ' descriptor is added to the view only once, when it is created.
                        _TextSearchFilterDescriptor = New TextSearchFilterDescriptor(ActiveColumns) With {.IsEnabled = IsFilterEnabled}
                        ItemsQCV.FilterDescriptors.Add(_TextSearchFilterDescriptor)
                    End If
                End If
                Return _TextSearchFilterDescriptor
            End Get
        End Property

        ''' <summary>
        '''     Sets and gets the Title property.
        '''     Changes to that property's value raise the PropertyChanged event.
        ''' </summary>
        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string, so Title is never Nothing and an
                ' assignment of Nothing over "" raises no change.
                Dim t As String = If(value, "")
                If String.Equals(t, _Title) Then Exit Property
                _Title = t
                OnPropertyChanged(TitlePropertyName)
                OnPropertyChanged(WindowTitlePropertyName)
            End Set
        End Property

        Public Const TitlePropertyName = "Title"

        Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
            Get
                Dim t As String = Title
                ' Example: Title "Orders", 3 matches and term "abc" give "Orders: 3 Einträge mit
                ' abc gefunden"; a count of 1 uses the singular "Eintrag". With SearchTerm Nothing
                ' or no view, only Title is returned.
                If Not (IsNothing(SearchTerm)) And Not (IsNothing(ItemsQCV)) Then
                    t = t & String.Format(": {0} {1} mit {2} gefunden", ItemsQCV.Count, If(ItemsQCV.Count = 1, "Eintrag", "Einträge"), SearchTerm)
                End If
                Return t
            End Get
        End Property

        Public Const WindowTitlePropertyName = "WindowTitle"

#End Region 'Properties

#Region "Methods"

        Private Sub Evt_ApplySearchTermTimer_Tick(sender As Object, e As EventArgs) Handles _ApplySearchTermTimer.Tick
            ' Stopping first makes each restart of the timer produce exactly one apply.
            _ApplySearchTermTimer.Stop()
            ApplySearchTerm()
        End Sub

        Private Sub Evt_FieldInfo_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' When a column's search participation changes, the filter is pointed at the new
                ' set of active columns and the term is re-run against it.
                Case "IsFilterActive"
                    If Not (IsNothing(TextSearchFilterDescriptor)) Then
                        TextSearchFilterDescriptor.Columns = ActiveColumns
                        ApplySearchTerm()
                    End If
                    ' Raised whether or not a filter exists, so bindings on ActiveColumns stay
                    ' current before the view loads.
                    OnPropertyChanged(ActiveColumnsPropertyName)
            End Select
        End Sub

        Public Sub ApplySearchTerm()
            ' Before the view is loaded and items are set, no descriptor exists and applying is
            ' skipped; the term stays in SearchTerm for a later call.
            If Not (IsNothing(TextSearchFilterDescriptor)) Then
                TextSearchFilterDescriptor.SearchTerm = SearchTerm
                ' ItemsGefiltert refreshes the view, so the first row of the new result is
                ' selected; with no matches FirstOrDefault gives Nothing and clears the selection.
                SelectedItem = ItemsGefiltert.FirstOrDefault

                OnPropertyChanged(SearchTermAppliedPropertyName)
                OnPropertyChanged(SearchTermsAppliedPropertyName)
                ' The count shown in WindowTitle depends on the filter just applied.
                OnPropertyChanged(WindowTitlePropertyName)

            End If
        End Sub

        Public Sub ClearItems() Implements IFindListViewModel.ClearItems
            ' Clears the list in place instead of assigning Items, so the existing view, filter
            ' and selection objects are kept.
            If Not (IsNothing(Items)) Then Items.Clear()
        End Sub

        ''' <summary>
        ''' The rows of a group; with grouping by several columns its items are subgroups, whose rows are taken in turn.
        ''' </summary>
        Private Shared Function GroupRows(ByVal pGroup As QueryableCollectionViewGroup) As IEnumerable(Of Object)
            ' Recurses through nested levels, so grouping by any number of columns flattens to the
            ' leaf rows in group order.
            If pGroup.HasSubgroups Then Return pGroup.Subgroups.OfType(Of QueryableCollectionViewGroup)().SelectMany(Function(g) GroupRows(g))
            Return pGroup.Items.OfType(Of Object)()
        End Function
        Private Sub CreateColumns()
            ' Columns are rebuilt from scratch on every FieldInfos assignment; Nothing FieldInfos
            ' leaves the list empty.
            Columns.Clear()
            For Each Fi As FieldInfo In If(_FieldInfos, New List(Of FieldInfo))
                ' DataMemberBinding binds each cell to the row property named by FieldName, while
                ' DataContext is the FieldInfo, so the path-only bindings below read Header, Width
                ' and the rest from that FieldInfo.
                Dim nC As New GridViewDataColumn With {.TabStopMode = GridViewTabStop.Skip, .DataMemberBinding = New Binding(Fi.FieldName), .DataContext = Fi}
                nC.SetBinding(GridViewDataColumn.HeaderProperty, "Header")
                nC.SetBinding(GridViewDataColumn.IsReadOnlyProperty, "IsReadOnly")
                nC.SetBinding(GridViewDataColumn.IsSortableProperty, "IsSortable")
                nC.SetBinding(GridViewDataColumn.IsFilterableProperty, "IsFilterable")
                nC.SetBinding(GridViewDataColumn.IsVisibleProperty, "IsVisible")
                nC.SetBinding(GridViewDataColumn.WidthProperty, "Width")
                nC.SetBinding(GridViewDataColumn.MaxWidthProperty, "MaxWidth")
                nC.SetBinding(GridViewDataColumn.DataFormatStringProperty, "DataFormatString")
                nC.SetBinding(GridViewDataColumn.TextAlignmentProperty, "TextAlignment")

                Columns.Add(nC)
            Next

            OnPropertyChanged(ColumnsPropertyName)
            OnPropertyChanged(ActiveColumnsPropertyName)
        End Sub

        Private Sub CreateColumnSortDescriptors()
            ColumnSortDescriptors.Clear()
            ' Only fields with a SortDirection take part, ordered by SortOrder. Example: X with
            ' SortOrder 2 and Y with SortOrder 1 yield descriptors Y then X.
            For Each SortField As FieldInfo In If(_FieldInfos, New List(Of FieldInfo)).Where(Function(fi) Not (IsNothing(fi.SortDirection))).OrderBy(Function(fi) fi.SortOrder).ToList
                ' Matched by reference to the FieldInfo used as DataContext, which is why
                ' CreateColumns must run first.
                Dim cC As GridViewDataColumn = Columns.FirstOrDefault(Function(c) c.DataContext Is SortField)
                ' Value is safe to read here because fields without a SortDirection were filtered
                ' out above.
                Dim nD As New ColumnSortDescriptor With {.Column = cC, .SortDirection = SortField.SortDirection.Value}
                ColumnSortDescriptors.Add(nD)
            Next

            OnPropertyChanged(ColumnSortDescriptorsPropertyName)
        End Sub

        Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
            Dim O As Object = Nothing
            ' A Nothing result means no stored value, leaving the current default in place.
            O = Settings.ReadSetting(StorageKey, SearchAsYouTypePropertyName, GetType(Boolean))
            If Not (IsNothing(O)) Then SearchAsYouType = CBool(O)
            O = Settings.ReadSetting(StorageKey, HighlightingEnabledPropertyName, GetType(Boolean))
            ' Assigning through the properties runs their side effects, such as applying the term
            ' when SearchAsYouType or HighlightingEnabled turns on.
            If Not (IsNothing(O)) Then HighlightingEnabled = CBool(O)

        End Sub

        Public Sub RaiseSelectionRequested()
            ' A new CancelEventArgs is passed each time, and its Cancel value is not read back
            ' here.
            RaiseEvent SelectionRequested(Me, New CancelEventArgs())
        End Sub

        Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
            ' Both values are written inside one transaction scope; Complete is reached only if
            ' neither write throws.
            Using nT As Transactions.ITransactionScope = Transactions.TransactionScopeFactory.CreateScope()
                Settings.WriteSetting(StorageKey, SearchAsYouTypePropertyName, SearchAsYouType)
                Settings.WriteSetting(StorageKey, HighlightingEnabledPropertyName, HighlightingEnabled)
                nT.Complete()
            End Using
        End Sub

#End Region 'Methods

    End Class

End Namespace
