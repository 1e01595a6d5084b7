' Saves and restores a Telerik RadGridView's column widths, column display order and per-column
' sort directions, with the grid located inside a view through ControlName. MapFromView reads the
' three lists from the grid's columns and sort descriptors, Save writes them as three text lines,
' Load parses them back, and MapToView applies them. Three dependency properties, each True by
' default, switch every part on or off in all four steps. A disabled part is left empty and
' written as an empty line, so the other lines keep their positions.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Imports Common.Interfaces


Namespace Classes.ViewStateManager
  Public Class RadGridViewViewState
    Inherits ViewStateBase

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal pstrViewName As String, ByVal pstrGridViewName As String, ByVal pSettings As ISettings)
      MyBase.New(pstrViewName, pstrGridViewName, pSettings)
    End Sub

    ''' <summary>
    ''' ColOrder speichert die Spaltenreihenfolge. Der Index innerhalb der Liste bezeichnet die Spaltennummer (berücksichtigt sichtbare und verdeckte Spalten).
    ''' Der Wert bezeichnet die Darstellungsreihenfolge.
    ''' </summary>
    Private ReadOnly Property ColOrder As New List(Of Integer)
    ''' <summary>
    ''' ColSort speichert die Richtung der Sortierung pro Spalte in der Reihenfolge der Spaltennummer (-1 = nicht sortiert).
    ''' </summary>
    Private ReadOnly Property ColSort As New List(Of Integer)
    ''' <summary>
    ''' ColWidths speichert die Spaltenbreiten in der Reihenfolge der Spaltennummer.
    ''' </summary>
    Private ReadOnly Property ColWidths As New List(Of GridViewLength)

