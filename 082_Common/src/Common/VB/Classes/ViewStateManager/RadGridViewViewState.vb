' Persists the layout of a Telerik RadGridView (column widths, display order, sorting and
' grouping) as settings text and restores it onto a grid. MapFromView reads the live grid into one
' ColumnSetting per column, and Save writes those entries as six CRLF-separated lines of
' space-separated numbers. Load parses that text back into ColumnSettings, and MapToView applies
' them to a grid by column position. Four Boolean dependency properties switch each aspect on or
' off in both Save and MapToView. The ColumnSettings list is the state that these methods share.
Imports System.ComponentModel
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Namespace Common.VB.Classes.ViewStateManager

	Public Class RadGridViewViewState
		Inherits ViewStateBase

		''' <summary>
		''' Per-column snapshot, keyed by the column's position in RadGridView.Columns; a value of
		''' -1 in SortDirection, SortOrder or ColumnGroupDescriptorOrder means the column is not
		''' sorted or not grouped.
		''' </summary>
		Private Class ColumnSetting
			Public ColumnIndex As Integer = 0
			Public ColumnOrder As Integer = 0
			Public ColumnWidth As GridViewLength = GridViewLength.Auto
			Public SortDirection As Integer = -1
			Public SortOrder As Integer = -1
			Public ColumnGroupDescriptorOrder As Integer = -1
			''' <summary>
			''' 0 means ascending and 1 means descending; MapFromView stores -1 for any other
			''' direction.
			''' </summary>
			Public ColumnGroupDescriptorSortDirection As Integer = 0
		End Class

		Private _ColumnSettings As New List(Of ColumnSetting)

		Private ReadOnly Property ColumnSettings As List(Of ColumnSetting)
			Get
				Return _ColumnSettings
			End Get
		End Property

		''' <summary>
		''' All four switches default to True, so every aspect is saved and restored unless a
		''' consumer turns it off.
		''' </summary>
		Public Shared ReadOnly IsColOrderEnabledProperty As DependencyProperty = DependencyProperty.Register("IsColOrderEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
		Public Shared ReadOnly IsColSortEnabledProperty As DependencyProperty = DependencyProperty.Register("IsColSortEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
		Public Shared ReadOnly IsColWidthsEnabledProperty As DependencyProperty = DependencyProperty.Register("IsColWidthsEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
		Public Shared ReadOnly IsGroupPanelSaveEnabledProperty As DependencyProperty = DependencyProperty.Register("IsGroupPanelSaveEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))

		Public Property IsColOrderEnabled As Boolean
			Get
				Return GetValue(IsColOrderEnabledProperty)
			End Get
			Set(value As Boolean)
				SetValue(IsColOrderEnabledProperty, value)
			End Set
		End Property

		Public Property IsColSortEnabled As Boolean
			Get
				Return GetValue(IsColSortEnabledProperty)
			End Get
			Set(value As Boolean)
				SetValue(IsColSortEnabledProperty, value)
			End Set
		End Property

		Public Property IsColWidthsEnabled As Boolean
			Get
				Return GetValue(IsColWidthsEnabledProperty)
			End Get
			Set(value As Boolean)
				SetValue(IsColWidthsEnabledProperty, value)
			End Set
		End Property

		Public Property IsGroupPanelSaveEnabled As Boolean
			Get
				Return GetValue(IsGroupPanelSaveEnabledProperty)
			End Get
			Set(value As Boolean)
				SetValue(IsGroupPanelSaveEnabledProperty, value)
			End Set
		End Property


		Public Sub New()
		End Sub

		Public Sub New(ByVal pstrViewName As String, ByVal pstrGridViewName As String, ByVal pSettings As Common.VB.Interfaces.ISettings)
			MyBase.New(pstrViewName, pstrGridViewName, pSettings)
		End Sub

		Public Overrides Sub Load()
			Dim parameterString As Object = Nothing
			Dim lstSettings As List(Of String) = Nothing
			Dim lstSublistSettings As String = Nothing
			Dim i As Integer
			Dim maxColOrderNumber As Integer

			parameterString = Settings.ReadSetting(Me.ViewName, ControlName, GetType(String))
			If (Not IsNothing(parameterString)) Then
				' CRLF and LF are both normalised to CR before splitting, so stored text with any
				' line-ending style yields the same line list.
				lstSettings = CType(parameterString, String).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(New [Char]() {vbCr(0)}).ToList
				ColumnSettings.Clear()
				If lstSettings.Count > 1 Then
					lstSublistSettings = lstSettings.Item(1)
					If (Not String.IsNullOrEmpty(lstSublistSettings)) Then
						' An empty separator array makes String.Split break on whitespace,
						' matching the single spaces Save writes between values.
						Dim iSettings As String() = lstSublistSettings.Split(New [Char]() {})
						For i = 0 To iSettings.Length - 1
							If (i >= ColumnSettings.Count) Then
								ColumnSettings.Add(New ColumnSetting)
								ColumnSettings(i).ColumnIndex = i
							End If
							' CType throws on a non-numeric token, which aborts the rest of the
							' load.
							ColumnSettings(i).ColumnOrder = CType(iSettings(i), Integer)
						Next
					End If
				End If
				If lstSettings.Count > 0 Then
					lstSublistSettings = lstSettings.Item(0)
					If (Not String.IsNullOrEmpty(lstSublistSettings)) Then
						Dim converter As New GridViewLengthConverter

						Dim iSettings As String() = lstSublistSettings.Split(New [Char]() {})
						For i = 0 To iSettings.Length - 1
							If (i >= ColumnSettings.Count) Then
								' A line longer than the lines already parsed adds entries whose
								' ColumnOrder continues after the highest order seen. For example,
								' an order line "1 0" and a widths line with three values give the
								' third column ColumnOrder 2. If the order line is empty,
								' DefaultIfEmpty(-1) makes the first entry 0, then 1, and so on.
								maxColOrderNumber = (ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max) + 1
								ColumnSettings.Add(New ColumnSetting)
								ColumnSettings(i).ColumnIndex = i
								ColumnSettings(i).ColumnOrder = maxColOrderNumber
							End If
							' Widths are parsed with the invariant culture through
							' GridViewLengthConverter, the counterpart of the
							' GridViewLength.ToString output Save writes.
							ColumnSettings(i).ColumnWidth = CType(converter.ConvertFromInvariantString(iSettings(i)), GridViewLength)
						Next
					End If
				End If
				If lstSettings.Count > 2 Then
					lstSublistSettings = lstSettings.Item(2)
					If (Not String.IsNullOrEmpty(lstSublistSettings)) Then
						Dim iSettings As String() = lstSublistSettings.Split(New [Char]() {})
						For i = 0 To iSettings.Length - 1
							If (i >= ColumnSettings.Count) Then
								maxColOrderNumber = (ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max) + 1
								ColumnSettings.Add(New ColumnSetting)
								ColumnSettings(i).ColumnIndex = i
								ColumnSettings(i).ColumnOrder = maxColOrderNumber
							End If
							ColumnSettings(i).SortDirection = CType(iSettings(i), Integer)
						Next
					End If
				End If
				If lstSettings.Count > 3 Then
					lstSublistSettings = lstSettings.Item(3)
					If (Not String.IsNullOrEmpty(lstSublistSettings)) Then
						Dim iSettings As String() = lstSublistSettings.Split(New [Char]() {})
						For i = 0 To iSettings.Length - 1
							If (i >= ColumnSettings.Count) Then
								maxColOrderNumber = (ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max) + 1
								ColumnSettings.Add(New ColumnSetting)
								ColumnSettings(i).ColumnIndex = i
								ColumnSettings(i).ColumnOrder = maxColOrderNumber
							End If
							ColumnSettings(i).SortOrder = CType(iSettings(i), Integer)
						Next
					End If
				End If
				If lstSettings.Count > 4 Then
					lstSublistSettings = lstSettings.Item(4)
					If (Not String.IsNullOrEmpty(lstSublistSettings)) Then
						Dim iSettings As String() = lstSublistSettings.Split(New [Char]() {})
						For i = 0 To iSettings.Length - 1
							If (i >= ColumnSettings.Count) Then
								maxColOrderNumber = (ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max) + 1
								ColumnSettings.Add(New ColumnSetting)
								ColumnSettings(i).ColumnIndex = i
								ColumnSettings(i).ColumnOrder = maxColOrderNumber
							End If
							ColumnSettings(i).ColumnGroupDescriptorOrder = CType(iSettings(i), Integer)
						Next
					End If
				End If
				If lstSettings.Count > 5 Then
					lstSublistSettings = lstSettings.Item(5)
					If (Not String.IsNullOrEmpty(lstSublistSettings)) Then
						Dim iSettings As String() = lstSublistSettings.Split(New [Char]() {})
						For i = 0 To iSettings.Length - 1
							If (i >= ColumnSettings.Count) Then
								maxColOrderNumber = (ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max) + 1
								ColumnSettings.Add(New ColumnSetting)
								ColumnSettings(i).ColumnIndex = i
								ColumnSettings(i).ColumnOrder = maxColOrderNumber
							End If
							ColumnSettings(i).ColumnGroupDescriptorSortDirection = CType(iSettings(i), Integer)
						Next
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Rebuilds ColumnSettings from scratch, one entry per column, in the order of the Columns
		''' collection.
		''' </summary>
		Public Overrides Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
			Dim lRadGridView As RadGridView = CType(Me.FindControl(pSourceView), RadGridView)
			Dim lLstColumns As List(Of GridViewColumn) = lRadGridView.Columns.OfType(Of GridViewColumn).ToList
			ColumnSettings.Clear()

			For i = 0 To lLstColumns.Count - 1
				Dim lColumn As GridViewColumn = lLstColumns.Item(i)
				ColumnSettings.Add(New ColumnSetting)
				ColumnSettings(i).ColumnIndex = i
				ColumnSettings(i).ColumnOrder = lColumn.DisplayIndex
				ColumnSettings(i).ColumnWidth = lColumn.Width
				' SortOrder is the column's position among the grid's ColumnSortDescriptors, or -1
				' if the column is not sorted.
				ColumnSettings(i).SortOrder = lRadGridView.SortDescriptors.OfType(Of ColumnSortDescriptor).ToList.FindIndex(Function(csd) csd.Column Is lColumn)
				If ColumnSettings(i).SortOrder < 0 Then
					ColumnSettings(i).SortDirection = -1
				Else
					' The stored direction is the ListSortDirection converted to Integer, so 0 is
					' ascending and 1 is descending.
					ColumnSettings(i).SortDirection = lRadGridView.SortDescriptors(ColumnSettings(i).SortOrder).SortDirection
				End If


				Dim tempCount = lRadGridView.GroupDescriptors.OfType(Of ColumnGroupDescriptor).Count
				For r = 0 To tempCount - 1
					Dim tempCGD As ColumnGroupDescriptor = CType(lRadGridView.GroupDescriptors(r), ColumnGroupDescriptor)
					' Group descriptors are matched to the column by comparing header text rather
					' than column identity, so the group position r is stored for the column whose
					' header matches.
					If tempCGD.Column.Header.ToString = lColumn.Header.ToString Then
						ColumnSettings(i).ColumnGroupDescriptorOrder = r
						ColumnSettings(i).ColumnGroupDescriptorSortDirection = If(tempCGD.SortDirection = ListSortDirection.Ascending, 0, If(tempCGD.SortDirection = ListSortDirection.Descending, 1, -1))
					End If
				Next
			Next
		End Sub

		''' <summary>
		''' Settings are applied by index into lRadGridView.Columns, so they only fit a grid whose
		''' columns keep the same sequence as when they were captured. Entries beyond the grid's
		''' column count are skipped.
		''' </summary>
		Public Overrides Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
			Dim lRadGridView As RadGridView = CType(Me.FindControl(pDestView), RadGridView)
			Dim i As Integer
			Dim k As Integer

			If Me.IsColWidthsEnabled Then
				For i = 0 To Me.ColumnSettings.Count - 1
					If i < lRadGridView.Columns.Count Then
						lRadGridView.Columns.Item(i).Width = Me.ColumnSettings(i).ColumnWidth
					End If
				Next
			End If
			If Me.IsColOrderEnabled Then
				' The whole assignment pass runs twice, so each column's DisplayIndex is assigned
				' again after every other column has been assigned once.
				For k = 1 To 2
					For i = 0 To Me.ColumnSettings.Count - 1
						If i < lRadGridView.Columns.Count And ColumnSettings(i).ColumnOrder < lRadGridView.Columns.Count And ColumnSettings(i).ColumnOrder >= 0 Then
							lRadGridView.Columns.Item(i).DisplayIndex = Me.ColumnSettings(i).ColumnOrder
						Else
							' Out-of-range entries are only logged as warnings; the remaining
							' columns are still processed.
							Logging.Logger.WriteEntry("RadGridViewViewState.MapToView: unzulässige Anzahl an Spalteneinstellungen (" & i.ToString & ") oder unzulässigen Spalten-Index (" & ColumnSettings(i).ColumnOrder.ToString & ") vorgefunden.", TraceEventType.Warning, "")
						End If
					Next
				Next
			End If
			If Me.IsColSortEnabled Then
				lRadGridView.SortDescriptors.Clear()
				' Only sorted columns (SortDirection >= 0) are re-added, in ascending SortOrder,
				' so the first sort key is added first. Existing descriptors are cleared first, so
				' a saved state with no sorted columns leaves the grid unsorted.
				For Each cs As ColumnSetting In Me.ColumnSettings.Where(Function(c) c.SortDirection >= 0).OrderBy(Function(c) c.SortOrder).ToList
					If cs.ColumnIndex < lRadGridView.Columns.Count Then
						Dim tempCSD As New ColumnSortDescriptor With {.Column = lRadGridView.Columns.Item(cs.ColumnIndex)}
						tempCSD.SortDirection = cs.SortDirection
						lRadGridView.SortDescriptors.Add(tempCSD)
					End If
				Next
			End If

			If Me.IsGroupPanelSaveEnabled Then
				lRadGridView.GroupDescriptors.Clear()
				' Groups are rebuilt in their stored ColumnGroupDescriptorOrder sequence after
				' clearing the existing ones, which restores the nesting order of the group panel.
				For Each cs As ColumnSetting In Me.ColumnSettings.Where(Function(c) c.ColumnGroupDescriptorOrder >= 0).OrderBy(Function(c) c.ColumnGroupDescriptorOrder).ToList
					If cs.ColumnIndex < lRadGridView.Columns.Count Then
						Dim tempColumn As GridViewColumn = lRadGridView.Columns.Item(cs.ColumnIndex)
						' 1 maps to Descending; 0 and any other value, including -1, fall back to
						' Ascending.
						Dim tempSortDirectionList As ListSortDirection = CType(If(cs.ColumnGroupDescriptorSortDirection = 0, 0, If(cs.ColumnGroupDescriptorSortDirection = 1, 1, 0)), ListSortDirection)

						lRadGridView.GroupDescriptors.Add(New ColumnGroupDescriptor() With {.Column = tempColumn, .SortDirection = tempSortDirectionList})
					End If
				Next
			End If

		End Sub

		''' <summary>
		''' Writes exactly six lines, in this order: widths, display order, sort direction, sort
		''' order, group order, group sort direction. A disabled aspect still writes an empty line,
		''' so line positions stay fixed for Load. For example, three columns at display indexes 2,
		''' 0, 1, with only the middle one sorted descending, give order "2 0 1", direction "-1 1
		''' -1" and sort order "-1 0 -1".
		''' </summary>
		Public Overrides Sub Save()
			' When order saving is on, any negative ColumnOrder cancels the whole save with a
			' warning, and the previously stored setting stays unchanged.
			If Me.IsColOrderEnabled And (Me.ColumnSettings.Any(Function(cs) (cs.ColumnOrder) < 0)) Then
				Logging.Logger.WriteEntry("RadGridViewViewState.Save: Speichern abgebrochen wegen unzulässiger Spaltenanordnungswerte (ColumnOrder).", TraceEventType.Warning, "")
			Else
				Dim listColumnSettings As List(Of String) = New List(Of String)
				Dim settingString As String = ""
				If Me.IsColWidthsEnabled Then
					settingString = String.Join(" ", ColumnSettings.Select(Function(cs) (cs.ColumnWidth).ToString))
				End If
				listColumnSettings.Add(settingString)

				settingString = ""
				If Me.IsColOrderEnabled Then
					settingString = String.Join(" ", ColumnSettings.Select(Function(cs) (cs.ColumnOrder).ToString))
				End If
				listColumnSettings.Add(settingString)

				settingString = ""
				If Me.IsColSortEnabled Then
					settingString = String.Join(" ", ColumnSettings.Select(Function(cs) (cs.SortDirection).ToString))
				End If
				listColumnSettings.Add(settingString)

				settingString = ""
				If Me.IsColSortEnabled Then
					settingString = String.Join(" ", ColumnSettings.Select(Function(cs) (cs.SortOrder).ToString))
				End If
				listColumnSettings.Add(settingString)

				settingString = ""
				If Me.IsGroupPanelSaveEnabled Then
					settingString = String.Join(" ", ColumnSettings.Select(Function(cs) (cs.ColumnGroupDescriptorOrder).ToString))
				End If
				listColumnSettings.Add(settingString)

				settingString = ""
				If Me.IsGroupPanelSaveEnabled Then
					settingString = String.Join(" ", ColumnSettings.Select(Function(cs) (cs.ColumnGroupDescriptorSortDirection).ToString))
				End If
				listColumnSettings.Add(settingString)

				' Lines are joined with CRLF. Load also accepts bare CR or LF, but the values
				' within a line must not contain spaces.
				Dim totalSettingString As String = String.Join(vbCrLf, listColumnSettings)

				Me.Settings.WriteSetting(Me.ViewName, Me.ControlName, totalSettingString)
			End If

		End Sub

	End Class

End Namespace
