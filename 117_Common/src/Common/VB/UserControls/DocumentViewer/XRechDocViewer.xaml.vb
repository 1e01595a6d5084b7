' Wraps the xRechViewer control behind the IDocViewer interface so it can be swapped in for ".xml"
' files. Loading and closing are passed straight to xRechViewer, but only while Enabled is True.
' Setting Enabled also switches which of two borders is visible. Paging, search and zoom are
' answered with fixed values or empty bodies.
Imports System.Windows.Controls

Namespace Common.VB.UserControls.DocumentViewer
''' <summary>
''' Shows ".xml" e-invoice files; zoom, fit to width, paging and search are no-ops here.
''' </summary>
Public Class XRechDocViewer
    Implements IDocViewer

    Public Event DocumentLoaded(sender As Object, e As System.EventArgs) Implements UserControls.DocumentViewer.IDocViewer.DocumentLoaded
    Public Event Zoomed(sender As Object, e As System.EventArgs) Implements UserControls.DocumentViewer.IDocViewer.Zoomed

    ''' <summary>
    ''' DocExtensions hands out this same array rather than a copy, so a caller that changes an
    ''' element changes what the viewer reports.
    ''' </summary>
    Private _DocExtensions() As String = {".xml"}
    ReadOnly Property DocExtensions() As String() Implements UserControls.DocumentViewer.IDocViewer.DocExtensions
        Get
            Return _DocExtensions
        End Get
    End Property

    Private _Enabled As Boolean = True
    ''' <summary>
    ''' False swaps the viewer for an empty border; while False, LoadDoc and CloseDoc do nothing.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            _Enabled = value

            ' Both borders are set from the one flag, so exactly one of them is visible after
            ' every set.
            Me.enabledBorder.Visibility = If(_Enabled = True, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
            Me.disabledBorder.Visibility = If(_Enabled = True, Windows.Visibility.Collapsed, Windows.Visibility.Visible)
        End Set
    End Property

    Public Property Zoom() As Integer Implements UserControls.DocumentViewer.IDocViewer.Zoom
        Get
            ' Always 0; values set are ignored.
            Return (0)
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returning False here and in the other two Can* checks matches GoToNextPage, GoToPrevPage and
    ''' FindText, which do nothing.
    ''' </summary>
    Function CanGoToNextPage() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanGoToNextPage
        Return False
    End Function

    Function CanGoToPrevPage() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanGoToPrevPage
        Return False
    End Function

    Function CanSearchText() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanSearchText
        Return False
    End Function

    Sub CloseDoc() Implements UserControls.DocumentViewer.IDocViewer.CloseDoc
        ' While Enabled is False the call is skipped, so a document loaded earlier stays with
        ' xRechViewer.
        If Me.Enabled = True Then xRechViewer.CloseDocument()
    End Sub

    Sub FindText(pstrSearchTerm As String) Implements UserControls.DocumentViewer.IDocViewer.FindText
    End Sub

    Sub FitToWidth() Implements UserControls.DocumentViewer.IDocViewer.FitToWidth
    End Sub

    Sub GoToNextPage() Implements UserControls.DocumentViewer.IDocViewer.GoToNextPage
    End Sub

    Sub GoToPrevPage() Implements UserControls.DocumentViewer.IDocViewer.GoToPrevPage
    End Sub

    ''' <summary>
    ''' Zoom mode and zoom value are ignored for these files.
    ''' </summary>
    Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements UserControls.DocumentViewer.IDocViewer.LoadDoc
        ' The path is passed on unchanged and is not checked against DocExtensions. With Enabled
        ' False, a call such as LoadDoc("a.xml", mode, 100) returns without touching xRechViewer.
        If Me.Enabled = True Then xRechViewer.LoadDocument(pstrDocFilePath)
    End Sub

End Class
End Namespace
