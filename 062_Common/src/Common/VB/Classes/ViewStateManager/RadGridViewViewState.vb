' Saves and restores a Telerik RadGridView's column widths, display order, sort descriptors and
' group descriptors as a six-line text block, kept through the base class's Settings under
' ViewName and ControlName. MapFromView reads the grid into a per-column list, and Save turns that
' list into text. Load parses the text back into the same list, and MapToView applies the list to
' a grid. The list is the only state they share, so MapToView applies whatever the last Load or
' MapFromView left there. Four dependency properties switch each aspect on or off for both writing
' and applying.
Imports System.ComponentModel
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Namespace Common.VB.Classes.ViewStateManager
    Public Class RadGridViewViewState
        Inherits ViewStateBase

#Region " - - - Members - - - "
#Region " - - - Properties Propagation - - - "
        ''' <summary>
        ''' One entry per position in the grid's Columns collection, matched by list index and
        ''' ColumnIndex. Load and MapFromView clear and rebuild it; MapToView and Save only read it.
        ''' </summary>
        Private ReadOnly Property ColumnSettings As New List(Of ColumnSetting)
#End Region

#Region " - - - RegisterProperites - - - "

        ''' <summary>
        ''' All four flags default to True, so every aspect is saved and applied unless a flag is
        ''' cleared on the instance.
        ''' </summary>
        Public Shared ReadOnly IsColOrderEnabledProperty As DependencyProperty =
            DependencyProperty.Register("IsColOrderEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
        Public Shared ReadOnly IsColSortEnabledProperty As DependencyProperty =
            DependencyProperty.Register("IsColSortEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
        Public Shared ReadOnly IsColWidthsEnabledProperty As DependencyProperty =
            DependencyProperty.Register("IsColWidthsEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
        Public Shared ReadOnly IsGroupPanelSaveEnabledProperty As DependencyProperty =
            DependencyProperty.Register("IsGroupPanelSaveEnabled", GetType(Boolean), GetType(RadGridViewViewState), New PropertyMetadata(True))
#End Region

#Region " - - - Properties - - - "
        ''' <summary>
        ''' GetValue returns Object; the getter relies on implicit conversion to Boolean.
        ''' </summary>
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
#End Region
#Region " - - - Types - - - "
        ''' <summary> Zur Zwischenhaltung der verschiedenen Einstellungen pro Spalte bei der Serialisierung </summary>
        Private Class ColumnSetting
            Public ColumnIndex As Integer = 0 ' die aktuelle ColumnIndex (also X-Pos) der RadGridViewColumn im Grid (mgl. incl. HierarchyIndent)
            Public ColumnOrder As Integer = 0                                   ' die Anzeigeposition (DisplayIndex) der RadGridViewColumn im Grid
            Public ColumnWidth As GridViewLength = GridViewLength.Auto          ' die Spaltenbreite der RadGridViewColumn im Grid
            ''' <summary>
            ''' MapFromView stores ListSortDirection as an Integer (0 ascending, 1 descending).
            ''' MapToView uses only entries with a value of 0 or more as sort columns.
            ''' </summary>
            Public SortDirection As Integer = -1                                ' die Sortierrichtung (-1 = Not Sorted)
            ''' <summary>
            ''' Position among the grid's ColumnSortDescriptors; FindIndex yields -1 for an unsorted
            ''' column.
            ''' </summary>
            Public SortOrder As Integer = -1                                    ' die wievielte Spalte (0-n) nach Sortierung
            ''' <summary>
            ''' Only entries with 0 or more become group descriptors in MapToView, added in
            ''' ascending order of this value.
            ''' </summary>
            Public ColumnGroupDescriptorOrder As Integer = -1                   ' die wievielte Spalte (0-n) nach GroupDescriptors
            ''' <summary>
            ''' MapFromView may also store -1 here, and MapToView applies any value other than 1 as
            ''' Ascending.
            ''' </summary>
            Public ColumnGroupDescriptorSortDirection As Integer = 0            ' die Sortierrichtung (0 = Ascending, 1 = Descending)
        End Class
#End Region
#End Region

#Region " - - - Construction - - - "
        Public Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' The arguments go unchanged to the base constructor. Load and Save address the stored
        ''' text by the base's ViewName and ControlName through its Settings.
        ''' </summary>
        Public Sub New(pstrViewName As String, pstrGridViewName As String, pSettings As Interfaces.ISettings)

            MyBase.New(pstrViewName, pstrGridViewName, pSettings)

        End Sub
#End Region

#Region " - - - IViewState Implementation - - - "
        ''' <summary>
        ''' Text layout is one line per aspect: 0 widths, 1 display order, 2 sort direction, 3 sort
        ''' order, 4 group order, 5 group sort direction. Each line holds space-separated values,
        ''' one per column index. If no setting is stored, the method does nothing, and
        ''' ColumnSettings keeps its previous content.
        ''' </summary>
        Public Overrides Sub Load()

            Dim strViewStateData As Object = Settings.ReadSetting(ViewName, ControlName, GetType(String))

            If Not IsNothing(strViewStateData) Then
                Dim strData As String = CStr(strViewStateData)
                ' Save joins lines with CRLF, but the stored text may use CRLF or LF. Reducing
                ' both to CR lets the split below produce exactly one entry per line.
                strData = strData.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)

                ' Spaltenbreiten, Spaltenanordnung, Sortierspalten, Groupierspalten aus den Settings holen
                Dim SettingsData As List(Of String) = strData.Split(vbCr).ToList

                Dim i As Integer
                Dim NewOrderIndex As Integer
                Dim tmpStr As String
                ' The list is cleared only once stored data exists, so a missing setting never
                ' wipes state taken by MapFromView.
                ColumnSettings.Clear()
                ' The order line (index 1) is parsed before the widths line (index 0), so entries
                ' created here carry their stored display order.
                If SettingsData.Count > 1 Then
                    tmpStr = SettingsData(1)
                    If Not String.IsNullOrEmpty(tmpStr) Then
                        ' Split() with no arguments splits on whitespace, the counterpart of the
                        ' single-space join in Save.
                        Dim s As String() = tmpStr.Split()
                        For i = 0 To s.Length - 1
                            If Not i < ColumnSettings.Count Then
                                ColumnSettings.Add(New ColumnSetting)
                                ColumnSettings(i).ColumnIndex = i
                            End If
                            ' The token converts implicitly to Integer; a non-numeric token throws
                            ' an InvalidCastException, and Load stops there.
                            ColumnSettings(i).ColumnOrder = s(i)
                        Next
                    End If
                End If
                If SettingsData.Count > 0 Then
                    tmpStr = SettingsData(0)
                    If Not String.IsNullOrEmpty(tmpStr) Then
                        Dim GVLCvtr As New GridView.GridViewLengthConverter
                        Dim s As String() = tmpStr.Split()
                        For i = 0 To s.Length - 1
                            If Not i < ColumnSettings.Count Then
                                ' A line longer than the order line appends entries placed after
                                ' all known display positions. Example: order "2 0 1" and four
                                ' widths give the fourth entry ColumnOrder 2+1 = 3. With an empty
                                ' order line, the first entry gets -1+1 = 0, then 1, 2 and so on.
                                NewOrderIndex = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max + 1
                                ColumnSettings.Add(New ColumnSetting)
                                ColumnSettings(i).ColumnIndex = i
                                ColumnSettings(i).ColumnOrder = NewOrderIndex
                            End If
                            ' Parses each token with the invariant culture, the counterpart of
                            ' GridViewLength.ToString in Save.
                            ColumnSettings(i).ColumnWidth = CType(GVLCvtr.ConvertFromInvariantString(s(i)), GridViewLength)
                        Next
                    End If
                End If
                ' Sort direction, sort order, group order and group sort direction follow the same
                ' pattern. Missing or empty lines leave the ColumnSetting defaults (-1, -1, -1,
                ' 0).
                If SettingsData.Count > 2 Then
                    tmpStr = SettingsData(2)
                    If Not String.IsNullOrEmpty(tmpStr) Then
                        Dim s As String() = tmpStr.Split()
                        For i = 0 To s.Length - 1
                            If Not i < ColumnSettings.Count Then
                                NewOrderIndex = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max + 1
                                ColumnSettings.Add(New ColumnSetting)
                                ColumnSettings(i).ColumnIndex = i
                                ColumnSettings(i).ColumnOrder = NewOrderIndex
                            End If
                            ColumnSettings(i).SortDirection = s(i)
                        Next
                    End If
                End If
                If SettingsData.Count > 3 Then
                    tmpStr = SettingsData(3)
                    If Not String.IsNullOrEmpty(tmpStr) Then
                        Dim s As String() = tmpStr.Split()
                        For i = 0 To s.Length - 1
                            If Not i < ColumnSettings.Count Then
                                NewOrderIndex = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max + 1
                                ColumnSettings.Add(New ColumnSetting)
                                ColumnSettings(i).ColumnIndex = i
                                ColumnSettings(i).ColumnOrder = NewOrderIndex
                            End If
                            ColumnSettings(i).SortOrder = s(i)
                        Next
                    End If
                End If
                If SettingsData.Count > 4 Then
                    tmpStr = SettingsData(4)
                    If Not String.IsNullOrEmpty(tmpStr) Then
                        Dim s As String() = tmpStr.Split()
                        For i = 0 To s.Length - 1
                            If Not i < ColumnSettings.Count Then
                                NewOrderIndex = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max + 1
                                ColumnSettings.Add(New ColumnSetting)
                                ColumnSettings(i).ColumnIndex = i
                                ColumnSettings(i).ColumnOrder = NewOrderIndex
                            End If
                            ColumnSettings(i).ColumnGroupDescriptorOrder = s(i)
                        Next
                    End If
                End If
                If SettingsData.Count > 5 Then
                    tmpStr = SettingsData(5)
                    If Not String.IsNullOrEmpty(tmpStr) Then
                        Dim s As String() = tmpStr.Split()
                        For i = 0 To s.Length - 1
                            If Not i < ColumnSettings.Count Then
                                NewOrderIndex = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max + 1
                                ColumnSettings.Add(New ColumnSetting)
                                ColumnSettings(i).ColumnIndex = i
                                ColumnSettings(i).ColumnOrder = NewOrderIndex
                            End If
                            ColumnSettings(i).ColumnGroupDescriptorSortDirection = s(i)
                        Next
                    End If
                End If

            End If

        End Sub

        Public Overrides Sub MapFromView(pSourceView As FrameworkElement)

            ' DirectCast throws if the control found for the element is not a RadGridView.
            Dim GridView = DirectCast(FindControl(pSourceView), RadGridView)
            ' A column's position in this list becomes its ColumnIndex, which MapToView uses to
            ' address Columns again. This is the collection position, not the display position.
            Dim gridViewColumns As List(Of Telerik.Windows.Controls.GridViewColumn) = GridView.Columns.OfType(Of GridViewColumn).ToList
            Dim iGrpDesc As Integer
            Dim iOrd As Integer

            ColumnSettings.Clear()
            For iOrd = 0 To gridViewColumns.Count - 1
                ColumnSettings.Add(New ColumnSetting)
                ColumnSettings(iOrd).ColumnIndex = iOrd
                ' Save refuses to write if any value here is negative while order saving is on.
                ColumnSettings(iOrd).ColumnOrder = gridViewColumns(iOrd).DisplayIndex
                ColumnSettings(iOrd).ColumnWidth = gridViewColumns(iOrd).Width
                ' Only ColumnSortDescriptor entries are counted, and the column is matched by
                ' reference. A descriptor of another type does not shift the stored positions.
                ColumnSettings(iOrd).SortOrder = GridView.SortDescriptors.OfType(Of ColumnSortDescriptor).ToList.FindIndex(Function(csd) csd.Column Is gridViewColumns(iOrd))
                If ColumnSettings(iOrd).SortOrder < 0 Then
                    ColumnSettings(iOrd).SortDirection = -1
                Else
                    ' Reads the descriptor at the same position FindIndex returned. The cast gives
                    ' 0 for Ascending and 1 for Descending.
                    ColumnSettings(iOrd).SortDirection = CType(GridView.SortDescriptors.OfType(Of ColumnSortDescriptor).ElementAt(ColumnSettings(iOrd).SortOrder).SortDirection, Integer)
                End If
                ' Group descriptors are matched by header text, not by reference. Two columns with
                ' equal header text both receive the group's order. A column matching several
                ' descriptors keeps the last match.
                For iGrpDesc = 0 To GridView.GroupDescriptors.OfType(Of ColumnGroupDescriptor).Count - 1
                    Dim cgd = GridView.GroupDescriptors.OfType(Of ColumnGroupDescriptor).ElementAt(iGrpDesc)
                    If cgd.Column.Header.ToString = gridViewColumns(iOrd).Header.ToString Then
                        ColumnSettings(iOrd).ColumnGroupDescriptorOrder = iGrpDesc
                        ' 0 and 1 pass through unchanged, and any other value becomes -1.
                        Select Case cgd.SortDirection
                            Case 0
                                ColumnSettings(iOrd).ColumnGroupDescriptorSortDirection = 0
                            Case 1
                                ColumnSettings(iOrd).ColumnGroupDescriptorSortDirection = +1
                            Case Else
                                ColumnSettings(iOrd).ColumnGroupDescriptorSortDirection = -1
                        End Select
                    End If
                Next
            Next

        End Sub

        Public Overrides Sub MapToView(pDestView As FrameworkElement)

            Dim GridView = DirectCast(FindControl(pDestView), RadGridView)
            Dim i As Integer

            ' Die Settings in die richtigen Spalten schreiben
            If IsColWidthsEnabled Then
                ' Widths go to columns by index. Surplus settings are ignored, and grid columns
                ' without a setting keep their width.
                For i = 0 To ColumnSettings.Count - 1
                    If i < GridView.Columns.Count Then
                        GridView.Columns(i).Width = ColumnSettings(i).ColumnWidth
                    End If
                Next
            End If

            ' Setting one column's DisplayIndex shifts the others, so a later assignment can
            ' displace an earlier one. A second pass reapplies every value against the shifted
            ' layout.
            If IsColOrderEnabled Then
                ' mehrmals durchlaufen, falls sich Spaltenordnung stabilisieren muss
                For iPass As Integer = 1 To 2
                    For i = 0 To ColumnSettings.Count - 1
                        ' And evaluates both sides; indexing ColumnSettings(i) is valid because i
                        ' stays below its Count. Entries with a negative or too large ColumnOrder
                        ' are skipped.
                        If i < GridView.Columns.Count And ColumnSettings(i).ColumnOrder < GridView.Columns.Count And ColumnSettings(i).ColumnOrder >= 0 Then
                            GridView.Columns(i).DisplayIndex = ColumnSettings(i).ColumnOrder
                        Else
                            ' Runs once per pass, so each invalid entry is logged twice.
                            Logging.Logger.WriteEntry("RadGridViewViewState.MapToView: unzulässige Anzahl an Spalteneinstellungen (" & i.ToString & ") oder unzulässigen Spalten-Index (" & ColumnSettings(i).ColumnOrder.ToString & ") vorgefunden.", TraceEventType.Warning, "")
                        End If
                    Next
                Next
            End If

            Dim tmpColSort As List(Of ColumnSetting)
            If IsColSortEnabled Then
                ' Existing sorting is removed even when no stored column is sorted, leaving the
                ' grid unsorted in that case.
                GridView.SortDescriptors.Clear()
                ' Ordering by SortOrder restores sort priority. Example: entries with SortOrder 1
                ' and 0 add the SortOrder 0 column first, making it the primary sort.
                tmpColSort = ColumnSettings.Where(Function(cs) cs.SortDirection >= 0).OrderBy(Function(cs) cs.SortOrder).ToList
                For Each cs In tmpColSort
                    If cs.ColumnIndex < GridView.Columns.Count Then
                        Dim csd As New ColumnSortDescriptor
                        csd.Column = GridView.Columns(cs.ColumnIndex)
                        ' The stored Integer is assigned implicitly to ListSortDirection.
                        csd.SortDirection = cs.SortDirection
                        GridView.SortDescriptors.Add(csd)
                    End If
                Next
            End If

            If IsGroupPanelSaveEnabled Then
                Dim cSetList As List(Of ColumnSetting)
                cSetList = ColumnSettings.Where(Function(cs) cs.ColumnGroupDescriptorOrder >= 0).OrderBy(Function(cs) cs.ColumnGroupDescriptorOrder).ToList
                ' Unlike sorting, current grouping is cleared only when at least one stored group
                ' exists. An empty stored grouping leaves the grid's groups as they are.
                If cSetList.Count > 0 Then
                    GridView.GroupDescriptors.Clear()
                End If
                For Each cSet As ColumnSetting In cSetList
                    ' Skips settings for column indexes the grid no longer has.
                    If cSet.ColumnIndex >= GridView.Columns.Count Then Continue For
                    Dim Col As GridViewColumn = GridView.Columns(cSet.ColumnIndex)
                    Dim sortDir As System.ComponentModel.ListSortDirection
                    Select Case cSet.ColumnGroupDescriptorSortDirection
                        Case 0
                            sortDir = ListSortDirection.Ascending
                        Case 1
                            sortDir = ListSortDirection.Descending
                        Case Else
                            sortDir = ListSortDirection.Ascending
                    End Select
                    GridView.GroupDescriptors.Add(New Telerik.Windows.Controls.GridView.ColumnGroupDescriptor With {.Column = Col, .SortDirection = sortDir})
                Next
            End If

        End Sub

        ''' <summary>
        ''' Writes the list as produced by Load or MapFromView. With order saving on, any negative
        ''' ColumnOrder aborts the whole save, and nothing is written.
        ''' </summary>
        Public Overrides Sub Save()

            If IsColOrderEnabled And ColumnSettings.Any(Function(cs) cs.ColumnOrder < 0) Then
                Logging.Logger.WriteEntry("RadGridViewViewState.Save: Speichern abgebrochen wegen unzulässiger Spaltenanordnungswerte (ColumnOrder).", TraceEventType.Warning, "")
            Else

                ' All six lines are always written in fixed order. A disabled aspect becomes an
                ' empty line, so Load's index-based parsing finds each aspect at the same line and
                ' skips the empty ones.
                Dim RegData As New List(Of String)
                Dim GotData As String = ""

                If IsColWidthsEnabled Then
                    ' GridViewLength.ToString is read back in Load by GridViewLengthConverter.
                    GotData = String.Join(" ", ColumnSettings.Select(Function(cs) cs.ColumnWidth.ToString))
                End If
                RegData.Add(GotData)

                GotData = ""
                If IsColOrderEnabled Then
                    GotData = String.Join(" ", ColumnSettings.Select(Function(cs) cs.ColumnOrder.ToString))
                End If
                RegData.Add(GotData)

                GotData = ""
                If IsColSortEnabled Then
                    GotData = String.Join(" ", ColumnSettings.Select(Function(cs) cs.SortDirection.ToString))
                End If
                RegData.Add(GotData)

                GotData = ""
                If IsColSortEnabled Then
                    GotData = String.Join(" ", ColumnSettings.Select(Function(cs) cs.SortOrder.ToString))
                End If
                RegData.Add(GotData)

                GotData = ""
                If IsGroupPanelSaveEnabled Then
                    GotData = String.Join(" ", ColumnSettings.Select(Function(cs) cs.ColumnGroupDescriptorOrder.ToString))
                End If
                RegData.Add(GotData)

                GotData = ""
                If IsGroupPanelSaveEnabled Then
                    GotData = String.Join(" ", ColumnSettings.Select(Function(cs) cs.ColumnGroupDescriptorSortDirection.ToString))
                End If
                RegData.Add(GotData)

                ' CRLF separates lines here, and Load reduces it to CR before splitting.
                Dim KeyWert As String = String.Join(vbCrLf, RegData)

                Settings.WriteSetting(ViewName, ControlName, KeyWert)

            End If
        End Sub
#End Region

    End Class

End Namespace
