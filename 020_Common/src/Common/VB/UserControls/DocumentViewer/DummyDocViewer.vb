' A placeholder IDocViewer that shows an empty light grey panel. Loading, closing, navigation,
' fitting and search calls do nothing. Page navigation is still reported as available, while text
' search is reported as unavailable. Zoom is a plain stored value that starts at 100, the
' extension list is empty, and neither event is raised.
Imports System.Windows.Controls

Namespace Common.VB.UserControls.DocumentViewer
    Public Class DummyDocViewer
        Inherits Panel
        Implements IDocViewer
        Public Sub New()
            ' The brush is parsed from an ARGB hex string by BrushConverter and cast to
            ' SolidColorBrush. The leading FF makes it fully opaque.
            Me.Background = CType(New System.Windows.Media.BrushConverter().ConvertFromString("#FFD9D9D9"), System.Windows.Media.SolidColorBrush)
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

        End Sub

        Public Sub FindText(pstrSearchTerm As String) Implements IDocViewer.FindText

        End Sub

        Public Sub FitToWidth() Implements IDocViewer.FitToWidth

        End Sub

        Public Sub GoToNextPage() Implements IDocViewer.GoToNextPage

        End Sub

        Public Sub GoToPrevPage() Implements IDocViewer.GoToPrevPage

        End Sub

        Public Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements IDocViewer.LoadDoc

        End Sub

        Public Event DocumentLoaded(sender As Object, e As EventArgs) Implements IDocViewer.DocumentLoaded

        Public Event Zoomed(sender As Object, e As EventArgs) Implements IDocViewer.Zoomed

        Public ReadOnly Property DocExtensions() As String() = {} Implements IDocViewer.DocExtensions

        ''' <summary>
        ''' Zoom only keeps the assigned value; nothing in this class reads it.
        ''' </summary>
        Public Property Zoom() As Integer = 100 Implements IDocViewer.Zoom
    End Class
End Namespace
