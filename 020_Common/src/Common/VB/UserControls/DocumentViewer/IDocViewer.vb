' Declares a document viewer: it loads a file with a zoom mode and level, pages, searches text,
' fits to width, and reports loading and zooming through two events.
Namespace Common.VB.UserControls.DocumentViewer
	Public Interface IDocViewer
		Event DocumentLoaded As EventHandler
		Event Zoomed As EventHandler

		ReadOnly Property DocExtensions As String()
		Function CanGoToNextPage() As Boolean
		Function CanGoToPrevPage() As Boolean
		Function CanSearchText() As Boolean
		Sub CloseDoc()
		Sub FindText(pstrSearchTerm As String)
		Sub FitToWidth()
		Sub GoToNextPage()
		Sub GoToPrevPage()
		Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer)
		Property Zoom As Integer
	End Interface

	Public Enum EnumZoomMode
		Custom
		FitWidth
	End Enum
End Namespace
