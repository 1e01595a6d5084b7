' Deletes reminders for projects, maintenance and the archive within a date range the user picks,
' and refreshes the matching list after each successful deletion. It also loads birthdays, company
' data and the newsletter. Each loader can first show a placeholder or empty state, then fetch its
' data on a thread-pool thread through a DataSource method. The DataSource call reports failure
' through a non-empty strException string rather than an exception. The loaders return True on
' success and False on failure, and show an error box only when pbolShowErrMsg is set, so callers
' can load silently.
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports Calvario.AppLicenseCheck
Imports Calvario.Configuration
Imports Codex.ConfigurationContract
Imports Codex.OpenWeatherMap
Imports Codex.OpenWeatherMapContract
Imports Calvario.Velvelor.Classes
Imports Common.GoogleMapsGeocoding
Imports Common.MailClient
Imports Common.Print
Imports Common.VB
Imports Common.VB.Data.Entities
Imports Common.VB.Data.SqlComBuilder
Imports Common.VB.Dialogs
Imports Common.VB.Extensions
Imports Common.VB.Rest
Imports DocMDMModule
Imports iTextSharp.text
Imports Newtonsoft.Json
Imports Telerik.Windows.Documents.Model
Imports Telerik.Windows.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents.IFlowDocumentView
Imports Telerik.Windows.Controls.DragDrop
Imports Calvario.AppLicenseCheck.Contract
Imports System.Threading.Tasks
Imports Common.VB.Interfaces
Imports Common.VB.ViewModels
Imports Common.VB.ViewModels.LagerViewModel

Imports System.Management
Imports System.Net.Mail
Imports Syncfusion.Licensing
Imports Telerik.Windows.Controls.TreeListView.Export.PDF
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.DragDrop.Behaviors
Imports Telerik.Windows.Data
Imports System.Text.Json
Imports Telerik.Windows.Documents.FormatProviders.Html
Imports Xceed.Words.NET

