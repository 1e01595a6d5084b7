' Captures a RadGridView's column widths, display order and multi-column sort, stores them through
' the ISettings store as one string keyed by view name and control name, and applies them again.
' The values sit in a private list of ColumnSetting records, where entry i belongs to column i of
' the grid's Columns collection. MapFromView fills the list from the grid, Load replaces it from
' stored text, Save turns it into text, and MapToView writes it back to the grid. The stored text
' has four lines: widths, display indices, sort directions and sort positions, each a
' space-separated list with one entry per column. The three Is...Enabled flags decide which parts
' are saved and applied.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Namespace Common.Classes.ViewStateManager
Public Class RadGridViewViewState
    Inherits ViewStateBase

    ''' <summary>
    ''' State of one column. ColumnIndex is its position in Columns, ColumnOrder its DisplayIndex,
    ''' and SortOrder its position among the grid's column sort descriptors. A value of -1 in
    ''' SortDirection and SortOrder marks an unsorted column, which MapToView skips.
    ''' </summary>
    Private Class ColumnSetting
        Public ColumnIndex As Integer = 0
        Public ColumnOrder As Integer = 0
        Public ColumnWidth As GridViewLength = GridViewLength.Auto

        '0 = Ascending
        '1 = Descending
        Public SortDirection As Integer = -1
        Public SortOrder As Integer = -1
    End Class

    ''' <summary>
    ''' Used by all four overridden methods. MapFromView or Load fills it and MapToView or Save
    ''' reads it, so at any moment it holds whatever the last of those two fill steps put there.
    ''' </summary>
    Private _ColumnSettings As New List(Of ColumnSetting)
    Private ReadOnly Property ColumnSettings() As List(Of ColumnSetting)
        Get
            Return _ColumnSettings
        End Get
    End Property

#Region "DependencyProperty IsColOrderEnabled"
    ''' <summary>
    ''' When False, Save writes an empty order line and MapToView leaves each DisplayIndex
    ''' unchanged; the default is True.
    ''' </summary>
    Public Property IsColOrderEnabled() As Boolean
        Get
            Return CBool(GetValue(IsColOrderEnabledProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsColOrderEnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsColOrderEnabledProperty As DependencyProperty _
         = DependencyProperty.Register("IsColOrderEnabled",GetType(Boolean),GetType(RadGridViewViewState),New PropertyMetadata(True))
#End Region

#Region "DependencyProperty IsColSortEnabled"
    ''' <summary>
    ''' Governs both sort lines: directions and positions are saved and applied together or not at
    ''' all; the default is True.
    ''' </summary>
    Public Property IsColSortEnabled() As Boolean
        Get
            Return CBool(GetValue(IsColSortEnabledProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsColSortEnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsColSortEnabledProperty As DependencyProperty _
             = DependencyProperty.Register("IsColSortEnabled",GetType(Boolean),GetType(RadGridViewViewState),New PropertyMetadata(True))
#End Region

#Region "DependencyProperty IsColWidthsEnabled"
    ''' <summary>
    ''' When False, Save writes an empty width line and MapToView leaves column widths unchanged;
    ''' the default is True.
    ''' </summary>
    Public Property IsColWidthsEnabled() As Boolean
        Get
            Return CBool(GetValue(IsColWidthsEnabledProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsColWidthsEnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsColWidthsEnabledProperty As DependencyProperty _
             = DependencyProperty.Register("IsColWidthsEnabled",GetType(Boolean),GetType(RadGridViewViewState),New PropertyMetadata(True))
#End Region

    Public Sub New()
    End Sub

    Public Sub New(ByVal pstrViewName As String, ByVal pstrGridViewName As String, ByVal pSettings As Interfaces.ISettings)
        MyBase.New(pstrViewName, pstrGridViewName, pSettings)
    End Sub

    ''' <summary>
    ''' If ReadSetting returns Nothing, the list is left untouched, so values taken by an earlier
    ''' MapFromView survive. The order line (index 1) is read first, so the entries it creates carry
    ''' the stored display indices before widths (0), directions (2) and sort positions (3) are
    ''' added.
    ''' </summary>
    Public Overrides Sub Load()
        Dim intReihe As Integer = 0
        Dim intReihenfolge As Integer = 0
        Dim objSetting As Object = Nothing

        objSetting = Settings.ReadSetting(ViewName, ControlName, GetType(String))
        If Not IsNothing(objSetting) Then
            Dim strSetting As String = CStr(objSetting)
            ' Turns CRLF and lone LF into CR, so splitting on CR yields the four lines whatever
            ' line endings the store returned.
            strSetting = strSetting.Replace(ControlChars.CrLf, ControlChars.Cr).Replace(ControlChars.Lf, ControlChars.Cr)

            'Auslesen
            Dim strArray As List(Of String) = strSetting.Split(ControlChars.Cr).ToList
            Dim spalteneinstellungen As String
            ColumnSettings.Clear()
            If strArray.Count > 1 Then
                spalteneinstellungen = strArray(1)
                If Not String.IsNullOrEmpty(spalteneinstellungen) Then
                    Dim liste As String() = spalteneinstellungen.Split()
                    For intReihe = 0 To liste.Length - 1
                        ' A line may list more columns than earlier lines created entries for, so
                        ' the list is extended and entry i always belongs to column i.
                        If intReihe >= ColumnSettings.Count Then
                            ColumnSettings.Add(New ColumnSetting)
                            ColumnSettings(intReihe).ColumnIndex = intReihe
                        End If
                        ColumnSettings(intReihe).ColumnOrder = CInt(liste(intReihe))
                    Next intReihe
                End If
            End If
            If strArray.Count > 0 Then
                spalteneinstellungen = strArray(0)
                ' An empty line, written when a part was disabled at save time, is skipped, so
                ' those fields keep their defaults: Auto width, or -1 for the sort fields.
                If Not String.IsNullOrEmpty(spalteneinstellungen) Then
                    Dim breitenconverter As New GridViewLengthConverter()
                    Dim liste As String() = spalteneinstellungen.Split()
                    For intReihe = 0 To liste.Length - 1
                        If intReihe >= ColumnSettings.Count Then
                            ' A new entry gets a display index one past the largest so far, and
                            ' DefaultIfEmpty(-1) makes it 0 on an empty list. Example: orders "2 0
                            ' 1" followed by four widths gives the fourth column order 3; with an
                            ' empty order line the widths create orders 0, 1, 2, and so on.
                            intReihenfolge = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max() + 1
                            ColumnSettings.Add(New ColumnSetting)
                            ColumnSettings(intReihe).ColumnIndex = intReihe
                            ColumnSettings(intReihe).ColumnOrder = intReihenfolge
                        End If
                        ' Reads the text that Save produced with GridViewLength.ToString(), parsed
                        ' with the invariant culture.
                        ColumnSettings(intReihe).ColumnWidth = CType(breitenconverter.ConvertFromInvariantString(liste(intReihe)),  _
                                                                     GridViewLength)
                    Next intReihe
                End If
            End If
            If strArray.Count > 2 Then
                spalteneinstellungen = strArray(2)
                If Not String.IsNullOrEmpty(spalteneinstellungen) Then
                    Dim liste As String() = spalteneinstellungen.Split()
                    For intReihe = 0 To liste.Length - 1
                        If intReihe >= ColumnSettings.Count Then
                            intReihenfolge = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max() + 1
                            ColumnSettings.Add(New ColumnSetting)
                            ColumnSettings(intReihe).ColumnIndex = intReihe
                            ColumnSettings(intReihe).ColumnOrder = intReihenfolge
                        End If
                        ColumnSettings(intReihe).SortDirection = CInt(liste(intReihe))
                    Next intReihe
                End If
            End If
            If strArray.Count > 3 Then
                spalteneinstellungen = strArray(3)
                If Not String.IsNullOrEmpty(spalteneinstellungen) Then
                    Dim liste As String() = spalteneinstellungen.Split()
                    For intReihe = 0 To liste.Length - 1
                        If intReihe >= ColumnSettings.Count Then
                            intReihenfolge = ColumnSettings.Select(Function(cs) cs.ColumnOrder).DefaultIfEmpty(-1).Max() + 1
                            ColumnSettings.Add(New ColumnSetting)
                            ColumnSettings(intReihe).ColumnIndex = intReihe
                            ColumnSettings(intReihe).ColumnOrder = intReihenfolge
                        End If
                        ColumnSettings(intReihe).SortOrder = CInt(liste(intReihe))
                    Next intReihe
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces the list with one entry per column of the live RadGridView, which FindControl
    ''' locates below pSourceView by ControlName.
    ''' </summary>
    Public Overrides Sub MapFromView(ByVal pSourceView As FrameworkElement)
        Dim view As RadGridView = CType(FindControl(pSourceView), RadGridView)
        Dim columns As List(Of GridViewColumn) = view.Columns.OfType(Of GridViewColumn).ToList()

        ColumnSettings.Clear()

        For intReihe = 0 To columns.Count - 1
            Dim column As GridViewColumn = columns(intReihe)
            ColumnSettings.Add(New ColumnSetting())
            ColumnSettings(intReihe).ColumnIndex = intReihe
            ColumnSettings(intReihe).ColumnOrder = column.DisplayIndex
            ColumnSettings(intReihe).ColumnWidth = column.Width
            ' FindIndex gives the column's position among ColumnSortDescriptors only, because
            ' OfType drops other descriptor kinds; it gives -1 when the column is not sorted.
            ' Example: a grid sorted by column C, then by column A, yields C = 0 and A = 1.
            ColumnSettings(intReihe).SortOrder = CType(view.SortDescriptors, Global.System.Collections.IEnumerable).OfType(Of ColumnSortDescriptor)() _
                .ToList().FindIndex(Function(csd) csd.Column Is column)

            If ColumnSettings(intReihe).SortOrder < 0 Then
                ColumnSettings(intReihe).SortDirection = -1
            Else
                ' The same filtered sequence is indexed again at that position, and the direction
                ' is stored as its integer value.
                ColumnSettings(intReihe).SortDirection = CInt(CType(view.SortDescriptors, Global.System.Collections.IEnumerable).OfType(Of ColumnSortDescriptor)().ElementAt( _
                                                                               ColumnSettings(intReihe). _
                                                                                   SortOrder).SortDirection)
            End If
        Next intReihe
    End Sub

    ''' <summary>
    ''' Applies widths, then display indices, then sorting, each only when its flag is set. Entries
    ''' beyond the grid's current column count are ignored, so a grid with fewer columns than were
    ''' stored still gets the rest.
    ''' </summary>
    Public Overrides Sub MapToView(ByVal pDestView As FrameworkElement)
        Dim rgv1 As RadGridView = CType(FindControl(pDestView), RadGridView)
        Dim intReihe As Integer

        'Spaltenbreiten wiederherstellen
        If IsColWidthsEnabled Then
            For intReihe = 0 To ColumnSettings.Count - 1
                If intReihe < CType(rgv1.Columns, Collection(Of GridViewColumn)).Count Then
                    CType(rgv1.Columns, Collection(Of GridViewColumn))(intReihe).Width = ColumnSettings(intReihe).ColumnWidth
                End If
            Next intReihe
        End If

        'Spaltenreihenfolge wiederherstellen
        If IsColOrderEnabled Then
            For intReihe = 0 To ColumnSettings.Count - 1
                If intReihe < CType(rgv1.Columns, Collection(Of GridViewColumn)).Count Then
                    CType(rgv1.Columns, Collection(Of GridViewColumn))(intReihe).DisplayIndex = ColumnSettings(intReihe).ColumnOrder
                End If
            Next intReihe
        End If

        'Sortierung wiederherstellen
        If IsColSortEnabled Then
            ' The existing sort is cleared first, so afterwards the grid is sorted by exactly the
            ' stored columns.
            CType(rgv1.SortDescriptors, Collection(Of ISortDescriptor)).Clear()
            ' Sorting the entries by SortOrder re-adds the descriptors in their saved priority, so
            ' the first one added is the primary sort; for example, an entry with SortOrder 0 is
            ' added before one with SortOrder 1.
            Dim tempListe As List(Of ColumnSetting) = (From cs In ColumnSettings Where cs.SortDirection >= 0 Order By cs. _
                                                       SortOrder Ascending).ToList()
            For Each SpaltenEinstellung As ColumnSetting In tempListe
                If SpaltenEinstellung.ColumnIndex < CType(rgv1.Columns, Collection(Of GridViewColumn)).Count Then
                    Dim csd As New ColumnSortDescriptor()
                    csd.Column = CType(rgv1.Columns, Collection(Of GridViewColumn))(SpaltenEinstellung.ColumnIndex)
                    ' The stored 0 or 1 is cast straight to ListSortDirection.
                    csd.SortDirection = CType(SpaltenEinstellung.SortDirection, ListSortDirection)
                    Dim csdb As ColumnSortDescriptor = csd
                    CType(rgv1.SortDescriptors, Collection(Of ISortDescriptor)).Add(csdb)
                End If
            Next SpaltenEinstellung
        End If
    End Sub

    ''' <summary>
    ''' Always writes four lines joined by CRLF, leaving a line empty when its flag is off, so Load
    ''' finds each part at a fixed line index. It turns the list into text as it stands, so
    ''' MapFromView must run first to capture the grid, as StoreViewState does.
    ''' </summary>
    Public Overrides Sub Save()
        Dim speicherListe As New List(Of String)
        Dim spalteneinstellungen As String = ""

        'Spaltenbreiten speichern
        If IsColWidthsEnabled Then
            spalteneinstellungen = String.Join(" ", ColumnSettings.Select(Function(cs) cs.ColumnWidth.ToString()))
        End If
        speicherListe.Add(spalteneinstellungen)

        'Spaltenreihenfolge speichern
        spalteneinstellungen = ""
        If IsColOrderEnabled Then
            spalteneinstellungen = String.Join(" ", ColumnSettings.Select(Function(cs) cs.ColumnOrder.ToString()))
        End If
        speicherListe.Add(spalteneinstellungen)

        'Spaltensortierung speichern
        spalteneinstellungen = ""
        If IsColSortEnabled Then
            spalteneinstellungen = String.Join(" ", ColumnSettings.Select(Function(cs) cs.SortDirection.ToString()))
        End If
        speicherListe.Add(spalteneinstellungen)

        spalteneinstellungen = ""
        If IsColSortEnabled Then
            spalteneinstellungen = String.Join(" ", ColumnSettings.Select(Function(cs) cs.SortOrder.ToString()))
        End If
        speicherListe.Add(spalteneinstellungen)

        Dim speicherString As String = String.Join(ControlChars.CrLf, speicherListe)
        Settings.WriteSetting(ViewName, ControlName, speicherString)
    End Sub
End Class
End Namespace
