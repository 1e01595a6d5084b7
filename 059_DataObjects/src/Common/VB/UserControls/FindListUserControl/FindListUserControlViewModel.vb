' Backs a searchable, sortable and groupable list grid and persists two of its search options.
' Items are wrapped lazily in a QueryableCollectionView. Assigning FieldInfos rebuilds the grid
' columns and sort descriptors from those descriptions and subscribes to each FieldInfo's changes.
' A text search filter is created lazily on that view once IsViewLoaded is true, limited to the
' columns whose FieldInfo has IsFilterActive set, and ApplySearchTerm pushes SearchTerm into it
' and selects the first remaining row. With SearchAsYouType on, each change to SearchTerm restarts
' a 500 ms dispatcher timer, so the search runs only after typing pauses. Setting Items discards
' the view, the filter and the selection, so all three are rebuilt against the new list.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports CommonPlanBZP
Imports Common.VB.Classes
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.GridViewColumn
Imports Telerik.Windows.Controls.GridViewBoundColumnBase
Imports System.Windows.Data
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Collections
Imports System.Windows.Threading

Namespace Common.VB.UserControls.FindListUserControl
    ''' <summary>
    ''' Change notifications go through the base class's OnPropertyChanged with the name constants
    ''' below, so a bound view only re-reads a value when its name is raised.
    ''' </summary>
    Public Class FindListUserControlViewModel
        Inherits PropertyChangedBase
        Implements IFindListViewModel

#Region " Binding Properties "
        ''' <summary>
        ''' These names are raised to bindings, and SearchAsYouType and HighlightingEnabled are also
        ''' the keys under which LoadSettings and SaveSettings store values, so renaming those two
        ''' changes the stored setting names.
        ''' </summary>
        Public Const ActiveColumnsPropertyName As String = "ActiveColumns"
        Public Const CanUserSelectPropertyName As String = "CanUserSelect"
        Public Const ColumnSortDescriptorsPropertyName As String = "ColumnSortDescriptors"
        Public Const ColumnsPropertyName As String = "Columns"
        Public Const DisplayGroupingPropertyName As String = "DisplayGrouping"
        Public Const DisplayHighlightingPropertyName As String = "DisplayHighlighting"
        Public Const DisplaySearchAsYouTypePropertyName As String = "DisplaySearchAsYouType"
        Public Const DisplaySearchTermPropertyName As String = "DisplaySearchTerm"
        Public Const ExtraSettingsVMPropertyName As String = "ExtraSettingsVM"
        Public Const FieldInfosPropertyName As String = "FieldInfos"
        Public Const HasExtraSettingsPropertyName As String = "HasExtraSettings"
        Public Const HighlightColorPropertyName As String = "HighlightColor"
        Public Const HighlightFontWeightPropertyName As String = "HighlightFontWeight"
        Public Const HighlightingEnabledPropertyName As String = "HighlightingEnabled"
        Public Const IsFilterEnabledPropertyName As String = "IsFilterEnabled"
        Public Const IsGroupingEnabledPropertyName As String = "IsGroupingEnabled"
        Public Const IsTextSearchLockedPropertyName As String = "IsTextSearchLocked"
        Public Const IsViewLoadedPropertyName As String = "IsViewLoaded"
        Public Const ItemsPropertyName As String = "Items"
        Public Const ItemsGefiltertPropertyName As String = "ItemsGefiltert"
        Public Const ItemsQCVPropertyName As String = "ItemsQCV"
        Public Const SearchAsYouTypePropertyName As String = "SearchAsYouType"
        Public Const SearchTermAppliedPropertyName As String = "SearchTermApplied"
        Public Const SearchTermPropertyName As String = "SearchTerm"
        Public Const SearchTermsAppliedPropertyName As String = "SearchTermsApplied"
        Public Const SelectedItemPropertyName As String = "SelectedItem"
        Public Const SelectedItemsPropertyName As String = "SelectedItems"
        Public Const SelectionModePropertyName As String = "SelectionMode"
        Public Const ShowGroupPanelPropertyName As String = "ShowGroupPanel"
        Public Const TitlePropertyName As String = "Title"
        Public Const WindowTitlePropertyName As String = "WindowTitle"
#End Region

#Region " Property Values "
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
        Private _ItemsQCV As QueryableCollectionView
        Private _SearchAsYouType As Boolean = False
        Private _SearchTerm As String = Nothing
        Private _SelectedItem As Object
        Private _SelectedItems As ObservableCollection(Of Object)
        Private _SelectionMode As SelectionMode = SelectionMode.Single
        Private _Settings As Interfaces.ISettings
        Private _StorageKey As String
        ''' <summary>
        ''' Created on first access by the TextSearchFilterDescriptor property and reset to Nothing
        ''' by the Items setter; it is the one filter this class adds to ItemsQCV.
        ''' </summary>
        Private _TextSearchFilterDescriptor As TextSearchFilterDescriptor
        Private _Title As String = ""
#End Region

#Region " Events "
        Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

#End Region

#Region " Delegates / Event Handlers "
        ''' <summary>
        ''' Debounce timer whose interval is set to 500 ms in the constructor; SearchTerm restarts
        ''' it on every change while SearchAsYouType is on.
        ''' </summary>
        Private WithEvents _ApplySearchTermTimer As DispatcherTimer = New DispatcherTimer()

        ''' <summary>
        ''' Stopping first makes the timer fire once per restart rather than every 500 ms.
        ''' </summary>
        Private Sub Evt_ApplySearchTermTimer_Tick(sender As Object, e As EventArgs) Handles _ApplySearchTermTimer.Tick
            _ApplySearchTermTimer.Stop()
            ApplySearchTerm()
        End Sub

        ''' <summary>
        ''' Raised by every FieldInfo in the current FieldInfos list; only IsFilterActive matters
        ''' here, because it decides which columns the text search looks in.
        ''' </summary>
        Private Sub Evt_FieldInfo_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "IsFilterActive"
                    ' The descriptor exists only after the view is loaded; before that, only the
                    ' ActiveColumns notification is raised and the new set is picked up when the
                    ' descriptor is created.
                    If Not IsNothing(TextSearchFilterDescriptor) Then
                        TextSearchFilterDescriptor.Columns = ActiveColumns
                        ' Re-applying with the new column set re-filters the rows and reselects
                        ' the first match.
                        ApplySearchTerm()
                    End If
                    OnPropertyChanged(ActiveColumnsPropertyName)
            End Select
        End Sub

        ''' <summary>
        ''' ItemCount changes whenever filtering changes the number of visible rows, so the count
        ''' shown in WindowTitle is kept current here.
        ''' </summary>
        Private Sub Evt_ItemsQCV_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case "ItemCount"
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select
        End Sub

