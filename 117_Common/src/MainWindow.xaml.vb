' Runs a document archive window bound to a MainWindowViewModel. At load it reads the address,
' order and category from the application settings, builds a DokumentListe control and a preview
' with several viewers, and routes the list's events into view-model state. Selecting a document
' feeds the preview; .msg mails are turned into a preview file first and, if a setting asks for
' it, their HTML into a PDF. Selecting a category can restore a stored view mode and start a
' concurrent Outlook mail import. Buttons add, check out, check in and revert documents through
' CodexSSt, print image documentation, switch the Telerik theme and sync app devices, while OK and
' Cancel set DialogResult.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports Calvario.INetConCheck
Imports Calvario.WinMail
Imports Calvario.WinMail.Contract
Imports EvdaVel.Shared.Models
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.ExtensionMethods
Imports Common.VB.Interfaces
Imports Common.VB.Dialogs
Imports CommonWinArchiv.Classes
Imports CommonWinArchiv.ViewModels
Imports CommonWinArchiv.Views
Imports Calvario.AppLicenseCheck.Contract
Imports Dokumentenmanagement.Utils
Imports Dokumentenmanagement.Views
Imports System.Globalization
Imports System.Threading

Public Class MainWindow
    Implements IViewStateManagerClient

#Region "Member Vars"
    ''' <summary>
    ''' The document list control shown in grdDokuMan. DokumentListeAufbauen replaces it, and most
    ''' handlers call into it, so the Loaded handler must build it before any of those handlers can
    ''' run.
    ''' </summary>
    Private _DokumentListe As DokumentListe = Nothing
    ''' <summary>
    ''' One importer instance that every automatic mail import shares. StartMailAutoImportAsync
    ''' starts one StartAsync call on it for each project and then awaits all of those calls
    ''' together.
    ''' </summary>
    Private _MailAutoImport As New MailImporter
    ''' <summary>
    ''' Set by HandleKategorieSelectedAsync while an automatic import is being awaited. Category
    ''' selections made during that time neither clear the info display nor start a second import.
    ''' </summary>
    Private _MailAutoImportInProgress As Boolean = False
    Private _VSM As Common.VB.Classes.ViewStateManager.ViewStateManager
#End Region

