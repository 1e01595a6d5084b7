' Wraps a Syncfusion PDF viewer control behind the IDocViewer contract, so the host can treat PDFs
' like the other document types. The constructor hides the viewer's built-in toolbar and side
' panels, which leaves navigation, zoom and search to the interface methods. LoadDoc opens the
' file, makes any form fields read-only, loads the document and then applies either fit-to-width
' or a fixed zoom percentage. Ctrl-held zoom changes are passed on as the Zoomed event, and load
' completion as DocumentLoaded. CloseDoc does not unload the viewer; it swaps in an empty PDF and
' then forces garbage collection.
Imports Syncfusion.Windows.PdfViewer
Imports Syncfusion.Pdf.Parsing
Imports System.Windows
Imports System.Windows.Input
Imports Syncfusion.Pdf

Namespace Common.VB.UserControls.DocumentViewer
Public Class SyncfusionPDFDocViewer
    Implements IDocViewer

    Public Event DocumentLoaded(sender As Object, e As System.EventArgs) Implements UserControls.DocumentViewer.IDocViewer.DocumentLoaded
    Public Event Zoomed(sender As Object, e As System.EventArgs) Implements UserControls.DocumentViewer.IDocViewer.Zoomed

    Private _DocExtensions() As String = {".pdf"}
    ReadOnly Property DocExtensions() As String() Implements UserControls.DocumentViewer.IDocViewer.DocExtensions
        Get
            Return _DocExtensions
        End Get
    End Property

    Public Property PdfRendering As Integer
        Get
            Return pdfViewer.RenderingEngine
        End Get
        Set(value As Integer)
            ' Any integer that is not a defined PdfRenderingEngine value falls back to SfPdf
            ' instead of being cast as is.
            If [Enum].IsDefined(GetType(PdfRenderingEngine), value) Then
                pdfViewer.RenderingEngine = CType(value, PdfRenderingEngine)
            Else
                pdfViewer.RenderingEngine = PdfRenderingEngine.SfPdf
            End If
        End Set
    End Property

    Property Zoom As Integer Implements UserControls.DocumentViewer.IDocViewer.Zoom
        Get
            Return pdfViewer.ZoomPercentage
        End Get
        Set(value As Integer)
            pdfViewer.ZoomTo(value)
        End Set
    End Property

    Private Sub Evt_pdfViewer_DocumentLoaded(sender As Object, args As EventArgs) Handles pdfViewer.DocumentLoaded
        ' The event is raised again with this control as sender, so listeners see the wrapper
        ' rather than the inner viewer.
        RaiseEvent DocumentLoaded(Me, New EventArgs())
    End Sub

    Private Sub Evt_pdfViewer_MouseMove(sender As Object, e As Input.MouseEventArgs) Handles pdfViewer.MouseMove
        ' Taking focus on hover lets keyboard input reach the viewer without a click first.
        Me.Focus()
        pdfViewer.Focus()
    End Sub

    Private Sub Evt_pdfViewer_ZoomChanged(sender As Object, args As ZoomEventArgs) Handles pdfViewer.ZoomChanged
        ' Only zoom changes made while Ctrl is held count as user zooms; changes from ZoomTo or
        ' FitToWidth made without Ctrl raise nothing. Setting ZoomMode to Custom takes the viewer
        ' out of fit-width mode.
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then
            pdfViewer.ZoomMode = ZoomMode.Custom
            RaiseEvent Zoomed(Me, New EventArgs())
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        pdfViewer.IsTextSearchEnabled = True
        pdfViewer.IsTextSelectionEnabled = True
        pdfViewer.ShowToolbar = False
        pdfViewer.ThumbnailSettings.IsVisible = False
        pdfViewer.IsBookmarkEnabled = False
        pdfViewer.EnableLayers = False
        pdfViewer.PageOrganizerSettings.IsIconVisible = False
        pdfViewer.EnableRedactionTool = False
        pdfViewer.FormSettings.IsIconVisible = False

    End Sub

    Function CanGoToNextPage() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanGoToNextPage
        ' Always true, even on the last page.
        Return True
    End Function

    Function CanGoToPrevPage() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanGoToPrevPage
        Return True
    End Function

    Function CanSearchText() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanSearchText
        Return True
    End Function

    Sub CloseDoc() Implements UserControls.DocumentViewer.IDocViewer.CloseDoc
        Try
            Using ms As New IO.MemoryStream()
                ' An empty PDF saved to memory and loaded replaces the current document, so the
                ' viewer shows an empty document; any error on the way is swallowed.
                Using doc As New Syncfusion.Pdf.PdfDocument()     'create a new pdf
                    doc.Save(ms)
                    Dim bytearray As Byte() = ms.ToArray()
                    pdfViewer.Load(New PdfLoadedDocument(bytearray))
                    doc.Close(True)
                End Using
                ms.Close()
            End Using
        Catch ex As Exception
        End Try

        ' The second collection reclaims objects whose finalizers ran during
        ' WaitForPendingFinalizers, which a single Collect would leave behind.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
    End Sub

    Sub FindText(pstrSearchTerm As String) Implements UserControls.DocumentViewer.IDocViewer.FindText
        ' Null, empty or whitespace-only terms are ignored; each call moves to the next match.
        If Not String.IsNullOrWhiteSpace(pstrSearchTerm) Then pdfViewer.SearchNextText(pstrSearchTerm)
    End Sub

    Sub FitToWidth() Implements UserControls.DocumentViewer.IDocViewer.FitToWidth
        pdfViewer.ZoomMode = ZoomMode.FitWidth
    End Sub

    Sub GoToNextPage() Implements UserControls.DocumentViewer.IDocViewer.GoToNextPage
        pdfViewer.GoToNextPage()
    End Sub

    Sub GoToPrevPage() Implements UserControls.DocumentViewer.IDocViewer.GoToPrevPage
        pdfViewer.GoToPreviousPage()
    End Sub

    Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements UserControls.DocumentViewer.IDocViewer.LoadDoc
        Dim pdfDoc As PdfLoadedDocument
        pdfDoc = New PdfLoadedDocument(pstrDocFilePath, True)
        ' Form is Nothing for PDFs without form fields; otherwise the fields are made read-only,
        ' so the viewer only displays them.
        If Not IsNothing(pdfDoc.Form) Then
            pdfDoc.Form.ReadOnly = True
        End If

        pdfViewer.Load(pdfDoc)

        ' Any mode other than FitWidth treats pintZoom as a percentage and passes it through the
        ' Zoom property, which calls ZoomTo.
        Select Case penuZoomMode
            Case EnumZoomMode.FitWidth
                FitToWidth()
            Case Else
                Zoom = pintZoom
        End Select
    End Sub

End Class
End Namespace