Namespace Windows

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' pbolProjekt, pbolWartung and pbolArchiv choose which reminder categories to delete.
    ''' pbolNurMeinBenutzer limits the deletion to the current user's reminders instead of those of
    ''' every Bearbeiter.
    ''' </summary>
    Private Async Function ErinnerungenLoeschenAsync(pbolNurMeinBenutzer As Boolean, pbolProjekt As Boolean, pbolWartung As Boolean, pbolArchiv As Boolean) As Task
        Try
            ' Only deleting for all users needs the ErinnerungenLoeschenErlauben setting; deleting
            ' one's own reminders is always allowed past this check.
            If Not pbolNurMeinBenutzer AndAlso Not Classes.AppSettings.Einstellungen.ErinnerungenLoeschenErlauben Then
                MessageBox.Show("Ihnen fehlt das Benutzerrecht, Erinnerungen für andere Bearbeiter zu löschen." & vbCrLf & vbCrLf & "Dieses Benutzerrecht wird in der Velvelor-Konfiguration eingestellt.", "Erinnerung...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Exit Function
            End If
            Dim objZeitraumAuswahlViewModel As New ZeitraumAuswahlViewModel()
            With objZeitraumAuswahlViewModel
                .Hinweis = "Bitte wählen Sie den Zeitraum aus, in dem die Erinnerungen gelöscht werden sollen:"
                ' Only the end of the range is preset; DatumVon keeps whatever the view model
                ' starts with, and either bound may come back empty.
                .DatumBis = Date.Today
            End With
            Dim objZeitraumAuswahlDialog As New Common.VB.Dialogs.ZeitraumAuswahl() With {
                .DataContext = objZeitraumAuswahlViewModel,
                .WindowStartupLocation = WindowStartupLocation.CenterScreen
            }
            objZeitraumAuswahlDialog.ShowDialog()
            ' DialogResult is a Boolean?, so comparing with True treats both False and Nothing
            ' (window closed without a result) as a cancel.
            If Not Nullable.Equals(objZeitraumAuswahlDialog.DialogResult, New Boolean?(True)) Then
                Exit Function
            End If
            Dim DatumVon As Date? = objZeitraumAuswahlViewModel.DatumVon
            Dim DatumBis As Date? = objZeitraumAuswahlViewModel.DatumBis
            ' The range text uses only the bounds that are set, in dd.MM.yyyy form. With both set
            ' it reads " ab dem <von> bis zum <bis>", with only DatumBis it reads " bis zum
            ' <bis>", and with neither it stays empty.
            Dim strZeitraum As String = ""
            If DatumVon.HasValue Then
                strZeitraum &= String.Format(" ab dem {0}", DatumVon.Value.ToString("dd.MM.yyyy"))
            End If
            If DatumBis.HasValue Then
                strZeitraum &= String.Format(" bis zum {0}", DatumBis.Value.ToString("dd.MM.yyyy"))
            End If
            Dim strMsg As String = ""
            If pbolNurMeinBenutzer Then
                strMsg = String.Format("Möchten jetzt Sie wirklich alle eigenen Erinnerungen {0} löschen?", strZeitraum)
            Else
                strMsg = String.Format("Möchten jetzt Sie wirklich zu allen Bearbeitern alle Erinnerungen {0} löschen?", strZeitraum)
            End If

            Dim Answer As MessageBoxResult = MessageBox.Show(strMsg, "Erinnerung...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If Answer <> MessageBoxResult.Yes Then
                Exit Function
            End If

            Dim objDataS As New Classes.DataSource()
            Dim strException As String = ""
            ' Nothing here is what selects all Bearbeiter. The user name is passed only when the
            ' deletion is restricted to the current user.
            Dim strBearbeiter As String = If(pbolNurMeinBenutzer, Classes.AppSettings.WDUserName, Nothing)

            ' Categories are processed in a fixed order: projects, maintenance, archive. A failure
            ' stops the remaining categories, while deletions already done stay done and their
            ' lists are already refreshed. strException is shared across the calls, but it is
            ' still empty whenever a later call is reached, because any error exits first.
            If pbolProjekt Then
                objDataS.ProjekteLoeschen(DatumVon, DatumBis, strBearbeiter, strException)
                If Not String.IsNullOrEmpty(strException) Then
                    strMsg = "Fehler beim Löschen der Erinnerungen."
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung",
                                                    strMsg & vbCrLf & vbCrLf & strException, "Details",
                                                    MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                    Exit Function
                End If
                ' The project list is reloaded only after its own deletion succeeded, before
                ' moving on to maintenance.
                Await ProjekteAktualisierenAsync(True, True, True)
            End If

            If pbolWartung Then
                objDataS.WartungenLoeschen(DatumVon, DatumBis, strBearbeiter, strException)
                If Not String.IsNullOrEmpty(strException) Then
                    strMsg = "Fehler beim Löschen der Erinnerungen."
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung",
                                                    strMsg & vbCrLf & vbCrLf & strException, "Details",
                                                    MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                    Exit Function
                End If
                Await WartungenAktualisierenAsync(True, True, True)
            End If

            If pbolArchiv Then
                objDataS.ErinnerungenLoeschen(DatumVon, DatumBis, strBearbeiter, strException)
                If Not String.IsNullOrEmpty(strException) Then
                    strMsg = "Fehler beim Löschen der Erinnerungen."
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung",
                                                    strMsg & vbCrLf & vbCrLf & strException, "Details",
                                                    MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                    Exit Function
                End If
                Await ErinnerungenAktualisierenAsync(True, True, True)
            End If

        Catch ex As Exception
            ' Exceptions from the dialogs, the DataSource or the refresh calls end the whole run
            ' here. Categories not yet processed are left untouched.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' pbolInit shows a one-entry placeholder list telling the user to wait. pbolLaden replaces it
    ''' with the loaded birthdays. Calling with only pbolInit set shows the placeholder and returns
    ''' True.
    ''' </summary>
    Private Async Function GeburtstageAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)
        Try
            If pbolInit Then
                Dim objGeburtstage As New Classes.Geburtstage()
                objGeburtstage.Liste.Add(New Classes.Geburtstag() With {.Name = " bitte etwas Geduld, Geburtstage werden geladen... "})
                UIAktualisierenGeburtstage(objGeburtstage)
            End If
            If pbolLaden Then
                Dim objDataS As New Classes.DataSource()
                Dim strException As String = ""
                ' Task.Run keeps the database work off the UI thread. Awaiting it resumes on the
                ' WPF dispatcher context, so the following UI update runs on the UI thread.
                Dim objGeburtstage As Classes.Geburtstage = Await Task.Run(Function() objDataS.GeburtstageLaden(strException))
                ' The result is displayed before the error check, so whatever the load returned
                ' replaces the placeholder even when strException reports a failure.
                UIAktualisierenGeburtstage(objGeburtstage)
                If Not String.IsNullOrEmpty(strException) Then
                    If pbolShowErrMsg Then
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Die Geburtstage konnten nicht geladen werden.", "Fehlermeldung",
                                                       "Die Geburtstage konnten nicht geladen werden." & vbCrLf & vbCrLf & strException, "Details",
                                                       MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                    ' A reported failure returns False whether or not the message was shown,
                    ' letting callers react on their own.
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            If pbolShowErrMsg Then
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "Die Geburtstage konnten nicht geladen werden.", MessageBoxButton.OK)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same init/load/report pattern as the birthdays loader. The init step shows a freshly
    ''' constructed, empty GeneralData instead of a waiting message.
    ''' </summary>
    Private Async Function GeneralDataAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)
        Try
            If pbolInit Then
                UIAktualisierenGeneralData(New Classes.GeneralData())
            End If
            If pbolLaden Then
                Dim objDataS As New Classes.DataSource()
                Dim strException As String = ""
                Dim objGeneralData As Classes.GeneralData = Await Task.Run(Function() objDataS.GeneralDataLaden(strException))
                ' As with birthdays, the loaded object is shown even if an error was reported
                ' alongside it.
                UIAktualisierenGeneralData(objGeneralData)
                If Not String.IsNullOrEmpty(strException) Then
                    If pbolShowErrMsg Then
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Die Firmendaten konnten nicht geladen werden.", "Fehlermeldung",
                                                       "Die Firmendaten konnten nicht geladen werden." & vbCrLf & vbCrLf & strException, "Details",
                                                       MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            If pbolShowErrMsg Then
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "Die Firmendaten konnten nicht geladen werden.", MessageBoxButton.OK)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other loaders, results go into the shared Classes.AppSettings contexts rather
    ''' than through a UI update method. Init resets the list context to an empty NewsletterList.
    ''' </summary>
    Private Async Function NewsletterAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)
        Try
            If pbolInit Then
                Classes.AppSettings.NewsletterDataContext = New Classes.NewsletterList()
            End If
            If pbolLaden Then
                Dim strException As String = ""
                Dim objDataS As New Classes.DataSource()
                Dim objNewsletter As Classes.NewsletterList = Await Task.Run(Function() objDataS.NewsletterListLaden(strException))
                ' On a list failure the context is not overwritten, so it keeps the empty init
                ' list or the previously loaded one. The versions are then not loaded at all.
                If Not String.IsNullOrEmpty(strException) Then
                    If pbolShowErrMsg Then
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Newsletter konnte nicht geladen werden.", "Fehlermeldung",
                                                       "Newsletter konnte nicht geladen werden." & vbCrLf & vbCrLf & strException, "Details",
                                                       MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                    Return False
                End If
                Classes.AppSettings.NewsletterDataContext = objNewsletter
                ' The versions load reuses strException. It is empty at this point because any
                ' earlier error already returned.
                Dim objNewsletterVersionen As Classes.NewsletterVersionen = Await Task.Run(Function() objDataS.NewsletterVersionenLaden(strException))
                If Not String.IsNullOrEmpty(strException) Then
                    If pbolShowErrMsg Then
                        Common.VB.Dialogs.CdMsgBox.ShowMsg("Newsletter konnte nicht geladen werden.", "Fehlermeldung",
                                                       "Newsletter konnte nicht geladen werden." & vbCrLf & vbCrLf & strException, "Details",
                                                       MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                    Return False
                End If
                ' The versions context is set only after both loads succeeded, so it never pairs
                ' with a list from a failed run.
                Classes.AppSettings.NewsletterDataVersionenContext = objNewsletterVersionen
                ' The download step gets the freshly loaded versions and the same flag, so it
                ' follows the caller's choice about showing errors.
                NewsletterDownloaden(objNewsletterVersionen, pbolShowErrMsg)
            End If
            ' True is also returned when pbolLaden is False, meaning nothing failed rather than
            ' that data was loaded.
            Return True
        Catch ex As Exception
            If pbolShowErrMsg Then
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "Newsletter konnte nicht geladen werden.", MessageBoxButton.OK)
            End If
            Return False
        End Try
    End Function

End Class


End Namespace
