' View model for a searchable, groupable grid list. Items are wrapped on demand in a
' QueryableCollectionView, and FieldInfos are turned into grid columns and sort descriptors. A
' text search filter descriptor is created lazily, once the view is loaded and items exist, and is
' added to that view. The search term reaches it through ApplySearchTerm, either directly or
' through a 500 ms debounce timer when SearchAsYouType is on. Replacing Items discards the view,
' the descriptor and the selection. Two flags are persisted through ISettings under StorageKey.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Transactions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Common.Interfaces
Imports Common.Classes
Imports Microsoft.VisualBasic.CompilerServices
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Namespace Common.UserControls.FindListUserControl
Public Class FindListUserControlViewModel
	Inherits PropertyChangedBase
	Implements IFindListViewModel

	Public Const ActiveColumnsPropertyName As String = "ActiveColumns"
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
	Public Const ItemsGefiltertPropertyName As String = "ItemsGefiltert"
	Public Const ItemsPropertyName As String = "Items"
	Public Const ItemsQCVPropertyName As String = "ItemsQCV"
	Public Const SearchAsYouTypePropertyName As String = "SearchAsYouType"
	Public Const SearchTermAppliedPropertyName As String = "SearchTermApplied"
	Public Const SearchTermPropertyName As String = "SearchTerm"
	Public Const SelectedItemPropertyName As String = "SelectedItem"
	Public Const SelectedItemsPropertyName As String = "SelectedItems"
	Public Const SelectionModePropertyName As String = "SelectionMode"
	Public Const ShowGroupPanelPropertyName As String = "ShowGroupPanel"
	Public Const TitlePropertyName As String = "Title"
	Public Const WindowTitlePropertyName As String = "WindowTitle"

	Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested
	Public ReadOnly Property ActiveColumns As IEnumerable(Of GridViewDataColumn)
		Get
			' Evaluated lazily on each enumeration, so it always reflects the current
			' IsFilterActive flags. The cast assumes every column's DataContext is a FieldInfo,
			' which CreateColumns guarantees for the columns it builds.
			Return Columns.Where(Function(c As GridViewDataColumn) DirectCast(c.DataContext, FieldInfo).IsFilterActive)
		End Get
	End Property
	''' <summary>
	''' Debounce timer for typing; its Tick is handled by Evt_ApplySearchTermTimer_Tick, and the
	''' constructor sets its interval.
	''' </summary>
	Private WithEvents _ApplySearchTermTimer As New DispatcherTimer()
	Public ReadOnly Property Columns As List(Of GridViewDataColumn)
		Get
			' Created on first access so callers never receive Nothing; CreateColumns reuses and
			' clears this same instance.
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
		Set (value As Boolean)
			If value = _DisplayGrouping Then Return
			_DisplayGrouping = value
			OnPropertyChanged(DisplayGroupingPropertyName)
			' ShowGroupPanel is derived from this flag, so bindings to it must be notified too.
			OnPropertyChanged(ShowGroupPanelPropertyName)
		End Set
	End Property
	Public Property DisplayHighlighting As Boolean
		Get
			Return _DisplayHighlighting
		End Get
		Set (value As Boolean)
			If value = _DisplayHighlighting Then Return
			_DisplayHighlighting = value
			OnPropertyChanged(DisplayHighlightingPropertyName)
		End Set
	End Property
	Public Property DisplaySearchAsYouType As Boolean
		Get
			Return _DisplaySearchAsYouType
		End Get
		Set (value As Boolean)
			If value = _DisplaySearchAsYouType Then Return
			_DisplaySearchAsYouType = value
			OnPropertyChanged(DisplaySearchAsYouTypePropertyName)
		End Set
	End Property
	Public Property DisplaySearchTerm As Boolean
		Get
			Return _DisplaySearchTerm
		End Get
		Set (value As Boolean)
			If value = _DisplaySearchTerm Then Return
			_DisplaySearchTerm = value
			OnPropertyChanged(DisplaySearchTermPropertyName)
		End Set
	End Property
	Public Property ExtraSettingsVM As Object
		Get
			Return _ExtraSettingsVM
		End Get
		Set (value As Object)
			' There is no equality check, so both notifications are raised even when the same
			' object is assigned again.
			_ExtraSettingsVM = value
			OnPropertyChanged(ExtraSettingsVMPropertyName)
			OnPropertyChanged(HasExtraSettingsPropertyName)
		End Set
	End Property
	Public Property FieldInfos As List(Of FieldInfo)
		Get
			Return _FieldInfos
		End Get
		Set (value As List(Of FieldInfo))
			' Handlers are detached from the outgoing FieldInfos so they stop calling back into
			' this instance.
			If Not IsNothing(_FieldInfos) Then
				For Each eFieldInfo In _FieldInfos
					RemoveHandler eFieldInfo.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
				Next
			End If
			_FieldInfos = value
			' Columns must exist before the sort descriptors are built, because
			' CreateColumnSortDescriptors looks columns up by their DataContext.
			CreateColumns()
			CreateColumnSortDescriptors()

			If Not IsNothing(_FieldInfos) Then
				For Each eFieldInfo In _FieldInfos
					' Removing before adding keeps a single handler even if the same FieldInfo
					' instance appears twice in the list.
					RemoveHandler eFieldInfo.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
					AddHandler eFieldInfo.PropertyChanged, AddressOf Evt_FieldInfo_PropertyChanged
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
		Set (value As Color)
			If System.Windows.Media.Color.Equals(value, _HighlightColor) Then Return
			_HighlightColor = value
			OnPropertyChanged(HighlightColorPropertyName)
		End Set
	End Property
	Public Property HighlightFontWeight As FontWeight
		Get
			Return _HighlightFontWeight
		End Get
		Set (value As FontWeight)
			If Object.Equals(value, _HighlightFontWeight) Then Return
			_HighlightFontWeight = value
			OnPropertyChanged(HighlightFontWeightPropertyName)
		End Set
	End Property
	Public Property HighlightingEnabled As Boolean
		Get
			Return _HighlightingEnabled
		End Get
		Set (value As Boolean)
			If Object.Equals(value, _HighlightingEnabled) Then Return
			If value = _HighlightingEnabled Then Return
			_HighlightingEnabled = value
			' Re-runs the search so the descriptor and the selection are refreshed after the flag
			' changes.
			ApplySearchTerm()
			OnPropertyChanged(HighlightingEnabledPropertyName)
		End Set
	End Property
	Public Property IsFilterEnabled As Boolean
		Get
			Return _IsFilterEnabled
		End Get
		Set(value As Boolean)
			If value = _IsFilterEnabled Then Return
			_IsFilterEnabled = value
			' Reading TextSearchFilterDescriptor may create it here, provided the view is loaded
			' and items are present.
			If Not IsNothing(TextSearchFilterDescriptor) Then TextSearchFilterDescriptor.IsEnabled = _IsFilterEnabled
			OnPropertyChanged(IsFilterEnabledPropertyName)
		End Set
	End Property
	Public Property IsGroupingEnabled As Boolean
		Get
			Return _IsGroupingEnabled
		End Get
		Set (value As Boolean)
			If value = _IsGroupingEnabled Then Return
			_IsGroupingEnabled = value
			' Turning grouping off drops the current group descriptors; turning it back on does
			' not restore them.
			If Not _IsGroupingEnabled AndAlso Not IsNothing(ItemsQCV) AndAlso Not IsNothing(ItemsQCV.GroupDescriptors) Then ItemsQCV.GroupDescriptors.Clear()
			OnPropertyChanged(IsGroupingEnabledPropertyName)
			OnPropertyChanged(ShowGroupPanelPropertyName)
		End Set
	End Property
	Public ReadOnly Property IsTextSearchLocked As Boolean
		Get
			' Returns True when Items is Nothing or yields no non-Nothing elements, since OfType
			' skips Nothing. Each read enumerates the whole sequence.
			If Not IsNothing(Items) AndAlso Items.OfType(Of Object).Count <> 0 Then Return False
			Return True
		End Get
	End Property
	Public Property IsViewLoaded As Boolean
		Get
			Return _IsViewLoaded
		End Get
		Set (value As Boolean)
			If value = _IsViewLoaded Then Return
			_IsViewLoaded = value
			OnPropertyChanged(IsViewLoadedPropertyName)
		End Set
	End Property
	Public Property Items As IEnumerable
		Get
			Return _Items
		End Get
		Set (value As IEnumerable)
			' Derived state is reset so that the next reads of ItemsQCV and
			' TextSearchFilterDescriptor build fresh instances for the new source. The new
			' descriptor holds no search term until ApplySearchTerm runs again.
			_Items = value
			_ItemsQCV = Nothing
			_TextSearchFilterDescriptor = Nothing
			_SelectedItem = Nothing
			OnPropertyChanged(ItemsPropertyName)
			OnPropertyChanged(IsTextSearchLockedPropertyName)
			OnPropertyChanged(ItemsQCVPropertyName)
			OnPropertyChanged(ItemsGefiltertPropertyName)
			OnPropertyChanged(SelectedItemsPropertyName)
			OnPropertyChanged(SelectedItemPropertyName)
		End Set
	End Property
	Public ReadOnly Property ItemsGefiltert As List(Of Object)
		Get
			' Refresh forces filtering, sorting and grouping to be re-evaluated before the rows
			' are read.
			If IsNothing(ItemsQCV) Then Return New List(Of Object)
			ItemsQCV.Refresh()

			' While grouped, the view enumerates groups rather than rows, so the rows are
			' flattened in group order through GroupRows.
			If Not IsNothing(ItemsQCV.Groups) AndAlso ItemsQCV.Groups.Count > 0 Then
				Dim listOfGroups = ItemsQCV.Groups.OfType(Of QueryableCollectionViewGroup).ToList()
				Dim listOfItems = listOfGroups.SelectMany(Function(g As QueryableCollectionViewGroup) GroupRows(g)).ToList()
				Return listOfItems
			End If
			Return ItemsQCV.OfType(Of Object).ToList()
		End Get
	End Property
	Public ReadOnly Property ItemsQCV As QueryableCollectionView
		Get
			' Stays Nothing while Items is Nothing; otherwise one view is built and kept until
			' Items is replaced.
			If IsNothing(_ItemsQCV) AndAlso Not IsNothing(_Items) Then _ItemsQCV = New QueryableCollectionView(_Items)
			Return _ItemsQCV
		End Get
	End Property
	Public Property SearchAsYouType As Boolean
		Get
			Return _SearchAsYouType
		End Get
		Set (value As Boolean)
			If value = _SearchAsYouType Then Return
			_SearchAsYouType = value
			' Enabling the flag applies the current term at once; disabling it stops any pending
			' tick, so no delayed search fires afterwards.
			If _SearchAsYouType Then
				ApplySearchTerm()
			Else
				_ApplySearchTermTimer.Stop()
			End If
			OnPropertyChanged(SearchAsYouTypePropertyName)
		End Set
	End Property
	Public Property SearchTerm As String
		Get
			Return _SearchTerm
		End Get
		Set (value As String)
			' String.Equals treats Nothing and "" as different, so changing from Nothing to ""
			' counts as a change.
			If String.Equals(value, _SearchTerm) Then Return
			_SearchTerm = value
			If SearchAsYouType Then
				' Stop then Start restarts the 500 ms countdown on every keystroke. For example,
				' typing "abc" with 200 ms gaps triggers one search, 500 ms after the "c".
				_ApplySearchTermTimer.Stop()
				_ApplySearchTermTimer.Start()
			End If
			OnPropertyChanged(SearchTermPropertyName)
		End Set
	End Property
	Public ReadOnly Property SearchTermApplied As String
		Get
			If IsNothing(TextSearchFilterDescriptor) Then Return String.Empty
			' The descriptor's term is Nothing until the first ApplySearchTerm, so an empty string
			' is returned in its place.
			Return If(TextSearchFilterDescriptor.SearchTerm, String.Empty)
		End Get
	End Property
	Public Property SelectedItem As Object
		Get
			Return _SelectedItem
		End Get
		Set (value As Object)
			' Has no equality check, so every assignment raises the notification.
			_SelectedItem = value
			OnPropertyChanged(SelectedItemPropertyName)
		End Set
	End Property
	Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
		Get
			Return _SelectedItems
		End Get
	End Property
	Public WriteOnly Property SelectedItemsSetter As ObservableCollection(Of Object)
		Set(value As ObservableCollection(Of Object))
			' Replaces the whole collection reference; SelectedItems stays Nothing until this
			' setter is used.
			_SelectedItems = value
			OnPropertyChanged(SelectedItemsPropertyName)
		End Set
	End Property
	Public Property SelectionMode As System.Windows.Controls.SelectionMode
		Get
			Return _SelectionMode
		End Get
		Set (value As System.Windows.Controls.SelectionMode)
			If value = _SelectionMode Then Return
			_SelectionMode = value
			OnPropertyChanged(SelectionModePropertyName)
		End Set
	End Property
	Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
		Get
			Return _Settings
		End Get
	End Property
	Public ReadOnly Property ShowGroupPanel As Boolean
		Get
			' True only when the group panel is both allowed by DisplayGrouping and switched on
			' through IsGroupingEnabled.
			Return DisplayGrouping And IsGroupingEnabled
		End Get
	End Property
	Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
		Get
			Return _StorageKey
		End Get
	End Property
	Private ReadOnly Property TextSearchFilterDescriptor() As TextSearchFilterDescriptor
		Get
			' Returns Nothing until the view is loaded and items exist. Callers that get Nothing
			' skip their filter work. It starts with the columns active at creation; later changes
			' are pushed in by Evt_FieldInfo_PropertyChanged. It is added once to each new
			' ItemsQCV, because replacing Items clears both.
			If IsNothing(_TextSearchFilterDescriptor) AndAlso (IsViewLoaded And Not IsNothing(ItemsQCV)) Then
				_TextSearchFilterDescriptor = New TextSearchFilterDescriptor(ActiveColumns) With {.IsEnabled = IsFilterEnabled}
				ItemsQCV.FilterDescriptors.Add(_TextSearchFilterDescriptor)
			End If
			Return _TextSearchFilterDescriptor
		End Get
	End Property
	Public Property Title As String
		Get
			Return _Title
		End Get
		Set (value As String)
			' Nothing is normalized to "", so Title never returns Nothing once set.
			Dim strTitle = If(value, "")
			If String.Equals(strTitle, _Title) Then Return
			_Title = strTitle
			OnPropertyChanged(TitlePropertyName)
			OnPropertyChanged(WindowTitlePropertyName)
		End Set
	End Property
	Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
		Get
			Dim strResult = Title
			' Example: with Title "Kunden", 3 rows in the view and SearchTerm "Meier", the result
			' is "Kunden: 3 Einträge mit Meier gefunden". A count of 1 uses "Eintrag", and an
			' empty term still appends the suffix.
			If Not IsNothing(SearchTerm) And Not IsNothing(ItemsQCV) Then strResult &= String.Format(": {0} {1} mit {2} gefunden", ItemsQCV.Count, If(ItemsQCV.Count = 1, "Eintrag", "Einträge"), SearchTerm)
			Return strResult
		End Get
	End Property
	Private Sub Evt_ApplySearchTermTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _ApplySearchTermTimer.Tick
		' Stopping first makes each burst of typing produce a single search.
		_ApplySearchTermTimer.Stop()
		ApplySearchTerm()
	End Sub
	Private Sub Evt_FieldInfo_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
		Select Case e.PropertyName
			' Only IsFilterActive is handled: the descriptor receives the new set of active
			' columns and the search is re-run. The ActiveColumns notification is raised even when
			' no descriptor exists yet.
			Case "IsFilterActive"
				If Not IsNothing(TextSearchFilterDescriptor) Then
					TextSearchFilterDescriptor.Columns = ActiveColumns
					ApplySearchTerm()
				End If
				OnPropertyChanged(ActiveColumnsPropertyName)
		End Select
	End Sub
	Public Sub New(ByVal pSettings As ISettings, ByVal pstrStorageKey As String)
		MyBase.New()
		' 500 ms debounce delay for search-as-you-type.
		_ApplySearchTermTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)

		_Settings = pSettings
		' Example: the key "Artikel" becomes "Artikel_FindList"; a Nothing or empty key gives an
		' empty string.
		_StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_FindList", String.Empty)
	End Sub
	Public Sub ApplySearchTerm()
		' Does nothing until the view is loaded and items exist.
		If IsNothing(TextSearchFilterDescriptor) Then Return
		TextSearchFilterDescriptor.SearchTerm = SearchTerm
		' Selects the first row of the refreshed, group-flattened result, or Nothing when no row
		' matches.
		SelectedItem = ItemsGefiltert.FirstOrDefault()
		OnPropertyChanged(SearchTermAppliedPropertyName)
		OnPropertyChanged(WindowTitlePropertyName)
	End Sub
	''' <summary>
	''' The rows of a group; with grouping by several columns its items are subgroups, whose rows are taken in turn.
	''' </summary>
	Private Shared Function GroupRows(ByVal pGroup As QueryableCollectionViewGroup) As IEnumerable(Of Object)
		' Recurses through each level of subgroups, so grouping by several columns still yields
		' plain rows.
		If pGroup.HasSubgroups Then Return pGroup.Subgroups.OfType(Of QueryableCollectionViewGroup)().SelectMany(Function(g) GroupRows(g))
		Return pGroup.Items.OfType(Of Object)()
	End Function
	Private Sub CreateColumns()
		' Columns are rebuilt from scratch; bindings to the Columns list see the same list
		' instance, now holding new column objects.
		Columns.Clear()

		If Not IsNothing(_FieldInfos) Then
			For Each eFieldInfo In _FieldInfos
				Dim elColumn As New GridViewDataColumn()
				With elColumn
					.TabStopMode = GridViewTabStop.Skip
					' The data binding resolves FieldName against each row. The SetBinding calls
					' below resolve against the FieldInfo set as DataContext, so header, width and
					' visibility follow that FieldInfo's properties.
					.DataMemberBinding = New Binding(eFieldInfo.FieldName)
					.DataContext = eFieldInfo
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.HeaderProperty, "Header")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.IsReadOnlyProperty, "IsReadOnly")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.IsSortableProperty, "IsSortable")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.IsFilterableProperty, "IsFilterable")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.IsVisibleProperty, "IsVisible")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.WidthProperty, "Width")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.MaxWidthProperty, "MaxWidth")
					.SetBinding(GridViewBoundColumnBase.DataFormatStringProperty, "DataFormatString")
					.SetBinding(Telerik.Windows.Controls.GridViewColumn.TextAlignmentProperty, "TextAlignment")
				End With
				Columns.Add(elColumn)
			Next
		End If

		OnPropertyChanged(ColumnsPropertyName)
		OnPropertyChanged(ActiveColumnsPropertyName)
	End Sub
	Private Sub CreateColumnSortDescriptors()
		ColumnSortDescriptors.Clear()

		If Not IsNothing(_FieldInfos) Then
			' FieldInfos without a SortDirection are skipped, and the rest are ordered by
			' SortOrder. Example: A with SortOrder 2 and B with SortOrder 1 give B first, then A.
			Dim listOfFieldInfos As List(Of FieldInfo) = (From fi In _FieldInfos Where Not IsNothing(fi.SortDirection) Order By fi.SortOrder).ToList
			For Each eFieldInfo In listOfFieldInfos
				' Matched by reference against the column built for the same FieldInfo in
				' CreateColumns.
				Dim elColumn As GridViewDataColumn = Columns.FirstOrDefault(Function(c As GridViewDataColumn) c.DataContext Is eFieldInfo)
				Dim elColumnSortDescriptor As New ColumnSortDescriptor() With {.Column = elColumn, .SortDirection = eFieldInfo.SortDirection}
				ColumnSortDescriptors.Add(elColumnSortDescriptor)
			Next
		End If

		OnPropertyChanged(ColumnSortDescriptorsPropertyName)
	End Sub
	Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
		Dim objValue As Object = Nothing

		' Requires Settings to be non-Nothing. A Nothing result leaves the current value in place.
		objValue = Settings.ReadSetting(StorageKey, SearchAsYouTypePropertyName, GetType(Boolean))
		If Not IsNothing(objValue) Then SearchAsYouType = CBool(objValue)

		objValue = Settings.ReadSetting(StorageKey, HighlightingEnabledPropertyName, GetType(Boolean))
		' Changing this flag through its setter also re-runs the search.
		If Not IsNothing(objValue) Then HighlightingEnabled = CBool(objValue)
	End Sub
	Public Sub RaiseSelectionRequested()
		RaiseEvent SelectionRequested(Me, New CancelEventArgs())
	End Sub
	Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
		' Both values are written inside one ambient transaction, and Complete is reached only if
		' both writes succeed. A settings store that enlists therefore commits both values or
		' neither.
		Using elTransactionScope As New TransactionScope()
			Settings.WriteSetting(StorageKey, SearchAsYouTypePropertyName, SearchAsYouType)
			Settings.WriteSetting(StorageKey, HighlightingEnabledPropertyName, HighlightingEnabled)
			elTransactionScope.Complete()
		End Using
	End Sub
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
	''' <summary>
	''' Off by default; LoadSettings may switch it on from stored values.
	''' </summary>
	Private _HighlightingEnabled As Boolean = False
	Private _IsFilterEnabled As Boolean = True
	Private _IsGroupingEnabled As Boolean = False
	Private _IsViewLoaded As Boolean = False
	Private _Items As IEnumerable
	Private _ItemsQCV As QueryableCollectionView
	''' <summary>
	''' Off by default; LoadSettings may switch it on from stored values.
	''' </summary>
	Private _SearchAsYouType As Boolean = False
	''' <summary>
	''' Nothing until the user types; WindowTitle appends its suffix only once this is non-Nothing.
	''' </summary>
	Private _SearchTerm As String = Nothing
	Private _SelectedItem As Object
	Private _SelectedItems As ObservableCollection(Of Object)
	Private _SelectionMode As System.Windows.Controls.SelectionMode = System.Windows.Controls.SelectionMode.Single
	Private _Settings As ISettings
	Private _StorageKey As String
	Private _TextSearchFilterDescriptor As TextSearchFilterDescriptor
	Private _Title As String = ""
End Class
End Namespace
