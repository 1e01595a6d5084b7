' Builds, edits, lists and transfers the PDF site diaries of the day-plan projects. Each diary is
' kept either as a document-management entry (when licence module 1500 is active) or as a file
' below VelvelorDokuPath. BautagebuchBearbeitenUndHochladen drives the usual path: it finds the
' project and its diary entry for AppSettings.SelectedDate, creates the PDF through
' BautagebuchErzeugen when it is missing, opens it through BautagebuchEditieren, and offers
' BautagebuchUploaden when something was created or changed. Creation writes an XML input file
' that WinReportHelper renders into the PDF at the path from GetBautagebuchDateiPfad. Listing goes
' through GetBTBDokumente, and the resulting DataObjectBautagebuchAuswahl entries carry either a
' DMSDokumentGUID or a FileName, which the edit step uses to pick its branch.
Imports System.IO
Imports System.Linq
Imports System.Windows
Imports Calvario.AppLicenseCheck
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.Reporting
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports CommonPlanBZP.Classes
Imports Dokumentenmanagement.API
Imports DataObjects
Imports EvdaVel.Synchronization
Imports EvdaVel.Shared


''' <summary>
''' Creates, edits, lists and uploads daily site diaries (PDF). With module 1500 active they live in
''' the document system, otherwise in the file archive below VelvelorDokuPath.
''' </summary>
Public Class Bautagebuch

    ''' <summary>
    ''' Opens the PDF at the given path for editing through WinReportHelper, passing the same path
    ''' as report file and as PDF target so input and output refer to one file. A negative return
    ''' code is shown to the user and yields False. An exception is shown, logged and also yields
    ''' False. BautagebuchEditieren relies on a True result before it compares file hashes.
    ''' </summary>
    Private Shared Function BautagebuchBearbeiten(pstrBTBFilePath As String) As Boolean

        Try

            Dim intErgWinReportStart = WinReportHelper.StartWinReport("Modul=""0001"" Modus=""F"" FormFlattening=0 ReportFile=""" & pstrBTBFilePath & """ PDF=""" & pstrBTBFilePath & """", True)

            ' Only negative codes count as failure; zero and positive codes are treated as
            ' success.
            If intErgWinReportStart < 0 Then
                MessageBox.Show("WinReport-Aufruf fehlgeschlagen. WinReport-Fehlercode: " & intErgWinReportStart.ToString() _
                                & vbCrLf & "Bautagebuch-Dateipfad: " & pstrBTBFilePath, "WinPlaner - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return False
            End If

            Return True

        Catch ex As Exception

            'Fehlermeldung anzeigen
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

            'Fehler loggen
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Handles one project of the current day plan. Each guard below ends the method, either
    ''' quietly with a log entry or with a message, and later steps depend on the project and diary
    ''' entry found here. The diary is created only if it does not yet exist and is then always
    ''' opened for editing. The upload offer appears only if one of those two steps produced new
    ''' content and EvdaVelInterface reports AlteAppsRegistriert.
    ''' </summary>
    Public Shared Sub BautagebuchBearbeitenUndHochladen(pstrPrjNr As String, pbolReparatur As Boolean)

        Try

            ' The fixed project number 99999999 is refused before any lookup, so no diary is ever
            ' created for it.
            If (pstrPrjNr = "99999999") Then
                MessageBox.Show("Funktion: Bautagebuch ist für Standardprojekte nicht zulässig.", "Bautagebuch...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            'Projekt in Liste ermitteln
            Dim prj = AppSettings.Projekte.Find(Function(p) p.PrjNr = pstrPrjNr And p.Reparatur = pbolReparatur)

            ' The project must be in AppSettings.Projekte with matching number and repair flag; a
            ' miss is only logged as a warning, with no message to the user.
            If IsNothing(prj) Then
                Logger.WriteEntry("ProjektAnsicht.Event_btnBautagebuch_Click: " & If(pbolReparatur, "Reparatur", "Projekt") & " " & pstrPrjNr & " nicht unter den Projekten der Tagesplanung gefunden (AppSettings.Projekte)", TraceEventType.Warning, "")
                Exit Sub
            End If

            ' Only projects whose KundenNr starts with "K" or "I" get a diary, because
            ' GetBautagebücherPfad builds the folder from that prefix and returns an empty path
            ' for anything else.
            If Not (Left(prj.KundenNr, 1) = "K" Or Left(prj.KundenNr, 1) = "I") Then

                MessageBox.Show(
                    "Bautagebücher können nur für Projekte erstellt werden denen eine Kunden- oder Interessenten-Adresse zugeordnet wurde.",
                    "Bautagebuch...", MessageBoxButton.OK, MessageBoxImage.Information)

                Exit Sub

            End If

            'Bautagebuch ermitteln
            Dim btb = GetBautagebücherTagesplanung(AppSettings.SelectedDate).FirstOrDefault(Function(b) b.Projekt.PrjNr = pstrPrjNr And b.Projekt.Reparatur = pbolReparatur)

            ' The list for AppSettings.SelectedDate also holds placeholder entries for projects
            ' without a diary, so for a project that passed the checks above a miss points to a
            ' failure while building that list.
            If IsNothing(btb) Then
                Logger.WriteEntry("ProjektAnsicht.Event_btnBautagebuch_Click: " & If(pbolReparatur, "Reparatur", "Projekt") & " " & pstrPrjNr & " nicht unter den Bautagebüchern der Tagesplanung gefunden (GetBautagebücherTagesplanung)", TraceEventType.Warning, "")
                Exit Sub
            End If

            'Bautagebuch-Einstellungen
            If AppSettings.Einstellungen.Firma.BTBVariante = 0 Then
                ' Variant 0 means none has been chosen yet, and BautagebuchErstellen accepts only
                ' 1 to 3, so the user is sent to pick one first.
                MessageBox.Show("Bitte wählen Sie zunächst eine Bautagebuch-Variante im Drucken-Bereich im Bereich 'Bautagebücher aus der akt. Tagesplanung' aus.", "Bautagebuch drucken", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            '(1) Bei Bedarf Bautagebuch erzeugen
            Dim bolBTBErzeugt As Boolean = False

            ' Creation uses the company-wide display settings. If it fails the method stops, so
            ' editing never opens a diary that was not produced.
            If Not btb.BautagebuchExistiert Then

                Dim einst = AppSettings.Einstellungen.Firma
                ' Besides returning success, BautagebuchErzeugen stores the new GUID or file path
                ' on btb, which BautagebuchEditieren needs in the next step.
                bolBTBErzeugt = BautagebuchErzeugen(btb, einst.BTBVariante, einst.BTBTätigkeitenAnzeigen, einst.BTBProjektnotizenAnzeigen, einst.BTBArbeitsnotizenAnzeigen, einst.BTBArbeitsfortschritteAnzeigen)

                If Not bolBTBErzeugt Then
                    Exit Sub
                End If
                einst = Nothing

            End If

            '(2) Bautagebuch anzeigen/bearbeiten
            Dim bolBTBEditiert = BautagebuchEditieren(btb)

            '(3) Bautagebuch uploaden
            If (bolBTBErzeugt Or bolBTBEditiert) AndAlso
                    EvdaVelInterface.Instance.AlteAppsRegistriert Then

                '(3.1) Geräteliste anzeigen
                CType(My.Application.MainWindow, Main).InfoPanel("bitte etwas Geduld, Geräteliste wird geladen...", True)
                ' Reached only when the diary was created or its content changed. The info panel
                ' is shown while AppSettings.DeviceList is read and is cleared straight after.
                Dim deviceList = AppSettings.DeviceList
                CType(My.Application.MainWindow, Main).InfoPanel(String.Empty, False)

                ' With no devices in the list the upload offer is skipped without a message.
                If deviceList.Count > 0 Then
                    If MessageBox.Show("Wollen Sie das Bautagebuch an die Contoso DokuApp übertragen?", "Bautagebuch uploaden...",
                                   MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

                        ' After the dialog closes, the selection is read back from the IsSelected
                        ' flags of deviceList.
                        Dim frmGerätelist As New GeräteListe() With {.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen}
                        frmGerätelist.ShowDialog()

                        Dim selectedDevices = deviceList.FindAll(Function(fc) fc.IsSelected)
                        If selectedDevices.Count > 0 Then

                            ' Selected IDs are joined with "|" for BautagebuchUploaden, which
                            ' splits them again. For IDs A and B the loop yields "A|B|", and the
                            ' trailing pipe is cut to give "A|B".
                            Dim strDeviceIDs As String = String.Empty
                            For Each dev As DataObjectDevice In selectedDevices
                                strDeviceIDs &= dev.ID & "|"
                            Next

                            If strDeviceIDs.EndsWith("|") Then strDeviceIDs = strDeviceIDs.Substring(0, strDeviceIDs.Length - 1)

                            ' (3.2) Bautagebuch hochladen
                            CType(My.Application.MainWindow, Main).InfoPanel("bitte etwas Geduld, übertrage Bautagebuch...", True)
                            ' The upload result is not evaluated here; BautagebuchUploaden shows
                            ' its own failure messages.
                            Dim bolBTBUploadOk = BautagebuchUploaden(btb, strDeviceIDs)
                            CType(My.Application.MainWindow, Main).InfoPanel(String.Empty, False)

                        End If

                    End If
                End If

            End If

        Catch ex As Exception
            ' Exceptions in this method are shown to the user but are not logged.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            ' The Finally clears the info panel even when an exception occurred while it was
            ' showing. The inner Try swallows any error from that call, such as the main window
            ' not being a Main, so the cleanup itself cannot throw.
            Try
                CType(My.Application.MainWindow, Main).InfoPanel(String.Empty, False)

            Catch ex2 As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Opens a diary for editing and returns True only if the file content changed and, for a
    ''' document-management entry, the check-in succeeded. With a DMSDokumentGUID the document is
    ''' checked out and its returned working copy is edited; without one the stored FileName is
    ''' edited directly. Comparing file hashes before and after the edit decides whether anything
    ''' changed.
    ''' </summary>
    Public Shared Function BautagebuchEditieren(pBTB As DataObjectBautagebuchAuswahl) As Boolean

        Try

            ' Tracks whether a checkout is still open. The Finally below resets the document
            ' whenever this flag is still True, which covers a missing file, a failed edit, an
            ' unchanged file and any exception.
            Dim bolDokumentAusgecheckt As Boolean = False

            Try

                Dim bautagebuchFilePath As String = ""

                If Not String.IsNullOrEmpty(pBTB.DMSDokumentGUID) Then

                    ' On success PayLoad holds the path of the checked-out working copy. On
                    ' failure nothing is checked out, so the flag stays False and no reset
                    ' follows.
                    Dim res = AppSettings.DokuManSrv.DokumentAuschecken(pBTB.DMSDokumentGUID, False)

                    If res.Result <> DokuManServiceResult.ResultCode.OK Then
                        res.ShowMsg(AppSettings.AppName)
                        Return False
                    End If

                    bolDokumentAusgecheckt = True
                    bautagebuchFilePath = res.PayLoad

                Else

                    bautagebuchFilePath = pBTB.FileName

                End If

                'Existiert die Bautagebuch-Datei?
                If Not File.Exists(bautagebuchFilePath) Then
                    ' Both branches end here, so a missing working copy and a missing archive file
                    ' are reported the same way.
                    MessageBox.Show("Die Bautagebuch-Datei wurde nicht gefunden." & vbCrLf & vbCrLf & "Dateipfad: " & bautagebuchFilePath, "WinPlaner - Achtung", MessageBoxButton.OK, MessageBoxImage.Warning)
                    Return False
                End If

                'Datei-Hash bestimmen
                Dim strHashVorher = FileHashCalculator.CalculateFileHash(bautagebuchFilePath)

                'Bautagebuch laden/bearbeiten
                If Not BautagebuchBearbeiten(bautagebuchFilePath) Then
                    ' A failed edit call returns before the second hash; a checkout is still reset
                    ' in the Finally.
                    Return False
                End If

                'Datei-Hash bestimmen
                Dim strHashNachher = FileHashCalculator.CalculateFileHash(bautagebuchFilePath)

                ' Unchanged content returns False. This leaves the checkout to be reset in the
                ' Finally and keeps the caller from offering an upload.
                If String.Equals(strHashVorher, strHashNachher) Then
                    Return False
                End If

                If bolDokumentAusgecheckt Then

                    ' The flag is cleared before check-in, so once check-in has been attempted the
                    ' Finally no longer resets the document, whatever the check-in result.
                    bolDokumentAusgecheckt = False
                    Dim resEinchecken = AppSettings.DokuManSrv.DokumentEinchecken(pBTB.DMSDokumentGUID)

                    If resEinchecken.Result <> DokuManServiceResult.ResultCode.OK Then
                        resEinchecken.ShowMsg(AppSettings.AppName)
                        Return False
                    End If

                End If

                Return True

            Finally

                ' A reset failure is only shown to the user; the method's return value stays as
                ' already decided.
                If bolDokumentAusgecheckt Then
                    Dim res = AppSettings.DokuManSrv.DokumentZuruecksetzen(pBTB.DMSDokumentGUID)
                    If res.Result <> DokuManServiceResult.ResultCode.OK Then
                        res.ShowMsg(AppSettings.AppName)
                    End If
                End If

            End Try

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Renders a new diary PDF for one project and day and returns its path, or an empty string on
    ''' any failure. It gathers activities, work progress, address, company name and the from/to
    ''' times. It writes these to a temporary XML file and lets WinReportHelper turn that into the
    ''' PDF at the path from GetBautagebuchDateiPfad. Argument errors are thrown inside the Try, so
    ''' they too end as a shown and logged error with an empty result.
    ''' </summary>
    Private Shared Function BautagebuchErstellen(ByVal pProjekt As DataObjectProjekt, ByVal pintVariante As Integer,
                                                 ByVal pdatDatum As Date,
                                                 ByVal pbolTätigkeitenAnzeigen As Boolean,
                                                 ByVal pbolProjektnotizenAnzeigen As Boolean,
                                                 ByVal pbolArbeitsnotizenAnzeigen As Boolean,
                                                 ByVal pbolArbeitsfortschritteAnzeigen As Boolean) As String
        Try

            If IsNothing(pProjekt) Then
                Throw New ArgumentNullException(NameOf(pProjekt))
            End If

            If pintVariante < 1 Or pintVariante > 3 Then
                Throw New ArgumentOutOfRangeException(NameOf(pintVariante))
            End If

            ' Prefix for every log entry of this run, so each message names the project, the
            ' variant and the day.
            Dim strFehlerText = "BautagebuchErstellen: " &
                 If(pProjekt.Reparatur, "Reparatur: ", "Projekt: ") & pProjekt.PrjNr &
                 ", Variante: " & pintVariante.ToString & ", Tagesdatum: " & pdatDatum.ToString("dd.MM.yyyy")

            ' An empty path means the KundenNr has no "K" or "I" prefix, or nothing after the
            ' prefix.
            Dim strBtbFilePath = GetBautagebuchDateiPfad(pProjekt, pintVariante, pdatDatum)
            If (String.IsNullOrEmpty(strBtbFilePath)) Then
                Dim strMsg = "Bautagebücher können nur für Projekte erstellt werden denen eine Kunden- oder Interessenten-Adresse zugeordnet wurde."
                MessageBox.Show(strMsg, "WinPlaner - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                Logger.WriteEntry(strFehlerText & vbCrLf & strMsg, TraceEventType.Warning, "")
                Return String.Empty
            End If

            'Tätigkeiten des Projekts ermitteln
            Dim BTBTätigkeiten = PlanData.ProjektData.GetDataBautagebuchTätigkeiten(pProjekt.PrjNr, pProjekt.Reparatur, pdatDatum, True, False)

            Dim strBTBTätigkeitenVon As String = String.Empty

            Dim strBTBTätigkeitenBis As String = String.Empty

            'Ermittle Tätigkeiten-Von und bis Zeiten (incl. Projektnotizen)
            Dim BTBTätigkeitsZeiten = BTBTätigkeiten.Where(Function(t) t.ZeitraumDauer <> 0).ToList()
            ' The time span comes only from entries with a non-zero ZeitraumDauer. It is computed
            ' before the list may be cleared below, so the from/to times are printed even when
            ' activities are hidden. For entries 07:30–12:00 and 13:00–16:15 the result is "07:30"
            ' and "16:15".
            If BTBTätigkeitsZeiten.Count > 0 Then
                strBTBTätigkeitenVon = BTBTätigkeitsZeiten.Min(Function(t) t.ZeitKommt.Value).ToString("HH:mm")
                strBTBTätigkeitenBis = BTBTätigkeitsZeiten.Max(Function(t) t.ZeitGeht.Value).ToString("HH:mm")
            End If

            ' With activities hidden, only the progress entries reach the merged list.
            If Not pbolTätigkeitenAnzeigen Then
                'Positionen und Dauer löschen
                BTBTätigkeiten.Clear()
            End If

            'Arbeitsfortschritt des Projekts ermitteln
            Dim BTBArbeitsfortschritt As List(Of DataObjectBautagebuchTätigkeit) = PlanData.ProjektData.GetDataBautagebuchTätigkeiten(pProjekt.PrjNr, pProjekt.Reparatur, pdatDatum, False, pbolArbeitsfortschritteAnzeigen)

            ' The count is only warned about: all entries still go into the XML, and the message
            ' states that the report shows at most 10.
            If BTBArbeitsfortschritt.Count > 10 Then
                MessageBox.Show(
                    "Hinweis: Bei diesem Projekt wurde der Arbeitsfortschritt zu insgesamt " & BTBArbeitsfortschritt.Count.ToString & " Projekt-Positionen erfasst. Im Bautagebuch können aber nur maximal 10 Projekt-Positonen dargestellt werden.",
                    "WinPlaner - Bautagebuch", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            'Tätigkeit/Fortschritt zusammenführen
            Dim BTBTätigkeitenUndFortschritt = New List(Of DataObjects.DataObjectBautagebuchTätigkeit)()
            ' Progress entries are added before activities, so when both contain the same position
            ' the progress entry is the one kept by the de-duplication below.
            BTBTätigkeitenUndFortschritt.AddRange(BTBArbeitsfortschritt)
            BTBTätigkeitenUndFortschritt.AddRange(BTBTätigkeiten)

            'Doppelte Positionen entfernen
            Dim BTBTätigkeitenFortschrittOhneDuplikate = New List(Of DataObjectBautagebuchTätigkeit)()
            ' Entries count as duplicates when the trimmed PosNr, the description and the duration
            ' (two decimals, current culture) match, and a missing PosNr counts as empty. For " 10
            ' ", "Mauern", 2.5 the key is "10-Mauern-2.50" ("2,50" under a German culture).
            ' GroupBy keeps groups in order of first appearance and only each group's first entry
            ' is written.
            For Each Tätigkeit In BTBTätigkeitenUndFortschritt.GroupBy(Function(x) $"{(If(x.PosNr, "")).Trim()}-{x.Beschreibung}-{x.Dauer:0.00}")
                BTBTätigkeitenFortschrittOhneDuplikate.Add(Tätigkeit.First())
            Next


            'Adressdaten ermitteln
            Dim strBTBAdresseHeadline As String = String.Empty
            Dim strBTBAdresseAnsprechpartner As String = String.Empty
            Dim strBTBAdresseContact As String = String.Empty

            ' Only the first row of the first table is used; with no data the three address texts
            ' stay empty.
            Dim dssAdresse = PlanData.ProjektData.GetAdressdatenProjektVelveLor(pProjekt.PrjNr, pProjekt.Reparatur)

            If Not IsNothing(dssAdresse) AndAlso dssAdresse.Tables(0).Rows.Count > 0 Then

                With dssAdresse.Tables(0).Rows(0)
                    ' By the code, the headline receives the street and the contact-person text
                    ' receives postcode and town.
                    strBTBAdresseHeadline = DataAccess.CStr(.Item("HStraße"))
                    Dim lstrPLZ = DataAccess.CStr(.Item("HPLZ"))
                    Dim strOrt = DataAccess.CStr(.Item("HOrt"))
                    strBTBAdresseAnsprechpartner = lstrPLZ & " " & strOrt

                    'Projektbezogene Baustellenadresse
                    strBTBAdresseContact = DataAccess.CStr(.Item("BAdresse"))

                    Dim strTelefonNummer = ""
                    ' BAdresse may carry a phone number in front of "»". For "0123»Baustraße 1"
                    ' the contact becomes "Baustraße 1", a line break and "Tel.: 0123". Without
                    ' "»" the text is kept unchanged, and an empty part before "»" just drops the
                    ' marker.
                    Dim intTelefonNrPos = strBTBAdresseContact.IndexOf("»")
                    If (intTelefonNrPos >= 0) Then
                        strTelefonNummer = strBTBAdresseContact.Substring(0, intTelefonNrPos)
                        strBTBAdresseContact = strBTBAdresseContact.Substring(intTelefonNrPos + 1)
                        If (Not String.IsNullOrEmpty(strTelefonNummer)) Then
                            If (Not String.IsNullOrEmpty(strBTBAdresseContact)) Then
                                strBTBAdresseContact += vbCrLf
                            End If
                            strBTBAdresseContact += "Tel.: " + strTelefonNummer
                        End If
                    End If

                End With

            End If

            'Bautagebuch-Verantwortlicher (Firmen-Standard-Ansprechpartner) ermitteln
            Dim strBTBVerantwortlicher As String = String.Empty

            ' The responsible party is the name of the company record whose RecordNr equals
            ' AppSettings.FirmenNr; if no record matches, it stays empty.
            Dim colFirmen = PlanBZPData.GetDataFirmen()
            Dim f = colFirmen.FirstOrDefault(Function(f1) f1.RecordNr = AppSettings.FirmenNr)
            If Not IsNothing(f) Then
                strBTBVerantwortlicher = f.Firmenname
            End If


            'Temp-Dateipfad bestimmen
            Dim strXMLTempDir = WinReportHelper.TempPath

            If Not Directory.Exists(strXMLTempDir) Then
                Directory.CreateDirectory(strXMLTempDir)
            End If

            ' The XML input has a fixed name in the report temp folder, and any earlier copy is
            ' deleted first so a leftover file from a former run is not rendered instead.
            Dim strInputXMLFile = strXMLTempDir & "\BautagebuchIn.xml"

            'Ggf. alte XML-Datei löschen
            If File.Exists(strInputXMLFile) Then
                File.Delete(strInputXMLFile)
            End If

            'XML-Datei schreiben
            XML.WriteXMLFile_Bautagebuch(pProjekt,
                                         strBTBTätigkeitenVon,
                                         strBTBTätigkeitenBis,
                                         strInputXMLFile,
                                         BTBTätigkeitenFortschrittOhneDuplikate,
                                         strBTBAdresseHeadline,
                                         strBTBAdresseAnsprechpartner,
                                         strBTBAdresseContact,
                                         strBTBVerantwortlicher,
                                         pbolProjektnotizenAnzeigen,
                                         pbolArbeitsnotizenAnzeigen)

            Dim intErgWinReportStart As Integer = 0

            ' Maps variant 1, 2 or 3 to the module value passed to the report call; the range
            ' check at the top makes sure the key exists.
            Dim btbMuster As New Dictionary(Of Integer, String) From {{1, "2012"}, {2, "2021"}, {3, "2022"}}

            ' The dated target folder is created beforehand because the report call writes the PDF
            ' straight to strBtbFilePath.
            Dim strTargetDir = Path.GetDirectoryName(strBtbFilePath)
            If Not Directory.Exists(strTargetDir) Then
                Directory.CreateDirectory(strTargetDir)
            End If

            'input xml -> output pdf
            intErgWinReportStart = WinReportHelper.StartWinReport("Modul=""" & btbMuster(pintVariante) & """ FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=E FormFlattening=0 PDF=""" & strBtbFilePath & """ XML=""" & strInputXMLFile & """", True)

            If intErgWinReportStart < 0 Then
                Logger.WriteEntry(strFehlerText & vbCrLf &
                    "WinReport-Aufruf fehlgeschlagen. WinReport-Fehlercode: " & intErgWinReportStart.ToString, TraceEventType.Error, "")
                Return String.Empty
            End If

            'ggf. etwas warten...
            Dim zähler As Integer = 0
            ' The PDF may appear only after the call returns, so the file is polled every 500 ms.
            ' The counter exits after the sixth sleep, which gives at most about 3 seconds of
            ' waiting before the check below.
            Do While (Not File.Exists(strBtbFilePath))
                System.Threading.Thread.Sleep(500)
                zähler += 1
                If zähler > 5 Then
                    Exit Do
                End If
            Loop

            'Erzeugte Datei prüfen
            If Not File.Exists(strBtbFilePath) Then
                Logger.WriteEntry(strFehlerText & vbCrLf &
                    "Bautagebuch-Datei konnte nicht angelegt werden." & vbCrLf &
                    "Dateipfad: " & strBtbFilePath, TraceEventType.Error, "")
                Return String.Empty
            End If

            Return strBtbFilePath

        Catch ex As Exception
            'Fehlermeldung anzeigen
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

            'Fehler loggen
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")

            Return String.Empty

        End Try

    End Function

    ''' <summary>
    ''' Creates the PDF through BautagebuchErstellen and records on pBTB where it now lives. With
    ''' module 1500 active, an existing DMS document gets its file replaced. Otherwise a new
    ''' document is added under the customer, the "R"/"P" order key and a folder named after the
    ''' day, and its GUID is written back to pBTB. Without the module the local path goes into
    ''' pBTB.FileName. Returns False if creation or the document service fails; this method has no
    ''' Try of its own.
    ''' </summary>
    Public Shared Function BautagebuchErzeugen(ByVal pBTB As DataObjectBautagebuchAuswahl, ByVal pintVariante As Integer,
                                               ByVal pbolTätigkeitenAnzeigen As Boolean,
                                               ByVal pbolProjektnotizenAnzeigen As Boolean,
                                               ByVal pbolArbeitsnotizenAnzeigen As Boolean,
                                               ByVal pbolArbeitsfortschritteAnzeigen As Boolean) As Boolean

        Dim strBtbFilePath = BautagebuchErstellen(pBTB.Projekt, pintVariante, pBTB.Datum,
                                                 pbolTätigkeitenAnzeigen, pbolProjektnotizenAnzeigen, pbolArbeitsnotizenAnzeigen, pbolArbeitsfortschritteAnzeigen)
        If String.IsNullOrEmpty(strBtbFilePath) Then Return False

        If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then

            If Not String.IsNullOrEmpty(pBTB.DMSDokumentGUID) Then

                Dim res As DokuManServiceResult = AppSettings.DokuManSrv.DokumentDateiAustauschen(pBTB.DMSDokumentGUID, strBtbFilePath, "")

                If res.Result <> DokuManServiceResult.ResultCode.OK Then
                    res.ShowMsg(AppSettings.AppName)
                    Return False
                End If

            Else

                'Bautagebuch in DMS neu anlegen
                Dim dmsDokumentNew As New Dokument() With {
                    .AdresseKey = pBTB.Projekt.KundenNr,
                    .AuftragKey = If(pBTB.Projekt.Reparatur, "R", "P") & pBTB.Projekt.PrjNr,
                    .Bezeichnung = "Bautagebuch " & If(pBTB.Projekt.Reparatur, "Rep", "Prj") & "Nr: " & pBTB.Projekt.PrjNr,
                    .ErstelltDurch = Environment.UserName,
                    .ErstelltAm = DateTime.Now(),
                    .FirmenNr = AppSettings.FirmenNr,
                    .KategorieCodexID = "I57",
                    .OrdnerPfad = pBTB.Datum.ToString("dd.MM.yy"),
                    .Schlagworte = pBTB.Projekt.Suchbegriff
                    }

                ' PayLoad of the add call holds the GUID of the new document, which the edit and
                ' upload steps then use to reach it.
                Dim res = AppSettings.DokuManSrv.DokumentHinzufuegen(dmsDokumentNew, strBtbFilePath)
                If res.Result <> DokuManServiceResult.ResultCode.OK Then
                    res.ShowMsg(AppSettings.AppName)
                    Return False
                End If

                'Document.DMSDokumentGUID setzen
                pBTB.DMSDokumentGUID = res.PayLoad

            End If

        Else

            'DMS-Lizenz nicht aktiviert: App-Suchpfade setzen
            pBTB.FileName = strBtbFilePath

        End If

        Return True

    End Function

    ''' <summary>
    ''' Sends a diary to the selected devices, whose IDs arrive joined by "|". The project is first
    ''' synchronised through EvdaVelInterface, and any reported error stops the upload. If
    ''' AlteNeueDokuAppRegistriert is set, each device gets the DMS document through the document
    ''' service, which needs module 1500. Otherwise the local file is handed to InterfacePhotoApp.
    ''' Returns True only if every step reported success.
    ''' </summary>
    Public Shared Function BautagebuchUploaden(ByVal pBTB As DataObjectBautagebuchAuswahl, ByVal pstrDeviceList As String) As Boolean

        Dim strKundenNr As String = pBTB.Projekt.KundenNr
        ' The order key is "R" or "P" plus the project number, the same key used when the document
        ' was added in BautagebuchErzeugen.
        Dim strOrdnerName As String = If(pBTB.Projekt.Reparatur, "R", "P") & pBTB.Projekt.PrjNr

        'Per default übertragen wir die Daten an den Cloud-Server (zur Weiterleitung an die Apps).
        'Erst wenn nur die alte DokuApp registriert ist, übertragen wir die Daten (direkt) an die DokuApp.

        'Projekt zunächst synchronisieren und auf DokuApp freigeben
        Dim strCloudServerError = String.Empty
        Dim bolDokuAppFreigabe As Boolean = True 'ab 2023-05-15: nur die neue DokuApp unterstützen...

        ' Errors come back through strCloudServerError rather than as a return value. A text
        ' starting with "Fehler" is shown with the error icon, and anything else is shown as a
        ' warning.
        EvdaVelInterface.Instance.ProjektSynchroAktivierenUndSynchronisieren(pBTB.Projekt.PrjNr, pBTB.Projekt.Reparatur, strCloudServerError)

        If Not (String.IsNullOrEmpty(strCloudServerError)) Then
            Dim errMsg As String = $"Fehler beim Übertragen des {If(pBTB.Projekt.Reparatur, "Reparatur-", "")}Projekts {pBTB.Projekt.PrjNr} auf die Contoso-Apps"
            CdMsgBox.ShowMsg(errMsg, "Fehlermeldung", $"{errMsg}{vbCrLf}{vbCrLf}{strCloudServerError}", "Details", MessageBoxButton.OK, If(strCloudServerError.StartsWith("Fehler"), MessageBoxImage.Error, MessageBoxImage.Warning), MessageBoxResult.None)
            Return False
        End If

        If (EvdaVelInterface.Instance.AlteNeueDokuAppRegistriert) Then

            If (Not AppSettings.Lizenzierung.IstModulAktiviert(1500)) Then

                MessageBox.Show($"Zum Versand der Dokumente an die DokuApp Pro wird das Produkt WinArchivDMS benötigt. Bitte melden Sie sich beim Contoso-Kunden-Support, falls Sie weitere Hilfe hierzu benötigen.",
                                "WinPlaner - Hinweis",
                                MessageBoxButton.OK, MessageBoxImage.Information)

                Return False

            End If

            ' Devices are served in order and the loop stops at the first failure, so devices
            ' before it have already received the document. Every upload uses
            ' pBTB.DMSDokumentGUID, so this branch needs a diary stored in the document service.
            For Each stramDeviceID As String In pstrDeviceList.Split("|"c)

                Dim res = AppSettings.DokuManSrv.DokumentUploaden(AppSettings.FirmenNr, pBTB.DMSDokumentGUID, stramDeviceID, strKundenNr, strOrdnerName, "I57", pBTB.Datum.ToString("dd.MM.yy"))

                If res.Result <> DokuManServiceResult.ResultCode.OK Then
                    res.ShowMsg(AppSettings.AppName)
                    Return False
                End If

            Next

        Else

            ' This branch uses pBTB.FileName, which BautagebuchErzeugen and the archive listing
            ' fill only when no DMS document is involved. The transfer name is "Bautagebuch-" with
            ' the diary day, followed by the export day and time in parentheses, formatted as
            ' dd.MM.yy and HH:mm.
            Dim strBtbFilePath = pBTB.FileName
            Dim strBtbFileName = $"Bautagebuch-{pBTB.Datum.ToString("dd.MM.yy")} (Export: {Date.Today().ToString("dd.MM.yy")} {Date.Now.ToString("HH:mm")})"

            Dim bolExportOk = InterfacePhotoApp.UploadBautagebücher(AppSettings.FirmenNr, strOrdnerName, strBtbFileName, strBtbFilePath, pstrDeviceList)

            ' Any result other than 6001 counts as a failed transfer.
            If bolExportOk <> 6001 Then Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Appends the day folder and file name to the project's diary folder. For KundenNr "K1234",
    ''' project "4711" and variant 2 the result is VelvelorDokuPath &amp;
    ''' "Kunden\1234\Projekt\4711\Bautagebücher\", then the day as dd.MM.yy and "\Bautagebuch2.pdf".
    ''' An empty base path is passed on as empty.
    ''' </summary>
    Private Shared Function GetBautagebuchDateiPfad(pProjekt As DataObjectProjekt, pintVariante As Integer, pdatDatum As DateTime) As String
        Dim bautagebuchFilePath As String = GetBautagebücherPfad(pProjekt)
        If Not String.IsNullOrEmpty(bautagebuchFilePath) Then
            bautagebuchFilePath += pdatDatum.ToString("dd.MM.yy")
            bautagebuchFilePath += "\Bautagebuch" + pintVariante.ToString + ".pdf"
            Return bautagebuchFilePath
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Builds the diary folder from the KundenNr prefix and the characters after it: "K" leads to
    ''' "Kunden\" and "I" to "Interessenten\". Any other prefix, or a KundenNr that is only the
    ''' prefix such as "K", is logged and gives an empty string. VelvelorDokuPath is joined without
    ''' a separator, so it has to end with one.
    ''' </summary>
    Private Shared Function GetBautagebücherPfad(p As DataObjectProjekt) As String

        Dim varKundNr As String = Left(p.KundenNr, 1)
        Dim strKundNr As String = Mid(p.KundenNr, 2)
        Dim strDokuPathMid As String = String.Empty

        If varKundNr = "K" Then
            strDokuPathMid = "Kunden\"
        ElseIf varKundNr = "I" Then
            strDokuPathMid = "Interessenten\"
        End If

        If (String.IsNullOrEmpty(strDokuPathMid) Or String.IsNullOrEmpty(strKundNr)) Then
            Logger.WriteEntry("GetBautagebücherPfad: Der Bautagebuch-Dateipfad für " + (If(p.Reparatur, "Reparatur", "Projekt")) + " " + p.PrjNr + " konnte nicht bestimmt werden. Ungültige KundenNr: " + p.KundenNr, TraceEventType.Warning, "")
            Return String.Empty
        End If

        Return AppSettings.VelvelorDokuPath & strDokuPathMid & strKundNr & If(p.Reparatur, "\Reparatur\", "\Projekt\") & p.PrjNr & "\Bautagebücher\"

    End Function

    ''' <summary>
    ''' Lists every diary of a project across all days, so GetBTBDokumente is called without a date.
    ''' Entries without OrdnerDatum get a fixed fallback date. FileName is set only for entries
    ''' without a GUID, which are the archive files. Errors are shown and give an empty list.
    ''' </summary>
    Public Shared Function GetBautagebücherProjekt(pProjekt As DataObjectProjekt) As List(Of DataObjectBautagebuchAuswahl)
        Try

            'BTB-Dokumente suchen
            Dim DMSBautagebuchDokumente As List(Of Dokument) = GetBTBDokumente(pProjekt, Nothing)

            'Neue Liste anlegen
            Dim liste = New List(Of DataObjectBautagebuchAuswahl)()

            For Each d As Dokument In DMSBautagebuchDokumente
                Dim btb = New DataObjectBautagebuchAuswahl(AppSettings.DokuManSrv.DokuMan) With {
                                                                               .IsSelected = True,
                                                                               .Datum = d.OrdnerDatum.GetValueOrDefault(New Date(2000, 1, 1)),
                                                                               .Bezeichnung = d.Bezeichnung,
                                                                               .DMSDokumentGUID = d.DokumentGUID,
                                                                               .FileName = If(String.IsNullOrEmpty(d.DokumentGUID), d.Filename, ""),
                                                                               .Projekt = pProjekt
                                                                }
                liste.Add(btb)
            Next

            Return liste

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of DataObjectBautagebuchAuswahl)()
        End Try
    End Function

    ''' <summary>
    ''' Builds the selection list for one day from the day-plan projects with a "K" or "I" customer.
    ''' Each found document becomes one entry; a project with none gets one placeholder without GUID
    ''' and FileName, so its diary can still be created. When a project has several diaries each
    ''' label gets a counter, so three documents are labelled "(1. Bautagebuch)" to "(3.
    ''' Bautagebuch)", while a single one gets no counter.
    ''' </summary>
    Public Shared Function GetBautagebücherTagesplanung(pdatDatum As Date) As List(Of DataObjectBautagebuchAuswahl)
        Try
            Dim colBTB = New List(Of DataObjectBautagebuchAuswahl)()

            'Projekte der akt. (lokalen) Tagesplanung ermitteln
            Dim colProjekteTagesplanung = AppSettings.Projekte.Where(Function(p) Left(p.KundenNr, 1) = "K" Or Left(p.KundenNr, 1) = "I").ToList()

            'Für jedes Projekt ein Bautagebuch-Objekt anlegen ...
            For Each p In colProjekteTagesplanung

                'BTB-Dokumente suchen
                Dim DMSBautagebuchDokumente As List(Of Dokument) = GetBTBDokumente(p, pdatDatum)

                If DMSBautagebuchDokumente.Count > 0 Then

                    Dim intDokZähler As Integer = 0
                    For Each d As Dokument In DMSBautagebuchDokumente
                        intDokZähler += 1
                        Dim strBezeichnung = p.PrjNr & vbCrLf & p.Suchbegriff
                        If DMSBautagebuchDokumente.Count > 1 Then
                            strBezeichnung += vbCrLf & "(" & intDokZähler.ToString() & ". Bautagebuch)"
                        End If

                        Dim btb = New DataObjectBautagebuchAuswahl(AppSettings.DokuManSrv.DokuMan) With {
                                                                                       .IsSelected = True,
                                                                                       .Datum = pdatDatum,
                                                                                       .Bezeichnung = strBezeichnung,
                                                                                       .DMSDokumentGUID = d.DokumentGUID,
                                                                                       .FileName = If(String.IsNullOrEmpty(d.DokumentGUID), d.Filename, ""),
                                                                                       .Projekt = p
                                                                        }
                        colBTB.Add(btb)
                    Next

                Else

                    'Noch nicht vorhandene Bautagebücher anzeigen (um sie erstellen zu können)
                    Dim strBezeichnung = p.PrjNr & vbCrLf & p.Suchbegriff
                    Dim btb = New DataObjectBautagebuchAuswahl(AppSettings.DokuManSrv.DokuMan) With {
                                                                                   .IsSelected = True,
                                                                                   .Datum = pdatDatum,
                                                                                   .Bezeichnung = strBezeichnung,
                                                                                   .Projekt = p
                                                                    }
                    colBTB.Add(btb)

                End If

            Next

            Return colBTB

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of DataObjectBautagebuchAuswahl)()
        End Try
    End Function

    ''' <summary>
    ''' Chooses the source by licence: the document service when module 1500 is active, otherwise
    ''' the folder tree. A date of Nothing means all days.
    ''' </summary>
    Private Shared Function GetBTBDokumente(pProjekt As DataObjectProjekt, Optional pdatDatum As Date? = Nothing) As List(Of Dokument)

        If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then
            Return GetBTBDokumenteFromDMS(pProjekt, pdatDatum)
        Else
            Return GetBTBDokumenteFromArchiv(pProjekt, pdatDatum)
        End If

    End Function

    ''' <summary>
    ''' Reads diaries from the folder tree and maps each file to a Dokument with an empty
    ''' DokumentGUID, so callers fall back to its Filename. With a date only that day's folder is
    ''' scanned, otherwise the project's diary folder. A missing folder or an empty base path gives
    ''' an empty list.
    ''' </summary>
    Private Shared Function GetBTBDokumenteFromArchiv(pProjekt As DataObjectProjekt, pdatDatum As Date?) As List(Of Dokument)

        'BTB-Dokumente suchen
        Dim liste = New List(Of Dokument)()

        Dim strBtbBasePath As String = GetBautagebücherPfad(pProjekt)
        Dim strBtbScanPath As String = strBtbBasePath
        If Not String.IsNullOrEmpty(strBtbScanPath) Then

            If pdatDatum IsNot Nothing Then
                strBtbScanPath += pdatDatum.Value.ToString("dd.MM.yy")
            End If

            If Not Directory.Exists(strBtbScanPath) Then Return liste

            Dim colFiles = ScanDirectories.StartScan(strBtbScanPath, {".PDF"})

            If colFiles.Count > 0 Then
                For Each f As FileInfo In colFiles

                    ' Only PDF files whose name contains "Bautagebuch" in any letter case are
                    ' taken.
                    If Not f.Name.ToUpper().Contains("BAUTAGEBUCH") Then Continue For

                    Dim strFilePath = f.DirectoryName
                    Dim dat As Date
                    ' The day comes from the name of the file's own folder, parsed with the
                    ' current culture; files in folders whose name is not a date are skipped.
                    If Date.TryParse(strFilePath.Substring(strFilePath.LastIndexOf("\") + 1), dat) Then

                        ' OrdnerPfad is the folder relative to the base path, so a file in the
                        ' base path plus a day folder yields just that day folder's name.
                        Dim btb = New Dokument() With {
                        .Filename = f.FullName,
                        .AdresseKey = pProjekt.KundenNr,
                        .AuftragKey = If(pProjekt.Reparatur, "R", "P") & pProjekt.PrjNr,
                        .OrdnerDatum = dat,
                        .OrdnerPfad = (f.DirectoryName + "\").Substring(strBtbBasePath.Length).TrimEnd("\"c),
                        .FirmenNr = AppSettings.FirmenNr,
                        .KategorieCodexID = "I57",
                        .VerzeichnisGUID = "f3bc4c24-1d50-4419-a0e6-93702d753ac4",
                        .Bezeichnung = "Bautagebuch " & If(pProjekt.Reparatur, "Rep", "Prj") & "Nr: " & pProjekt.PrjNr,
                        .Schlagworte = pProjekt.Suchbegriff,
                        .ErstelltAm = f.CreationTime,
                        .ErstelltDurch = "",
                        .DokumentGUID = "",
                        .Volltext = ""
                    }

                        liste.Add(btb)

                    End If

                Next
            End If

        End If

        Return liste

    End Function

    ''' <summary>
    ''' Asks the document service for the diaries stored under the customer and the "R"/"P" order
    ''' key, limited to one day when a date is given. A failed call is shown and gives an empty
    ''' list.
    ''' </summary>
    Private Shared Function GetBTBDokumenteFromDMS(pProjekt As DataObjectProjekt, pdatDatum As Date?) As List(Of Dokument)
        Dim strKundenNr As String = pProjekt.KundenNr
        Dim strOrdnerName As String = If(pProjekt.Reparatur, "R", "P") & pProjekt.PrjNr

        Dim res = AppSettings.DokuManSrv.GetBautagebücher(strKundenNr, strOrdnerName, pdatDatum)

        If res.Result <> DokuManServiceResult.ResultCode.OK Then
            res.ShowMsg(AppSettings.AppName)
            Return New List(Of Dokument)()
        End If

        Return res.PayLoad

    End Function

End Class
