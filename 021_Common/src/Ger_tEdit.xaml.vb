' Edits one device record in a dialog window. The caller hands in the device and a flag saying
' whether it already exists, and the window binds the device to its controls. OK validates the
' input, writes the control values back onto the device and saves it through ProjektData. Cancel
' is set to True when the content is rendered and turns False only after a successful save, so the
' caller can read it after the window closes. Side actions copy a chosen picture into a picture
' folder under VelvelorPathServer, and export the device number's barcode as a PNG file and to the
' clipboard.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DataObjects
Imports Classes
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports Common.VB
Imports Common.VB.Classes
Imports Telerik.Windows.Media.Imaging

''' <summary>
''' Interaktionslogik für GerätEdit.xaml
''' </summary>
Partial Public Class GerätEdit

#Region "Consts & Class Variables"
    ''' <summary>
    ''' 1048576 bytes is 1024 × 1024, the unit shown as MB in the size message; picture files larger
    ''' than this trigger compression.
    ''' </summary>
    Const MAX_IMG_SIZE As Int64 = 1048576
    ''' <summary>
    ''' Das Geräteobjekt setzen
    ''' </summary>
    Dim _Gerät As Gerät
    ''' <summary>
    ''' True when the device already exists. It is set through lm, excludes the device itself from
    ''' the number uniqueness check, and is passed on to the save.
    ''' </summary>
    Dim _GerätEdit As Boolean
    Dim _Cancel As Boolean
#End Region