#Region "Properties"
    ''' <summary>
    ''' Looks up the view state manager in the window's resources under the key "VSM" on every
    ''' access, which satisfies IViewStateManagerClient. If that resource is missing, FindResource
    ''' throws.
    ''' </summary>
    Private ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            Return DirectCast(FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the DataContext, through which every handler reads and writes state. The
    ''' DataContext must therefore be a MainWindowViewModel before Loaded runs, and DirectCast
    ''' throws for any other type.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.MainWindowViewModel
        Get
            Return DirectCast(DataContext, ViewModels.MainWindowViewModel)
        End Get
    End Property
#End Region

#Region "Event-Handler"
    ''' <summary>
    ''' Adds documents under subcategory I01 (Angebot). Because the third argument marks the
    ''' category as not text-only, the user is asked for a file first.
    ''' </summary>
    Private Sub Evt_btnAngebot_Click(sender As Object, e As RoutedEventArgs) Handles btnAngebot.Click
        Try
            DokumentHinzufügen("I01", "Angebot", False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' A document must be selected, otherwise a hint is shown. On success the list is reloaded so
    ''' the new state shows. CodexSSt reports failure through the ByRef error text, and a failure
    ''' with empty text shows nothing.
    ''' </summary>
    Private Sub Evt_btnCheckin_Click(sender As Object, e As RoutedEventArgs) Handles btnCheckin.Click
        Try
            If String.IsNullOrEmpty(VM.SelectedDokumentGUID) Then
                MessageBox.Show("Bitte wählen Sie ein Dokument aus.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strError As String = ""
            If CodexSSt.DokumentEinchecken(VM.SelectedDokumentGUID, strError) Then
                _DokumentListe.ReloadDokumente()
                MessageBox.Show("Dokument eingecheckt.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            ElseIf Not String.IsNullOrEmpty(strError) Then
                MessageBox.Show($"Das Dokument konnte aus folgendem Grund nicht eingecheckt werden:{vbNewLine}{vbNewLine}{strError}", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reverting throws away the edits made to a checked-out document, so only OK continues; Cancel
    ''' or closing the box leaves the document as it is. Unlike check-in, the list is not reloaded
    ''' afterwards.
    ''' </summary>
    Private Sub Evt_btnCheckoutRevert_Click(sender As Object, e As RoutedEventArgs) Handles btnCheckoutRevert.Click
        Try
            If String.IsNullOrEmpty(VM.SelectedDokumentGUID) Then
                MessageBox.Show("Bitte wählen Sie ein Dokument aus.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            If MessageBox.Show($"Möchten Sie das Dokument jetzt wirklich zurücksetzen?{vbNewLine}{vbNewLine}ACHTUNG: Am Dokument vorgenommene Änderungen gehen hierdurch verloren!", "Dokument zurücksetzen", MessageBoxButton.OKCancel, MessageBoxImage.Question) <> MessageBoxResult.OK Then
                Exit Sub
            End If

            Dim strError As String = ""
            If CodexSSt.DokumentZuruecksetzen(VM.SelectedDokumentGUID, strError) Then
                MessageBox.Show("Dokument zurückgesetzt.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            ElseIf Not String.IsNullOrEmpty(strError) Then
                MessageBox.Show($"Das Dokument konnte aus folgendem Grund nicht zurückgesetzt werden:{vbNewLine}{vbNewLine}{strError}", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the document out, naming this application by its assembly name, then asks CodexSSt
    ''' for the checked-out file and opens it.
    ''' </summary>
    Private Sub Evt_btnCheckout_Click(sender As Object, e As RoutedEventArgs) Handles btnCheckout.Click
        Try
            If String.IsNullOrEmpty(VM.SelectedDokumentGUID) Then
                MessageBox.Show("Bitte wählen Sie ein Dokument aus.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim strError As String = ""
            If CodexSSt.DokumentAuschecken(VM.SelectedDokumentGUID, My.Application.Info.AssemblyName, strError) Then
                MessageBox.Show($"Das Dokument kann jetzt bearbeitet werden.", "Hinweis zur Dokumentenbearbeitung")
                Dim strDokument As String = CodexSSt.GetAusgecheckteDokumentDatei(VM.SelectedDokumentGUID)
                ' Explorer opens the file with the program associated with it. The quotes keep a
                ' path that contains spaces together as one argument.
                Process.Start("explorer", $"""{strDokument}""")
            ElseIf Not String.IsNullOrEmpty(strError) Then
                MessageBox.Show($"Das Dokument konnte aus folgendem Grund nicht ausgecheckt werden:{vbNewLine}{vbNewLine}{strError}", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the file path CodexSSt returns for a GUID typed in by hand. The prompt is prefilled
    ''' with "1", and Cancel returns an empty string from InputBox, which ends the handler here.
    ''' </summary>
    Private Sub Evt_btnGetDok_Click(sender As Object, e As RoutedEventArgs) Handles btnGetDok.Click
        Try
            Dim strGUID As String = InputBox("Bitte geben Sie die GUID des Dokuments ein:", "Dokument-GUID-Eingabe", "1")
            If String.IsNullOrEmpty(strGUID) Then Exit Sub
            Dim strDokument As String = CodexSSt.GetDokumentDatei(strGUID)
            MessageBox.Show($"Dokument-Datei:{vbNewLine}{strDokument}")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Adds documents under subcategory I05 (Rechnung), using a file the user picks.
    ''' </summary>
    Private Sub Evt_btnRechnung_Click(sender As Object, e As RoutedEventArgs) Handles btnRechnung.Click
        Try
            DokumentHinzufügen("I05", "Rechnung", False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Telephone notes (I51) are text-only, so DokumentHinzufügen asks for no file and stores the
    ''' fixed text passed here as the description.
    ''' </summary>
    Private Sub Evt_btnTelNotiz_Click(sender As Object, e As RoutedEventArgs) Handles btnTelNotiz.Click
        Try
            DokumentHinzufügen("I51", "Telefonnotiz", True, "Max Beispiel hat angerufen und bittet um Rückruf.")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnTheme_Click(sender As Object, e As RoutedEventArgs) Handles btnTheme.Click
        Try
            ' Builds the prompt with one line per theme, numbered from 1, in the form "1 - name".
            Dim strInfoText As String = "Bitte geben Sie für das Telerik-Theme die entsprechende Zahl ein:" & vbNewLine
            For i As Integer = 0 To TelerikThemeHelper.Themes.Count - 1
                strInfoText &= (i + 1).ToString & " - " & TelerikThemeHelper.Themes(i) & vbNewLine
            Next

            ' IndexOf returns -1 when the stored theme is not in the list, which makes the prefill
            ' 0; the range check rejects 0 if the user accepts it. For example, a stored theme at
            ' index 2 gives the prefill 3.
            Dim intThemeNr As Integer = TelerikThemeHelper.Themes.ToList.IndexOf(Classes.AppSettings.Instance.TelerikTheme) + 1
            Dim intAusgewähltInt As Integer

            ' The parse must succeed and the number must lie between 1 and Count. Cancel, text or
            ' 0 leave the theme unchanged. With four themes, 4 selects Themes(3) and 5 is ignored.
            If Integer.TryParse(InputBox(strInfoText, "Telerik-Theme-Auswahl", intThemeNr.ToString), intAusgewähltInt) And (intAusgewähltInt > 0 And intAusgewähltInt <= TelerikThemeHelper.Themes.Count) Then
                Dim strTheme As String = TelerikThemeHelper.Themes(intAusgewähltInt - 1)
                ' The theme is applied to the running application first. It is then written to the
                ' search mask settings, the app settings and the ini file, so all three hold the
                ' same value.
                TelerikThemeEinstellen(strTheme)
                Classes.SuchMaskenService.Instance.Einstellungen.TelerikTheme = strTheme
                Classes.AppSettings.Instance.TelerikTheme = strTheme

                ' Persisted in calsavex.ini under section Version, key TelerikTheme, so the choice
                ' survives a restart.
                IniFileHelper.WriteToIni("Version", "TelerikTheme", strTheme, Classes.AppSettings.Instance.VelvelorServerPath & "\calsavex.ini")
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The list reports the order the user chose. HandleAuftragSelected stores that order's key as
    ''' the selected project number.
    ''' </summary>
    Private Sub Evt_DokumentListe_AuftragSelected(pSelektierterAuftrag As CodexSSt.Auftrag)
        Try
            HandleAuftragSelected(pSelektierterAuftrag)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the list's file format filter in the view model, so DokumentListeInitialisieren hands
    ''' it back to Initialize whenever the list is set up again.
    ''' </summary>
    Private Sub Evt_DokumentListe_DateiformatFilterChanged(pstrDateiformatFilter As String)
        Try
            VM.DateiformatFilter = pstrDateiformatFilter
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Raised once the list's document viewer has loaded; only then can a stored view mode be
    ''' applied to it.
    ''' </summary>
    Private Sub Evt_DokumentListe_DokumenteViewerLoaded()
        Try
            DokumentenAnsichtEinstellen()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_DokumentListe_DokumenteViewModeChanged(viewMode As String)
        Try
            ' Picks the storage key for the current category, or the shared empty key when view
            ' modes are not stored per category.
            Dim strDokumentenAnsichtKey As String = GetDokumentenAnsichtStorageKey(_DokumentListe.SelektierteKategorie, VM.Einstellungen.DokumentenAnsichtZuKategorienSpeichern)

            ' The new mode changes the in-memory dictionary first, so it stays in effect even if
            ' saving fails below.
            VM.Einstellungen.DokumentenAnsichten($"{strDokumentenAnsichtKey}") = viewMode
            Dim strError = ""
            Dim _settingsRepo = New XWinArchivDMSGlobalEinstellungenRepository(Classes.AppSettings.Instance.DataAccess)
            ' The filter names DokumentenAnsichten as the property to write, and the update runs
            ' for the current user number.
            _settingsRepo.PropertiesFilter.Add("DokumentenAnsichten")
            _settingsRepo.Update(VM.Einstellungen, Classes.AppSettings.Instance.BenutzerNr, strError)
            If Not String.IsNullOrEmpty(strError) Then
                Dim strInfoText As String = "Fehler beim Speichern der Dokumenten-Ansicht."
                Dim strFullError As String = $"{strInfoText}{vbCrLf}{vbCrLf}{strError}"
                CdMsgBox.ShowMsg(strInfoText,
                                 "Fehlermeldung",
                                 strFullError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the selected GUID and clears the preview before any early exit. An empty path or an
    ''' HTML file therefore leaves the preview blank instead of still showing the previous document.
    ''' </summary>
    Private Sub Evt_DokumentListe_DokumentSelected(pstrDokumentGUID As String, pstrPath As String)
        Try
            VM.SelectedDokumentGUID = pstrDokumentGUID
            VM.DokumentVorschauVM.Dokument = String.Empty
            If String.IsNullOrEmpty(pstrPath) Then
                Exit Sub
            End If
            ' HTML files stored as documents are not previewed. At the conversion step below, HTML
            ' can only come from the preview file made for a .msg mail.
            If String.Equals(IO.Path.GetExtension(pstrPath), ".htm", StringComparison.OrdinalIgnoreCase) Then
                Exit Sub
            End If
            If String.Equals(IO.Path.GetExtension(pstrPath), ".html", StringComparison.OrdinalIgnoreCase) Then
                Exit Sub
            End If

            If String.Equals(IO.Path.GetExtension(pstrPath), ".msg", StringComparison.OrdinalIgnoreCase) Then
                ' A .msg mail is replaced by a preview file from MailPreview, and that file's
                ' extension decides what happens next.
                pstrPath = MailPreview.GetMailPreviewFile(pstrPath)
            End If

            ' With the mail-as-PDF setting on, an HTML mail preview is converted to a PDF in the
            ' temp folder; mail.htm, for example, becomes mail.htm.pdf, and PathHelper makes the
            ' name unique.
            If VM.Einstellungen.MailsAlsPDFAnzeigen AndAlso (String.Equals(IO.Path.GetExtension(pstrPath), ".htm", StringComparison.OrdinalIgnoreCase) Or String.Equals(IO.Path.GetExtension(pstrPath), ".html", StringComparison.OrdinalIgnoreCase)) Then
                Dim strPDFFile As String = PathHelper.CreateUniqueFilePath(Classes.AppSettings.Instance.TempPath & "\" & Path.GetFileName(pstrPath) & ".pdf")
                ' The rendering engine is stored as a number in the settings and is cast to the
                ' converter's enum here.
                Dim renderingEngine = CType(VM.Einstellungen.HtmlRenderingEnum, Common.VB.Classes.HtmlToPdfConverter.HtmlRenderingEngine)
                Dim converter = New HtmlToPdfConverter(renderingEngine)
                converter.Convert(pstrPath, strPDFFile, False)
                pstrPath = strPDFFile
            End If

            ' Hands the final path to the preview view model. With the PDF setting off, an HTML
            ' mail preview is passed on unchanged.
            VM.DokumentVorschauVM.Dokument = pstrPath
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_DokumentListe_DruckenButtonClicked()
        Try
            Dim pDruckParameterViewModel As DruckParameterViewModel = Nothing
            ' Builds print parameters for the selected category; the only case handled here is I54
            ' (Bild).
            Select Case VM.SelectedKategorie.CodexID
                Case "I54" 'Bild
                    ' GetAktuelleDokumente(True) supplies the images to print. An empty result
                    ' ends with a hint asking the user to tick the images to print.
                    Dim aBildDokus As List(Of CodexSSt.Dokument) = _DokumentListe.GetAktuelleDokumente(True)
                    If aBildDokus.Count = 0 Then
                        MessageBox.Show("Bitte haken Sie die zu druckenden Bilder an.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    Else
                        ' Number and search term come from the selected project if there is one,
                        ' otherwise from the address (customer number and Name1). Each photo
                        ' becomes a dictionary holding its file path from CodexSSt, its keywords
                        ' as the note ("" when Nothing) and its creation time.
                        Dim pDruckParamBildDoku = New DruckParamBildDoku With {
                            .Nr = If(Not IsNothing(VM.SelectedProjekt), VM.SelectedProjekt.PrjRepNr, VM.Adresse.KundenNr),
                            .Suchbegriff = If(Not IsNothing(VM.SelectedProjekt), VM.SelectedProjekt.Suchbegriff, VM.Adresse.Name1),
                            .Photos = aBildDokus.Select(Function(d) New Dictionary(Of String, Object) From {
                                {"ImageFilePath", CodexSSt.GetDokumentDatei(d.DokumentGUID)},
                                {"Note", If(d.Schlagworte, "")},
                                {"RecordDate", d.ErstelltAm}
                            }).ToList()
                        }

                        ' A fresh GUID in the file name gives each print run its own header-text
                        ' file in the report temp folder.
                        Dim strKopftextTempFile = $"{WinReportHelper.TempPath}\{Guid.NewGuid.ToString}_BildDokuKopftext.rtf"
                        Dim pDruckParamBildDokuViewModel = New DruckParamBildDokuViewModel(pDruckParamBildDoku, strKopftextTempFile, Classes.AppSettings.Instance.VelvelorClientPath)
                        pDruckParameterViewModel = New DruckParameterViewModel("Bilder-Dokumentation", Classes.AppSettings.Instance.DruckListen, pDruckParamBildDokuViewModel)
                    End If
            End Select

            Dim dlg As New DruckParameter() With {.DataContext = pDruckParameterViewModel}
            Dim bResult As Boolean? = dlg.ShowDialog
            ' Only an explicit True from the dialog continues. False and Nothing, when the dialog
            ' was closed, both stop before printing.
            If Not Nullable.Equals(bResult, True) Then Exit Sub
            ' The chosen report files are saved to the user settings before printing, so the
            ' choice is kept even if printing then fails.
            Classes.AppSettings.Instance.DruckListen.SaveSelectedReportFiles(Classes.AppSettings.Instance.VelvelorUserSettings, "DruckParameter")

            pDruckParameterViewModel.DruckParam.Model.Drucken(pDruckParameterViewModel.DruckListen.SelectedReportFile.ReportFilePath)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Brings the app devices known to CodexSSt in line with the active web registrations for app
    ''' code "O".
    ''' </summary>
    Private Async Sub Evt_DokumentListe_GeraeteListeAktualisierenButtonClicked()
        Try
            Dim aGeraete As List(Of CodexSSt.Geraet) = CodexSSt.GetAlleGeraete()
            ' The online license check only runs while no device is known yet, and it is skipped
            ' once devices exist. A failed check shows an error icon; a check that ran but found
            ' no license shows an information icon.
            If aGeraete.Count = 0 Then
                Dim pLizenzResult As AppLicenseCheckResult = Await Classes.AppSettings.Instance.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Online, New List(Of String) From {"O"})
                If Not pLizenzResult.Licensed Then
                    Dim enuIcon As MessageBoxImage = If(Not pLizenzResult.Success, MessageBoxImage.Error, MessageBoxImage.Information)
                    MessageBox.Show(pLizenzResult.Message, "WinArchivDMS - Lizenzprüfung der DokuApp", MessageBoxButton.OK, enuIcon)
                    Exit Sub
                End If
            End If

            Dim aRegistrierungen As List(Of WebRegistrierung) = Classes.AppSettings.Instance.EvdaVelService.RegistrierungGetListByAktivAppCodes(Classes.AppSettings.Instance.CalvarioKundenNr, True, New List(Of String) From {"O"})

            ' Removes each device whose CodexID matches no registration's GeräteID, then adds or
            ' updates every registration. After both loops the device list mirrors the
            ' registrations.
            For Each pGeraet In aGeraete
                If Not aRegistrierungen.Any(Function(r) String.Equals(r.GeräteID, pGeraet.CodexID)) Then
                    CodexSSt.GeraetEntfernen(pGeraet.CodexID)
                End If
            Next

            For Each pRegistrierung In aRegistrierungen
                CodexSSt.GeraetHinzufuegenOderAktualisieren(pRegistrierung.GeräteID, pRegistrierung.DeviceID)
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the main category GUIDs, lets the user edit them in a modal window, then
    ''' applies the difference to the allowed list. For example, before {A, B} and after {B, C} adds
    ''' C and removes A.
    ''' </summary>
    Private Sub Evt_DokumentListe_HauptkategorienBearbeitenItemClicked(pbolVorlagenBearbeitung As Boolean)
        Try
            Dim aOriginalHauptkategorien As List(Of String) = CodexSSt.HauptkategorienGUIDs
            ' Employees use the context "MA"; every other address uses its group abbreviation.
            Dim strKontext As String = If(VM.AdresseIstMitarbeiter, "MA", VM.Adresse.AdressKuerzel)
            Dim wndHauptkategorienBearbeitenWnd As Window = New HauptkategorienBearbeitenWnd(strKontext, pbolVorlagenBearbeitung) With {.Owner = Me, .ShowInTaskbar = False}
            wndHauptkategorienBearbeitenWnd.ShowDialog()
            Dim aNeueHauptkategorien As List(Of String) = CodexSSt.HauptkategorienGUIDs
            Dim aHinzugefügteHauptkategorien As List(Of String) = aNeueHauptkategorien.Where(Function(kategorieGUID) Not aOriginalHauptkategorien.Contains(kategorieGUID)).ToList
            Dim aEntfernteHauptkategorien As List(Of String) = aOriginalHauptkategorien.Where(Function(kategorieGUID) Not aNeueHauptkategorien.Contains(kategorieGUID)).ToList

            For Each strHinzugefügteHauptkategorie In aHinzugefügteHauptkategorien
                CodexSSt.ErlaubteHauptkategorienGUIDs.Add(strHinzugefügteHauptkategorie)
            Next

            For Each strEntfernteHauptkategorie In aEntfernteHauptkategorien
                CodexSSt.ErlaubteHauptkategorienGUIDs.Remove(strEntfernteHauptkategorie)
            Next

            ' The list is reinitialised so the changed categories show up in it.
            _DokumentListe.ReInitialize()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_DokumentListe_KonfigButtonClicked()
        Try
            ' Only the mail category I55 has a configuration action, which is choosing the mail
            ' folders to watch.
            Select Case VM.SelectedKategorie.CodexID
                Case "I55" 'Mail
                    MailOrdnerAuswaehlen()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_DokumentListe_SuchbegriffChanged(pstrSuchbegriff As String, pbolVolltextSuche As Boolean)
        Try
            ' The preview highlights the term only for a full-text search. An empty term is always
            ' passed on, so an earlier highlight is cleared.
            If pbolVolltextSuche = True Or String.IsNullOrEmpty(pstrSuchbegriff) Then
                VM.DokumentVorschauVM.Suchbegriff = pstrSuchbegriff
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_DokumentListe_UnterkategorienBearbeitenItemClicked(pbolVorlagenBearbeitung As Boolean)
        Try
            Dim wndUnterkategorienBearbeitenWnd As Window = New UnterkategorienBearbeitenWnd(pbolVorlagenBearbeitung) With {.Owner = Me, .ShowInTaskbar = False}
            wndUnterkategorienBearbeitenWnd.ShowDialog()
            ' Changed subcategories only appear once the list has been reinitialised.
            _DokumentListe.ReInitialize()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the preview view model; the list moves its selection to the next document, and
    ''' PrevDocument below does the same backwards.
    ''' </summary>
    Private Sub Evt_DokumentVorschauVM_NextDocument()
        Try
            _DokumentListe.SelectNextDocument()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_DokumentVorschauVM_PrevDocument()
        Try
            _DokumentListe.SelectPrevDocument()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Startup order matters: theme first, then address, order and category, and only then
            ' the list and the preview, which read all of these from VM.
            TelerikThemeEinstellen(Classes.AppSettings.Instance.TelerikTheme)
            VM.DebugBereichAnzeigen = False
            ' An employee number takes precedence over an address number. If the address cannot be
            ' loaded, the window closes.
            If Not String.IsNullOrEmpty(Classes.AppSettings.Instance.MitarbeiterNr) Then
                If Not AdresseEinlesen(EnumAdressgruppe.Manuell, Classes.AppSettings.Instance.MitarbeiterNr, True) Then
                    Me.Close()
                    Exit Sub
                End If
            ElseIf Not String.IsNullOrEmpty(Classes.AppSettings.Instance.AdresseNr) Then
                ' AdresseNr holds the group code in its first character and the number after it,
                ' so "K1234" gives code "K" and number "1234". A one-character value leaves an
                ' empty number, which AdresseEinlesen accepts without a lookup.
                Dim enuAdressgruppe As EnumAdressgruppe = Adresse.GetAdressgruppe(Classes.AppSettings.Instance.AdresseNr.Substring(0, 1))
                Dim kundenNr As String = Classes.AppSettings.Instance.AdresseNr.Substring(1)
                If Not AdresseEinlesen(enuAdressgruppe, kundenNr, False) Then
                    Me.Close()
                    Exit Sub
                End If
            End If

            If Not String.IsNullOrEmpty(Classes.AppSettings.Instance.AuftragNr) Then
                ' The visible order and the selected order both start as the order passed in.
                VM.VisiblePrjRepNr = Classes.AppSettings.Instance.AuftragNr
                VM.SelectedPrjRepNr = Classes.AppSettings.Instance.AuftragNr
            End If

            If Not IsNothing(Classes.AppSettings.Instance.KategorieNr) Then
                ' KategorieNr "V" on its own means the template area with no category id. Any
                ' value starting with "V" counts as a template, and "V12" keeps the id "V12".
                ' DokumentListeInitialisieren turns an empty template id back into "V".
                Dim strKategorieID As String = If(Not Classes.AppSettings.Instance.KategorieNr.Equals("V"), Classes.AppSettings.Instance.KategorieNr, "")
                Dim bIstVorlage As Boolean = Classes.AppSettings.Instance.KategorieNr.StartsWith("V")
                VM.SelectedKategorie = New ViewModels.KategorieViewModel() With {.CodexID = strKategorieID, .IstVorlage = bIstVorlage}
            End If

            DokumentListeAufbauen()
            DokumentVorschauAufbauen()

            ' Removing the handler before adding it keeps exactly one subscription if Loaded runs
            ' a second time.
            RemoveHandler VM.Einstellungen.PropertyChanged, AddressOf Evt_VM_Einstellungen_PropertyChanged
            AddHandler VM.Einstellungen.PropertyChanged, AddressOf Evt_VM_Einstellungen_PropertyChanged
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radbtnAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click
        Try
            ' Setting False closes the window as cancelled.
            Me.DialogResult = False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
        Try
            ' Ticked documents are appended to those already taken over, for example by the
            ' clipboard button. The check counts the combined list, and True closes the window.
            Dim aAktuelleDokumente = _DokumentListe.GetAktuelleDokumente(True)
            VM.ÜbernommeneDokumente.AddRange(aAktuelleDokumente)

            If VM.ÜbernommeneDokumente.Count = 0 Then
                MessageBox.Show("Bitte haken Sie die zu übernehmenden Dokumente an.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Me.DialogResult = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radbtnZwischenablage_Click(sender As Object, e As RoutedEventArgs) Handles radbtnZwischenablage.Click
        Try
            ' Takes over the ticked documents without closing the window, then unticks them so a
            ' later take-over does not add them a second time.
            Dim aAktuelleDokumente = _DokumentListe.GetAktuelleDokumente(True)

            If aAktuelleDokumente.Count = 0 Then
                MessageBox.Show("Bitte haken Sie die zu übernehmenden Dokumente an.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            VM.ÜbernommeneDokumente.AddRange(aAktuelleDokumente)
            aAktuelleDokumente.ForEach(Sub(d) _DokumentListe.CheckDokument(d.DokumentGUID, d.VerzeichnisGUID, False))
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_VM_Einstellungen_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            ' Every settings change is first applied to the user settings through
            ' CodexSStUserSettings, and the list is then reinitialised.
            Dim einst As XWinArchivDMSGlobalEinstellungen = DirectCast(sender, XWinArchivDMSGlobalEinstellungen)
            Classes.CodexSStUserSettings.ApplyUserSettings(einst)

            ' An empty PropertyName means all properties changed. In that case the settings are
            ' applied and the list is reloaded, but nothing is saved.
            If Not String.IsNullOrEmpty(e.PropertyName) Then
                'Speicher-Vorgang
                Dim strError = ""
                Dim _repo = New XWinArchivDMSGlobalEinstellungenRepository(Classes.AppSettings.Instance.DataAccess)
                ' Saves only the single property that changed, for the current user. A save error
                ' is shown, but the in-memory value stays changed.
                _repo.PropertiesFilter.Add(e.PropertyName)
                _repo.Update(einst, Classes.AppSettings.Instance.BenutzerNr, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    Dim strInfoText As String = "Fehler beim Speichern der Firmen-übergreifenden Einstellungen."
                    Dim strFullError As String = $"{strInfoText}{vbCrLf}{vbCrLf}{strError}"
                    CdMsgBox.ShowMsg(strInfoText,
                                     "Fehlermeldung",
                                     strFullError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If
            End If

            _DokumentListe.ReInitialize()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Methoden"
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Sets the UI culture to German on this thread after the XAML has been loaded.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("de")
    End Sub

    ''' <summary>
    ''' Loads the address into VM together with its projects and repairs. Shows a message and
    ''' returns False when a lookup fails or finds nothing. An empty number skips the lookup and
    ''' returns True with a blank address of the given group.
    ''' </summary>
    Private Function AdresseEinlesen(penuAdressgruppe As EnumAdressgruppe, pstrKundenNr As String, pbolMitarbeiterAdresse As Boolean) As Boolean
        Try
            Dim strError As String = ""
            Dim strInfoText As String = ""
            Dim pAdresse As Adresse = Nothing
            If Not String.IsNullOrEmpty(pstrKundenNr) Then
                If pbolMitarbeiterAdresse Then
                    Dim mitarbeiterRepo = New VelvelorMitarbeiterRepository(Classes.AppSettings.Instance.DataAccess)
                    Dim pMitarbeiter = mitarbeiterRepo.GetByNummer(pstrKundenNr, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        strInfoText = "Fehler beim Laden der Mitarbeiter-Adresse aus der Datenbank"
                        CdMsgBox.ShowMsg(strInfoText,
                                         "Fehlermeldung",
                                         strInfoText & vbCrLf & vbCrLf & strError,
                                         "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        Return False
                    End If
                    If Not IsNothing(pMitarbeiter) Then
                        pAdresse = New Adresse()
                        ' Employee properties are copied by name, limited to public instance
                        ' properties declared on the employee type. Number and street are then set
                        ' by hand because their names differ from the address fields.
                        pAdresse.MapFrom(pMitarbeiter, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                        pAdresse.KundenNr = pMitarbeiter.Nummer
                        pAdresse.Straße = pMitarbeiter.Strasse
                    End If
                Else
                    Dim mitarbeiterRepo = New AdresseRepository(Classes.AppSettings.Instance.DataAccess, penuAdressgruppe)
                    pAdresse = mitarbeiterRepo.GetByKundenNr(pstrKundenNr, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        strInfoText = $"Fehler beim Laden der {penuAdressgruppe.ToString}-Adresse aus der Datenbank"
                        CdMsgBox.ShowMsg(strInfoText,
                                         "Fehlermeldung",
                                         strInfoText & vbCrLf & vbCrLf & strError,
                                         "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        Return False
                    End If
                End If
                ' A record that was not found is reported apart from a database error, and the
                ' message names the employee or group together with the number.
                If IsNothing(pAdresse) Then
                    MessageBox.Show($"Fehler beim Laden der Adresse aus der Datenbank:{vbNewLine}{If(pbolMitarbeiterAdresse, "Mitarbeiter", penuAdressgruppe.ToString)}-Adresse mit der Nr {pstrKundenNr} nicht in der Datenbank gefunden.", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
            End If

            ' The address is set before the project lookups, so it stays in VM even when one of
            ' those lookups fails and False is returned.
            VM.Adresse = If(pAdresse, New Adresse With {.Adressgruppe = penuAdressgruppe})
            VM.AdresseIstMitarbeiter = pbolMitarbeiterAdresse

            ' The projects are cleared for every address, but only customers and prospects with a
            ' number get them reloaded.
            VM.Projekte.Clear()
            If Not String.IsNullOrEmpty(pstrKundenNr) And (penuAdressgruppe = EnumAdressgruppe.Kunde Or penuAdressgruppe = EnumAdressgruppe.Interessent) Then
                Dim prjRepo = New PrjVormaskeRepository(Classes.AppSettings.Instance.DataAccess)
                ' The lookup key is the group abbreviation followed by the number, the same form
                ' the list later splits from an HNr.
                Dim strAdresseHNr As String = Adresse.GetAdressKuerzel(penuAdressgruppe)
                Dim pProjekte = prjRepo.GetListByHNr(strAdresseHNr & pstrKundenNr, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    strInfoText = "Fehler beim Laden der Projekte aus der Datenbank"
                    CdMsgBox.ShowMsg(strInfoText,
                                     "Fehlermeldung",
                                     strInfoText & vbCrLf & vbCrLf & strError,
                                     "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return False
                End If

                Dim reprepo = New RepVormaskeRepository(Classes.AppSettings.Instance.DataAccess)
                Dim pReps = reprepo.GetListByHNr(strAdresseHNr & pstrKundenNr, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    strInfoText = "Fehler beim Laden der Reparatur-Projekte aus der Datenbank"
                    CdMsgBox.ShowMsg(strInfoText,
                                     "Fehlermeldung",
                                     strInfoText & vbCrLf & vbCrLf & strError,
                                     "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return False
                End If

                ' Projects come first and repairs after them, all in one list.
                pProjekte.ForEach(Sub(p) VM.Projekte.Add(p))
                pReps.ForEach(Sub(r) VM.Projekte.Add(r))

            End If
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Seeds CodexSSt with the standard data: 17 main categories, the 17 subcategories I01 to I17
    ''' under I00, six address groups, and each group's main categories in order. I51 and I58 are
    ''' text-only, I54 allows printing and I55 allows configuration, which are the categories the
    ''' print and configuration handlers act on.
    ''' </summary>
    <Obsolete> Private Sub DokuManDatenbankInitialisieren()
        CodexSSt.StandardHauptkategorien(New List(Of Kategorie) From {New Kategorie With {.Bezeichnung = "Projekt-Übersicht", .CodexID = "I00", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Notiz", .CodexID = "I50", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Telefonnotiz", .CodexID = "I51", .NurTextErlaubt = True},
                                                                      New Kategorie With {.Bezeichnung = "Sprachnotiz", .CodexID = "I52", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "OP-Mahnung", .CodexID = "I53", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Bild", .CodexID = "I54", .NurTextErlaubt = False, .DruckenErlaubt = True},
                                                                      New Kategorie With {.Bezeichnung = "Mail", .CodexID = "I55", .NurTextErlaubt = False, .KonfigErlaubt = True},
                                                                      New Kategorie With {.Bezeichnung = "Brief", .CodexID = "I56", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Bautagebuch", .CodexID = "I57", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Besuch", .CodexID = "I58", .NurTextErlaubt = True},
                                                                      New Kategorie With {.Bezeichnung = "CAD", .CodexID = "I59", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Dokumente aus DokuApp", .CodexID = "I60", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Schriftverkehr", .CodexID = "I61", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Gehaltszettel", .CodexID = "I62", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Schulungen", .CodexID = "I63", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Lieferscheine", .CodexID = "I64", .NurTextErlaubt = False},
                                                                      New Kategorie With {.Bezeichnung = "Eingangsrechnungen", .CodexID = "I65", .NurTextErlaubt = False}})

        ' Every subcategory sits under the project overview I00, and the Angebot and Rechnung
        ' buttons use I01 and I05 from this list.
        CodexSSt.StandardUnterkategorien(
            New List(Of Kategorie) From {New Kategorie With {.CodexID = "I01", .Bezeichnung = "Angebot", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I02", .Bezeichnung = "Auftragsbestätigung", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I03", .Bezeichnung = "Arbeitsauftrag", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I04", .Bezeichnung = "Lieferschein", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I05", .Bezeichnung = "Rechnung", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I06", .Bezeichnung = "Gutschrift", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I07", .Bezeichnung = "Bestellung", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I08", .Bezeichnung = "Zeitvorgabeliste", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I09", .Bezeichnung = "Materialauszug", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I10", .Bezeichnung = "Einzelmaterialauflistung", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I11", .Bezeichnung = "Aufmaßzählliste", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I12", .Bezeichnung = "Aufmaßergebnis", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I13", .Bezeichnung = "Subunternehmer", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I14", .Bezeichnung = "Kalkulation", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I15", .Bezeichnung = "EFBPreisblatt", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I16", .Bezeichnung = "Deckungsbeitrag", .ElternKategorieCodexID = "I00"},
                                         New Kategorie With {.CodexID = "I17", .Bezeichnung = "Beteiligtenliste", .ElternKategorieCodexID = "I00"}})

        ' Only customers (K) and prospects (I) show orders and templates, which matches the
        ' project lookup in AdresseEinlesen.
        CodexSSt.StandardAdressgruppen(New List(Of Adressgruppe) From {
                                           New Adressgruppe With {.CodexID = "K", .Bezeichnung = "Kunde", .BezeichnungPlural = "Kunden", .AuftraegeAnzeigen = True, .VorlagenAnzeigen = True},
                                           New Adressgruppe With {.CodexID = "L", .Bezeichnung = "Lieferant", .BezeichnungPlural = "Lieferanten", .AuftraegeAnzeigen = False, .VorlagenAnzeigen = False},
                                           New Adressgruppe With {.CodexID = "A", .Bezeichnung = "Architekt", .BezeichnungPlural = "Architekten", .AuftraegeAnzeigen = False, .VorlagenAnzeigen = False},
                                           New Adressgruppe With {.CodexID = "I", .Bezeichnung = "Interessent", .BezeichnungPlural = "Interessenten", .AuftraegeAnzeigen = True, .VorlagenAnzeigen = True},
                                           New Adressgruppe With {.CodexID = "S", .Bezeichnung = "Adresse", .BezeichnungPlural = "Adressen", .AuftraegeAnzeigen = False, .VorlagenAnzeigen = False},
                                           New Adressgruppe With {.CodexID = "MA", .Bezeichnung = "Mitarbeiter", .BezeichnungPlural = "Mitarbeiter", .AuftraegeAnzeigen = False, .VorlagenAnzeigen = False}})
        CodexSSt.StandardAdressgruppenHauptkategorien(New List(Of AdressgruppeHauptkategorie) From {
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I00", .Reihenfolge = 1},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I50", .Reihenfolge = 2},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I51", .Reihenfolge = 3},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I52", .Reihenfolge = 4},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I53", .Reihenfolge = 5},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I54", .Reihenfolge = 6},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I55", .Reihenfolge = 7},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I56", .Reihenfolge = 8},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I57", .Reihenfolge = 9},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I58", .Reihenfolge = 10},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I59", .Reihenfolge = 11},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "K", .HauptkategorieCodexID = "I60", .Reihenfolge = 12},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "L", .HauptkategorieCodexID = "I61", .Reihenfolge = 1},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "L", .HauptkategorieCodexID = "I64", .Reihenfolge = 2},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "L", .HauptkategorieCodexID = "I65", .Reihenfolge = 3},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "L", .HauptkategorieCodexID = "I55", .Reihenfolge = 4},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I00", .Reihenfolge = 1},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I50", .Reihenfolge = 2},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I51", .Reihenfolge = 3},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I52", .Reihenfolge = 4},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I53", .Reihenfolge = 5},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I54", .Reihenfolge = 6},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I55", .Reihenfolge = 7},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I56", .Reihenfolge = 8},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I57", .Reihenfolge = 9},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I58", .Reihenfolge = 10},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I59", .Reihenfolge = 11},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "A", .HauptkategorieCodexID = "I60", .Reihenfolge = 12},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I00", .Reihenfolge = 1},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I50", .Reihenfolge = 2},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I51", .Reihenfolge = 3},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I52", .Reihenfolge = 4},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I53", .Reihenfolge = 5},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I54", .Reihenfolge = 6},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I55", .Reihenfolge = 7},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I56", .Reihenfolge = 8},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I57", .Reihenfolge = 9},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I58", .Reihenfolge = 10},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I59", .Reihenfolge = 11},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "I", .HauptkategorieCodexID = "I60", .Reihenfolge = 12},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I00", .Reihenfolge = 1},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I50", .Reihenfolge = 2},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I51", .Reihenfolge = 3},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I52", .Reihenfolge = 4},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I53", .Reihenfolge = 5},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I54", .Reihenfolge = 6},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I55", .Reihenfolge = 7},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I56", .Reihenfolge = 8},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I57", .Reihenfolge = 9},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I58", .Reihenfolge = 10},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I59", .Reihenfolge = 11},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "S", .HauptkategorieCodexID = "I60", .Reihenfolge = 12},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "MA", .HauptkategorieCodexID = "I61", .Reihenfolge = 1},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "MA", .HauptkategorieCodexID = "I62", .Reihenfolge = 2},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "MA", .HauptkategorieCodexID = "I63", .Reihenfolge = 3},
                                                   New AdressgruppeHauptkategorie With {.AdressgruppeCodexID = "MA", .HauptkategorieCodexID = "I55", .Reihenfolge = 4}})

    End Sub

    Private Sub DokumentenAnsichtEinstellen()
        ' Applies the view mode stored under the current category key. When nothing is stored
        ' under that key, the default view is used.
        Dim strDokumentenAnsichtKey As String = GetDokumentenAnsichtStorageKey(_DokumentListe.SelektierteKategorie, VM.Einstellungen.DokumentenAnsichtZuKategorienSpeichern)
        Dim strDokumentenAnsicht As String = ""
        If VM.Einstellungen.DokumentenAnsichten.TryGetValue(strDokumentenAnsichtKey, strDokumentenAnsicht) Then
            _DokumentListe.DokumenteViewMode = strDokumentenAnsicht
        Else
            _DokumentListe.DokumenteViewMode = VM.Einstellungen.DefaultDokumentenAnsicht
        End If
    End Sub

    ''' <summary>
    ''' Adds the chosen file, or no file for text-only categories, as many times as the user enters.
    ''' Each copy is tied to the selected order and the current address.
    ''' </summary>
    Private Sub DokumentHinzufügen(pstrKatID As String, pstrKatBez As String, pbolNurTextErlaubt As Boolean, Optional pstrBeschreibung As String = "")
        Dim strDokument As String = ""
        If Not pbolNurTextErlaubt Then
            Dim astrDokumente() As String = PathHelper.OpenFileBrowser(My.Application.Info.DirectoryPath, "Dokument auswählen", "PDF Dateien|*.pdf|Alle Dateien|*.*", False)
            ' Cancelling the file dialog returns no paths and ends here; only the first path is
            ' used.
            If astrDokumente.Count = 0 Then Exit Sub
            strDokument = astrDokumente(0)
        End If

        Dim intAnzDok As Integer
        ' A non-numeric answer or Cancel leaves 0, so nothing is added. Entering 3 adds three
        ' documents and shows the message in the plural.
        Integer.TryParse(InputBox("In welcher Anzahl möchten Sie das Dokument hinzufügen?", "Eingabe der Dokument-Anzahl", "1"), intAnzDok)
        If intAnzDok > 0 Then
            ' Read once, so every copy goes to the same order even if the selection changes.
            Dim strSelektierterAuftrag = VM.SelectedPrjRepNr
            For i = 1 To intAnzDok
                ' The title is the category name, two spaces, "vom" and today's date as
                ' dd.MM.yyyy. An address slot gets the number only when the address belongs to
                ' that group, and the employee slot follows AdresseIstMitarbeiter.
                CodexSSt.DokumentHinzufuegen(strDokument,
                                      pstrKatID,
                                      pstrKatBez & "  vom " & DateTime.Now.ToString("dd.MM.yyyy"),
                                      pstrKatBez,
                                      pstrBeschreibung,
                                      strSelektierterAuftrag,
                                      If(VM.Adresse.Adressgruppe = EnumAdressgruppe.Kunde, VM.Adresse.KundenNr, String.Empty),
                                      If(VM.Adresse.Adressgruppe = EnumAdressgruppe.Lieferant, VM.Adresse.KundenNr, String.Empty),
                                      If(VM.Adresse.Adressgruppe = EnumAdressgruppe.Architekt, VM.Adresse.KundenNr, String.Empty),
                                      If(VM.Adresse.Adressgruppe = EnumAdressgruppe.Interessent, VM.Adresse.KundenNr, String.Empty),
                                      If(VM.Adresse.Adressgruppe = EnumAdressgruppe.Sonstige, VM.Adresse.KundenNr, String.Empty),
                                      If(VM.AdresseIstMitarbeiter, VM.Adresse.KundenNr, String.Empty),
                                      Nothing, Nothing, Nothing, 0, Nothing, Nothing, Nothing, Nothing)
            Next
            MessageBox.Show($"{If(intAnzDok > 1, "Die", "Das")} Dokument{If(intAnzDok > 1, "e", "")} wurde{If(intAnzDok > 1, "n", "")} erfolgreich gespeichert.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            ' Reloads the list so the new documents appear.
            _DokumentListe.ReloadDokumente()
        End If
    End Sub

    Private Sub Evt_docviewerVorschau_NextDocument(sender As Object, e As EventArgs) Handles docviewerVorschau.NextDocument
        ' The viewer's next and previous buttons are passed on to the preview view model's
        ' commands.
        VM.DokumentVorschauVM.DocumentViewerNextDocumentCommand.Execute(Nothing)
    End Sub

    Private Sub Evt_docviewerVorschau_PrevDocument(sender As Object, e As EventArgs) Handles docviewerVorschau.PrevDocument
        VM.DokumentVorschauVM.DocumentViewerPrevDocumentCommand.Execute(Nothing)
    End Sub

    Private Sub Evt_docviewerVorschau_TargetUpdated(sender As Object, e As System.Windows.Data.DataTransferEventArgs)
        ' Passes the binding's event arguments on to the command unchanged.
        VM.DokumentVorschauVM.DocumentViewerTargetUpdatedCommand.Execute(e)
    End Sub

    Private Sub Evt_docviewerVorschau_Unloaded(sender As Object, e As RoutedEventArgs) Handles docviewerVorschau.Unloaded
        ' Lets the preview view model react when the viewer is unloaded.
        VM.DokumentVorschauVM.DokumentVorschauUnloadedCommand.Execute(Nothing)
    End Sub

    Private Sub DokumentListeAufbauen()
        ' Detaches the old list before the new one is created, so the replaced control no longer
        ' reaches this window.
        If Not IsNothing(_DokumentListe) Then
            DokumentListeEventHandlersDetach()
        End If
        Me.grdDokuMan.Children.Clear()
        _DokumentListe = New DokumentListe
        ' Handlers are attached before Initialize, so any event the list raises while initialising
        ' is already handled.
        DokumentListeEventHandlersAttach()
        DokumentListeInitialisieren()
        Me.grdDokuMan.Children.Add(_DokumentListe)
    End Sub

    ''' <summary>
    ''' Every event wired here must also be removed in DokumentListeEventHandlersDetach; both
    ''' methods cover the same 13 events.
    ''' </summary>
    Private Sub DokumentListeEventHandlersAttach()
        AddHandler _DokumentListe.DokumentListeInitialized, AddressOf Evt_DokumentListe_DokumentListeInitialized
        AddHandler _DokumentListe.DokumentSelected, AddressOf Evt_DokumentListe_DokumentSelected
        AddHandler _DokumentListe.KategorieSelected, AddressOf Evt_DokumentListe_KategorieSelected
        AddHandler _DokumentListe.AuftragSelected, AddressOf Evt_DokumentListe_AuftragSelected
        AddHandler _DokumentListe.DruckenButtonClicked, AddressOf Evt_DokumentListe_DruckenButtonClicked
        AddHandler _DokumentListe.KonfigButtonClicked, AddressOf Evt_DokumentListe_KonfigButtonClicked
        AddHandler _DokumentListe.HauptkategorienBearbeitenItemClicked, AddressOf Evt_DokumentListe_HauptkategorienBearbeitenItemClicked
        AddHandler _DokumentListe.UnterkategorienBearbeitenItemClicked, AddressOf Evt_DokumentListe_UnterkategorienBearbeitenItemClicked
        AddHandler _DokumentListe.GeraeteListeAktualisierenButtonClicked, AddressOf Evt_DokumentListe_GeraeteListeAktualisierenButtonClicked
        AddHandler _DokumentListe.SuchbegriffChanged, AddressOf Evt_DokumentListe_SuchbegriffChanged
        AddHandler _DokumentListe.DateiformatFilterChanged, AddressOf Evt_DokumentListe_DateiformatFilterChanged
        AddHandler _DokumentListe.DokumenteViewerLoaded, AddressOf Evt_DokumentListe_DokumenteViewerLoaded
        AddHandler _DokumentListe.DokumenteViewModeChanged, AddressOf Evt_DokumentListe_DokumenteViewModeChanged
    End Sub

    Private Sub DokumentListeEventHandlersDetach()
        RemoveHandler _DokumentListe.DokumentListeInitialized, AddressOf Evt_DokumentListe_DokumentListeInitialized
        RemoveHandler _DokumentListe.DokumentSelected, AddressOf Evt_DokumentListe_DokumentSelected
        RemoveHandler _DokumentListe.KategorieSelected, AddressOf Evt_DokumentListe_KategorieSelected
        RemoveHandler _DokumentListe.AuftragSelected, AddressOf Evt_DokumentListe_AuftragSelected
        RemoveHandler _DokumentListe.DruckenButtonClicked, AddressOf Evt_DokumentListe_DruckenButtonClicked
        RemoveHandler _DokumentListe.KonfigButtonClicked, AddressOf Evt_DokumentListe_KonfigButtonClicked
        RemoveHandler _DokumentListe.HauptkategorienBearbeitenItemClicked, AddressOf Evt_DokumentListe_HauptkategorienBearbeitenItemClicked
        RemoveHandler _DokumentListe.UnterkategorienBearbeitenItemClicked, AddressOf Evt_DokumentListe_UnterkategorienBearbeitenItemClicked
        RemoveHandler _DokumentListe.GeraeteListeAktualisierenButtonClicked, AddressOf Evt_DokumentListe_GeraeteListeAktualisierenButtonClicked
        RemoveHandler _DokumentListe.SuchbegriffChanged, AddressOf Evt_DokumentListe_SuchbegriffChanged
        RemoveHandler _DokumentListe.DateiformatFilterChanged, AddressOf Evt_DokumentListe_DateiformatFilterChanged
        RemoveHandler _DokumentListe.DokumenteViewerLoaded, AddressOf Evt_DokumentListe_DokumenteViewerLoaded
        RemoveHandler _DokumentListe.DokumenteViewModeChanged, AddressOf Evt_DokumentListe_DokumenteViewModeChanged
    End Sub

    Private Sub DokumentListeInitialisieren()
        ' Turns VM state into CodexSSt objects for the list: the visible project as the only
        ' order, plus the current address.
        Dim aAuftraege As New List(Of CodexSSt.Auftrag)
        If Not IsNothing(VM.VisibleProjekt) Then
            ' HNr holds the group code in its first character and the address id after it, so
            ' "K1234" gives group "K" and id "1234".
            Dim codexAuftrag As New CodexSSt.Auftrag With {
                    .AdresseCodexID = Mid(VM.VisibleProjekt.HNr, 2),
                    .AdressgruppeCodexID = Strings.Left(VM.VisibleProjekt.HNr, 1),
                    .CodexID = VM.VisibleProjekt.PrjRepNr,
                    .Reparatur = VM.VisibleProjekt.IstReparatur,
                    .Suchbegriff = VM.VisibleProjekt.Suchbegriff
                }
            aAuftraege.Add(codexAuftrag)
        End If
        Dim codexAdresse As New CodexSSt.Adresse With {
                .AdressgruppeCodexID = If(VM.AdresseIstMitarbeiter, "MA", VM.Adresse.AdressKuerzel),
                .CodexID = VM.Adresse.KundenNr,
                .Name = VM.Adresse.Name1VornameVorNachname,
                .Ort = VM.Adresse.Ort,
                .PLZ = VM.Adresse.PLZ1,
                .Strasse = VM.Adresse.Straße
            }
        ' The first order is preselected. With no visible project, nothing is selected.
        Dim strSelectedAuftragGUID As String = If(aAuftraege.Count > 0, aAuftraege(0).Key, "")
        Dim strSelektierteKategorieID As String = Nothing
        If Not IsNothing(VM.SelectedKategorie) Then
            ' A template selection with no id becomes "V", which reverses the split made in the
            ' Loaded handler.
            strSelektierteKategorieID = If(VM.SelectedKategorie.IstVorlage And String.IsNullOrEmpty(VM.SelectedKategorie.CodexID), "V", VM.SelectedKategorie.CodexID)
        End If
        _DokumentListe.Initialize(codexAdresse, aAuftraege, strSelectedAuftragGUID, VM.DateiformatFilter, strSelektierteKategorieID)
    End Sub

    Private Sub DokumentVorschauAufbauen()
        ' Navigation to the previous and next document is enabled before the viewers are set up.
        VM.DokumentVorschauVM.CanGoToPrevDoc = True
        VM.DokumentVorschauVM.CanGoToNextDoc = True
        ' The viewers of the preview; the e-invoice viewer only with the e-invoice package.
        docviewerVorschau.DocViewers.Clear()
        ' The e-invoice viewer comes first when it is enabled, followed by the PDF, text, image
        ' and rich-text viewers.
        If VM.DokumentVorschauVM.IsXRechDocViewerEnabled Then docviewerVorschau.DocViewers.Add(New Common.VB.UserControls.DocumentViewer.XRechDocViewer)
        docviewerVorschau.DocViewers.Add(New Common.VB.UserControls.DocumentViewer.SyncfusionPDFDocViewer With {.PdfRendering = VM.DokumentVorschauVM.PdfRendering})
        docviewerVorschau.DocViewers.Add(New Common.VB.UserControls.DocumentViewer.TXDocViewer)
        docviewerVorschau.DocViewers.Add(New Common.VB.UserControls.DocumentViewer.RadImageEditorDocViewer)
        docviewerVorschau.DocViewers.Add(New Common.VB.UserControls.DocumentViewer.RadRichTextBoxDocViewer)
        ' Removing each handler before adding it keeps one subscription when the preview is built
        ' again.
        RemoveHandler VM.DokumentVorschauVM.PrevDocument, AddressOf Evt_DokumentVorschauVM_PrevDocument
        AddHandler VM.DokumentVorschauVM.PrevDocument, AddressOf Evt_DokumentVorschauVM_PrevDocument
        RemoveHandler VM.DokumentVorschauVM.NextDocument, AddressOf Evt_DokumentVorschauVM_NextDocument
        AddHandler VM.DokumentVorschauVM.NextDocument, AddressOf Evt_DokumentVorschauVM_NextDocument
    End Sub

    ''' <summary>
    ''' Gives the key a view mode is stored under. With per-category saving on, category I54 gives
    ''' "I54", and a category without an id gives "AV" for templates or "AD" otherwise. With saving
    ''' off or no category, all share the empty key.
    ''' </summary>
    Private Function GetDokumentenAnsichtStorageKey(pKategorie As Kategorie, pbolZuKategorienSpeichern As Boolean) As String
        Dim strDokumentenAnsichtKey As String = ""
        If pbolZuKategorienSpeichern And Not IsNothing(pKategorie) Then
            If String.IsNullOrEmpty(pKategorie.CodexID) Then
                strDokumentenAnsichtKey = If(pKategorie.IstVorlage, "AV", "AD")
            Else
                strDokumentenAnsichtKey = pKategorie.CodexID
            End If
        End If
        Return strDokumentenAnsichtKey
    End Function

    Private Sub HandleAuftragSelected(pSelektierterAuftrag As CodexSSt.Auftrag)
        ' Stores the order's key as the selected project number, or "" when the list reports no
        ' order.
        VM.SelectedPrjRepNr = If(IsNothing(pSelektierterAuftrag), "", pSelektierterAuftrag.Key)
    End Sub

    ''' <summary>
    ''' Runs once the list has initialised: it clears the preview, reloads the address if the list
    ''' now shows a different one, then applies the order and category the list selected.
    ''' </summary>
    Private Async Sub Evt_DokumentListe_DokumentListeInitialized(pAdresse As CodexSSt.Adresse, pAuftraege As IEnumerable(Of CodexSSt.Auftrag), pSelektierterAuftrag As CodexSSt.Auftrag, pSelektierteKategorie As CodexSSt.Kategorie)
        Try
            VM.DokumentVorschauVM.Dokument = String.Empty
            Dim enuNeueAdressgruppe As EnumAdressgruppe = Adresse.GetAdressgruppe(pAdresse.AdressgruppeCodexID)
            ' The address counts as new when the number or group differs, or when the employee
            ' state flips. The same number with group code "MA", while VM holds a customer,
            ' reloads it as an employee.
            Dim bNeueAdresseGelesen = (pAdresse.CodexID <> VM.Adresse.KundenNr) Or (enuNeueAdressgruppe <> VM.Adresse.Adressgruppe) Or (pAdresse.AdressgruppeCodexID = "MA" And Not VM.AdresseIstMitarbeiter) Or (pAdresse.AdressgruppeCodexID <> "MA" And VM.AdresseIstMitarbeiter)
            If bNeueAdresseGelesen Then
                AdresseEinlesen(enuNeueAdressgruppe, pAdresse.CodexID, pAdresse.AdressgruppeCodexID = "MA")
            End If
            ' The list's first order becomes the visible one, or "" when there is none.
            VM.VisiblePrjRepNr = If(pAuftraege.Count() > 0, pAuftraege.ElementAtOrDefault(0).Key, "")

            HandleAuftragSelected(pSelektierterAuftrag)
            Await HandleKategorieSelectedAsync(pSelektierteKategorie)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    '''     Reagiert auf das Auswählen eines Kategorie-Eintrags.
    ''' </summary>
    Private Async Sub Evt_DokumentListe_KategorieSelected(pSelektierteKategorie As CodexSSt.Kategorie)
        Try
            Await HandleKategorieSelectedAsync(pSelektierteKategorie)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the category into VM, restores its view mode when modes are stored per category and
    ''' the viewer has loaded, then clears the info display and may start the mail import.
    ''' </summary>
    Private Async Function HandleKategorieSelectedAsync(pSelektierteKategorie As CodexSSt.Kategorie) As Task
        If IsNothing(pSelektierteKategorie) Then
            VM.SelectedKategorie = Nothing
        Else
            VM.SelectedKategorie = New ViewModels.KategorieViewModel() With {.Bezeichnung = pSelektierteKategorie.Bezeichnung, .GUID = pSelektierteKategorie.KategorieGUID, .CodexID = pSelektierteKategorie.CodexID, .IstUnterkategorie = pSelektierteKategorie.IstUnterkategorie, .IstVorlage = pSelektierteKategorie.IstVorlage, .IstIntern = pSelektierteKategorie.IstIntern}
        End If

        If VM.Einstellungen.DokumentenAnsichtZuKategorienSpeichern AndAlso _DokumentListe.IsDokumenteViewerLoaded Then
            DokumentenAnsichtEinstellen()
        End If

        If Not (_MailAutoImportInProgress) Then
            VM.ClearInfoAnzeige()
            If MailAutoImportBedingungErfüllt() Then
                _MailAutoImportInProgress = True
                ' The flag is cleared after the await. StartMailAutoImportAsync catches its own
                ' exceptions, so the await finishes normally.
                Await StartMailAutoImportAsync()
                _MailAutoImportInProgress = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Searches mail for the selected project only, or for every project and repair of the address
    ''' when none is selected. One import is started for each entry, and all of them run at the same
    ''' time.
    ''' </summary>
    Private Async Function StartMailAutoImportAsync() As Task
        Try
            Dim aVormaskenZumMailImport As New List(Of IVormaske)
            If Not IsNothing(VM.SelectedProjekt) Then
                VM.AddToInfoAnzeige($"Durchsuche Outlook nach neuen Mails zu {If(VM.SelectedProjekt.IstReparatur, "Reparatur", "Projekt")} {VM.SelectedProjekt.PrjRepNr}")
                aVormaskenZumMailImport.Add(VM.SelectedProjekt)
            Else
                VM.AddToInfoAnzeige($"Durchsuche Outlook nach neuen Mails zu {VM.AdressBezeichnung} {VM.Adresse.Name1}")
                VM.Projekte.ToList.ForEach(Sub(v) aVormaskenZumMailImport.Add(v))
            End If
            Dim importTasks As New List(Of Task(Of MailImportResult))
            For Each pVormaske In aVormaskenZumMailImport
                ' The order code is "R" for repairs or "P" for projects, followed by the number,
                ' so repair 4711 gives "R4711".
                importTasks.Add(_MailAutoImport.StartAsync(Classes.AppSettings.Instance.FirmenNr, pVormaske.HNr, $"{If(pVormaske.IstReparatur, "R", "P")}{pVormaske.PrjRepNr}", Classes.AppSettings.Instance.MailUeberwachungBenutzerSpez))
            Next

            ' WhenAll waits for every import to finish; the progress text is then replaced by the
            ' result messages.
            Dim importResults = Await Task.WhenAll(importTasks)
            VM.ClearInfoAnzeige()
            Dim bFirstError As Boolean = True
            For Each pResult In importResults
                If Not String.IsNullOrEmpty(pResult.Message) Then
                    VM.AddToInfoAnzeige(pResult.Message)
                    ' Only a missing import folder or a critical error raises a dialog, and only
                    ' for the first such result; every message still goes to the info display.
                    ' When the details differ from the message, the message is put in front of
                    ' them.
                    If pResult.ErrorCode = Calvario.WinMail.Contract.EnumErrorCode.ImportFolderNotFound Or pResult.ErrorCode = Calvario.WinMail.Contract.EnumErrorCode.CriticalError Then
                        Dim strDetails As String = pResult.Details
                        If Not String.IsNullOrEmpty(pResult.Details) And Not String.Equals(pResult.Message, pResult.Details) Then
                            strDetails = $"{pResult.Message}{vbCrLf}{vbCrLf}{pResult.Details}"
                        End If
                        If bFirstError Then
                            CdMsgBox.ShowMsg($"Mail-Import fehlgeschlagen! {pResult.Message}", "Fehlermeldung", strDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            bFirstError = False
                        End If
                    End If
                End If
            Next
            ' The list is reloaded only when at least one mail was imported, counted across all
            ' results.
            If importResults.Sum(Function(r) r.ImportedMailEntryIds.Count) > 0 Then
                _DokumentListe.ReloadDokumente()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Automatic import needs the WinMail module to be licensed and not switched off. It also needs
    ''' a selected category that is either mail (I55) or has no id and is not a template.
    ''' </summary>
    Private Function MailAutoImportBedingungErfüllt() As Boolean
        If Not Classes.AppSettings.Instance.Lizenzierung.IstModulAktiviert(EnumModul.WinMail) Then
            Return False
        ElseIf Classes.AppSettings.Instance.MailAutoImportDeaktiviert Then
            Return False
        ElseIf IsNothing(VM.SelectedKategorie) Then
            Return False
        ElseIf String.Equals(VM.SelectedKategorie.CodexID, "I55") Then
            Return True
        ElseIf String.IsNullOrEmpty(VM.SelectedKategorie.CodexID) And Not VM.SelectedKategorie.IstVorlage Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub MailOrdnerAuswaehlen()
        ' Checks the license and whether Outlook is installed, then shows the mailbox folder
        ' dialog with its display column hidden.
        If Not Classes.AppSettings.Instance.Lizenzierung.IstModulAktiviert(EnumModul.WinMail) Then
            MessageBox.Show("WinMail ist nicht lizenziert.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If
        If Not OutlookHelper.IsOutlookInstalled Then
            MessageBox.Show("Kein Outlook installiert.", "WinArchivDMS - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' The service receives the machine name and the user name joined by a backslash, together
        ' with the per-user monitoring setting.
        Dim ordnerService = New MailOrdnerService(Classes.AppSettings.Instance.DataAccess, $"{Environment.MachineName}\{Environment.UserName}", Classes.AppSettings.Instance.MailUeberwachungBenutzerSpez, Classes.AppSettings.Instance.OutlookHelper)
        Dim postfaecherVM = New CommonWinArchiv.ViewModels.OutlookPostfächerViewModel(ordnerService) With {.AnzeigenSpalteAnzeigen = False}

        Dim dlg = New OutlookPostfächer() With {.DataContext = postfaecherVM}
        dlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Applies the theme to the application resources for these style assemblies. It is called at
    ''' startup and by the theme button.
    ''' </summary>
    Private Sub TelerikThemeEinstellen(pstrTheme As String)
        Dim aStylesAssemblies As New List(Of String) From {"System.Windows", "Telerik.Windows.Controls", "Telerik.Windows.Controls.Input", "Telerik.Windows.Controls.GridView", "Telerik.Windows.Controls.Navigation"}
        Common.VB.Classes.TelerikThemeHelper.SetTheme(My.Application.Resources, pstrTheme, aStylesAssemblies)
    End Sub

#End Region
End Class
