' Runs the main window's startup checks (database tables, licence, document-management interface,
' company choice), builds the work-order context menu, and reloads the cached data and the views
' that show it. All methods share state held in AppData (cached work orders, appointments,
' categories) and AppSettings (data access, DokuMan, licence). Changes are first written to the
' repository or to AppSettings.DokuMan, and the in-memory view models are updated only when that
' write succeeds. Refresh sets the cached lists to Nothing and then runs the Refresh* helpers in a
' fixed order; the context menu is rebuilt after the category list because its submenu reads
' AppData.Rubriken.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Automation
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports CommonPlanBZP.Services
Imports Telerik.Windows.Controls
Imports Appointment = Telerik.Windows.Controls.ScheduleView.Appointment
Imports LIC_Check_Interfaces

Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs

Imports Classes
Imports ViewModels

Partial Public Class Main
    Inherits Window
    Implements Common.VB.Interfaces.IViewStateManagerClient

#Region "Properties"

#End Region

#Region "Public Methodes"

    ''' <summary>
    ''' Shows a non-modal Telerik desktop alert with the given header and text for pintDuration;
    ''' callers in this class pass 3000. Any exception is shown through CdMsgBox and is not passed
    ''' on to the caller.
    ''' </summary>
    Public Sub AlertInfo(pstrHeader As String, pstrContent As String, pintDuration As Integer, pPosition As AlertScreenPosition)
        Try
            Dim NewAlert As New RadDesktopAlert()
            NewAlert.Header = pstrHeader
            NewAlert.Content = pstrContent
            NewAlert.ShowDuration = pintDuration

            Dim NewDesktopAlertManager As New RadDesktopAlertManager(pPosition)
            NewDesktopAlertManager.ShowAlert(NewAlert, True)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Maps the appointment to its cached ArbAufTermin by comparing pApp.Url with ArbAufTerminGUID,
    ''' then maps that to its work order. If either lookup fails, the method exits without a prompt
    ''' and without a refresh.
    ''' </summary>
    Public Sub AppointmentDelete(pApp As Telerik.Windows.Controls.ScheduleView.Appointment)
        Try
            Dim gudtApp = pApp.Url

            Dim lenTerm As ArbAufTermin = AppData.Termine.Find(Function(fc) fc.ArbAufTerminGUID = gudtApp)
            If IsNothing(lenTerm) Then Exit Sub

            Dim viwAA As ViewModels.ArbeitsauftragViewModel = AppData.Arbeitsauftraege.Find(Function(fc) fc.ArbeitsauftragGUID = lenTerm.ArbeitsauftragGUID)
            If IsNothing(viwAA) Then Exit Sub

            ' Any answer other than Yes leaves the database and the caches unchanged.
            If CdMsgBox.ShowMsg("Arbeitsauftrag: " & viwAA.AuftragKey & " (" & viwAA.Dokument?.Schlagworte & ") am: " & pApp.Start.ToString("dd.MM.yyy") & " löschen?",
                       "Sicherheitsabfrage...",
                       MessageBoxButton.YesNo, MessageBoxImage.Exclamation, MessageBoxResult.None) <> MessageBoxResult.Yes Then Exit Sub

            ' The repository reports failure through stderror rather than an exception, so an
            ' empty string is the success test.
            Dim stderror As String = String.Empty
            Dim daoAT As New ArbAufTerminRepository(AppSettings.DataAccess)
            daoAT.Delete(lenTerm.RecordNr, stderror)

            If Not String.IsNullOrEmpty(stderror) Then
                CdMsgBox.ShowMsg(stderror, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Else
                AppData.Termine.Remove(lenTerm)
                AlertInfo("Auftrag aus der Planung löschen...", "Auftrag wurde erfolgreich aus der Planung gelöscht.", 3000, AlertScreenPosition.TopCenter)

                ' This lookup runs after Remove, so the status is reset only when the deleted
                ' appointment was the work order's last one. Example: a work order planned on two
                ' days keeps "geplant" after one of them is deleted.
                If IsNothing(AppData.Termine.Find(Function(fc) fc.ArbeitsauftragGUID = lenTerm.ArbeitsauftragGUID)) Then

                    ' The document-management store is updated first, and the cached Dokument
                    ' status is changed only when that call returns True, so the cache never shows
                    ' a status the store refused.
                    If Not AppSettings.DokuMan.DokumentDatenAktualisieren(viwAA.DokumentGUID, "ungeplant") Then
                        CdMsgBox.ShowMsg("Status zurücksetzen fehlgeschlagen!", "Statusänderung...", AppSettings.DokuMan.LastError, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Else
                        If Not IsNothing(viwAA.Dokument) Then
                            viwAA.Dokument.BearbStatus = "ungeplant"
                        End If
                        AlertInfo("Statusänderung", "Status des Auftrags: " & viwAA.AuftragKey & " (" & viwAA.Dokument?.Schlagworte & ") wurde auf ungeplant zurückgesetzt", 3000, AlertScreenPosition.TopCenter)
                    End If
                End If
            End If

            ' Reached after both a successful and a failed delete, so the views reload whenever
            ' the user confirmed.
            Refresh()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

#End Region

#Region "Private Methodes"

    ''' <summary>
    ''' Sets the static connection string before CheckDatabase because the check reads it from
    ''' there. The wait cursor is cleared before any message so the dialog does not appear busy. A
    ''' failed check is only shown to the user; nothing is returned to the caller.
    ''' </summary>
    Private Sub CheckDbLayout()

        Cursor = Cursors.Wait
        Dim errmsg As String = String.Empty

        SQL_DB_Interface.SQLDBInterface.ConnectionString = AppSettings.ConnectionString_SQLClient
        Dim bres = SQL_DB_Interface.SQLDBInterface.CheckDatabase(errmsg)

        Cursor = Nothing
        If Not bres Then
            Const cStrMsg As String = "Beim Prüfen der Tabellen der Datenbank ist ein Fehler aufgetreten. " & vbCrLf &
                        "Bitte wenden Sie sich an den Contoso-Support." & vbCrLf &
                        "Fehlermeldung: "
            Dim Result = MessageBox.Show(Me, cStrMsg & errmsg, "keine Datenverbindung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' Builds one row for each appointment of each work order whose document status is "geplant"
    ''' and shows the rows in StatusCheckWnd. It then applies the chosen statuses and changed dates.
    ''' Returns True when at least one row existed, even if the dialog was cancelled. Example: two
    ''' planned work orders with three appointments and none give three rows and True.
    ''' </summary>
    Private Function CheckStatus() As Boolean
        '*** Prüfen ob Dokumente diverse Status haben. 
        '*** Es werden alle Dokumente mit Status geplant bearbeitet
        '*** Nachdem die Eingaben erfolgt sind, werden die Dok-Status in WinArchivDMS aktualisiert
        '*** Die Termindaten in der Datenbank werden geändert und die Anzeige im RadPlaner muss neu eingelesen werden
        '*** Die Rückgabe des Funktionswertes ist entweder TRUE oder FALSE

        Try

            Dim chklist As New List(Of StatusCheckItem)

            Dim aaList As List(Of ViewModels.ArbeitsauftragViewModel) = AppData.Arbeitsauftraege.FindAll(Function(fc) fc.Dokument?.BearbStatus = "geplant")
            If aaList.Count > 0 Then

                ' The order matters: BearbStatusSelectedIndex indexes this list, and index 0
                ' ("geplant") is the default meaning "leave as is". All rows share this one list
                ' instance.
                Dim statusList As New List(Of String)
                statusList.Add("geplant")
                statusList.Add("ungeplant")
                statusList.Add("ausgeführt")

                For Each aa In aaList
                    Dim lstTermine As List(Of ArbAufTermin) = AppData.Termine.FindAll(Function(x) x.ArbeitsauftragGUID = aa.ArbeitsauftragGUID)
                    If lstTermine.Count > 0 Then
                        For Each lenTermin As ArbAufTermin In lstTermine
                            ' A fresh GUID per row is needed because several rows can carry the
                            ' same ArbeitsauftragGUID and DokumentGUID.
                            Dim uniqueGuid As String = Guid.NewGuid().ToString()
                            chklist.Add(New StatusCheckItem With {
                            .ArbeitsauftragGUID = lenTermin.ArbeitsauftragGUID,
                            .DatumGeplant = lenTermin.DatumZeit,
                            .DatumNeu = lenTermin.DatumZeit,
                            .DokumentGUID = aa.DokumentGUID,
                            .AuftragKey = aa.AuftragKey,
                            .Schlagworte = aa.Dokument?.Schlagworte,
                            .BearbStatusList = statusList,
                            .BearbStatusSelectedIndex = 0,
                            .UniqueGUID = uniqueGuid
                            })

                        Next

                    End If

                Next

                If chklist.Count > 0 Then
                    Dim chkwnd As Views.StatusCheckWnd = New Views.StatusCheckWnd()
                    With chkwnd
                        Dim termRefresh As Boolean = False
                        .radgrdStatusCheck.ItemsSource = chklist
                        .WindowStartupLocation = WindowStartupLocation.CenterScreen

                        .ShowDialog()
                        If Not .Cancel Then

                            ' Reads back the same StatusCheckItem objects the dialog edited
                            ' through its grid.
                            For Each sitem As StatusCheckItem In CType(.radgrdStatusCheck.ItemsSource, List(Of StatusCheckItem))

                                Dim statusName As String = statusList(sitem.BearbStatusSelectedIndex)
                                ' "geplant" means no change. For a document with several rows,
                                ' each non-"geplant" row is sent in list order, so the last one
                                ' wins. Example: "ausgeführt" then "ungeplant" leaves the document
                                ' "ungeplant".
                                If statusName <> "geplant" Then
                                    If Not AppSettings.DokuMan.DokumentDatenAktualisieren(sitem.DokumentGUID, statusName) Then
                                        CdMsgBox.ShowMsg("Statusänderung für Auftrag: " & sitem.AuftragKey & " fehlgeschlagen!", "Statusänderung...", AppSettings.DokuMan.LastError, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                    Else
                                        Dim chk1 As ViewModels.ArbeitsauftragViewModel = AppData.Arbeitsauftraege.Find(Function(q) q.ArbeitsauftragGUID = sitem.ArbeitsauftragGUID)
                                        If Not IsNothing(chk1) AndAlso Not IsNothing(chk1.Dokument) Then
                                            chk1.Dokument.BearbStatus = statusName
                                        End If
                                    End If
                                End If
                            Next

                            For Each sitem As StatusCheckItem In CType(.radgrdStatusCheck.ItemsSource, List(Of StatusCheckItem))
                                If sitem.DatumGeplant <> sitem.DatumNeu Then
                                    Dim aaGUID = sitem.ArbeitsauftragGUID
                                    Dim datGeplant = sitem.DatumGeplant
                                    ' The row holds no appointment GUID, so the appointment is
                                    ' found by work order plus its original date. The cached
                                    ' object gets the new date before Update runs, so the cache
                                    ' keeps it even if Update reports an error.
                                    Dim lenTerm As ArbAufTermin = AppData.Termine.Find(Function(fc) fc.ArbeitsauftragGUID = aaGUID AndAlso fc.DatumZeit = datGeplant)
                                    If Not IsNothing(lenTerm) Then
                                        lenTerm.DatumZeit = sitem.DatumNeu

                                        Dim stderror As String = String.Empty
                                        Dim daoAT As New ArbAufTerminRepository(AppSettings.DataAccess)
                                        daoAT.Update(lenTerm, stderror)
                                        If Not String.IsNullOrEmpty(stderror) Then
                                            CdMsgBox.ShowMsg(stderror, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                        End If

                                        ' Set even when Update reported an error, so the planner
                                        ' is reloaded either way.
                                        termRefresh = True
                                    End If
                                End If
                            Next
                        End If

                        ' Also evaluated after a cancel, when only deletions or copies made inside
                        ' the dialog can trigger a reload. The appointment cache is cleared before
                        ' the planner refresh.
                        If termRefresh Or chkwnd.RecordsDeleted Or chkwnd.RecordsCopiedToday Then
                            AppData.Termine = Nothing
                            RefreshTerminPlaner()
                        End If

                    End With

                End If

            End If

            Return chklist.Count > 0

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the three top-level entries in a fixed order: status, category, cancel order. The
    ''' category submenu reflects AppData.Rubriken at the time of the call.
    ''' </summary>
    Private Function CreateArbAufContextMenuItems() As ObservableCollection(Of Classes.MenuItem)

        Dim ctxMenuItems As New ObservableCollection(Of Classes.MenuItem)

        Dim menuItemEditStatus = CreateMenuItemEditStatus()
        ctxMenuItems.Add(menuItemEditStatus)

        Dim menuItemEditRubrik = CreateMenuItemEditRubrik()
        ctxMenuItems.Add(menuItemEditRubrik)

        Dim menuItemStornoAuftrag = CreateMenuItemStornoAuftrag()
        ctxMenuItems.Add(menuItemStornoAuftrag)

        Return ctxMenuItems

    End Function

    Private Function CreateMenuItemEditRubrik() As Classes.MenuItem

        Dim menuEditRubrik As New Classes.MenuItem With {
                .IconUrl = New Uri("Graphics/element_edit_24.png", UriKind.Relative),
                .Text = "Rubrik ändern"
            }

        ' *** Eine zuordnung wieder entfernen
        menuEditRubrik.SubItems.Add(New Classes.MenuItem With {
                        .Text = "ohne Zuordnung",
                        .Background = System.Windows.Media.Brushes.White,
                        .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditRubrikClick(Nothing))
                    })

        ' The VB For Each variable is captured per iteration, so each entry passes its own
        ' category; the "ohne Zuordnung" entry passes Nothing to clear the assignment.
        For Each rub In AppData.Rubriken

            menuEditRubrik.SubItems.Add(New Classes.MenuItem With {
                                .Text = rub.Bezeichnung,
                                .Background = rub.FarbeBrush,
                                .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditRubrikClick(rub))
                            })
        Next

        Return menuEditRubrik

    End Function

    ''' <summary>
    ''' Each command passes its literal status text to Cmd_MenuItemEditStatusClick. This list also
    ''' offers "unberechnet" and "berechnet", which CheckStatus does not.
    ''' </summary>
    Private Function CreateMenuItemEditStatus() As Classes.MenuItem

        Dim menuEditStatus As New Classes.MenuItem With {
                .IconUrl = New Uri("Graphics/element_edit_24.png", UriKind.Relative),
                .Text = "Status ändern"
            }

        ' *** Dokumenten Status
        menuEditStatus.SubItems.Add(New Classes.MenuItem With {
                        .Text = "ungeplant",
                        .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditStatusClick("ungeplant"))
                    })
        menuEditStatus.SubItems.Add(New Classes.MenuItem With {
                        .Text = "geplant",
                        .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditStatusClick("geplant"))
                    })
        menuEditStatus.SubItems.Add(New Classes.MenuItem With {
                        .Text = "ausgeführt",
                        .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditStatusClick("ausgeführt"))
                    })
        menuEditStatus.SubItems.Add(New Classes.MenuItem With {
                        .Text = "unberechnet",
                        .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditStatusClick("unberechnet"))
                    })
        menuEditStatus.SubItems.Add(New Classes.MenuItem With {
                        .Text = "berechnet",
                        .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuItemEditStatusClick("berechnet"))
                    })

        Return menuEditStatus

    End Function

    ''' <summary>
    ''' A single entry without a submenu; the command takes no argument, so the handler has to work
    ''' from the current selection.
    ''' </summary>
    Private Function CreateMenuItemStornoAuftrag() As Classes.MenuItem

        ' stornieren
        Dim menuStornoAuftrag As New Classes.MenuItem With {
                .IconUrl = New Uri("Graphics/element_delete_24.png", UriKind.Relative),
                .Text = "Arbeitsauftrag stornieren",
                .Command = New DelegateCommand(Sub(obj As Object) Cmd_MenuitemStornoAuftragClick())
            }

        Return menuStornoAuftrag

    End Function

    ''' <summary>
    ''' A passed company number of 0 offers every company; any other number offers only that
    ''' company, and an unknown number aborts with False. The selection service gets the last used
    ''' company and two callbacks that hide the window during selection and show it again
    ''' afterwards.
    ''' </summary>
    Private Function FirmenAuswahl() As Boolean

        Dim firmenList As List(Of VelvelorFirma)

        If AppSettings.UebergebeneFirmenNr = 0 Then
            firmenList = AppData.Firmen
        Else
            Dim ufirma = AppData.Firmen.Find(Function(fc) fc.RecordNr = AppSettings.UebergebeneFirmenNr)
            If IsNothing(ufirma) Then
                MessageBox.Show(Me, "die übergebene Mandantennummer: " & AppSettings.UebergebeneFirmenNr.ToString & " existiert nicht!",
                                "Prüfe Mandant...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return False
            Else
                firmenList = New List(Of VelvelorFirma) From {ufirma}
            End If
        End If

        Dim firma As VelvelorFirma = New FirmenAuswahlService().FirmaAuswaehlen(firmenList, AppData.Einstellungen.Letzte_Firma, Sub()
                                                                                                                           Visibility = Visibility.Collapsed
                                                                                                                       End Sub, Sub()
                                                                                                                                    Visibility = Visibility.Visible
                                                                                                                                End Sub)

        If IsNothing(firma) Then
            MessageBox.Show("Es konnte keine Firma ermittelt werden!", "WinGALLENEX - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End If

        ' Every data access from here on uses the chosen company.
        AppSettings.DataAccess.FirmenNr = firma.RecordNr

        'Einstellungen nur aktualisieren, wenn die Auswahl nicht auf die letzte Firma gefallen ist
        If AppSettings.DataAccess.FirmenNr <> AppData.Einstellungen.Letzte_Firma Then
            ' Only the "Letzte_Firma" field is written back, and only when the choice differs from
            ' the stored one.
            AppData.Einstellungen.Letzte_Firma = AppSettings.DataAccess.FirmenNr
            AppDataService.UpdateWinGALLENEXEinstellungen(AppData.Einstellungen, New List(Of String) From {"Letzte_Firma"})
        End If

        ' The {1:000} format pads the record number to three digits, for example 7 becomes "007".
        Title = String.Format("WinGALLENEX Auftragsplanungsmodul (Firma: {0} ({1:000}))", firma.Firmenname, firma.RecordNr)

        Return True

    End Function

    ''' <summary>
    ''' Depth-first search of the visual tree. It returns the first TextBox whose automation name
    ''' contains "search" in any letter case, checking each child before going into it. Returns
    ''' Nothing when there is no match or on error.
    ''' </summary>
    Private Function FindSearchTextBox(ByVal dpoParent As DependencyObject) As TextBox
        Try
            If dpoParent Is Nothing Then Return Nothing

            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(dpoParent) - 1

                Dim dpoChild As DependencyObject = VisualTreeHelper.GetChild(dpoParent, i)

                If TypeOf dpoChild Is TextBox Then
                    Dim tbx As TextBox = CType(dpoChild, TextBox)
                    Dim strSearch As String = AutomationProperties.GetName(tbx)

                    If Not strSearch Is Nothing AndAlso strSearch.ToLower.Contains("search") Then Return tbx
                End If

                Dim tbxRet As TextBox = FindSearchTextBox(dpoChild)

                If tbxRet IsNot Nothing Then
                    Return tbxRet
                End If
            Next

            Return Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replaces any previous DokuMan with a new factory instance and initialises it with the
    ''' data-access credentials and the current Windows user. Success is judged only by LastError
    ''' being empty after Init.
    ''' </summary>
    Private Function GetAccessWinArchivDMS() As Boolean

        Try

            AppSettings.DokuMan = Nothing
            AppSettings.DokuMan = Dokumentenmanagement.API.DokumentenmanagementFactory.Create()
            AppSettings.DokuMan.Init(AppSettings.DataAccess.Server,
                                        AppSettings.DataAccess.User,
                                        AppSettings.DataAccess.Password,
                                        Environment.UserName,
                                        0,
                                        "WinGALLENEX")

            If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then

                Dim msg1 As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."

                CdMsgBox.ShowMsg(msg1,
                        "Fehlermeldung",
                        msg1 & vbCrLf & vbCrLf & AppSettings.DokuMan.LastError,
                        "Details",
                        MessageBoxButton.OK,
                        MessageBoxImage.Error,
                        MessageBoxResult.None)
                Return False

            End If

            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Results come back through the ByRef parameters; on any early exit they keep the caller's
    ''' values. The appointment is matched here by UniqueId. Example: key "R 1234" gives
    ''' pbolReparatur True and pstrPrjNr "1234"; a key starting with "P" gives False.
    ''' </summary>
    Private Sub GetAuftragFromAppointment(ByRef pstrPrjNr As String, ByRef pbolReparatur As Boolean, ByRef pstrSchlagworte As String)

        Try
            If IsNothing(radschedTerminPlaner.SelectedAppointment) Then Exit Sub
            Dim adp As Appointment = DirectCast(radschedTerminPlaner.SelectedAppointment, Appointment)
            Dim gudtApp As String = adp.UniqueId

            Dim lenTerm As ArbAufTermin = AppData.Termine.Find(Function(fc) fc.ArbAufTerminGUID = gudtApp)
            If IsNothing(lenTerm) Then

                Exit Sub
            End If

            Dim viwAA As ViewModels.ArbeitsauftragViewModel = AppData.Arbeitsauftraege.Find(Function(fc) fc.ArbeitsauftragGUID = lenTerm.ArbeitsauftragGUID)
            If IsNothing(viwAA) Then Exit Sub

            Dim auftragKey As String = viwAA.AuftragKey
            If String.IsNullOrEmpty(auftragKey) Then Exit Sub

            ' Keys starting with neither "P" nor "R" leave all outputs untouched.
            If Not auftragKey.StartsWith("P") And Not auftragKey.StartsWith("R") Then Exit Sub

            pbolReparatur = If(auftragKey.StartsWith("P"), False, True)
            pstrPrjNr = auftragKey.Substring(1).Trim

            ' die Schlagworte müssen aus den Eigenschaften des Dokumented kommen 
            pstrSchlagworte = viwAA.Dokument?.Schlagworte

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' daoLize is used only after LizenzPruefung returns True. LizenzenEinlesen reports problems
    ''' through LastError, and only a clean read is stored in AppSettings.Lizenzierung; on failure
    ''' the previous value stays.
    ''' </summary>
    Private Function LizenzPrüfung() As Boolean

        Dim daoLize As ILizenzierung = Nothing
        Dim PathDefFiles As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Codex\Client\WinLizenzierung"
        If Not Common.VB.Classes.Lizenzierung.LizenzPruefung(Me, PathDefFiles, AppSettings.VelvelorPathServer & "\Daten", AppSettings.DataAccess.Server, AppSettings.DataAccess.Password, AppSettings.DataAccess.User, 1600, daoLize) Then
            Return False ' raus hier, wenn die Lizenzen nicht amfolgreich eingelesen werden konnten
        End If

        daoLize.LizenzenEinlesen()

        If Not String.IsNullOrEmpty(daoLize.LastError) Then

            Dim msg1 As String = "Fehler beim Einlesen der Lizenz-Informationen"
            CdMsgBox.ShowMsg(msg1,
                        "Fehlermeldung",
                        msg1 & vbCrLf & vbCrLf & daoLize.LastError,
                        "Details",
                        MessageBoxButton.OK,
                        MessageBoxImage.Error,
                        MessageBoxResult.None)
            Return False

        End If

        AppSettings.Lizenzierung = daoLize
        Return True
    End Function

    ''' <summary>
    ''' Settings are refreshed first, then the filter lists, the grid, the context menu (after the
    ''' categories) and the planner. Weather and map refreshes are started but not awaited. The
    ''' cursor is reset in Finally even if a step throws.
    ''' </summary>
    Private Sub Refresh()

        Try
            Cursor = Cursors.Wait

            AppData.Arbeitsauftraege = Nothing
            AppData.Termine = Nothing
            AppData.MitarbeiterAbwesenheiten = Nothing

            AppData.StandardProjekte = Nothing

            AppData.Rubriken = Nothing

            RefreshEinstellungen()
            RefreshAuswahlList()
            RefreshBearbStatusList()
            RefreshRubrikList()
            RefreshArbAufGridView()
            RefreshArbAufContextMenu()
            RefreshTerminPlaner()
            RefreshWetterVorhersageAsync()
            RefreshAdressenKarteAsync()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilt on each refresh so the category submenu matches the current AppData.Rubriken.
    ''' </summary>
    Private Sub RefreshArbAufContextMenu()

        Dim ctxMenuItems As IEnumerable(Of Classes.MenuItem) = CreateArbAufContextMenuItems()
        radconmnuArbAuf.ItemsSource = ctxMenuItems

    End Sub

    ''' <summary>
    ''' A work order is shown only if it has a document whose status, category description and
    ''' KategorieCodexID are each in the current filters. Because Any on an empty list is False, an
    ''' empty filter hides every row. VB string comparison treats Nothing as "", so orders without a
    ''' category match only an empty filter entry.
    ''' </summary>
    Private Sub RefreshArbAufGridView()

        Try

            Dim aaList = AppData.Arbeitsauftraege.Where(Function(a) Not IsNothing(a.Dokument)).
                                                Where(Function(a) _BearbStatusFilter.Any(Function(filterStatus) a.Dokument.BearbStatus = filterStatus)).
                                                Where(Function(a) _RubrikFilter.Any(Function(filterRubrik) a.Rubrik?.Bezeichnung = filterRubrik)).
                                                Where(Function(a) ConvertDokuTypToKategorieCodexID().Any(Function(slected) a.Dokument.KategorieCodexID = slected))

            ' The saved search text is copied to a local so the deferred delegate uses the value
            ' present at this refresh.
            Dim SearchPattern As String = If(String.IsNullOrEmpty(_BufferSearchString), String.Empty, _BufferSearchString)

            Dim viwAA = aaList.ToList
            radgrdArbeitsauftraege.ItemsSource = viwAA
            radgrdArbeitsauftraege.Rebind()

            If String.IsNullOrEmpty(SearchPattern) Then Exit Sub

            ' Deferred to Loaded priority so the rebound grid's search box exists in the visual
            ' tree. Setting its text then applies the search to the new rows.
            radgrdArbeitsauftraege.Dispatcher.InvokeAsync(
                                Sub()
                                    Dim tbx As TextBox = FindSearchTextBox(radgrdArbeitsauftraege)
                                    If IsNothing(tbx) Then Exit Sub

                                    tbx.Focus()
                                    tbx.Text = SearchPattern

                                End Sub, System.Windows.Threading.DispatcherPriority.Loaded)


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new collection on each call, checking every AppData.Auswahl entry that appears in
    ''' _AuswahlDokuFilter, so earlier selections survive a refresh.
    ''' </summary>
    Private Sub RefreshAuswahlList()

        Dim lstitms As New ObservableCollection(Of CheckableListItem(Of String))
        For Each itmA As String In AppData.Auswahl
            'Auswahlliste Status
            Dim chkItem As New CheckableListItem(Of String)(itmA) With {.IsChecked = _AuswahlDokuFilter.Any(Function(x) x = itmA)}
            lstitms.Add(chkItem)
        Next

        lstAuswahlArbAufBesBericht.ItemsSource = lstitms

    End Sub

#End Region

End Class