#End Region

#Region " Properties "
        ''' <summary>
        ''' Relies on each column's DataContext being the FieldInfo that CreateColumns assigned to
        ''' it. The query is deferred, so every enumeration reads the current IsFilterActive flags.
        ''' </summary>
        Public ReadOnly Property ActiveColumns As IEnumerable(Of GridViewDataColumn)
            Get
                Return Columns.Where(Function(c) CType(c.DataContext, FieldInfo).IsFilterActive)
            End Get
        End Property

        Public Property CanUserSelect As Boolean
            Get
                Return _CanUserSelect
            End Get
            Set(ByVal value As Boolean)
                If value <> _CanUserSelect Then
                    _CanUserSelect = value
                    OnPropertyChanged(CanUserSelectPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Created once and then only cleared and refilled by CreateColumns, so consumers keep the
        ''' same list instance and must react to the Columns notification to see new columns.
        ''' </summary>
        Public ReadOnly Property Columns As List(Of GridViewDataColumn)
            Get
                If IsNothing(_Columns) Then _Columns = New List(Of GridViewDataColumn)
                Return _Columns
            End Get
        End Property

        Public ReadOnly Property ColumnSortDescriptors As List(Of ColumnSortDescriptor)
            Get
                If IsNothing(_ColumnSortDescriptors) Then _ColumnSortDescriptors = New List(Of ColumnSortDescriptor)
                Return _ColumnSortDescriptors
            End Get
        End Property

        Public Property DisplayGrouping As Boolean
            Get
                Return _DisplayGrouping
            End Get
            Set(ByVal value As Boolean)
                If value <> _DisplayGrouping Then
                    _DisplayGrouping = value
                    OnPropertyChanged(DisplayGroupingPropertyName)
                    ' ShowGroupPanel is derived from this flag, so its notification has to be
                    ' raised too.
                    OnPropertyChanged(ShowGroupPanelPropertyName)
                End If
            End Set
        End Property

        Public Property DisplayHighlighting As Boolean
            Get
                Return _DisplayHighlighting
            End Get
            Set(ByVal value As Boolean)
                If value <> _DisplayHighlighting Then
                    _DisplayHighlighting = value
                    OnPropertyChanged(DisplayHighlightingPropertyName)
                End If
            End Set
        End Property

        Public Property DisplaySearchAsYouType As Boolean
            Get
                Return _DisplaySearchAsYouType
            End Get
            Set(ByVal value As Boolean)
                If value <> _DisplaySearchAsYouType Then
                    _DisplaySearchAsYouType = value
                    OnPropertyChanged(DisplaySearchAsYouTypePropertyName)
                End If
            End Set
        End Property

        Public Property DisplaySearchTerm As Boolean
            Get
                Return _DisplaySearchTerm
            End Get
            Set(ByVal value As Boolean)
                If value <> _DisplaySearchTerm Then
                    _DisplaySearchTerm = value
                    OnPropertyChanged(DisplaySearchTermPropertyName)
                End If
            End Set
        End Property

        Public Property ExtraSettingsVM As Object
            Get
                Return _ExtraSettingsVM
            End Get
            Set(ByVal value As Object)
                ' No equality check is made; each assignment raises both notifications, including
                ' the derived HasExtraSettings.
                _ExtraSettingsVM = value
                OnPropertyChanged(ExtraSettingsVMPropertyName)
                OnPropertyChanged(HasExtraSettingsPropertyName)
            End Set
        End Property

        Public Property FieldInfos As List(Of FieldInfo)
            Get
                Return _FieldInfos
            End Get
            Set(ByVal value As List(Of FieldInfo))
                ' Handlers on the previous list are detached first, so replaced FieldInfos no
                ' longer trigger searches on this instance.
                If Not IsNothing(_FieldInfos) Then
                    For Each FieldInfo In _FieldInfos
                        RemoveHandler FieldInfo.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
                    Next
                End If

                _FieldInfos = value
                ' Columns must be built before the sort descriptors, because
                ' CreateColumnSortDescriptors finds each descriptor's column by matching its
                ' DataContext to the FieldInfo.
                CreateColumns()
                CreateColumnSortDescriptors()

                If Not IsNothing(_FieldInfos) Then
                    For Each FieldInfo In _FieldInfos
                        ' Removing before adding keeps at most one subscription per FieldInfo
                        ' object, even when the same instance appears more than once in the list.
                        RemoveHandler FieldInfo.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
                        AddHandler FieldInfo.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
                    Next
                End If

                OnPropertyChanged(FieldInfosPropertyName)
            End Set
        End Property

        Public ReadOnly Property HasExtraSettings As Boolean
            Get
                Return Not IsNothing(ExtraSettingsVM)
            End Get
        End Property

        Public Property HighlightColor As Color
            Get
                Return _HighlightColor
            End Get
            Set(ByVal value As Color)
                If Not Color.Equals(value, _HighlightColor) Then
                    _HighlightColor = value
                    OnPropertyChanged(HighlightColorPropertyName)
                End If
            End Set
        End Property

        Public Property HighlightFontWeight As FontWeight
            Get
                Return _HighlightFontWeight
            End Get
            Set(ByVal value As FontWeight)
                If value <> _HighlightFontWeight Then
                    _HighlightFontWeight = value
                    OnPropertyChanged(HighlightFontWeightPropertyName)
                End If
            End Set
        End Property

        Public Property HighlightingEnabled As Boolean
            Get
                Return _HighlightingEnabled
            End Get
            Set(ByVal value As Boolean)
                If value <> _HighlightingEnabled Then
                    _HighlightingEnabled = value
                    ' Re-running the search with the current term re-raises the applied-term and
                    ' title notifications and reselects the first filtered row.
                    ApplySearchTerm()
                    OnPropertyChanged(HighlightingEnabledPropertyName)
                End If
            End Set
        End Property

        Public Property IsFilterEnabled As Boolean
            Get
                Return _IsFilterEnabled
            End Get
            Set(ByVal value As Boolean)
                If value <> _IsFilterEnabled Then
                    _IsFilterEnabled = value
                    ' When the descriptor does not exist yet, it reads IsFilterEnabled at
                    ' creation, so no change is lost.
                    If Not IsNothing(TextSearchFilterDescriptor) Then TextSearchFilterDescriptor.IsEnabled = _IsFilterEnabled
                    OnPropertyChanged(IsFilterEnabledPropertyName)
                End If
            End Set
        End Property

        Public Property IsGroupingEnabled As Boolean
            Get
                Return _IsGroupingEnabled
            End Get
            Set(ByVal value As Boolean)
                If value <> _IsGroupingEnabled Then
                    _IsGroupingEnabled = value

                    ' Turning grouping off removes any groups already applied to the view; turning
                    ' it on adds none, it only allows the group panel to show.
                    If Not _IsGroupingEnabled AndAlso Not IsNothing(ItemsQCV) AndAlso Not IsNothing(ItemsQCV.GroupDescriptors) Then
                        ItemsQCV.GroupDescriptors.Clear()
                    End If

                    OnPropertyChanged(IsGroupingEnabledPropertyName)
                    OnPropertyChanged(ShowGroupPanelPropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property IsTextSearchLocked As Boolean
            Get
                ' Counts by enumerating the whole list. Only the Items setter raises this
                ' notification, so ClearItems emptying the list in place does not update bindings
                ' to it.
                Return IsNothing(Items) OrElse Items.OfType(Of Object).Count = 0
            End Get
        End Property

        Public Property IsViewLoaded As Boolean
            Get
                Return _IsViewLoaded
            End Get
            Set(ByVal value As Boolean)
                If value <> _IsViewLoaded Then
                    _IsViewLoaded = value
                    OnPropertyChanged(IsViewLoadedPropertyName)
                End If
            End Set
        End Property

        Public Property Items As IList
            Get
                Return _Items
            End Get
            Set(ByVal value As IList)
                ' The old view is detached and dropped, and the filter with it, because both
                ' belong to the previous list; ItemsQCV and TextSearchFilterDescriptor recreate
                ' them on next access.
                _Items = value
                If Not IsNothing(_ItemsQCV) Then RemoveHandler _ItemsQCV.PropertyChanged, AddressOf Evt_ItemsQCV_PropertyChanged
                _ItemsQCV = Nothing
                _TextSearchFilterDescriptor = Nothing
                OnPropertyChanged(ItemsPropertyName)
                OnPropertyChanged(IsTextSearchLockedPropertyName)
                OnPropertyChanged(ItemsQCVPropertyName)
                OnPropertyChanged(ItemsGefiltertPropertyName)
                ' The selection is cleared because its objects come from the previous list; the
                ' next read of SelectedItems creates a fresh collection.
                _SelectedItems = Nothing
                _SelectedItem = Nothing
                OnPropertyChanged(SelectedItemsPropertyName)
                OnPropertyChanged(SelectedItemPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Rows in display order after filtering and grouping, used by ApplySearchTerm to pick the
        ''' first match.
        ''' </summary>
        Public ReadOnly Property ItemsGefiltert As List(Of Object)
            Get
                If IsNothing(ItemsQCV) Then
                    Return New List(Of Object)
                Else
                    ' Refresh makes the view re-evaluate its filters first, so a search term that
                    ' was just assigned is already reflected in the result.
                    ItemsQCV.Refresh()
                    ' Example: grouped by country and then city, Groups holds the countries, each
                    ' with city subgroups; GroupRows flattens them depth first into the rows as
                    ' they appear in the grid.
                    If Not IsNothing(ItemsQCV.Groups) AndAlso ItemsQCV.Groups.Count > 0 Then
                        Dim lstGroups As List(Of QueryableCollectionViewGroup) = ItemsQCV.Groups.OfType(Of QueryableCollectionViewGroup).ToList()
                        Return lstGroups.SelectMany(Function(g) GroupRows(g)).ToList()
                    Else
                        Return ItemsQCV.OfType(Of Object).ToList()
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property ItemsQCV As QueryableCollectionView
            Get
                ' Built only when a list exists, and built at most once per Items assignment; with
                ' Items Nothing this returns Nothing.
                If IsNothing(_ItemsQCV) AndAlso Not IsNothing(_Items) Then
                    _ItemsQCV = New QueryableCollectionView(_Items)
                    AddHandler _ItemsQCV.PropertyChanged, AddressOf Evt_ItemsQCV_PropertyChanged
                End If
                Return _ItemsQCV
            End Get
        End Property

        Public Property SearchAsYouType As Boolean
            Get
                Return _SearchAsYouType
            End Get
            Set(value As Boolean)
                If value <> _SearchAsYouType Then
                    _SearchAsYouType = value
                    ' Turning it on applies the current term at once; turning it off cancels a
                    ' pending tick so no search fires late.
                    If _SearchAsYouType Then
                        ApplySearchTerm()
                    Else
                        _ApplySearchTermTimer.Stop()
                    End If
                    OnPropertyChanged(SearchAsYouTypePropertyName)
                End If
            End Set
        End Property

        Public Property SearchTerm As String
            Get
                Return _SearchTerm
            End Get
            Set(ByVal value As String)
                If Not String.Equals(value, _SearchTerm) Then
                    _SearchTerm = value

                    ' Stop followed by Start restarts the 500 ms wait. Example: typing three
                    ' characters 200 ms apart gives a single search, 500 ms after the last one;
                    ' with SearchAsYouType off, the term only takes effect when ApplySearchTerm is
                    ' called.
                    If SearchAsYouType Then
                        _ApplySearchTermTimer.Stop()
                        _ApplySearchTermTimer.Start()
                    End If
                    OnPropertyChanged(SearchTermPropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property SearchTermApplied As String
            Get
                ' Falls back to an empty string both when no filter exists yet and when the filter
                ' holds no term.
                Return If(IsNothing(TextSearchFilterDescriptor), String.Empty, If(TextSearchFilterDescriptor.SearchTerm, String.Empty))
            End Get
        End Property

        Public ReadOnly Property SearchTermsApplied As String()
            Get
                ' Same fallback as SearchTermApplied, but as an empty array.
                Return If(IsNothing(TextSearchFilterDescriptor), New String() {}, If(TextSearchFilterDescriptor.SearchTerms, New String() {}))
            End Get
        End Property

        Public Property SelectedItem As Object
            Get
                Return _SelectedItem
            End Get
            Set(value As Object)
                _SelectedItem = value
                OnPropertyChanged(SelectedItemPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Created lazily and reset by the Items setter, so the instance bound to the grid can
        ''' change after Items is replaced.
        ''' </summary>
        Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
            Get
                If IsNothing(_SelectedItems) Then _SelectedItems = New ObservableCollection(Of Object)
                Return _SelectedItems
            End Get
        End Property

        Public Property SelectionMode As SelectionMode
            Get
                Return _SelectionMode
            End Get
            Set(ByVal value As SelectionMode)
                If value <> _SelectionMode Then
                    _SelectionMode = value
                    OnPropertyChanged(SelectionModePropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property Settings As Interfaces.ISettings Implements IFindListViewModel.Settings
            Get
                Return _Settings
            End Get
        End Property

        Public ReadOnly Property ShowGroupPanel As Boolean
            Get
                Return DisplayGrouping And IsGroupingEnabled
            End Get
        End Property

        Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
            Get
                Return _StorageKey
            End Get
        End Property

        ''' <summary>
        ''' Getting this has a side effect: the first access after the view is loaded and items are
        ''' set creates the filter over the active columns and adds it to ItemsQCV's filters.
        ''' Because the Items setter clears this field along with the view, each new view gets its
        ''' own filter.
        ''' </summary>
        Private ReadOnly Property TextSearchFilterDescriptor As TextSearchFilterDescriptor
            Get
                If IsNothing(_TextSearchFilterDescriptor) AndAlso (IsViewLoaded And Not IsNothing(ItemsQCV)) Then
                    _TextSearchFilterDescriptor = New TextSearchFilterDescriptor(ActiveColumns) With {
                        .IsEnabled = IsFilterEnabled
                    }
                    ItemsQCV.FilterDescriptors.Add(_TextSearchFilterDescriptor)
                End If
                Return _TextSearchFilterDescriptor
            End Get
        End Property

        Public Property Title As String
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as an empty string, so WindowTitle always starts from a
                ' non-null text.
                Dim tblValue As String = If(value, "")
                If Not String.Equals(tblValue, _Title) Then
                    _Title = tblValue
                    OnPropertyChanged(TitlePropertyName)
                    OnPropertyChanged(WindowTitlePropertyName)
                End If
            End Set
        End Property

        Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
            Get
                Dim strTitle As String = Title
                ' Example: Title "Kunden", SearchTerm "abc" and three rows in the view give
                ' "Kunden: 3 Einträge mit abc gefunden"; with one row the singular "Eintrag" is
                ' used. Without a search term or a view, only the title is returned.
                If Not IsNothing(SearchTerm) And Not IsNothing(ItemsQCV) Then
                    strTitle &= String.Format(": {0} {1} mit {2} gefunden", ItemsQCV.Count, If(ItemsQCV.Count = 1, "Eintrag", "Einträge"), SearchTerm)
                End If
                Return strTitle
            End Get
        End Property
#End Region


        Public Sub New(ByVal pSettings As Interfaces.ISettings, ByVal pstrStorageKey As String)
            ' 500 milliseconds: the pause after the last change to SearchTerm before a
            ' search-as-you-type search runs.
            _ApplySearchTermTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)
            _Settings = pSettings
            ' Example: "Orders" becomes "Orders_FindList"; Nothing or an empty key gives an empty
            ' storage key.
            _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_FindList", String.Empty)
        End Sub

        ''' <summary>
        ''' Does nothing until the filter can exist, meaning the view is loaded and Items is set.
        ''' Otherwise it hands the term to the filter, moves the selection to the first row that
        ''' still shows, or to Nothing when none do, and refreshes the dependent texts.
        ''' </summary>
        Public Sub ApplySearchTerm()
            If Not IsNothing(TextSearchFilterDescriptor) Then
                TextSearchFilterDescriptor.SearchTerm = SearchTerm
                SelectedItem = ItemsGefiltert.FirstOrDefault()
                OnPropertyChanged(SearchTermAppliedPropertyName)
                OnPropertyChanged(SearchTermsAppliedPropertyName)
                OnPropertyChanged(WindowTitlePropertyName)
            End If
        End Sub

        ''' <summary>
        ''' Empties the current list in place; the view, the filter and the selection objects are
        ''' kept, unlike when Items is reassigned.
        ''' </summary>
        Public Sub ClearItems() Implements IFindListViewModel.ClearItems
            If Not IsNothing(Items) Then
                Items.Clear()
            End If
        End Sub

        ''' <summary>
        ''' The rows of a group; with grouping by several columns its items are subgroups, whose rows are taken in turn.
        ''' </summary>
        Private Shared Function GroupRows(ByVal pGroup As QueryableCollectionViewGroup) As IEnumerable(Of Object)
            ' Recursion reaches the leaf groups of any nesting depth, keeping the order of the
            ' groups.
            If pGroup.HasSubgroups Then Return pGroup.Subgroups.OfType(Of QueryableCollectionViewGroup)().SelectMany(Function(g) GroupRows(g))
            Return pGroup.Items.OfType(Of Object)()
        End Function
        Private Sub CreateColumns()
            ' A Nothing FieldInfos list leaves the column list empty.
            Columns.Clear()
            For Each column In If(_FieldInfos, New List(Of FieldInfo))
                ' The cell content binds to the row item's property named by FieldName, while
                ' DataContext is the FieldInfo, so the SetBinding paths below read Header, Width
                ' and the rest from that FieldInfo.
                Dim dataColumn As New GridViewDataColumn With {
                    .TabStopMode = GridViewTabStop.Skip,
                    .DataMemberBinding = New Binding(column.FieldName),
                    .DataContext = column
                }
                With dataColumn
                    .SetBinding(GridViewColumn.HeaderProperty, "Header")
                    .SetBinding(GridViewColumn.IsReadOnlyProperty, "IsReadOnly")
                    .SetBinding(GridViewColumn.IsSortableProperty, "IsSortable")
                    .SetBinding(GridViewColumn.IsFilterableProperty, "IsFilterable")
                    .SetBinding(GridViewColumn.IsVisibleProperty, "IsVisible")
                    .SetBinding(GridViewColumn.WidthProperty, "Width")
                    .SetBinding(GridViewColumn.MaxWidthProperty, "MaxWidth")
                    ' DataFormatStringProperty is unqualified because GridViewBoundColumnBase is
                    ' imported at the top.
                    .SetBinding(DataFormatStringProperty, "DataFormatString")
                    .SetBinding(GridViewColumn.TextAlignmentProperty, "TextAlignment")
                End With
                Columns.Add(dataColumn)
            Next
            OnPropertyChanged(ColumnsPropertyName)
            OnPropertyChanged(ActiveColumnsPropertyName)
        End Sub

        Private Sub CreateColumnSortDescriptors()
            ColumnSortDescriptors.Clear()

            ' Only fields with a SortDirection take part, ordered by SortOrder. Example: A with
            ' SortOrder 2 and B with SortOrder 1 gives B as the primary sort and A second; LINQ's
            ' OrderBy is stable, so equal SortOrder values keep list order.
            For Each FieldInfo In If(_FieldInfos, New List(Of FieldInfo)).Where(Function(fi) Not IsNothing(fi.SortDirection)).OrderBy(Function(fi) fi.SortOrder).ToList()
                ' Matched by reference against the FieldInfo placed in DataContext by
                ' CreateColumns; when Columns has not been rebuilt for this list, gridColumn is
                ' Nothing.
                Dim gridColumn As GridViewDataColumn = Columns.FirstOrDefault(Function(c) c.DataContext Is FieldInfo)

                Dim colSortDesc As ColumnSortDescriptor = New ColumnSortDescriptor With {
                    .Column = gridColumn,
                    .SortDirection = FieldInfo.SortDirection.Value
                }

                ColumnSortDescriptors.Add(colSortDesc)
            Next

            OnPropertyChanged(ColumnSortDescriptorsPropertyName)
        End Sub

        ''' <summary>
        ''' Settings must have been supplied to the constructor. A missing value (Nothing) leaves
        ''' the current default in place. The values go through the property setters, so loading
        ''' SearchAsYouType as True runs ApplySearchTerm at once.
        ''' </summary>
        Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
            Dim vntSetting As Object = Nothing

            vntSetting = Settings.ReadSetting(StorageKey, SearchAsYouTypePropertyName, GetType(Boolean))
            If Not IsNothing(vntSetting) Then
                SearchAsYouType = CType(vntSetting, Boolean)
            End If

            vntSetting = Settings.ReadSetting(StorageKey, HighlightingEnabledPropertyName, GetType(Boolean))
            If Not IsNothing(vntSetting) Then
                HighlightingEnabled = CType(vntSetting, Boolean)
            End If
        End Sub

        Public Sub RaiseSelectionRequested()
            ' A fresh CancelEventArgs is passed each time, and its Cancel flag is not read here.
            RaiseEvent SelectionRequested(Me, New CancelEventArgs())
        End Sub

        Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
            ' Both values are written inside one transaction scope. Complete is reached only when
            ' both writes return without throwing.
            Using scTransaction As Classes.Transactions.ITransactionScope = Classes.Transactions.TransactionScopeFactory.CreateScope()
                Settings.WriteSetting(StorageKey, SearchAsYouTypePropertyName, SearchAsYouType)
                Settings.WriteSetting(StorageKey, HighlightingEnabledPropertyName, HighlightingEnabled)
                scTransaction.Complete()
            End Using
        End Sub
    End Class
End Namespace
