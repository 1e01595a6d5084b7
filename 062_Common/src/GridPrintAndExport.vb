' Builds a Telerik RadDocument table from a RadGridView and either saves it as a PDF file or
' prints it through a hidden RadRichTextBox. Export reads the grid from a shared property that
' must be set beforehand, while Print takes the grid from its command parameter; both pass it to
' CreateDocument. CreateDocument writes a header row, then either walks the groups recursively
' through AddGroupRow or writes flat rows through AddDataRows, and every cell is filled by
' AddCellValue. Which columns appear, and the header texts and widths, come from
' GridPrintFormatDefinition.ColumnInfos matched by UniqueName. The three background colours are
' instance properties set in the constructor.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Common.VB.Dialogs
Imports CommonPlanBZP
Imports Microsoft.Win32
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Telerik.Windows.Documents.FormatProviders.Pdf
Imports Telerik.Windows.Documents.Model
Imports Telerik.Windows.Documents.UI

Public Class GridPrintAndExport
    Inherits DependencyObject
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Shared across all instances and raised only by Export; the busy flag (True or False) is
    ''' passed as the sender argument, so handlers must cast sender to read it.
    ''' </summary>
    Public Shared Event Busy As EventHandler

    Public Sub New()
        ' Each command keeps a reference back to this instance, so executing it runs Print or
        ' Export on the same object whose colours are used.
        Me.ExportCommand = New ExportCommand(Me)
        Me.PrintCommand = New PrintCommand(Me)
        'Default Farben
        Me.HeaderBackground = Color.FromArgb(255, 127, 127, 127)
        Me.RowBackground = Color.FromArgb(255, 251, 247, 255)
        Me.GroupHeaderBackground = Color.FromArgb(255, 216, 216, 216)
    End Sub

    ''' <summary>
    ''' Both the public event and the private event that implements INotifyPropertyChanged are
    ''' raised, so listeners attached through either one receive each change.
    ''' </summary>
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        RaiseEvent PropertyChanged1(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Private _printCommand As PrintCommand = Nothing

    Public Property PrintCommand As PrintCommand
        Get
            Return _printCommand
        End Get
        Set(value As PrintCommand)
            ' Reference comparison means assigning the same command instance again raises no
            ' notification.
            If _printCommand Is value Then Return
            _printCommand = value
            Me.OnPropertyChanged(NameOf(PrintCommand))
        End Set
    End Property

    Private _exportCommand As ExportCommand = Nothing

    Public Property ExportCommand As ExportCommand
        Get
            Return _exportCommand
        End Get
        Set(value As ExportCommand)
            If _exportCommand Is value Then Return
            _exportCommand = value
            Me.OnPropertyChanged(NameOf(ExportCommand))
        End Set
    End Property

    ''' <summary>
    ''' Used as the background of group header rows and their indent cells in AddGroupRow; the
    ''' setter notifies only when the colour actually changes.
    ''' </summary>
    Private _groupHeaderBackground As Color

    Public Property GroupHeaderBackground As Color
        Get
            Return _groupHeaderBackground
        End Get
        Set(value As Color)
            If _groupHeaderBackground <> value Then
                _groupHeaderBackground = value
                OnPropertyChanged(NameOf(GroupHeaderBackground))
            End If
        End Set
    End Property

    Private _headerBackground As Color

    Public Property HeaderBackground As Color
        Get
            Return _headerBackground
        End Get
        Set(value As Color)
            If _headerBackground <> value Then
                _headerBackground = value
                OnPropertyChanged(NameOf(HeaderBackground))
            End If
        End Set
    End Property

    Private _rowBackground As Color

    Public Property RowBackground As Color
        Get
            Return _rowBackground
        End Get
        Set(value As Color)
            If _rowBackground <> value Then
                _rowBackground = value
                OnPropertyChanged(NameOf(RowBackground))
            End If
        End Set
    End Property

    ''' <summary>
    ''' A single shared target serves all instances; Export uses it, Print ignores it. If it was
    ''' never set, Export closes the dialog and writes nothing.
    ''' </summary>
    Private Shared _GridToPrintOrExport As RadGridView

    Public Shared WriteOnly Property GridToPrintOrExport As RadGridView
        Set(value As RadGridView)
            _GridToPrintOrExport = value
        End Set
    End Property

    ''' <summary>
    ''' The parameter is not used; the grid comes from GridToPrintOrExport.
    ''' </summary>
    Public Sub Export(parameter As Object)
        Try
            Dim dial As New SaveFileDialog With {
                .DefaultExt = "*.pdf",
                .Filter = "Adobe PDF Document (*.pdf)|*.pdf"
            }

            ' ShowDialog returns a nullable Boolean; on cancel the method exits, but the Finally
            ' block still raises Busy with False.
            If dial.ShowDialog() Then
                If IsNothing(_GridToPrintOrExport) = False Then

                    '---- 20.02.2023
                    RaiseEvent Busy(True, EventArgs.Empty)
                    ' A Nothing result from CreateDocument ends the export before any file is
                    ' opened.
                    Dim document As RadDocument = CreateDocument(_GridToPrintOrExport)
                    If document Is Nothing Then Exit Sub
                    With document
                        ' Paged layout, measured against the maximum document size and arranged at
                        ' its desired size, gives the document its pages before PdfFormatProvider
                        ' writes them.
                        .LayoutMode = DocumentLayoutMode.Paged
                        .Measure(RadDocument.MAX_DOCUMENT_SIZE)
                        .Arrange(New RectangleF(PointF.Empty, .DesiredSize))

                        Dim pdfProv As New PdfFormatProvider

                        ' OpenFile creates or overwrites the chosen file; the Using block closes
                        ' it before the success message is shown.
                        Using stream As Stream = dial.OpenFile

                            pdfProv.Export(document, stream)
                        End Using

                        Dim msgD As New DialogParameters
                        msgD.Content = New TextBlock With {.Text = "Export in Datei: " & dial.FileName & " erfolgreich abgeschlossen.",
                                                                           .TextWrapping = TextWrapping.Wrap, .Width = 400}
                        msgD.Header = "PDF-Export"
                        msgD.IconContent = Nothing
                        RadWindow.Alert(msgD)
                    End With

                End If
                '---- 20.02.2023

            Else
                Exit Sub

            End If

        Catch ex As Exception
            ' The Finally below runs on every path, including cancel, early exit and error, so the
            ' busy state is cleared each time.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            RaiseEvent Busy(False, EventArgs.Empty)

        End Try

    End Sub

    ''' <summary>
    ''' The parameter is implicitly converted to RadGridView; any other type throws here and is
    ''' reported by the Catch below.
    ''' </summary>
    Public Sub Print(parameter As Object)
        Try
            Dim radGrid As RadGridView = parameter

            ' A zero-height box adds no visible space. Its fixed name lets later calls find and
            ' reuse the box, so repeated prints don't pile up extra controls in the parent Grid.
            Dim richTextBox As New RadRichTextBox() With {.Height = 0}
            richTextBox.Name = "RadRichTextBox1"

            ' Without a parent Grid the box is never added to the visual tree and prints detached.
            Dim parentGrid As Grid = radGrid.ParentOfType(Of Grid)()
            If parentGrid IsNot Nothing Then
                Dim existingBox As RadRichTextBox = parentGrid.Children.OfType(Of RadRichTextBox)().FirstOrDefault(Function(b As RadRichTextBox) b.Name = richTextBox.Name)
                If existingBox Is Nothing Then
                    parentGrid.Children.Add(richTextBox)
                    ' The template is applied right after the box is added, so its parts exist
                    ' before printing.
                    richTextBox.ApplyTemplate()
                Else
                    richTextBox = existingBox
                End If
            End If

            ' Each print replaces the document with a freshly built one; "MyDocument" is the name
            ' given to the print job.
            richTextBox.Document = CreateDocument(radGrid)
            richTextBox.Print("MyDocument")

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Only bound columns are considered, so template or other unbound columns never appear in the
    ''' output.
    ''' </summary>
    Private Function CreateDocument(grid As RadGridView) As Telerik.Windows.Documents.Model.RadDocument
        Try
            'Anzuzeigende Spalten ermitteln
            Dim columns = grid.Columns.OfType(Of GridViewBoundColumnBase)() _
            .Where(Function(c As GridViewBoundColumnBase) c.IsVisible) _
            .OrderBy(Function(c As GridViewBoundColumnBase) c.DisplayIndex) _
            .ToList()

            Dim table As New Telerik.Windows.Documents.Model.Table
            Dim radDocument As New RadDocument

            ' Seitenorientierung einstellen
            If Microsoft.VisualBasic.IsNothing(GridPrintFormatDefinition.PageOrientation) Then
                ' Portrait is the fallback when no orientation is defined.
                radDocument.SectionDefaultPageOrientation = PageOrientation.Portrait
            Else
                radDocument.SectionDefaultPageOrientation = GridPrintFormatDefinition.PageOrientation
            End If

            ' Seitenränder einstellen
            If Microsoft.VisualBasic.IsNothing(GridPrintFormatDefinition.PageMargins) Then
            Else
                radDocument.SectionDefaultPageMargin = GridPrintFormatDefinition.PageMargins
            End If

            ' All content goes into one table inside one section.
            Dim section As New Telerik.Windows.Documents.Model.Section
            section.Blocks.Add(table)
            radDocument.Sections.Add(section)

            ' add column headers if enabled
            If grid.ShowColumnHeaders Then
                Dim row As New TableRow

                ' reserve space for grouping
                If grid.GroupDescriptors.Count > 0 Then
                    ' The indent cell is 20 units per group descriptor, for example 40 for two
                    ' descriptors. Data rows add the same cell, which keeps header cells lined up
                    ' above their columns.
                    Dim cell As New TableCell With {.PreferredWidth = New TableWidthUnit(20 * grid.GroupDescriptors.Count),
                                                    .Background = HeaderBackground}
                    row.Cells.Add(cell)

                End If

                ' add a header cell for each column
                For i As Integer = 0 To columns.Count - 1

                    '---------------------------------------------------------------------
                    '===> Aktuelle Spalte im Grid gegen Grid-Info abgleichen und Print-Einstellungen (23.2.2023)
                    '---------------------------------------------------------------------

                    ' Enumerator Comparison
                    Dim isIncludedInPrint As Boolean = False
                    Dim includeInPrint As Boolean = True
                    Dim printHeader As String = Nothing
                    Dim printColumnWidth As Single = 0.0F


                    ' The first ColumnInfo whose UniqueName matches wins. A column without any
                    ' match is still printed, with its UniqueName as the header and its on-screen
                    ' ActualWidth; a match with IsVisible False drops the column.
                    For Each info In GridPrintFormatDefinition.ColumnInfos
                        If info.UniqueName = columns(i).UniqueName Then
                            isIncludedInPrint = True
                            includeInPrint = info.IsVisible
                            printHeader = info.Header
                            printColumnWidth = info.ColWidth
                            Exit For
                        End If
                    Next

                    ' Aktuelle Spalte macht Gebrauch
                    If includeInPrint Then
                        Dim cell As New TableCell()
                        cell.Background = HeaderBackground

                        If isIncludedInPrint Then
                            ' Einstellungen aus der Grid-Info
                            AddCellValue(cell, printHeader)
                            ' Header text and width come from the ColumnInfo instead of the grid.
                            cell.PreferredWidth = New TableWidthUnit(CSng(printColumnWidth))
                        Else
                            ' Originalwerte der Spalte
                            AddCellValue(cell, columns(i).UniqueName)
                            cell.PreferredWidth = New TableWidthUnit(CSng(columns(i).ActualWidth))
                        End If

                        row.Cells.Add(cell)
                    End If
                Next

                table.Rows.Add(row)
            End If

            ' add rows for groups if grouping is enabled
            If grid.Items.Groups IsNot Nothing Then
                For index As Integer = 0 To grid.Items.Groups.Count - 1
                    AddGroupRow(table, TryCast(grid.Items.Groups(index), QueryableCollectionViewGroup), columns, grid)
                Next
            Else ' add rows for items if grouping is not enabled
                AddDataRows(table, grid.Items, columns, grid)
            End If

            Return radDocument
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Writes one table row per item, in the items' current order. The indent cell and the
    ''' IsVisible check mirror the header row, so each value lands under its header. Cell widths
    ''' always use the grid column's ActualWidth, and a Nothing value becomes an empty cell.
    ''' </summary>
    Private Sub AddDataRows(table As Table, items As System.Collections.IList, columns As IList(Of GridViewBoundColumnBase), grid As RadGridView)
        Try
            For index As Integer = 0 To items.Count - 1
                Dim row As New TableRow()

                ' reserve space for grouping
                If grid.GroupDescriptors.Count > 0 Then
                    Dim cell As New TableCell With {.PreferredWidth = New TableWidthUnit(20 * grid.GroupDescriptors.Count),
                                                    .Background = RowBackground
                    }
                    row.Cells.Add(cell)
                End If

                ' add a cell for each item's value
                For i As Integer = 0 To columns.Count - 1

                    ' Aktuelle Spalte Gebrauch 
                    Dim includeInPrint As Boolean = True

                    ' Check, ob die Spalte in Info überhaupt definiert ist
                    'Wenn für eine ColumnInfo IsVisible als False definiert wurde, wird sie nicht in das Dokument aufgenommen.
                    For Each info In GridPrintFormatDefinition.ColumnInfos
                        If info.UniqueName = columns(i).UniqueName Then
                            ' Columns that have no ColumnInfo keep the default True and are
                            ' printed.
                            includeInPrint = info.IsVisible
                            Exit For
                        End If
                    Next


                    If includeInPrint Then
                        Dim cell As New TableCell()
                        ' retrieve item's value
                        Dim itemValue = columns(i).GetValueForItem(items(index))

                        ' add value to cell
                        AddCellValue(cell, If(itemValue IsNot Nothing, itemValue.ToString(), String.Empty))

                        ' Spaltenbreite 
                        cell.PreferredWidth = New TableWidthUnit(CSng(columns(i).ActualWidth))

                        ' append cell to item row
                        cell.Background = RowBackground
                        row.Cells.Add(cell)
                    Else
                        ' nichts tun
                        Continue For
                    End If
                Next
                table.Rows.Add(row)
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a group header row, then either the subgroups (recursively) or the group's items, so
    ''' the table lists groups depth-first with each header directly above its contents.
    ''' </summary>
    Private Sub AddGroupRow(table As Table, group As QueryableCollectionViewGroup, columns As IList(Of GridViewBoundColumnBase), grid As RadGridView)
        '-----------------------------------------------------------------------
        'Neu: grid das inkludiert wird (21.2.2023)
        '-----------------------------------------------------------------------
        Try
            Dim row As New TableRow()

            ' reserve space for the group level
            Dim level As Integer = GetGroupLevel(group)
            If level > 0 Then
                Dim emptyCell As New TableCell()
                emptyCell.PreferredWidth = New TableWidthUnit(level * 20)
                emptyCell.Background = GroupHeaderBackground
                row.Cells.Add(emptyCell)
            End If

            ' add group header
            Dim cell As New TableCell()
            cell.Background = GroupHeaderBackground
            ' Example: 5 columns, 2 group descriptors, level 1 gives a span of 5 + 1 - 1 = 5;
            ' together with the indent cell that is 6 cells, matching a data row's indent cell
            ' plus 5 values. The count includes columns that ColumnInfos later hide.
            cell.ColumnSpan = columns.Count + If(grid.GroupDescriptors.Count > 0, 1, 0) - If(level > 0, 1, 0)
            Dim groupValue As String = If(group.Key IsNot Nothing, group.Key.ToString(), String.Empty)
            ' sollte datum sein, Format anpassen
            Dim dateValue As DateTime
            ' TryParse uses the current culture, so keys it reads as dates are reformatted and all
            ' other keys are kept as text.
            If DateTime.TryParse(groupValue, dateValue) Then
                groupValue = dateValue.ToString("dd.MM.yy")
            End If
            AddCellValue(cell, groupValue)

            ' Each aggregate result becomes its own paragraph in the same header cell, below the
            ' group key.
            For Each aggrResult In group.AggregateResults
                AddCellValue(cell, If(aggrResult.FormattedValue IsNot Nothing, aggrResult.FormattedValue.ToString(), String.Empty))
            Next
            row.Cells.Add(cell)
            table.Rows.Add(row)

            ' recursively add items
            If group.HasSubgroups Then
                For Each subGroup As Object In group.Subgroups
                    AddGroupRow(table, TryCast(subGroup, QueryableCollectionViewGroup), columns, grid)
                Next
            Else
                AddDataRows(table, group.Items, columns, grid)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Each call appends a new paragraph, so repeated calls on one cell stack values line by line;
    ''' any failure is ignored and the cell simply stays shorter.
    ''' </summary>
    Private Sub AddCellValue(cell As TableCell, value As String)
        Try
            Dim para As New Paragraph()
            cell.Blocks.Add(para)
            Dim span As New Span()
            span.Text = value
            para.Inlines.Add(span)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Walks the ParentGroup chain up to the root; a subgroup of a subgroup of a top-level group
    ''' returns 2.
    ''' </summary>
    Private Function GetGroupLevel(group As IGroup) As Integer
        Dim level As Integer = 0
        Dim parent As IGroup = group.ParentGroup
        Try
            While parent IsNot Nothing
                level += 1
                parent = parent.ParentGroup
            End While
            Return level
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler

    ''' <summary>
    ''' Bindings that subscribe through INotifyPropertyChanged attach to this private event;
    ''' OnPropertyChanged raises it together with the public one.
    ''' </summary>
    Private Event PropertyChanged1 As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
