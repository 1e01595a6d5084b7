' A window for choosing an image file, previewing it and uploading it as the company logo. The
' path in txtBildPfad is the shared state: the picker writes it, and both the preview and the
' upload read and check it again on their own. The upload is awaited on the UI thread.
' SetUploadProgressState brackets the upload so the button stays locked and an indeterminate bar
' is visible until a result or exception arrives.
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs


Public Class FirmenLogoUpload

#Region "Event Handlers"

    ''' <summary>
    ''' Opens the file picker with an image filter and copies the chosen path into the text box,
    ''' then refreshes the preview straight away.
    ''' </summary>
    Private Sub Evt_btnBildAuswahl_Click(sender As Object, e As RoutedEventArgs) Handles btnBildAuswahl.Click
        Try
            Dim strFilter As String = "Bild Dateien|*.bmp;*.jpg;*.png|BMP Dateien|*.bmp|JPG Dateien|*.jpg|PNG Dateien|*.png|Alle Dateien|*.*"
            Dim arrFilesnmen = PathHelper.OpenFileBrowser(Me, "C:\Bilder", "Bild auswählen", strFilter, False)
            ' Only the first returned path is used. An empty array, as when the dialog is
            ' cancelled, leaves the text box and preview unchanged.
            If arrFilesnmen.Length > 0 Then
                Me.txtBildPfad.Text = arrFilesnmen(0)

                VorschauAktualisieren()

            End If
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    Private Sub Evt_btnRefresh_Click(sender As Object, e As RoutedEventArgs) Handles btnRefresh.Click
        Try
            VorschauAktualisieren()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Passing True disables the upload button and shows the label and indeterminate progress bar.
    ''' Passing False reverses all four settings.
    ''' </summary>
    Private Sub SetUploadProgressState(pbolIsUploadInProgress As Boolean)
        btnFirmenLogoUpload.IsEnabled = Not pbolIsUploadInProgress
        lblFirmenLogoUpload.Visibility = If(pbolIsUploadInProgress, Visibility.Visible, Visibility.Collapsed)
        prgFirmenLogoUpload.IsIndeterminate = pbolIsUploadInProgress
        prgFirmenLogoUpload.Visibility = If(pbolIsUploadInProgress, Visibility.Visible, Visibility.Collapsed)
    End Sub

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Warns about an empty or missing path, then still sets the preview image, so the image
    ''' control is never left on a stale picture.
    ''' </summary>
    Private Sub VorschauAktualisieren()
        Dim strImagePath = Me.txtBildPfad.Text

        If String.IsNullOrWhiteSpace(strImagePath) Then
            MessageBox.Show("Bitte wählen Sie eine Bild-Datei aus.", "Vorschau aktualisieren", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            If Not IO.File.Exists(strImagePath) Then
                MessageBox.Show($"Die Datei {strImagePath} konnte nicht gefunden werden.", "Vorschau aktualisieren", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End If
        ' File.Exists is also false for an empty path, so both warning cases end with the built-in
        ' default logo. Only an existing file is loaded, by absolute URI.
        If Not IO.File.Exists(strImagePath) Then
            Me.imgFirmenLogo.Source = New Media.Imaging.BitmapImage(New Uri("/PhotoAppSynchro;Component/Images/CodexLogo.jpg", System.UriKind.Relative))
        Else
            Me.imgFirmenLogo.Source = New Media.Imaging.BitmapImage(New Uri(strImagePath, System.UriKind.Absolute))
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Checks the path the same way as the preview, but returns early instead of falling back. It
    ''' then sends the file's raw bytes and reports success or the returned error text.
    ''' </summary>
    Private Async Sub Evt_btnFirmenLogoUpload_Click(sender As Object, e As RoutedEventArgs) Handles btnFirmenLogoUpload.Click
        Try
            Dim strImagePath = Me.txtBildPfad.Text

            If String.IsNullOrWhiteSpace(strImagePath) Then
                MessageBox.Show("Bitte wählen Sie eine Bild-Datei aus.", "Vorschau aktualisieren", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            Else
                If Not IO.File.Exists(strImagePath) Then
                    MessageBox.Show($"Die Datei {strImagePath} konnte nicht gefunden werden.", "Vorschau aktualisieren", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                End If
            End If

            ' The whole file is read before the progress state is switched on, so a read failure
            ' reaches the Catch block without the UI having shown an upload.
            Dim arrImageData As Byte() = IO.File.ReadAllBytes(strImagePath)

            SetUploadProgressState(True)

            ' Receives any error text from the upload call, which reports failure through this
            ' value rather than only by throwing.
            Dim refstrErrMessage = New Ref(Of String)()

            Await SynchroData.SetDataFirmenLogoWebServerAsync(arrImageData, refstrErrMessage)

            SetUploadProgressState(False)

            Dim strErrorMessage = refstrErrMessage.Value

            ' Empty or Nothing error text counts as success. Any other text is shown both as the
            ' main message and in the details section.
            If Not String.IsNullOrEmpty(strErrorMessage) Then
                Dim strMainMessage As String = "Fehler beim Hochladen des Firmen-Logos"
                Dim strTechDetails As String = strMainMessage & vbCrLf & vbCrLf & strErrorMessage

                CdMsgBox.ShowMsg(strMainMessage, "Fehlermeldung", strTechDetails, "Details",
                                 MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Else
                MessageBox.Show("Bild erfolgreich hochgeladen.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            ' Resets the progress state here too, so an exception during the awaited upload does
            ' not leave the button disabled.
            SetUploadProgressState(False)

            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
