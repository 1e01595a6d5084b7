' Runs one-time data migrations and coordinates them between several running instances through
' settings row 0 of XPASGlobalEinstellungen. PerformUpdatesAsync checks the licence and collects
' the updates whose Done flag is still false. It then either runs them itself on worker threads
' or, when another instance already holds the InProgress state, polls that row and mirrors its
' progress. While this instance runs the updates, the PropertyChanged handler writes every change
' of the shared ProgressViewModel into the row, which is how waiting instances see it. Each
' migration reports failure through a ByRef message prefixed with the failing step; the caller
' then stores Error, and otherwise sets the Done flag and finally Success.
Imports EvdaVel.Shared.Models

Imports Calvario.AppLicenseCheck.Contract

Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports DataObjects

Public Class Updater
    ''' <summary>
    ''' Customer number cached after the first read and used by Update_18_11_0 for all web server
    ''' project queries.
    ''' </summary>
    Private _CodexKundenNr As String
    Private ReadOnly Property CodexKundenNr As String
        Get
            ' Loaded lazily from the VelvelorTransmit table, and a read error is thrown rather
            ' than returned. If Kunde comes back Nothing, nothing is cached and the next access
            ' reads the table again.
            If IsNothing(_CodexKundenNr) Then
                Dim repVelvelorTransmit As New VelvelorTransmitRepository(DA)
                Dim strErrMsg As String = ""
                Dim VelvelorTransmit1 = repVelvelorTransmit.Get(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
                End If

                _CodexKundenNr = VelvelorTransmit1.Kunde
            End If

            Return _CodexKundenNr
        End Get
    End Property

    Private _DA As DataAccess
    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Private _Progress As ProgressViewModel
    Private ReadOnly Property Progress As ProgressViewModel
        Get
            Return _Progress
        End Get
    End Property

    ''' <summary>
    ''' Mirrors each change of the progress object into the settings row while
    ''' _WriteProgressChangesToDB is set, so instances waiting in WaitForUpdateCompletion can
    ''' display it. Errors are only logged, so a failed progress write does not interrupt the
    ''' running migration.
    ''' </summary>
    Private Sub Evt_Progress_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            Dim ProgressSender As ProgressViewModel = sender
            If _WriteProgressChangesToDB Then
                Dim strErrMsg As String = ""
                WriteProgressToDB(ProgressSender, e.PropertyName, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
                End If
            End If
        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), Diagnostics.TraceEventType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Subscribes to the progress object for the lifetime of this instance. Writing to the database
    ''' stays off until PerformUpdatesAsync decides that this instance performs the updates.
    ''' </summary>
    Public Sub New(pDA As DataAccess, pProgress As ProgressViewModel)
        _DA = pDA
        _Progress = pProgress
        _WriteProgressChangesToDB = False

        AddHandler _Progress.PropertyChanged, AddressOf Evt_Progress_PropertyChanged
    End Sub

    ''' <summary>
    ''' Assigns web server projects that have no company number to the matching cloud company and
    ''' deletes those still left without one. It then empties and rebuilds project synchronisation
    ''' for all remaining web projects. Progress and pProgress are the same object when called from
    ''' PerformUpdatesAsync.
    ''' </summary>
    Private Sub Update_18_11_0(pProgress As ProgressViewModel, ByRef prefstrErrMsg As String)
        Dim strStep As String = ""
        prefstrErrMsg = ""
        Try
            Dim TitleNew As String = ""
            Dim eService As New EvdaVel.ServiceClient.EvdaVelServiceClient
            Dim eSynchro As New EvdaVel.Synchro.SynchroService
            Dim ProgressCloudProjekte As New ProgressViewModel

            '---------------------------------------------------------------------------------------------------------------------------
            pProgress.CurrentStep = 0
            ' The eight steps are two passes of the assignment loop (projects, then repairs), then
            ' deleting, reloading, clearing the sync table, activating and synchronising.
            ' CurrentStep ends at 7, which is shown as "Schritt 8 von 8".
            pProgress.StepsCount = 8

            '------------------------------
            strStep = "Laden der Firmen"
            Dim repVelvelorFirma As New VelvelorFirmaRepository(DA)
            Dim lVelvelorFirma As List(Of VelvelorFirma) = repVelvelorFirma.GetList(prefstrErrMsg)
            ' Exit Sub still runs the Finally block, which prefixes the message with the current
            ' strStep, e.g. "Fehler beim Laden der Firmen".
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If
            If lVelvelorFirma.Count = 0 Then
                prefstrErrMsg = "Keine Firmen-Daten gefunden (Tabelle: Velvelor_Firma)"
                Exit Sub
            End If

            '------------------------------
            For Each Reparatur In New List(Of Boolean) From {False, True}
                pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
                TitleNew = pProgress.ProgressMsg2

                Dim lstFirmenNrCloud As New List(Of Integer)
                For Each firmeX As Integer In (From f In lVelvelorFirma Select f.RecordNr)
                    ' Each company works on a copy of DA, so setting FirmenNr does not alter the
                    ' shared DataAccess used elsewhere in this class.
                    Dim DAF As New DataAccess
                    DAF.Copy(DA)
                    DAF.FirmenNr = firmeX
                    ' Several local companies can map to the same cloud company number. The list
                    ' keeps each cloud number once, so each is processed once per pass.
                    Dim FirmenNrCloud As Integer = DAF.GetFirmenNrFromView(If(Reparatur, RepVormaskeRepository.DBName, PrjVormaskeRepository.DBName))
                    If Not lstFirmenNrCloud.Contains(FirmenNrCloud) Then
                        lstFirmenNrCloud.Add(FirmenNrCloud)
                    End If
                Next

                ProgressCloudProjekte.CurrentStep = 0
                ProgressCloudProjekte.StepsCount = (lstFirmenNrCloud.Count)

                For Each firmeX As Integer In lstFirmenNrCloud
                    ' A cloud number without a matching RecordNr gets an empty VelvelorFirma, which
                    ' only keeps the step messages from failing on Firmenname.
                    Dim eFirma = lVelvelorFirma.FirstOrDefault(Function(f) f.RecordNr = firmeX)
                    ' The fallback object keeps eFirma non-null for the step texts below; the
                    ' cloud number firmeX is still what gets assigned.
                    eFirma = If(eFirma, New VelvelorFirma)

                    strStep = "Laden der WebProjekte ohne FirmenNr"
                    ' Web projects of this customer with FirmenNr 0 and the current kind (project
                    ' or repair) are fetched anew for every cloud company.
                    Dim WebProjekteWoFirmenNr = eService.ProjekteGetListByFirmenNrReparatur(CodexKundenNr, 0, Reparatur)
                    strStep = $"Laden der Projekte der Firma {eFirma.Firmenname}"
                    Dim DAF As New DataAccess
                    DAF.Copy(DA)
                    DAF.FirmenNr = firmeX
                    Dim lVormaske As List(Of IVormaske)
                    If Reparatur Then
                        Dim repVormaske As New RepVormaskeRepository(DAF)
                        ' The filter lists only the fields that the matching below uses: number
                        ' and HNr, plus WartungsProjekt for normal projects.
                        With repVormaske.PropertiesFilter
                            .Add("RepNr")
                            .Add("HNr")
                        End With
                        lVormaske = repVormaske.GetList(prefstrErrMsg).OfType(Of IVormaske).ToList
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Exit Sub
                        End If
                    Else
                        Dim repVormaske As New PrjVormaskeRepository(DAF)
                        With repVormaske.PropertiesFilter
                            .Add("PrjNr")
                            .Add("HNr")
                            .Add("WartungsProjekt")
                        End With
                        lVormaske = repVormaske.GetList(prefstrErrMsg).OfType(Of IVormaske).ToList
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Exit Sub
                        End If
                    End If

                    strStep = $"Ermittlen der WebProjekte ohne FirmenNr, die der Firma {eFirma.Firmenname} zugeordnet werden können und synchronisierbar sind"
                    ' A web project is kept only if a local Vormaske of the same kind has the same
                    ' number and the synchronisation service reports it as synchronisable. AndAlso
                    ' ensures the DirectCast to PrjVormaske runs only for non-repair entries,
                    ' since repair entries come from RepVormaske.
                    Dim l = (From wp In WebProjekteWoFirmenNr
                             Where Not IsNothing(lVormaske.FirstOrDefault(
                                Function(p)
                                    Return p.IstReparatur = wp.Reparatur AndAlso String.Equals(p.PrjRepNr, wp.PrjNr) AndAlso eSynchro.GetIstProjektSynchronisierbar(p.PrjRepNr, p.HNr, Not p.IstReparatur AndAlso DirectCast(p, PrjVormaske).WartungsProjekt, "")
                                End Function))).ToList()

                    strStep = $"Zuweisen einer FirmenNr zu den WebServer-Projekten der Firma {eFirma.Firmenname}"
                    ' Stamps the cloud company number onto each matched project and saves it on
                    ' the web server one project at a time.
                    For Each pr In l
                        pr.FirmenNr = firmeX
                        eService.ProjekteUpdate(pr, Nothing)
                    Next
                    ProgressCloudProjekte.CurrentStep += 1
                    pProgress.ProgressMsg2 = $"{TitleNew} ({ProgressCloudProjekte.ProgressPercent:F0} %)"
                Next

                ' Advances one main step per pass, so the two passes together account for steps 1
                ' and 2.
                Progress.CurrentStep += 1
            Next

            '------------------------------
            strStep = "Laden der zu löschenden WebProjekte"
            pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
            ' Runs after both assignment passes, so only projects that matched no synchronisable
            ' local project still have FirmenNr 0. Entries with PrjNr "00000000" are kept out of
            ' the deletion.
            Dim WebProjekteDel = eService.ProjekteGetListByFirmenNr(CodexKundenNr, 0)
            WebProjekteDel = WebProjekteDel.Where(Function(wp As WebProjekt) wp.PrjNr <> "00000000").ToList

            strStep = "Löschen der WebProjekte die keinem Velvelor-Projekt zugeordnet werden können"
            pProgress.CurrentStep += 1
            pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
            TitleNew = Progress.ProgressMsg2

            ProgressCloudProjekte.CurrentStep = 0
            ProgressCloudProjekte.StepsCount = (WebProjekteDel.Count)

            For Each pr In WebProjekteDel
                ' Each deletion is written to the log with its kind, number and search term.
                eService.ProjekteDelete(pr.ID_Projekt)
                ProgressCloudProjekte.CurrentStep += 1
                pProgress.ProgressMsg2 = $"{TitleNew} ({ProgressCloudProjekte.ProgressPercent:F0} %)"
                Logging.Logger.WriteEntry($"Update 18.11.0: {(If(pr.Reparatur, "Reparatur-", ""))}Projekt {pr.PrjNr} ({pr.Suchbegriff}) vom WebServer gelöscht.", Diagnostics.TraceEventType.Information)
            Next

            '------------------------------
            strStep = "Laden aller WebProjekte"
            pProgress.CurrentStep += 1
            pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
            ' Reloaded after the deletions so that activation and synchronisation work on the
            ' projects that remain, again leaving out "00000000".
            Dim Projekte = eService.ProjekteGetList(CodexKundenNr)
            Projekte = Projekte.Where(Function(wp As WebProjekt) wp.PrjNr <> "00000000").ToList

            '------------------------------
            strStep = "Leeren der Synchronisierungs-Tabellen"
            pProgress.CurrentStep += 1
            pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
            TitleNew = Progress.ProgressMsg2

            ProgressCloudProjekte.CurrentStep = 0
            ProgressCloudProjekte.StepsCount = 1

            Dim repCloudSynchro As New TeltaLiaCloudGlobalSynchroRepository(DA)
            ' The sync table is emptied before activation, so the activation loop below starts
            ' from an empty table.
            repCloudSynchro.DeleteAll(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If

            ProgressCloudProjekte.CurrentStep += 1
            pProgress.ProgressMsg2 = $"{TitleNew} ({ProgressCloudProjekte.ProgressPercent:F0} %)"

            '------------------------------
            strStep = "Aktivieren der Projekt-Sychronisierung"
            pProgress.CurrentStep += 1
            pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
            TitleNew = pProgress.ProgressMsg2

            ProgressCloudProjekte.CurrentStep = 0
            ProgressCloudProjekte.StepsCount = (Projekte.Count)

            For Each pr In Projekte
                ' A message beginning with "Fehler" aborts the whole migration. Any other message
                ' is treated as a per-project notice: it is cleared and the loop continues with
                ' the next project.
                eSynchro.ProjektSynchroAktivieren(pr.FirmenNr, pr.PrjNr, pr.Reparatur, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    If prefstrErrMsg.StartsWith("Fehler") Then
                        Exit Sub
                    Else
                        prefstrErrMsg = ""
                    End If
                End If
                ProgressCloudProjekte.CurrentStep += 1
                pProgress.ProgressMsg2 = $"{TitleNew} ({ProgressCloudProjekte.ProgressPercent:F0} %)"
            Next

            '------------------------------
            strStep = "Synchronisieren aller Projekte"
            pProgress.CurrentStep += 1
            pProgress.ProgressMsg2 = String.Format("Schritt {0:D} von {1:D}", Progress.CurrentStep + 1, Progress.StepsCount)
            TitleNew = pProgress.ProgressMsg2

            ProgressCloudProjekte.CurrentStep = 0
            ProgressCloudProjekte.StepsCount = (Projekte.Count)

            For Each pr In Projekte
                ' Uses the same rule as activation: only messages beginning with "Fehler" stop the
                ' run.
                eSynchro.ProjektSynchronisieren(pr.FirmenNr, pr.PrjNr, pr.Reparatur, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    If prefstrErrMsg.StartsWith("Fehler") Then
                        Exit Sub
                    Else
                        prefstrErrMsg = ""
                    End If
                End If
                ProgressCloudProjekte.CurrentStep += 1
                pProgress.ProgressMsg2 = $"{TitleNew} ({ProgressCloudProjekte.ProgressPercent:F0} %)"
            Next

        Catch ex As Exception
            ' Exceptions are turned into the returned message, so callers only need to check
            ' prefstrErrMsg.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Applies both to exceptions and to every Exit Sub that left a message. The result
            ' reads "Fehler beim <step>:", a line break, then the original message, and the same
            ' header is shown as the progress text.
            If Not String.IsNullOrEmpty(prefstrErrMsg) And Not String.IsNullOrEmpty(strStep) Then
                pProgress.ProgressMsg2 = $"Fehler beim {strStep}"
                prefstrErrMsg = $"{pProgress.ProgressMsg2}:{vbNewLine}{prefstrErrMsg}"
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the view definitions from the database and replaces the ones on the web server: one
    ''' deletion, then one upload per company.
    ''' </summary>
    Private Sub Update_22_05_0(pProgress As ProgressViewModel, ByRef prefstrErrMsg As String)
        Dim strStep As String = ""
        prefstrErrMsg = ""
        Try
            pProgress.CurrentStep = 0
            '------------------------------
            strStep = "Einlesen der Sichten-Tabelle aus der Datenbank"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            Dim lSichten As List(Of XVelvelorGlobalSicht) = SynchroData.GetDataSichten(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If
            ' One step covers the deletion, plus one step per Sicht; for example, 3 Sichten give 4
            ' steps and CurrentStep reaches 4 at the end.
            pProgress.StepsCount = lSichten.Count + 1

            '------------------------------
            strStep = "Löschen der Sichten auf dem Webserver"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            ' The deletion happens once, before any upload, so an error here stops the migration
            ' before anything is uploaded.
            SynchroData.DeleteSichtenWebServer(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If
            pProgress.CurrentStep += 1

            '------------------------------
            For Each sicht In lSichten
                strStep = $"Hochladen der Sichten zu Firma {sicht.FirmenNr} auf den Webserver"
                pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
                SynchroData.SetDataSichtenWebServer(sicht.FirmenNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
                pProgress.CurrentStep += 1
            Next

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            If Not String.IsNullOrEmpty(prefstrErrMsg) And Not String.IsNullOrEmpty(strStep) Then
                pProgress.ProgressMsg2 = "Fehler beim " & strStep
                prefstrErrMsg = pProgress.ProgressMsg2 & ":" & vbNewLine & prefstrErrMsg
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the working-time configuration from the web server once and stores it for every
    ''' company listed in the view table.
    ''' </summary>
    Private Sub Update_24_09_0(pProgress As ProgressViewModel, ByRef prefstrErrMsg As String)
        Dim strStep As String = ""
        prefstrErrMsg = ""
        Try
            pProgress.CurrentStep = 0
            '------------------------------
            strStep = "Einlesen der Sichten-Tabelle"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            Dim lSichten As List(Of XVelvelorGlobalSicht) = SynchroData.GetDataSichten(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If
            ' Reading and downloading count as one step each, plus one step per company; for
            ' example, 2 companies give 4 steps.
            pProgress.StepsCount = lSichten.Count + 2
            pProgress.CurrentStep += 1

            '------------------------------
            strStep = "Downloaden der Konfigurations-Einstellungen"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            Dim eKonfigWebServer = SynchroData.GetDataKonfigurationWebServer(prefstrErrMsg)
            ' A missing configuration ends the migration. If no message was set, it counts as
            ' successful and its Done flag is written.
            If IsNothing(eKonfigWebServer) Or Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If
            pProgress.CurrentStep += 1

            '------------------------------
            For Each sicht In lSichten
                strStep = $"Speichern der Konfigurations-Einstellungen zu Firma {sicht.FirmenNr}"
                pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
                ' Called without a property list, whereas Update_24_09_1 passes a single property
                ' name.
                SynchroData.UpdateOrInsertArbZeitKonfig(eKonfigWebServer, prefstrErrMsg, Nothing, sicht.FirmenNr)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
                pProgress.CurrentStep += 1
            Next

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            If Not String.IsNullOrEmpty(prefstrErrMsg) And Not String.IsNullOrEmpty(strStep) Then
                pProgress.ProgressMsg2 = "Fehler beim " & strStep
                prefstrErrMsg = pProgress.ProgressMsg2 & ":" & vbNewLine & prefstrErrMsg
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies the overtime wage type configured on the web server into each company's working-time
    ''' configuration. This happens only when a local wage type with the same number exists for that
    ''' company.
    ''' </summary>
    Private Sub Update_24_09_1(pProgress As ProgressViewModel, ByRef prefstrErrMsg As String)
        Dim strStep As String = ""
        prefstrErrMsg = ""
        Try
            pProgress.CurrentStep = 0
            '------------------------------
            strStep = "Einlesen der Sichten-Tabelle"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            Dim lSichten As List(Of XVelvelorGlobalSicht) = SynchroData.GetDataSichten(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Exit Sub
            End If
            ' Three fixed steps (reading views, local wage types, download) plus one step per
            ' company.
            pProgress.StepsCount = lSichten.Count + 3
            pProgress.CurrentStep += 1

            '------------------------------
            strStep = "Einlesen der Lohnarten"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            Dim dicLohnartenLocal As New Dictionary(Of Integer, List(Of DataObjects.Lohnart))
            For Each sicht In lSichten
                ' Local wage types are collected per FirmenNr before the download. A company that
                ' appears twice in the view table simply overwrites its dictionary entry.
                dicLohnartenLocal(sicht.FirmenNr) = SynchroData.GetDataLohnarten(sicht.FirmenNr)
            Next
            pProgress.CurrentStep += 1

            '------------------------------
            strStep = "Downloaden der Lohnarten"
            pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
            Dim lLohnartenWebServer = SynchroData.GetDataLohnartenWebServer()
            ' If the web server returns no wage types, the migration ends without a message, so
            ' PerformUpdatesAsync marks it as done.
            If IsNothing(lLohnartenWebServer) OrElse lLohnartenWebServer.Count = 0 Then
                Exit Sub
            End If
            pProgress.CurrentStep += 1

            '------------------------------
            For Each sicht In lSichten
                strStep = $"Speichern der Überstunden-Lohnart zu Firma {sicht.FirmenNr}"
                pProgress.ProgressMsg2 = $"{strStep} ({pProgress.ProgressPercent:F0} %)"
                Dim lLohnartenLocal = dicLohnartenLocal(sicht.FirmenNr)
                ' Looks for this company's web server entry of the standard overtime type.
                ' Companies without one, or whose number has no local wage type, are skipped but
                ' still counted as a step.
                Dim eLohnartWebServer = lLohnartenWebServer.FirstOrDefault(Function(la) la.FirmenNr = sicht.FirmenNr And la.LohnartTyp = AppSettings.LohnartenStandard.Überstunden)
                If Not IsNothing(eLohnartWebServer) Then
                    Dim eLohnart = lLohnartenLocal.FirstOrDefault(Function(la) la.Nummer = eLohnartWebServer.Nummer)
                    If Not IsNothing(eLohnart) Then
                        Dim eKonfig As New TeltaLiaCloudArbeitszeitKonfig With {
                        .UeberstundenLohnartNr = eLohnart.Nummer
                    }
                        Dim strProperties As New List(Of String) From {
                        "UeberstundenLohnartNr"
                    }
                        ' Only UeberstundenLohnartNr is named as a property, matching the single
                        ' value that eKonfig carries.
                        SynchroData.UpdateOrInsertArbZeitKonfig(eKonfig, prefstrErrMsg, strProperties, sicht.FirmenNr)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Exit Sub
                        End If
                    End If
                End If
                pProgress.CurrentStep += 1
            Next

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            If Not String.IsNullOrEmpty(prefstrErrMsg) And Not String.IsNullOrEmpty(strStep) Then
                pProgress.ProgressMsg2 = "Fehler beim " & strStep
                prefstrErrMsg = pProgress.ProgressMsg2 & ":" & vbNewLine & prefstrErrMsg
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Used by an instance that does not run the updates itself. It polls settings row 0 once a
    ''' second and copies the progress columns into the local progress object until the state is no
    ''' longer InProgress or the row is missing. The first read happens before the loop, so a
    ''' finished update returns at once.
    ''' </summary>
    Private Sub WaitForUpdateCompletion(pProgress As ProgressViewModel, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim eRepEinstellung As New XPASGlobalEinstellungenRepository(DA)
            Dim UpdateState As XPASGlobalEinstellungen

            UpdateState = eRepEinstellung.Get(0, prefstrErrMsg)
            While Not IsNothing(UpdateState) AndAlso UpdateState.UpdateState = EnumPASUpdateState.InProgress
                UpdateState = eRepEinstellung.Get(0, prefstrErrMsg)
                pProgress.CurrentStep = UpdateState.UpdateProgressCurrentStep
                pProgress.StepsCount = UpdateState.UpdateProgressStepsCount
                pProgress.ProgressMsg1 = UpdateState.UpdateProgressMsg1
                pProgress.ProgressMsg2 = UpdateState.UpdateProgressMsg2

                Threading.Thread.Sleep(1000)
            End While
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the column that corresponds to the changed property: the object carries all four
    ''' values, but the filter names just one. Other property names return without writing.
    ''' </summary>
    Private Sub WriteProgressToDB(pProgress As ProgressViewModel, pstrPropertyName As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim eRepEinstellung As New XPASGlobalEinstellungenRepository(DA)
            Dim eEinst As XPASGlobalEinstellungen

            Select Case pstrPropertyName
                Case "CurrentStep"
                    eRepEinstellung.PropertiesFilter.Add("UpdateProgressCurrentStep")
                Case "ProgressMsg1"
                    eRepEinstellung.PropertiesFilter.Add("UpdateProgressMsg1")
                Case "ProgressMsg2"
                    eRepEinstellung.PropertiesFilter.Add("UpdateProgressMsg2")
                Case "StepsCount"
                    eRepEinstellung.PropertiesFilter.Add("UpdateProgressStepsCount")
                Case Else
                    Exit Sub
            End Select
            eEinst = New XPASGlobalEinstellungen With {
                .UpdateProgressCurrentStep = pProgress.CurrentStep,
                .UpdateProgressMsg1 = pProgress.ProgressMsg1,
                .UpdateProgressMsg2 = pProgress.ProgressMsg2,
                .UpdateProgressStepsCount = pProgress.StepsCount
            }
            eRepEinstellung.Update(eEinst, 0, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the single named column of settings row 0. There is no Try here, so exceptions reach
    ''' the caller.
    ''' </summary>
    Private Sub WriteXPASGlobalEinstellungToDB(pEinst As XPASGlobalEinstellungen, pstrPropertyName As String, ByRef prefstrErrMsg As String)
        Dim eRepEinstellung As New XPASGlobalEinstellungenRepository(DA)
        eRepEinstellung.PropertiesFilter.Add(pstrPropertyName)
        eRepEinstellung.Update(pEinst, 0, prefstrErrMsg)
    End Sub

    ''' <summary>
    ''' True only while this instance runs the updates itself. It is reset in Finally so that later
    ''' progress changes stay local.
    ''' </summary>
    Private _WriteProgressChangesToDB As Boolean
    ''' <summary>
    ''' Returns with an empty message when unlicensed (unless the check itself failed), when nothing
    ''' is pending, or when all pending updates finished. Otherwise the message names the update
    ''' that failed.
    ''' </summary>
    Public Async Function PerformUpdatesAsync(pRefErrMsg As Ref(Of String)) As Task
        pRefErrMsg.Value = ""
        Try
            Dim fsService As New EvdaVel.Synchro.SynchroService
            Dim lResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Any)

            If Not lResult.Licensed Then
                If Not lResult.Success Then
                    pRefErrMsg.Value = lResult.Message
                End If
                Exit Function
            End If

            Dim eRepEinstellung As New XPASGlobalEinstellungenRepository(DA)
            Dim eEinst As XPASGlobalEinstellungen
            ' Passing the Value property ByRef makes VB copy the repository's message back into it
            ' after the call. The same applies when the migration subs receive pRefErrMsg.Value.
            eEinst = eRepEinstellung.Get(0, pRefErrMsg.Value)
            If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                Exit Function
            End If
            Dim updates As New List(Of String)
            ' A missing settings row means no update has run yet, so every update is pending.
            If IsNothing(eEinst) OrElse eEinst.Update_18_11_0_Done = False Then
                updates.Add("18.11.0")
            End If
            ' 22.05.0 is considered only when AppSettings.BetaZeitAppMdf is set.
            If AppSettings.BetaZeitAppMdf Then
                If IsNothing(eEinst) OrElse eEinst.Update_22_05_0_Done = False Then
                    updates.Add("22.05.0")
                End If
            End If
            If IsNothing(eEinst) OrElse eEinst.Update_24_09_0_Done = False Then
                updates.Add("24.09.0")
            End If
            If IsNothing(eEinst) OrElse eEinst.Update_24_09_1_Done = False Then
                updates.Add("24.09.1")
            End If
            If updates.Count = 0 Then
                Exit Function
            End If

            ' Despite its name, startUpdate True means another instance owns the running update
            ' and this one only waits.
            Dim startUpdate As Boolean = False
            If Not IsNothing(eEinst) AndAlso eEinst.UpdateState = EnumPASUpdateState.InProgress Then
                Dim eUpdateState = eEinst.OriginalEinstellungen.FirstOrDefault(Function(ein As Einstellung) String.Equals(ein.Einstellung, "UpdateState"))
                If Not eUpdateState.GeändertWer.StartsWith(Environment.MachineName & "\") Then
                    startUpdate = True
                Else
                    Dim CurrentProcess As Process = Process.GetCurrentProcess
                    Dim lProcesses = Process.GetProcessesByName(CurrentProcess.ProcessName)
                    ' On the same machine, a second process of the same name in the current
                    ' session means another instance here is running the update.
                    Dim lProcessesThisSession = lProcesses.Where(Function(p) p.SessionId = CurrentProcess.SessionId).ToArray
                    If lProcessesThisSession.Count > 1 Then
                        startUpdate = True
                    Else
                        If lProcesses.Count > lProcessesThisSession.Count Then
                            'Der User meldet sich von einem zweiten Terminal oder wurde abgemeldet und wieder angemeldet (leider kann nicht verhindert werden, dass
                            'Die Anwendung nach dem Abmelden und wieder An-melden neu gestartet wird).
                            'Bei einem erneuten Anmelden an demselben Rechner soll der Update weiter laufen.
                            startUpdate = Not String.Equals(eUpdateState.GeändertWer, Environment.MachineName & "\" & Environment.UserName)
                        Else
                            ' No other process of this name exists, so the InProgress state is
                            ' treated as left over and the updates run here.
                            startUpdate = False
                        End If
                    End If
                End If
            End If

            If startUpdate Then
                ' Waiting instances must not write progress, otherwise mirroring the row into
                ' Progress would write it straight back.
                _WriteProgressChangesToDB = False
                Await WaitForUpdateCompletionAsync(Progress, pRefErrMsg)
            Else
                _WriteProgressChangesToDB = True
                If IsNothing(eEinst) Then eEinst = New XPASGlobalEinstellungen
                eEinst.UpdateState = EnumPASUpdateState.InProgress
                ' InProgress is written before the first update, so instances that start meanwhile
                ' wait instead of running in parallel.
                WriteXPASGlobalEinstellungToDB(eEinst, "UpdateState", pRefErrMsg.Value)
                If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                    Exit Function
                End If

                Dim intUpdate As Integer = 0
                If updates.Contains("18.11.0") Then
                    intUpdate += 1
                    ' intUpdate counts only pending updates. For example, with 24.09.0 and 24.09.1
                    ' pending they show as "Update 1 von 2" and "Update 2 von 2".
                    Progress.ProgressMsg1 = String.Format("Update {0:D} von {1:D}", intUpdate, updates.Count)
                    Await Update_18_11_0_Async(Progress, pRefErrMsg)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Progress.ProgressMsg1 = "Update 18.11.0 fehlgeschlagen!"
                        pRefErrMsg.Value = Progress.ProgressMsg1 & vbNewLine & pRefErrMsg.Value
                        eEinst.UpdateState = EnumPASUpdateState.Error
                        ' The empty string passed as message means a failure of this state write
                        ' is not reported; the update's own message stays the result.
                        WriteXPASGlobalEinstellungToDB(eEinst, "UpdateState", "")
                        Exit Function
                    End If
                    ' The Done flag is persisted right after each update, so a later failure does
                    ' not cause completed updates to run again.
                    eEinst.Update_18_11_0_Done = True
                    WriteXPASGlobalEinstellungToDB(eEinst, "Update_18_11_0_Done", pRefErrMsg.Value)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Exit Function
                    End If
                End If

                If updates.Contains("22.05.0") Then
                    intUpdate += 1
                    Progress.ProgressMsg1 = String.Format("Update {0:D} von {1:D}", intUpdate, updates.Count)
                    Await Update_22_05_0_Async(Progress, pRefErrMsg)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Progress.ProgressMsg1 = "Update 22.05.0 fehlgeschlagen!"
                        pRefErrMsg.Value = Progress.ProgressMsg1 & vbNewLine & pRefErrMsg.Value
                        eEinst.UpdateState = EnumPASUpdateState.Error
                        WriteXPASGlobalEinstellungToDB(eEinst, "UpdateState", "")
                        Exit Function
                    End If
                    eEinst.Update_22_05_0_Done = True
                    WriteXPASGlobalEinstellungToDB(eEinst, "Update_22_05_0_Done", pRefErrMsg.Value)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Exit Function
                    End If
                End If

                If updates.Contains("24.09.0") Then
                    intUpdate += 1
                    Progress.ProgressMsg1 = String.Format("Update {0:D} von {1:D}", intUpdate, updates.Count)
                    Await Update_24_09_0_Async(Progress, pRefErrMsg)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Progress.ProgressMsg1 = "Update 24.09.0 fehlgeschlagen!"
                        pRefErrMsg.Value = Progress.ProgressMsg1 & vbNewLine & pRefErrMsg.Value
                        eEinst.UpdateState = EnumPASUpdateState.Error
                        WriteXPASGlobalEinstellungToDB(eEinst, "UpdateState", "")
                        Exit Function
                    End If
                    eEinst.Update_24_09_0_Done = True
                    WriteXPASGlobalEinstellungToDB(eEinst, "Update_24_09_0_Done", pRefErrMsg.Value)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Exit Function
                    End If
                End If

                If updates.Contains("24.09.1") Then
                    intUpdate += 1
                    Progress.ProgressMsg1 = String.Format("Update {0:D} von {1:D}", intUpdate, updates.Count)
                    Await Update_24_09_1_Async(Progress, pRefErrMsg)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Progress.ProgressMsg1 = "Update 24.09.1 fehlgeschlagen!"
                        pRefErrMsg.Value = Progress.ProgressMsg1 & vbNewLine & pRefErrMsg.Value
                        eEinst.UpdateState = EnumPASUpdateState.Error
                        WriteXPASGlobalEinstellungToDB(eEinst, "UpdateState", "")
                        Exit Function
                    End If
                    eEinst.Update_24_09_1_Done = True
                    WriteXPASGlobalEinstellungToDB(eEinst, "Update_24_09_1_Done", pRefErrMsg.Value)
                    If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                        Exit Function
                    End If
                End If

                ' Success is written only after all pending updates have finished. The Catch below
                ' instead writes Error using a fresh object limited to the UpdateState column.
                Progress.Clear()
                Progress.ProgressMsg1 = "Update erfolgreich verlaufen"
                eEinst.UpdateState = EnumPASUpdateState.Success
                WriteXPASGlobalEinstellungToDB(eEinst, "UpdateState", pRefErrMsg.Value)
                If Not String.IsNullOrEmpty(pRefErrMsg.Value) Then
                    Exit Function
                End If
            End If

        Catch ex As Exception
            pRefErrMsg.Value = ErrorHelper.GetErrMsg(ex)
            Progress.ProgressMsg1 = "Update fehlgeschlagen!"
            WriteXPASGlobalEinstellungToDB(New XPASGlobalEinstellungen With {
                   .UpdateState = EnumPASUpdateState.Error
                   }, "UpdateState", "")
        Finally
            ' Turns progress writing off on every exit path, including the early Exit Function
            ' returns.
            _WriteProgressChangesToDB = False
        End Try
    End Function

    ''' <summary>
    ''' Runs the synchronous migration on the thread pool so the caller's thread stays free. Because
    ''' Value is passed ByRef, the sub's final message ends up in pRefErrMsg when the task
    ''' completes.
    ''' </summary>
    Private Async Function Update_18_11_0_Async(pProgress As ProgressViewModel, pRefErrMsg As Ref(Of String)) As Task
        Await Task.Run(Sub() Update_18_11_0(pProgress, pRefErrMsg.Value))
    End Function

    Private Async Function Update_22_05_0_Async(pProgress As ProgressViewModel, pRefErrMsg As Ref(Of String)) As Task
        Await Task.Run(Sub() Update_22_05_0(pProgress, pRefErrMsg.Value))
    End Function

    Private Async Function Update_24_09_0_Async(pProgress As ProgressViewModel, pRefErrMsg As Ref(Of String)) As Task
        Await Task.Run(Sub() Update_24_09_0(pProgress, pRefErrMsg.Value))
    End Function

    Private Async Function Update_24_09_1_Async(pProgress As ProgressViewModel, pRefErrMsg As Ref(Of String)) As Task
        Await Task.Run(Sub() Update_24_09_1(pProgress, pRefErrMsg.Value))
    End Function

    ''' <summary>
    ''' Uses the same thread-pool pattern for polling, so the one-second sleeps do not block the
    ''' caller.
    ''' </summary>
    Private Async Function WaitForUpdateCompletionAsync(pProgress As ProgressViewModel, pRefErrMsg As Ref(Of String)) As Task
        Await Task.Run(Sub() WaitForUpdateCompletion(pProgress, pRefErrMsg.Value))
    End Function

End Class
