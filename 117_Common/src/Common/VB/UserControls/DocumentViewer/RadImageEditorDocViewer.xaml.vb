' Shows one raster image in the RadImageEditor from the class's XAML part and maps IDocViewer onto
' it. LoadDoc converts the path into a BitmapSource, wraps it in a RadBitmap, then applies either
' fit-to-width or a percentage zoom. _ZoomMode remembers which kind is active, so SizeChanged
' re-fits only in fit-width mode, and any Zoom assignment switches to a fixed scale. Ctrl with the
' mouse wheel raises Zoomed; paging and text search are not offered.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Converters
Imports System.Windows.Media.Imaging
Imports Telerik.Windows.Media.Imaging

Namespace Common.VB.UserControls.DocumentViewer
Public Class RadImageEditorDocViewer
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
    ''' <summary>
    ''' Stored uppercase with a leading dot, the form IO.Path.GetExtension returns apart from case.
    ''' </summary>
    Private _DocExtensions As String() = {".TIFF", ".TIF", ".PNG", ".JPG", ".JPEG", ".JPE", ".JFIF", ".BMP", ".DIB", ".GIF", ".ICO"}
    ''' <summary>
    ''' Keeps the enum's default value until LoadDoc, FitToWidth or the Zoom setter assigns it.
    ''' </summary>
    Private _ZoomMode As EnumZoomMode

    Public Property Zoom As Integer Implements IDocViewer.Zoom
        Get
            ' Turns the scale factor into a whole percent, for example 1.25 gives 125; CInt rounds
            ' to the nearest integer, ties to even.
            Return CInt(RadImageEditor.ScaleFactor * 100D)
        End Get
        Set(value As Integer)
            ' Any assignment, including the one in LoadDoc, leaves fit-width mode so later resizes
            ' stop rescaling; 150 becomes a scale of 1.5.
            _ZoomMode = EnumZoomMode.Custom : RadImageEditor.ScaleFactor = value / 100D
        End Set
    End Property
#End Region

#Region "Konstruktoren"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Eventhandler"
    Private Sub Evt_RadImageEditor_PreviewMouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles RadImageEditor.PreviewMouseWheel
        ' e.Handled is left unchanged, so the editor still processes the wheel itself; Zoomed is
        ' raised only while Ctrl is held.
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then RaiseEvent Zoomed(Me, New EventArgs)
    End Sub

    Private Sub Evt_RadImageEditor_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles RadImageEditor.SizeChanged
        If _ZoomMode = EnumZoomMode.FitWidth Then FitToWidth()
    End Sub
#End Region

#Region "Methods"
    Public Function CanGoToNextPage() As Boolean Implements IDocViewer.CanGoToNextPage
        Return False
    End Function

    Public Function CanGoToPrevPage() As Boolean Implements IDocViewer.CanGoToPrevPage
        Return False
    End Function

    Public Function CanSearchText() As Boolean Implements IDocViewer.CanSearchText
        Return False
    End Function

    Public Sub CloseDoc() Implements IDocViewer.CloseDoc
        ' Releases the image reference, then collects, waits for finalizers and collects again so
        ' objects freed during finalization are reclaimed as well.
        RadImageEditor.Image = Nothing : GC.Collect() : GC.WaitForPendingFinalizers() : GC.Collect()
    End Sub

    Public Sub FindText(pstrSearchTerm As String) Implements IDocViewer.FindText
        '' Nichts zu tun
    End Sub

    Public Sub FitToWidth() Implements IDocViewer.FitToWidth
        _ZoomMode = EnumZoomMode.FitWidth
        ' The mode is set even when scaling is skipped (no image, or control no wider than the
        ' scroll bar), so a later SizeChanged fits it. The bar width is reserved; a 1017 wide
        ' control, 17 wide bar and 500 wide image give scale 2.0.
        If RadImageEditor.ActualWidth > SystemParameters.VerticalScrollBarWidth AndAlso RadImageEditor.Image IsNot Nothing Then _
            RadImageEditor.ScaleFactor = (RadImageEditor.ActualWidth - SystemParameters.VerticalScrollBarWidth) / RadImageEditor.Image.Width
    End Sub

    Public Sub GoToNextPage() Implements IDocViewer.GoToNextPage
        '' Nichts zu tun
    End Sub

    Public Sub GoToPrevPage() Implements IDocViewer.GoToPrevPage
        '' Nichts zu tun
    End Sub

    Public Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements IDocViewer.LoadDoc
        ' When the conversion gives Nothing, LoadDoc returns early and the previous image and zoom
        ' mode remain.
        Dim bitSrc As BitmapSource = CType(New StringToImageConverter().Convert(pstrDocFilePath, Nothing, Nothing, Nothing), BitmapSource)
        If IsNothing(bitSrc) Then Exit Sub
        RadImageEditor.Image = New RadBitmap(bitSrc)
        Select Case penuZoomMode
            Case EnumZoomMode.FitWidth : FitToWidth()
            ' Every mode other than FitWidth is treated as a fixed percentage taken from pintZoom.
            Case Else : Zoom = pintZoom
        End Select
    End Sub
#End Region

End Class
End Namespace
