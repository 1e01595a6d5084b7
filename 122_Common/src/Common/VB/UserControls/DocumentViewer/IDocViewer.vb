' Viewer contract in which LoadDoc opens a file with a zoom mode and value and CloseDoc closes it.
' The Can... queries let callers check before paging or searching. Events report when loading and
' zooming happen.
Namespace Common.VB.UserControls.DocumentViewer

    Public Interface IDocViewer

        ReadOnly Property DocExtensions As String()
        Event DocumentLoaded As EventHandler
        Event Zoomed As EventHandler
        Property Zoom As Integer
        Function CanGoToNextPage() As Boolean
        Function CanGoToPrevPage() As Boolean
        Function CanSearchText() As Boolean
        Sub CloseDoc()
        Sub FindText(pstrSearchTerm As String)
        Sub FitToWidth()
        Sub GoToNextPage()
        Sub GoToPrevPage()
        Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer)

    End Interface

End Namespace