#Region "Public Prperty"

    Public WriteOnly Property Gerät As Gerät
        Set(value As Gerät)
            _Gerät = value
        End Set
    End Property

    Public WriteOnly Property lm As Boolean
        Set(value As Boolean)
            _GerätEdit = value
        End Set
    End Property

    ''' <summary>
    ''' ControlFinished
    ''' </summary>
    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal pBln As Boolean)
            _Cancel = pBln
        End Set
    End Property
#End Region

#Region "RadWindows Events"

    Private Sub Event_GerätEdit_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try
            ' Cancel is assumed until the OK path has saved; closing the window any other way
            ' leaves this True.
            _Cancel = True
            LayoutRoot.DataContext = _Gerät

            ' A device without a picture gets the placeholder image from the program folder; the
            ' path is written into BildPfad and so is stored with the device if it is saved.
            If String.IsNullOrEmpty(_Gerät.BildPfad) Then
                _Gerät.BildPfad = ApplicationWinControl.EXEPath & "\BilderGeräte\NoImage.jpg"
            End If
            ' UriKind.Absolute needs a full path in BildPfad; a relative path throws and is
            ' reported by the catch.
            imgGerät.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(_Gerät.BildPfad, UriKind.Absolute))

            radnumGeräteNr.Focus()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try

            ' Only the OK button validates and saves; any other sender falls through to Close with
            ' Cancel still True.
            If sender Is radbtnOK Then

                Dim strInfo As String = String.Empty
                ' On invalid input the reason is shown and the window stays open for correction.
                If CheckData(strInfo) = False Then
                    MessageBox.Show(strInfo, "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                Cursor = Cursors.Wait

                Dim Gerät = _Gerät
                Gerät.Nummer = radnumGeräteNr.Value
                Gerät.Bezeichnung = txtBezeichnung.Text.Trim
                Gerät.Defekt = chkDefekt.IsChecked.Value
                Gerät.Notizen = txtNotizen.Text.Trim
                Gerät.Anschaffungsdatum = raddtpAnschaffungsdatum.SelectedValue
                Gerät.SerienNr = txtSerienNr.Text
                Gerät.BezugsQuelle = txtBezugsQuelle.Text
                Gerät.GarantieEnde = raddtpGarantieEnde.SelectedValue
                Gerät.Zubehör = txtZubehör.Text

                ProjektData.SetDataGerätStamm(New List(Of Gerät) From {_Gerät}, _GerätEdit)
                ' Cancel turns False only here, after the save returned without an exception; an
                ' exception skips this and Close, so the window stays open.
                _Cancel = False

                Cursor = Nothing

            End If
            Me.Close()

        Catch ex As Exception
            Cursor = Nothing
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Eigabe prüfen
    ''' </summary>
    ''' <param name="pstrInfoText">im Fehlerfall gibt pstrInfoText die Fehlerinformation zurück</param>
    Private Function CheckData(ByRef pstrInfoText As String) As Boolean

        Dim blnRet As Boolean = False

        Try

            Dim lngWert As Double? = radnumGeräteNr.Value

            Dim blnOK = True, Gerät As Gerät
            If _GerätEdit Then
                ' When editing, a clash is another device with the same number but a different
                ' FM_Index, so a device may keep its own number. Example: editing device 5 finds
                ' only device 5 itself, which is excluded, so the number passes.
                Gerät = ProjektData.Geräte.Find(Function(p) p.Nummer = CInt(lngWert) And p.FM_Index <> _Gerät.FM_Index)
            Else
                ' For a new device, any existing device with this number is a clash.
                Gerät = ProjektData.Geräte.Find(Function(p) p.Nummer = CInt(lngWert))
            End If
            If Not IsNothing(Gerät) Then blnOK = False
            If blnOK = False Then
                pstrInfoText = "Geräte-Nummer: " & lngWert.ToString & " ist nicht eindeutig."
                blnRet = False
                Exit Try
            End If

            ' Whitespace alone counts as an empty Bezeichnung.
            If String.IsNullOrEmpty(txtBezeichnung.Text.Trim) Then
                pstrInfoText = "Bezeichnung ist ein Pflichteingabefeld."
                blnRet = False
                Exit Try
            End If

            blnRet = True

        Catch ex As Exception
            ' Any exception is shown and the function returns False, so the caller does not save.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

        Return blnRet
    End Function

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#End Region

#Region "Button Events"

    Private Sub Event_hypBildZuordnen_Click(sender As Object, e As RoutedEventArgs) Handles hypBildZuordnen.Click
        Try
            SetBildPfad()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_hypBarCodeClipboard_Click(sender As Object, e As RoutedEventArgs) Handles hypBarCodeClipboard.Click
        Try
            CopyBarCodeToClipboardAndFile()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "private"

    Private Sub SetBildPfad()

        Try

            Dim dlg As New Microsoft.Win32.OpenFileDialog()
            dlg.Multiselect = False
            dlg.Title = "Auswahl Bilddateien..."
            dlg.Filter = "Bilddateien (*.jpg, *.png, *.bmp)|*.jpg;*.png;*.bmp"

            If dlg.ShowDialog() Then

                Dim strPath As String = dlg.FileName
                Dim file As New System.IO.FileInfo(strPath)
                ' Example: a 2621440-byte file exceeds the limit and is reported as 2.5 MB before
                ' compression is attempted.
                If file.Length > MAX_IMG_SIZE Then
                    MessageBox.Show("Die Größe der Bilddatei beträgt: " & Math.Round(file.Length / MAX_IMG_SIZE, 2).ToString & " MB." & vbNewLine & "Für die Anzeige in der Geräteverwaltung wird nun eine neue komprimierte Grafikdatei generiert (die Originaldatei bleibt erhalten)." & vbNewLine & "Bitte unterbrechen Sie den Vorgang nicht.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' A result above zero is treated as success; otherwise the message says the
                    ' original file is used.
                    If ImageHelper.KompGraphFile(strPath, MAX_IMG_SIZE, "") > 0 Then
                        MessageBox.Show("neue komprimierte Grafikdatei wurde generiert.", "Komprimierung abgeschlossen...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Else
                        MessageBox.Show("Grafikdatei konnte nicht generiert werden." & vbNewLine & "Es wird die Originaldatei verwendet.", "Komprimierung abgeschlossen...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If

                Dim strFileName As String = String.Empty
                ' The file, the compressed one where compression succeeded, is copied under its
                ' own name into the shared picture folder. A file of the same name already there
                ' is replaced, so every device pointing at that path shows the new picture.
                CopyGeräteBildToFile(IO.Path.GetFileName(strPath), strPath, strFileName)
                ' An empty name means the copy produced no file, so the device keeps its previous
                ' picture.
                If strFileName <> String.Empty Then
                    _Gerät.BildPfad = strFileName
                    imgGerät.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strFileName, UriKind.Absolute))
                End If

            Else
                Exit Sub
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_chkDefekt_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkDefekt.Unchecked
    End Sub

    Private Sub Event_chkDefekt_Checked(sender As Object, e As RoutedEventArgs) Handles chkDefekt.Checked
        Try
            ' Marking the device as defective moves focus to the notes field.
            txtNotizen.Focus()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_hypNotizLöschen_Click(sender As Object, e As RoutedEventArgs) Handles hypNotizLöschen.Click
        Try
            txtNotizen.Clear()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub CopyBarCodeToClipboardAndFile()

        Try
            ' The barcode folder is created on first use.
            Dim strPathFile As String = ApplicationWinControl.VelvelorPathServer & "\Bilder\Geräte-Barcodes\"
            If Not IO.Directory.Exists(strPathFile) Then
                IO.Directory.CreateDirectory(strPathFile)
            End If

            ' The file is named after the number, for example 17.png for device number 17.
            strPathFile = strPathFile & radnumGeräteNr.Value.ToString & ".png"

            ' The old export is removed first; a delete blocked by an IOException is ignored and
            ' the export is attempted anyway.
            If IO.File.Exists(strPathFile) Then
                Try
                    IO.File.Delete(strPathFile)
                Catch ex As IO.IOException
                End Try
            End If

            radbarGeräteNr.ExportToImage(strPathFile, New PngBitmapEncoder)

            Dim bmp As System.Drawing.Image
            ' The file is read into a separate Bitmap inside Using, so the file lock held by
            ' Image.FromFile ends before the clipboard gets the image.
            Using imgFile As System.Drawing.Image = System.Drawing.Image.FromFile(strPathFile)
                bmp = New System.Drawing.Bitmap(imgFile)
            End Using
            My.Computer.Clipboard.SetImage(bmp)
            bmp.Dispose()
            MessageBox.Show("Barcode wurde in die Zwischenablage kopiert und eine Grafikdatei (" & strPathFile & ") erstellt.", "Barcode...", MessageBoxButton.OK, MessageBoxImage.Information)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub CopyGeräteBildToFile(pstrFileNameSingle As String, pstrFileNameFullPath As String, ByRef pstrFileNameNewPath As String)

        Try
            Dim strPathFile As String = ApplicationWinControl.VelvelorPathServer & "\Bilder\Geräte-Bilder\"
            If Not IO.Directory.Exists(strPathFile) Then
                IO.Directory.CreateDirectory(strPathFile)
            End If

            strPathFile = strPathFile & pstrFileNameSingle

            ' If the chosen file already is the target (full paths compared case-insensitively),
            ' the copy is skipped, so the delete below cannot remove the only copy of the source.
            If Not String.Equals(IO.Path.GetFullPath(pstrFileNameFullPath), IO.Path.GetFullPath(strPathFile), StringComparison.OrdinalIgnoreCase) Then
                If IO.File.Exists(strPathFile) Then
                    Try
                        IO.File.Delete(strPathFile)
                    Catch ex As IO.IOException
                    End Try
                End If

                IO.File.Copy(pstrFileNameFullPath, strPathFile, True)
            End If

            ' The result is the target path only if a file exists there; on an exception the ByRef
            ' value stays as passed, which the caller sets to String.Empty.
            If IO.File.Exists(strPathFile) Then
                pstrFileNameNewPath = strPathFile
            Else
                pstrFileNameNewPath = String.Empty
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_radnumGeräteNr_ValueChanged(sender As Object, e As Telerik.Windows.Controls.RadRangeBaseValueChangedEventArgs) Handles radnumGeräteNr.ValueChanged
        Try
            ' Keeps the barcode text in step with the number, so 17 gives G17.
            radbarGeräteNr.Text = "G" & radnumGeräteNr.Value.ToString
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
