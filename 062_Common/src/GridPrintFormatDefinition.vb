Imports Telerik.Windows.Documents.Layout
Imports Telerik.Windows.Documents.Model

''' <summary>
''' Print settings of one grid column: GridPrintAndExport prints it under Header with ColWidth, or leaves it out when IsVisible is False.
''' </summary>
Public Class ColumnInfo

    Public Property UniqueName As String = ""
    Public Property IsVisible As Boolean = True
    Public Property Header As String = ""
    Public Property ColWidth As Single

End Class

''' <summary>
''' Page and column settings that the window printing a grid sets before GridPrintAndExport builds the document
''' (no orientation or margins: the document's defaults).
''' </summary>
Public Class GridPrintFormatDefinition

    Public Shared Property PageOrientation As PageOrientation?
    Public Shared Property PageMargins As Padding?
    Public Shared Property ColumnInfos As List(Of ColumnInfo) = New List(Of ColumnInfo)

End Class
