' Displays HTML, RTF, DOCX and text files in the RadRichTextBox from the class's XAML part and
' maps IDocViewer onto it. LoadDoc picks an import provider by extension, imports the file stream,
' forces an A4 default page size, and uses paged layout for RTF and DOCX but flow layout
' otherwise, then applies fit-to-width or a percentage zoom. That page size and layout mode drive
' the later fit and page-step arithmetic. _ZoomMode records the active zoom kind so SizeChanged
' re-fits only in fit-width mode; Ctrl with the mouse wheel raises Zoomed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Documents.FormatProviders
Imports Telerik.Windows.Documents.FormatProviders.Html
Imports Telerik.Windows.Documents.Model

Namespace Common.VB.UserControls.DocumentViewer
Public Class RadRichTextBoxDocViewer
    Implements IDocViewer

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
    Private _DocExtensions As String() = {".HTML", ".HTM", ".RTF", ".DOCX", ".TXT"}
    ''' <summary>
    ''' Keeps the enum's default value until LoadDoc, FitToWidth or the Zoom setter assigns it.
    ''' </summary>
    Private _ZoomMode As EnumZoomMode

    Public Property Zoom As Integer Implements IDocViewer.Zoom
        Get
            ' Only the width axis is read; the setter and FitToWidth keep both axes equal.
            Return CInt(RadRichTextBox.ScaleFactor.Width * 100D)
        End Get
        Set(value As Integer)
            ' Applies one uniform scale to both axes, so 80 becomes 0.8 by 0.8, and drops
            ' fit-width mode.
            _ZoomMode = EnumZoomMode.Custom : RadRichTextBox.ScaleFactor = New Size(value / 100D, value / 100D)
        End Set
    End Property
#End Region

#Region "Konstruktoren"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Eventhandler"
    Private Sub Evt_RadRichTextBox_PreviewMouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles RadRichTextBox.PreviewMouseWheel
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then RaiseEvent Zoomed(Me, New EventArgs)
    End Sub

    Private Sub Evt_RadRichTextBox_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles RadRichTextBox.SizeChanged
        ' Re-fits on resize only while fit-width is the active mode.
        If _ZoomMode = EnumZoomMode.FitWidth Then FitToWidth()
    End Sub
#End Region

#Region "Methods"
    Public Function CanGoToNextPage() As Boolean Implements IDocViewer.CanGoToNextPage
        ' Both directions report True regardless of layout mode or current scroll position.
        Return True
    End Function

    Public Function CanGoToPrevPage() As Boolean Implements IDocViewer.CanGoToPrevPage
        Return True
    End Function

    Public Function CanSearchText() As Boolean Implements IDocViewer.CanSearchText
        Return False
    End Function

    Public Sub CloseDoc() Implements IDocViewer.CloseDoc
        ' Replaces the document with a new empty one instead of setting Nothing.
        ' The same collect, finalize, collect sequence follows.
        RadRichTextBox.Document = New RadDocument() : GC.Collect() : GC.WaitForPendingFinalizers() : GC.Collect()
    End Sub

    Public Sub FindText(pstrSearchTerm As String) Implements IDocViewer.FindText
        '' Nichts zu tun
    End Sub

    Public Sub FitToWidth() Implements IDocViewer.FitToWidth
        Dim _Margin As Integer
        ' In paged layout 40 units are added to the page width before dividing; in flow layout the
        ' margin stays 0.
        Select Case RadRichTextBox.LayoutMode : Case Is = DocumentLayoutMode.Paged : _Margin = 40
        End Select
        _ZoomMode = EnumZoomMode.FitWidth
        If RadRichTextBox.ActualWidth > SystemParameters.VerticalScrollBarWidth Then
            ' Example in paged layout: width 851, scroll bar 17, page width 794 gives (851 - 17) /
            ' (794 + 40) = 1.0. When the control is no wider than the bar, the scale stays but the
            ' mode is still fit-width.
            Dim NewScale As Double = (RadRichTextBox.ActualWidth - SystemParameters.VerticalScrollBarWidth) / (RadRichTextBox.Document.SectionDefaultPageSize.Width + _Margin)
            RadRichTextBox.ScaleFactor = New Size(NewScale, NewScale)
        End If
    End Sub

    Public Sub GoToNextPage() Implements IDocViewer.GoToNextPage
        Select Case RadRichTextBox.LayoutMode
            ' A page step is the page height plus a 20 unit gap, times the vertical scale to reach
            ' screen units; height 1123 at scale 0.5 moves (1123 + 20) * 0.5 = 571.5.
            Case Is = DocumentLayoutMode.Paged : RadRichTextBox.ScrollToVerticalOffset(RadRichTextBox.VerticalOffset + (RadRichTextBox.Document.SectionDefaultPageSize.Height + 20) * RadRichTextBox.ScaleFactor.Height)
            ' Flow has no pages, so one viewport height in screen units is used as the step.
            Case Else : RadRichTextBox.ScrollToVerticalOffset(RadRichTextBox.VerticalOffset + RadRichTextBox.ActualHeight)
        End Select
    End Sub

    Public Sub GoToPrevPage() Implements IDocViewer.GoToPrevPage
        Select Case RadRichTextBox.LayoutMode
            ' Mirrors GoToNextPage by subtracting the same step, so near the top the requested
            ' offset can drop below zero.
            Case Is = DocumentLayoutMode.Paged : RadRichTextBox.ScrollToVerticalOffset(RadRichTextBox.VerticalOffset - (RadRichTextBox.Document.SectionDefaultPageSize.Height + 20) * RadRichTextBox.ScaleFactor.Height)
            Case Else : RadRichTextBox.ScrollToVerticalOffset(RadRichTextBox.VerticalOffset - RadRichTextBox.ActualHeight)
        End Select
    End Sub

    Public Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements IDocViewer.LoadDoc
        '' Zuerst festzustellen aus welchem Format zu konvertieren ist
        Dim _Ext As String = IO.Path.GetExtension(pstrDocFilePath), _Provider As IDocumentFormatProvider = DocumentFormatProvidersManager.GetProviderByExtension(_Ext)
        '' Dateistream öffnen und Dokument importieren
        Using objFileStream As IO.Stream = IO.File.OpenRead(pstrDocFilePath)
            ' Import reads the stream inside the Using, so the file is closed once the document
            ' exists; this relies on a provider being registered for _Ext.
            RadRichTextBox.Document = _Provider.Import(objFileStream)
        End Using
        '' LayoutMode RadRichTextBox einstellen, fixierte Seitengröße
        RadRichTextBox.Document.SectionDefaultPageSize = PaperTypeConverter.ToSize(PaperTypes.A4)
        ' The extension is compared ignoring case, so .docx and .DOCX both get paged layout while
        ' HTML, HTM, TXT and any other extension get flow.
        RadRichTextBox.LayoutMode = If((New String() {".RTF", ".DOCX"}).Contains(_Ext, StringComparer.OrdinalIgnoreCase), DocumentLayoutMode.Paged, DocumentLayoutMode.Flow)
        '' Zoom setzen
        Select Case penuZoomMode
            Case EnumZoomMode.FitWidth : FitToWidth()
            ' Every mode other than FitWidth is treated as a fixed percentage taken from pintZoom.
            Case Else : Zoom = pintZoom
        End Select
    End Sub
#End Region

End Class
End Namespace