#Region "ViewStateBase Members"

    Public Overrides Sub Load()
      Dim LongValue As String = CStr(Settings.ReadSetting(ViewName, ControlName, GetType(String)))

      ' When the read yields Nothing, all three lists keep the values captured by MapFromView.
      If Not IsNothing(LongValue) Then
        LongValue = LongValue.Replace(ControlChars.CrLf, ControlChars.Cr).Replace(ControlChars.Lf, ControlChars.Cr)
        Dim longList As List(Of String) = LongValue.Split(ControlChars.Cr).ToList
        Dim ColOrderAsString As String
        Dim ColSortAsString As String
        Dim ColWidthAsString As String
        Dim ColOrderLength As Integer
        Dim ColSortLength As Integer
        Dim ColWidthLength As GridViewLength

        ' Read ColWidths
        ' hier muss das GridViewLengthConverter verwendet werden und nicht der XmlConverter, da dieser sowohl * als auch Sternzahl versteht
        ColWidths.Clear()
        ' Widths are parsed only while IsColWidthsEnabled is True; otherwise ColWidths stays empty
        ' after the Clear above, and MapToView then skips widths.
        If Me.IsColWidthsEnabled AndAlso longList.Count > 0 Then
          Dim colAsString As String = longList(0)
          If Not String.IsNullOrEmpty(colAsString) Then
            Dim colConverter As New Telerik.Windows.Controls.GridView.GridViewLengthConverter
            Dim widthColumns As String()
            widthColumns = colAsString.Split()
            For Each ColWidthAsString In widthColumns
              ColWidthLength = CType(colConverter.ConvertFromInvariantString(ColWidthAsString), GridViewLength)
              ColWidths.Add(ColWidthLength)
            Next
          End If
        End If

        ' Read ColOrder
        ColOrder.Clear()
        If Me.IsColOrderEnabled AndAlso longList.Count > 1 Then
          Dim orderAsString As String = longList(1)
          If Not String.IsNullOrEmpty(orderAsString) Then
            Dim orderColumns As String()
            orderColumns = orderAsString.Split()
            For Each ColOrderAsString In orderColumns
              ' Each token becomes the DisplayIndex of the column at the same position, so a
              ' stored "2" first means the first column is shown third.
              ColOrderLength = CInt(ColOrderAsString)
              ColOrder.Add(ColOrderLength)
            Next
          End If
        End If

        ' Read ColSort
        ColSort.Clear()
        If Me.IsColSortEnabled AndAlso longList.Count > 2 Then
          Dim sortAsString As String = longList(2)
          If Not String.IsNullOrEmpty(sortAsString) Then
            Dim sortColumns As String()
            sortColumns = sortAsString.Split()
            For Each ColSortAsString In sortColumns
              ' Values are the integer form of ListSortDirection, 0 for Ascending and 1 for
              ' Descending, or -1 for an unsorted column.
              ColSortLength = CInt(ColSortAsString)
              ColSort.Add(ColSortLength)
            Next
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' Gates reading, capturing, applying and writing of sort directions; the metadata below gives
    ''' a default of True. The two properties that follow do the same for order and widths.
    ''' </summary>
    Public Property IsColSortEnabled As Boolean
      Get
        Return CBool(Me.GetValue(IsColSortEnabledProperty))
      End Get
      Set(ByVal value As Boolean)
        Me.SetValue(IsColSortEnabledProperty, value)
      End Set
    End Property

    Public Shared ReadOnly IsColSortEnabledProperty As DependencyProperty = _
    DependencyProperty.Register("IsColSortEnabled", _
                                 GetType(Boolean), _
                                 GetType(RadGridViewViewState), _
                                 New PropertyMetadata(True))

    Public Property IsColOrderEnabled As Boolean
      Get
        Return CBool(Me.GetValue(IsColOrderEnabledProperty))
      End Get
      Set(ByVal value As Boolean)
        Me.SetValue(IsColOrderEnabledProperty, value)
      End Set
    End Property

    Public Shared ReadOnly IsColOrderEnabledProperty As DependencyProperty = _
    DependencyProperty.Register("IsColOrderEnabled", _
                                 GetType(Boolean), _
                                 GetType(RadGridViewViewState), _
                                 New PropertyMetadata(True))


    Public Property IsColWidthsEnabled As Boolean
      Get
        Return CBool(Me.GetValue(IsColWidthsEnabledProperty))
      End Get
      Set(ByVal value As Boolean)
        Me.SetValue(IsColWidthsEnabledProperty, value)
      End Set
    End Property

    Public Shared ReadOnly IsColWidthsEnabledProperty As DependencyProperty = _
    DependencyProperty.Register("IsColWidthsEnabled", _
                                 GetType(Boolean), _
                                 GetType(RadGridViewViewState), _
                                 New PropertyMetadata(True))

    Public Overrides Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
      ' SourceView ist eine UserControl. Aus dieser wird unten das RadGridView gefunden.
      Dim SourceGrid As RadGridView
      Dim columns As List(Of GridViewColumn)

      SourceGrid = CType(FindControl(pSourceView), RadGridView)
      ' This list snapshot defines the column number shared by all three lists, and IndexOf below
      ' maps each sort descriptor back to it.
      columns = SourceGrid.Columns.OfType(Of GridViewColumn).ToList()

      ColWidths.Clear()
      If Me.IsColWidthsEnabled Then
        For Each currentColumn As GridViewColumn In columns
          ColWidths.Add(currentColumn.Width)
        Next
      End If

      ColOrder.Clear()
      If Me.IsColOrderEnabled Then
        For Each currentColumn As GridViewColumn In columns
          ColOrder.Add(currentColumn.DisplayIndex)
        Next
      End If

      ColSort.Clear()
      If Me.IsColSortEnabled Then
        ' Pre-filling -1 for every column gives ColSort the same length as columns, so the indexed
        ' assignment below stays in range and unsorted columns read as -1.
        columns.ForEach(Sub(col) ColSort.Add(-1))
        For Each currentSort As ColumnSortDescriptor In SourceGrid.SortDescriptors
          Dim SortIndex As Integer

          SortIndex = columns.IndexOf(currentSort.Column)
          ' A descriptor whose column is not in the snapshot gives -1 and is skipped.
          If (SortIndex >= 0) Then
            ColSort(SortIndex) = CInt(currentSort.SortDirection)
          End If
        Next
      End If

    End Sub

    Public Overrides Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
      ' DestView ist eine UserControl in der ein RadGridView gefunden wird.
      Dim DestGrid As RadGridView

      DestGrid = CType(FindControl(pDestView), RadGridView)
      ' Each part is applied only when its list length equals the grid's column count. An empty
      ' list from a disabled part or a missing line never matches a grid with columns, so that
      ' part of the grid is left as it is.
      If Me.IsColWidthsEnabled AndAlso ColWidths.Count = DestGrid.Columns.Count Then
        For ColIndex As Integer = 0 To ColWidths.Count - 1
          DestGrid.Columns(ColIndex).Width = ColWidths(ColIndex)
        Next
      End If

      If Me.IsColOrderEnabled AndAlso ColOrder.Count = DestGrid.Columns.Count Then
        For ColOrderIndex As Integer = 0 To ColOrder.Count - 1
          ' The column at position ColOrderIndex receives its stored DisplayIndex, so "1 0 2"
          ' swaps the first two columns on screen.
          DestGrid.Columns(ColOrderIndex).DisplayIndex = ColOrder(ColOrderIndex)
        Next
      End If

      If Me.IsColSortEnabled AndAlso ColSort.Count = DestGrid.Columns.Count Then
        ' Existing descriptors are cleared first, so restored sorts replace the current ones. They
        ' are re-added in column-number order, which decides their sequence when several columns
        ' are sorted.
        DestGrid.SortDescriptors.Clear()
        For SortIndex As Integer = 0 To ColSort.Count - 1
          Dim currentSort As Integer

          currentSort = _ColSort(SortIndex)
          ' -1 marks an unsorted column; 0 and 1 are cast back to ListSortDirection.
          If currentSort >= 0 Then
            Dim desc As New ColumnSortDescriptor() With {.Column = DestGrid.Columns(SortIndex), .SortDirection = CType(currentSort, System.ComponentModel.ListSortDirection)}
            DestGrid.SortDescriptors.Add(desc)
          End If
        Next

      End If
    End Sub

    Public Overrides Sub Save()
      Dim ValueStringList As New List(Of String)
      Dim ValueString As String = ""

      If Me.IsColWidthsEnabled Then
        For Each ColWidth As GridViewLength In ColWidths
          If Not String.IsNullOrEmpty(ValueString) Then
            ValueString &= " "
          End If
          ValueString &= ColWidth.ToString
        Next
      End If
      ValueStringList.Add(ValueString)

      ValueString = ""
      If Me.IsColOrderEnabled Then
        For Each ColOrderIndex As Integer In ColOrder
          If Not String.IsNullOrEmpty(ValueString) Then
            ValueString &= " "
          End If
          ValueString &= ColOrderIndex.ToString
        Next
      End If
      ValueStringList.Add(ValueString)

      ValueString = ""
      If Me.IsColSortEnabled Then
        For Each ColSortIndex As Integer In ColSort
          If Not String.IsNullOrEmpty(ValueString) Then
            ValueString &= " "
          End If
          ValueString &= ColSortIndex.ToString
        Next
      End If
      ValueStringList.Add(ValueString)

      ' CrLf separates the three lines, and Load also accepts Lf or Cr.
      Dim LongValue As String = String.Join(vbCrLf, ValueStringList)
      Settings.WriteSetting(ViewName, ControlName, LongValue)
    End Sub

#End Region


  End Class
End Namespace
