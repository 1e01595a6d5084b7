' A grey Panel that satisfies IDocViewer without showing anything: it claims no file extensions,
' loads nothing, and its navigation, search, fit and close calls return without effect. Zoom is
' only a stored number starting at 100 that is never applied to content. Neither DocumentLoaded
' nor Zoomed is raised here, so subscribers receive no notifications from this viewer.
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Common.VB.UserControls.DocumentViewer
Public Class DummyDocViewer
    Inherits Panel
    Implements IDocViewer

#Region "Konstruktoren"
    Sub New()
        ' The brush comes from a fixed hex colour string, so the panel always paints the same
        ' background whether or not a document was requested.
        Background = New BrushConverter().ConvertFromString("#FFD9D9D9")
    End Sub
#End Region

#Region "Events"
    Public Event DocumentLoaded As EventHandler Implements IDocViewer.DocumentLoaded
    Public Event Zoomed As EventHandler Implements IDocViewer.Zoomed
#End Region

#Region "Properties"
    Public ReadOnly Property DocExtensions As String() Implements IDocViewer.DocExtensions
        Get
            Return _DocExtensions
        End Get
    End Property
    ''' <summary>
    ''' Because the list is empty, a caller matching a file's extension against DocExtensions finds
    ''' no match for this viewer.
    ''' </summary>
    Private _DocExtensions As String() = {}

    Public Property Zoom As Integer Implements IDocViewer.Zoom
        Get
            Return _Zoom
        End Get
        Set(value As Integer)
            _Zoom = value
        End Set
    End Property
    Private _Zoom As Integer = 100
#End Region

#Region "Methods"
    ''' <summary>
    ''' Both page directions report True, yet GoToNextPage and GoToPrevPage do nothing, so page
    ''' controls enabled from these stay active without moving anything.
    ''' </summary>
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
#End Region

End Class
End Namespace
