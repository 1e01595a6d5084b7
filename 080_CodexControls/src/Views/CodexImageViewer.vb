' Builds its layout in code: a DockPanel with the previous button on the left, the next button on
' the right, and the image in between. The buttons' IsEnabled and the image's context menu are
' bound by property name to the inherited DataContext, which is expected to be a
' CodexImageViewerViewModel. Clicks and rotations only raise events, and the host decides what to
' load and when to save. LoadImageFile, RotateImage, SaveImageFile and CloseImage all work on the
' single Source of _Image.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace Views

    ''' <summary>
    ''' The WPF image viewer of the CodexImageViewer ActiveX control: shows one image file, turns it by 90° from its
    ''' context menu, saves it, and reports its previous/next buttons. Its DataContext (ViewModels.CodexImageViewerViewModel)
    ''' enables the buttons and the context menu.
    ''' </summary>
    Public Class CodexImageViewer
        Inherits UserControl

        Public Event ImageRotated As EventHandler
        Public Event PrevImageButtonClicked As EventHandler
        Public Event NextImageButtonClicked As EventHandler

        Private ReadOnly _Image As New Image

        Public Sub New()
            Dim btnPrev As New Button With {.Content = "<"}
            btnPrev.SetBinding(IsEnabledProperty, NameOf(ViewModels.CodexImageViewerViewModel.CanGoToPrevImg))
            AddHandler btnPrev.Click, Sub() RaiseEvent PrevImageButtonClicked(Me, EventArgs.Empty)
            Dim btnNext As New Button With {.Content = ">"}
            btnNext.SetBinding(IsEnabledProperty, NameOf(ViewModels.CodexImageViewerViewModel.CanGoToNextImg))
            AddHandler btnNext.Click, Sub() RaiseEvent NextImageButtonClicked(Me, EventArgs.Empty)
            Dim mnuRotate As New MenuItem With {.Header = "Drehen"}
            AddHandler mnuRotate.Click, Sub() RotateImage()
            _Image.ContextMenu = New ContextMenu With {.ItemsSource = {mnuRotate}}
            _Image.SetBinding(ContextMenuService.IsEnabledProperty, NameOf(ViewModels.CodexImageViewerViewModel.IsContextMenuEnabled))
            Dim panel As New DockPanel
            DockPanel.SetDock(btnPrev, Dock.Left)
            DockPanel.SetDock(btnNext, Dock.Right)
            panel.Children.Add(btnPrev)
            panel.Children.Add(btnNext)
            ' Added last, so with DockPanel's default LastChildFill the image takes the space left
            ' between the buttons.
            panel.Children.Add(_Image)
            Content = panel
        End Sub

        Public Sub LoadImageFile(pstrSourceImgFilePath As String)
            Dim bitmap As New BitmapImage
            bitmap.BeginInit()
            ' OnLoad reads the whole file during EndInit, so the file is not held open afterwards
            ' and can be overwritten, even by SaveImageFile with the same path.
            bitmap.CacheOption = BitmapCacheOption.OnLoad
            ' New Uri needs an absolute path; a relative one throws UriFormatException.
            bitmap.UriSource = New Uri(pstrSourceImgFilePath)
            bitmap.EndInit()
            _Image.Source = bitmap
        End Sub

        Public Sub CloseImage()
            _Image.Source = Nothing
        End Sub

        ''' <summary>
        ''' The format follows the extension: .png, .bmp, else JPEG.
        ''' </summary>
        Public Sub SaveImageFile(pstrDestImgFilePath As String)
            Dim ext = Path.GetExtension(pstrDestImgFilePath).ToLowerInvariant()
            ' The extension is lower-cased first. ".PNG" gives PNG and ".bmp" gives BMP, while
            ' ".jpg", ".tif" or no extension all give JPEG.
            Dim encoder As BitmapEncoder = If(ext = ".png", New PngBitmapEncoder(), If(ext = ".bmp", CType(New BmpBitmapEncoder(), BitmapEncoder), New JpegBitmapEncoder()))
            ' Saves the current Source, so earlier rotations are part of the file. An image must
            ' already be loaded.
            encoder.Frames.Add(BitmapFrame.Create(CType(_Image.Source, BitmapSource)))
            Using fs = File.Create(pstrDestImgFilePath)
                encoder.Save(fs)
            End Using
        End Sub

        Private Sub RotateImage()
            ' Wraps the current source, so rotations add up and four calls return to the starting
            ' orientation. The file on disk changes only through SaveImageFile.
            _Image.Source = New TransformedBitmap(CType(_Image.Source, BitmapSource), New RotateTransform(90))
            RaiseEvent ImageRotated(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
