' Saves and restores the column widths and row heights of a WPF Grid found inside a view, storing
' them as one setting keyed by ViewName and ControlName. MapFromView copies the grid's
' ColumnDefinitions and RowDefinitions into two private lists. Save writes those lists as two text
' lines, Load parses them back, and MapToView pushes them onto the grid. In
' ViewStateManager.RestoreViewState the lists are filled from the view before Load, so when no
' setting is stored they still hold the grid's current sizes.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Controls

Imports Common.Interfaces

Namespace Classes.ViewStateManager
  Public Class GridViewState
    Inherits ViewStateBase

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal pstrViewName As String, ByVal pstrGridName As String, ByVal pSettings As ISettings)
      MyBase.New(pstrViewName, pstrGridName, pSettings)
    End Sub


    ''' <summary>
    ''' Entries follow ColumnDefinitions order, one GridLength per column; RowHeights below does the
    ''' same for RowDefinitions.
    ''' </summary>
    Private ReadOnly Property ColWidths As New List(Of System.Windows.GridLength)
    Private ReadOnly Property RowHeights As New List(Of System.Windows.GridLength)

#Region "ViewStateBase Members"

    Public Overrides Sub Load()
      Dim objConv As New System.Windows.GridLengthConverter

      Dim LongValue As String = CStr(Settings.ReadSetting(ViewName, ControlName, GetType(String)))
      ' When the read yields Nothing, both lists are left untouched, so sizes captured by an
      ' earlier MapFromView survive; otherwise each list is cleared and refilled, and a missing or
      ' empty line leaves it empty.
      If Not IsNothing(LongValue) Then
        Dim valueList As List(Of String) = LongValue.Replace(ControlChars.CrLf, ControlChars.Cr).Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr).ToList
        Dim ColWidth As String
        Dim RowHeight As String
        Dim ColWidthLength As System.Windows.GridLength
        Dim RowHeightLength As System.Windows.GridLength

        ' Read ColWidths
        ColWidths.Clear()
        If valueList.Count > 0 Then
          Dim colAsString As String = valueList(0)
          If Not String.IsNullOrEmpty(colAsString) Then
            Dim Widths As String()
            Widths = colAsString.Split()
            For Each ColWidth In Widths
              ' GridLengthConverter parses the invariant forms that GridLength.ToString produces
              ' in Save, such as "Auto", "2*" and plain pixel numbers like "100".
              ColWidthLength = CType(objConv.ConvertFromInvariantString(ColWidth), System.Windows.GridLength)
              ColWidths.Add(ColWidthLength)
            Next
          End If
        End If

        ' Read RowHeights
        RowHeights.Clear()
        If valueList.Count > 1 Then
          Dim rowAsString As String = valueList(1)
          If Not String.IsNullOrEmpty(rowAsString) Then
            Dim Heights As String()

            Heights = rowAsString.Split()
            For Each RowHeight In Heights
              RowHeightLength = CType(objConv.ConvertFromInvariantString(RowHeight), System.Windows.GridLength)
              RowHeights.Add(RowHeightLength)
            Next
          End If
        End If
      End If
    End Sub

    Public Overrides Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
      ' SourceView ist eine UserControl. Aus dieser wird unten das Grid gefunden.
      Dim SourceGrid As Grid

      ' FindControl walks ControlName as a dot-separated path, calling FindName from pSourceView
      ' segment by segment, and the result is cast to Grid.
      SourceGrid = CType(FindControl(pSourceView), Grid)
      ColWidths.Clear()
      For Each currentColumn As ColumnDefinition In SourceGrid.ColumnDefinitions
        ColWidths.Add(currentColumn.Width)
      Next

      RowHeights.Clear()
      For Each currentRow As RowDefinition In SourceGrid.RowDefinitions
        RowHeights.Add(currentRow.Height)
      Next
    End Sub

    Public Overrides Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
      ' DestView ist eine UserControl in der ein Grid gefunden wird.
      Dim DestGrid As Grid

      DestGrid = CType(FindControl(pDestView), Grid)
      ' Stored sizes are applied only when the counts match the grid's definitions, so a layout
      ' saved for a grid with a different number of columns or rows is ignored and never applied
      ' to the wrong definitions.
      If ColWidths.Count = DestGrid.ColumnDefinitions.Count Then
        For ColIndex As Integer = 0 To ColWidths.Count - 1
          DestGrid.ColumnDefinitions(ColIndex).Width = ColWidths(ColIndex)
        Next
      End If

      If RowHeights.Count = DestGrid.RowDefinitions.Count Then
        For RowIndex As Integer = 0 To RowHeights.Count - 1
          DestGrid.RowDefinitions(RowIndex).Height = RowHeights(RowIndex)
        Next
      End If
    End Sub

    Public Overrides Sub Save()
      Dim ValueStringList As New List(Of String)
      Dim ValueString As String = ""

      ' Tokens are separated by single spaces to match the whitespace Split in Load; an empty list
      ' yields an empty line, which Load reads back as an empty list.
      For Each ColWidth As System.Windows.GridLength In ColWidths
        If Not String.IsNullOrEmpty(ValueString) Then
          ValueString &= " "
        End If
        ValueString &= ColWidth.ToString
      Next
      ValueStringList.Add(ValueString)

      ValueString = ""
      For Each RowHeight As System.Windows.GridLength In RowHeights
        If Not String.IsNullOrEmpty(ValueString) Then
          ValueString &= " "
        End If
        ValueString &= RowHeight.ToString
      Next
      ValueStringList.Add(ValueString)

      ' Two lines joined by CrLf, columns first and rows second, so the positions Load expects are
      ' kept even when one list is empty.
      Dim LongValue As String = String.Join(vbCrLf, ValueStringList)
      Settings.WriteSetting(ViewName, ControlName, LongValue)
    End Sub

#End Region

  End Class
End Namespace
