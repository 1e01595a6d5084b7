' Shows PDF files through a PDFView4NET page view by mapping IDocViewer calls onto the view's
' document, zoom mode and page navigation. The constructor creates one PDFDocument. LoadDoc points
' it at a file path and CloseDoc closes it, so the same document object is reused across loads.
' Zoom lives in the view itself: setting Zoom switches it to custom zoom, while FitToWidth hands
' width fitting to the view. Ctrl plus mouse wheel changes zoom in steps of 10 and raises Zoomed.
Imports O2S.Components.PDFView4NET.PDFPrinting
Imports O2S.Components.PDFView4NET.PDFRender
Imports O2S.Components.PDFView4NET
Imports O2S.Components.PDFView4NET.Printing
Imports System.Windows.Input
Imports Common.VB.Dialogs
Imports Common.VB.Dialogs.CdMsgBox

Namespace Common.VB.UserControls.DocumentViewer
    Partial Public Class PDFDocViewer
        Implements IDocViewer
        Public Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            Try
                InitializeComponent()
                Me.PDFPageView.Document = New PDFDocument With {.SerialNumber = "YOUR-PDFVIEW4NET-SERIAL-NUMBER"}
                ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public Function CanGoToNextPage() As Boolean Implements IDocViewer.CanGoToNextPage
            Return True
        End Function

        Public Function CanGoToPrevPage() As Boolean Implements IDocViewer.CanGoToPrevPage
            Return True
        End Function

        Public Function CanSearchText() As Boolean Implements IDocViewer.CanSearchText
            Return False
        End Function

        Public Sub CloseDoc() Implements IDocViewer.CloseDoc
            Try
                ' The document is closed rather than replaced, so a later LoadDoc sets a new path
                ' on this same object.
                Me.PDFPageView.Document.Close()
                GC.Collect()
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public Sub FitToWidth() Implements IDocViewer.FitToWidth
            Try
                Me.PDFPageView.ZoomMode = PDFZoomMode.FitToWidth
            Catch ex As Exception
                ShowErr(ex)
            End Try

        End Sub

        Public Sub GoToNextPage() Implements IDocViewer.GoToNextPage
            Try
                Me.PDFPageView.GoToNextPage()
            Catch ex As Exception
                ShowErr(ex)
            End Try

        End Sub

        Public Sub GoToPrevPage() Implements IDocViewer.GoToPrevPage
            Try
                Me.PDFPageView.GoToPrevPage()
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements IDocViewer.LoadDoc
            Try
                Me.PDFPageView.Document.FilePath = pstrDocFilePath
                Select Case penuZoomMode
                    Case EnumZoomMode.FitWidth
                        FitToWidth()
                    Case Else
                        Me.Zoom = pintZoom
                End Select
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public Event Zoomed(sender As Object, e As EventArgs) Implements IDocViewer.Zoomed

        Public Event DocumentLoaded(sender As Object, e As EventArgs) Implements IDocViewer.DocumentLoaded

        Public ReadOnly Property DocExtensions() As String() = {".pdf"} Implements IDocViewer.DocExtensions

        Public Property Zoom() As Integer Implements IDocViewer.Zoom
            Get
                ' CInt rounds the view's zoom to the nearest integer.
                Return CInt(Me.PDFPageView.Zoom)
            End Get
            Set(value As Integer)
                ' Custom zoom mode is set first so the view does not keep applying fit-to-width
                ' over the new value.
                Me.PDFPageView.ZoomMode = PDFZoomMode.CustomZoom
                Me.PDFPageView.Zoom = value
            End Set
        End Property

        Private Sub Evt_PDFDocViewer_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles Me.PreviewMouseWheel
            ' A Static local persists across calls, so the error dialog is shown at most once per
            ' viewer instance.
            Static blnFehlerGezeigt As Boolean = False
            Try
                If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then
                    Dim intZoomFactor As Integer = CInt(Me.Zoom)

                    ' For example, zoom 100 with the wheel turned up becomes 110. Zoom 10 turned
                    ' down gives 0, which is rejected, so the zoom stays at 10.
                    If e.Delta > 0 Then intZoomFactor += 10
                    If e.Delta < 0 Then intZoomFactor -= 10
                    If intZoomFactor > 0 Then Me.Zoom = intZoomFactor

                    ' Marking the preview event handled keeps the wheel from also scrolling the
                    ' page while zooming. Zoomed is raised even when the new value was rejected.
                    e.Handled = True

                    RaiseEvent Zoomed(Me, New EventArgs)
                End If

            Catch wex As Exception
                'gezeigt wegen Bug im PDF Viewer
                If Not blnFehlerGezeigt Then
                    CdMsgBox.ShowErr(wex)
                End If
                blnFehlerGezeigt = True
            End Try
        End Sub

        Public Sub FindText(ByVal pstrSearchTerm As String) Implements IDocViewer.FindText

            'Not supported

        End Sub

    End Class
End Namespace
