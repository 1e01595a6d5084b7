' A WPF window that lists projects, lets the user mark some for deletion from the web server, and
' edits a project-delete setting. After the content renders, it loads the project master data,
' loads the old app's web projects if that app is licensed, and reads the global synchro records
' for projects and repairs. Each synchro record whose project is not yet listed is added as a new
' WebProjekt, and the sorted list goes to the view model. The search box drives a grid filter, and
' the mark link toggles the filtered subset. OK deletes the marked projects, saves the radio
' choice into the config loaded at startup, and pushes a changed choice to the web server for the
' old app; closing is refused while VM.IsBusy is set.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports EvdaVel.Shared.Models
Imports Calvario.AppLicenseCheck.Contract

Public Class ProjekteLöschen
    ''' <summary>
    ''' Backing field for CustomFilterDescriptor; stays Nothing until that property is first read.
    ''' </summary>
    Private _CustomFilterDescriptorProjekte As Common.VB.Classes.CustomFilterDescriptor
    ''' <summary>
    ''' Loaded at the end of ContentRendered and later read and written by the OK handler, so the OK
    ''' path depends on that load having run.
    ''' </summary>
    Private _Konfig As Common.VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig

    Public ReadOnly Property CustomFilterDescriptor() As Common.VB.Classes.CustomFilterDescriptor
        Get
            ' Built on first access and added to the grid's FilterDescriptors only once. Later
            ' reads return the same instance, so setting FilterValue refilters the grid without
            ' stacking descriptors.
            If _CustomFilterDescriptorProjekte Is Nothing Then
                _CustomFilterDescriptorProjekte = New Common.VB.Classes.CustomFilterDescriptor(radgrdProjekte.Columns.OfType(Of Telerik.Windows.Controls.GridViewDataColumn))
                radgrdProjekte.FilterDescriptors.Add(_CustomFilterDescriptorProjekte)
            End If
            Return _CustomFilterDescriptorProjekte
        End Get
    End Property

    ''' <summary>
    ''' DirectCast throws if DataContext holds another type, and yields Nothing if DataContext is
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property VM As ViewModels.ProjekteLöschenViewModel
        Get
            Return DirectCast(DataContext, ViewModels.ProjekteLöschenViewModel)
        End Get
    End Property

    Private Sub Evt_btnSuchbegriff_Click(sender As Object, e As RoutedEventArgs) Handles btnSuchbegriff.Click
        ' Suchbegriff  löschen
        txtSuchbegriff.Text = String.Empty
    End Sub

    Private Sub Evt_hypProjekteMarkieren_Click(sender As Object, e As RoutedEventArgs) Handles hypProjekteMarkieren.Click
        ' Static keeps the flag between clicks, so clicks alternate between marking and unmarking,
        ' and the first click marks. Everything is cleared first so that only filtered rows end up
        ' selected. With 10 projects and 3 shown, click one selects 3 and click two leaves none
        ' selected.
        Static bolSelected As Boolean = False
        Try
            bolSelected = Not bolSelected
            ' alle Projekte auf deselektiert setzen
            VM.Projekte.ToList().ForEach(Sub(p) p.IsSelected = False)
            ' gefilterte Projkete markieren
            VM.ProjekteGefiltert.ToList().ForEach(Sub(p) p.IsSelected = bolSelected)
        Catch excp As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(excp, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_ProjekteLöschen_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Solange gearbeitet wird, das Fenster nicht schließen
        Try
            ' Cancelling here keeps the window open while loading or deleting runs.
            If VM.IsBusy Then e.Cancel = True
        Catch excp As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(excp, "", MessageBoxButton.OK)
        End Try

    End Sub


    Private Sub Evt_txtSuchbegriff_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSuchbegriff.TextChanged
        Try
            ' Changing FilterValue on the shared descriptor refilters the grid.
            CustomFilterDescriptor.FilterValue = txtSuchbegriff.Text

            ' Items(0) throws when the filter leaves no rows, and the empty catch ignores that
            ' case.
            Try
                radgrdProjekte.SelectedItem = radgrdProjekte.Items(0)
            Catch excp As Exception
            End Try

            ' The grid and OK are enabled only when the trimmed search text is non-empty, so "   "
            ' disables them.
            SetStatus(txtSuchbegriff.Text.Trim.Length > 0)
            txtSuchbegriff.Focus()
        Catch excp As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(excp, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Enabled when pbolActivated is True, its default. When disabled, the grid is dimmed to 10%
    ''' opacity.
    ''' </summary>
    Private Sub SetStatus(Optional ByVal pbolActivated As Boolean = True)
        Try
            ' The caller decides via pbolActivated whether the grid and OK are enabled.
            If Not pbolActivated Then
                radgrdProjekte.Opacity = 0.10
                radgrdProjekte.IsEnabled = False
                radbtnOK.IsEnabled = False
            Else
                radgrdProjekte.Opacity = 1.0
                radgrdProjekte.IsEnabled = True
                radbtnOK.IsEnabled = True
            End If
        Catch excp As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(excp, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Async Sub event handler. Any early Exit Sub still passes through Finally, which clears
    ''' IsBusy.
    ''' </summary>
    Private Async Sub Evt_ProjekteLöschen_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            VM.IsBusy = True
            VM.Progress.ProgressMsg1 = "Bitte etwas Geduld." & vbCrLf & "Die Projekte werden aus der EvdaVel geladen..."
            VM.Progress.CurrentStep = 0
            VM.Progress.StepsCount = 100
            ' The progress bar shows 30 of 100 steps while loading.
            VM.Progress.CurrentStep = 30

            ' request all new Projekte
            AppSettings.ProjekteStamm = SynchroData.GetDataProjekte()

            ' prüfen, ob die alte ZeitApp lizensiert ist
            Dim licChk = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.ValidateOnly, Nothing)
            ' The Licensed value is used even when the check reports failure; the failure is only
            ' shown.
            Dim oldZeitAppLicensed As Boolean = licChk.Licensed
            If Not licChk.Success Then
                MessageBox.Show("Fehler beim Prüfen der alten App-Lizenzen" & vbCrLf & vbCrLf & licChk.Message)
            End If
            Dim projektenOld As New List(Of WebProjekt)
            Dim strTmp As String = ""
            ' Old web projects are fetched only when licensed. A returned error message is shown,
            ' but loading continues.
            If oldZeitAppLicensed Then
                Dim refstrTmp As New Ref(Of String)
                projektenOld.AddRange(Await SynchroData.GetDataProjekteWebServerAsync(False, refstrTmp))
                strTmp = refstrTmp.Value
                If Not String.IsNullOrEmpty(strTmp) Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strTmp), "Fehlermeldung", strTmp, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If
            End If

            ' GlobalSynchro Daten lesen
            Dim dataSync = New List(Of Common.VB.Data.Entities.TeltaLiaCloudGlobalSynchro)
            Dim prjSynchros As List(Of Common.VB.Data.Entities.TeltaLiaCloudGlobalSynchro) = SynchroData.GetDataPrjSynchros(AppSettings.DataAccess.FirmenNr, strTmp)

            ' An error reading project synchros closes the window without showing any projects.
            If Not String.IsNullOrEmpty(strTmp) Then
                VM.IsBusy = False
                Common.VB.Dialogs.CdMsgBox.ShowMsg(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strTmp), "Fehlermeldung", strTmp, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Me.Close()
                Exit Sub
            Else
                dataSync.AddRange(prjSynchros)
            End If

            ' GlobalSynchro Daten lesen
            Dim repSynchros As List(Of Common.VB.Data.Entities.TeltaLiaCloudGlobalSynchro) = SynchroData.GetDataRepSynchros(AppSettings.DataAccess.FirmenNr, strTmp)

            ' The same abort rule applies to the repair synchros.
            If Not String.IsNullOrEmpty(strTmp) Then
                VM.IsBusy = False
                Common.VB.Dialogs.CdMsgBox.ShowMsg(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strTmp), "Fehlermeldung", strTmp, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Me.Close()
                Exit Sub
            Else
                dataSync.AddRange(repSynchros)
            End If

            ' Fehlende WebProjekte erzeugen
            For Each globalSync As Common.VB.Data.Entities.TeltaLiaCloudGlobalSynchro In dataSync
                ' The project number is the text after the first space in BezugAuf, so "Projekt
                ' 4711" gives "4711". If BezugAuf has no space or is Nothing, the number is "". A
                ' Nothing from ?.Contains counts as False in the If.
                Dim PrjNr As String = ""
                If globalSync.BezugAuf?.Contains(" ") Then
                    PrjNr = globalSync.BezugAuf.Substring(globalSync.BezugAuf.IndexOf(" ") + 1)
                End If
                ' A record counts as a repair when Bereich equals the Reparatur enum name exactly.
                Dim Reparatur As Boolean = String.Equals(globalSync.Bereich, Common.VB.Data.Entities.EnumBereich.Reparatur.ToString)

                ' An entry is added only when no listed project has the same number and repair
                ' flag. Suchbegriff comes from the master data and is Nothing when no match
                ' exists.
                If IsNothing(projektenOld.FirstOrDefault(Function(p) p.PrjNr = PrjNr And p.Reparatur = Reparatur)) Then
                    Dim projektAdmin As DataObjects.Projekt = AppSettings.ProjekteStamm.FirstOrDefault(Function(p) p.PrjNr = PrjNr And p.Reparatur = Reparatur)
                    projektenOld.Add(New WebProjekt With {.PrjNr = PrjNr, .Reparatur = Reparatur, .Suchbegriff = projektAdmin?.Suchbegriff, .FirmenNr = globalSync.FirmenNr})
                End If
            Next

            ' Progress is cleared before any message box or the project list appears.
            VM.Progress.Clear()
            VM.IsBusy = False

            ' With nothing to show, the window informs the user and closes.
            If projektenOld.Count = 0 Then
                VM.IsBusy = False
                MessageBox.Show("Es liegen derzeit keine Projekte vor.", "Abrufen der Projekte aus der EvdaVel...", MessageBoxButton.OK, MessageBoxImage.Information)
                Me.Close()
                Exit Sub
            End If

            ' Ordering is by string, so "10" sorts before "9".
            projektenOld = projektenOld.OrderBy(Function(p) p.PrjNr).ToList
            VM.SetProjekte(projektenOld)

            ' The config loads after the projects are set. An error here closes the window even
            ' though the list is filled.
            _Konfig = SynchroData.GetDataArbZeitKonfig(strTmp)
            If Not String.IsNullOrEmpty(strTmp) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strTmp), "Fehlermeldung", strTmp, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Me.Close()
                Exit Sub
            End If
            ' The radio buttons start from the stored ProjektDelete value.
            If _Konfig.ProjektDelete Then
                radProjektDeleteTrue.IsChecked = True
            Else
                radProjektDeleteFalse.IsChecked = True
            End If

            VM.IsBusy = False

        Catch excp As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(excp, "", MessageBoxButton.OK)
        Finally
            ' This runs on every path, including the early exits, so Closing is never left
            ' blocked.
            VM.IsBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both buttons. Abbrechen skips straight to Close.
    ''' </summary>
    Private Async Sub Evt_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAbbrechen.Click, radbtnOK.Click
        Try
            If sender Is radbtnOK Then
                Dim strTmp As String = ""
                ' The prompt and deletion run only if something is marked. The config is saved
                ' whether or not anything was deleted.
                If VM.ProjekteDeleteList.Count > 0 Then
                    Dim resp As MessageBoxResult = MessageBox.Show("Hinweis: Löschen Sie nur Projekte wenn Sie sicher sind" &
                                                                   " dass alle Bilder (PhotoApp) bzw. Zeiten (ZeitApp) exportiert wurden." & vbCrLf &
                                                                   "Nicht exportierte Bilder bzw. Zeiten gehen ansonsten verloren." & vbCrLf &
                                                                   "Wollen Sie die markierten Projekte jetzt löschen?", "Projekte löschen...", MessageBoxButton.YesNo, MessageBoxImage.Information)
                    If resp = MessageBoxResult.Yes Then
                        Dim refstrTmp As New Ref(Of String)
                        VM.IsBusy = True
                        ' Deletion reports through VM.Progress and returns errors through the Ref.
                        ' Errors are shown, and saving the config still follows.
                        Await SynchroData.DeleteProjekteWebServerAsync(VM.ProjekteDeleteList, VM.Progress, refstrTmp)
                        VM.IsBusy = False
                        strTmp = refstrTmp.Value
                        If Not String.IsNullOrEmpty(strTmp) Then
                            Common.VB.Dialogs.CdMsgBox.ShowMsg(Common.VB.Classes.ErrorHelper.TruncateErrMsg(strTmp), "Fehlermeldung", strTmp, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        End If
                    End If
                End If

                ' The value before saving is kept to detect whether the choice changed.
                Dim bolProjektDeleteAlt As Boolean = _Konfig.ProjektDelete
                ' IsChecked is a nullable Boolean, and comparing it with True makes Nothing count
                ' as False.
                _Konfig.ProjektDelete = (radProjektDeleteTrue.IsChecked = True)
                SynchroData.UpdateOrInsertArbZeitKonfig(_Konfig, strTmp, Nothing, 0)
                If Not String.IsNullOrEmpty(strTmp) Then
                    ' Only messages starting with "Fehler" stop the handler, leaving the window
                    ' open. Any other text is ignored.
                    If strTmp.StartsWith("Fehler") Then
                        MessageBox.Show("Fehler beim Speichern der Konfigurations-Einstellungen" & vbCrLf & vbCrLf & strTmp)
                        Exit Sub
                    End If
                End If

                ' Einstellung zur zur alten ZeitApp übertragen, falls diese noch installiert ist.
                Dim flagList As New List(Of String) From {"Z", "T", "A"}
                ' Unlike the startup check, this one passes the flags Z, T and A. A failed check
                ' exits after the config has already been saved, and the window stays open.
                Dim licChk = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.ValidateOnly, flagList)
                Dim oldZeitAppLicensed As Boolean = licChk.Licensed
                If Not licChk.Success Then
                    MessageBox.Show("Fehler beim Prüfen der alten ZeitApp-Lizenzen" & vbCrLf & vbCrLf & licChk.Message)
                    Exit Sub
                End If
                If oldZeitAppLicensed Then
                    ' The web server is updated only when the choice differs from the pre-save
                    ' value. For example, an old value of False with the Ja radio checked pushes
                    ' True, while an unchanged choice sends nothing.
                    If radProjektDeleteTrue.IsChecked And Not bolProjektDeleteAlt Then
                        _Konfig.ProjektDelete = True
                        SynchroData.SetDataKonfigurationWebServer(_Konfig)
                    ElseIf radProjektDeleteFalse.IsChecked And bolProjektDeleteAlt Then
                        _Konfig.ProjektDelete = False
                        SynchroData.SetDataKonfigurationWebServer(_Konfig)
                    End If
                End If
            End If
            ' Reached after Abbrechen and after a completed OK path.
            Me.Close()
        Catch excp As Exception
            ' IsBusy is reset so that an error during deletion does not leave the window unable to
            ' close.
            VM.IsBusy = False
            Common.VB.Dialogs.CdMsgBox.ShowErr(excp, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
