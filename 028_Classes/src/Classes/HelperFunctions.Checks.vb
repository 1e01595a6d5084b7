Imports Common.VB
Imports Common.VB.Classes
Imports System.IO

Namespace Classes
    Partial Public Class HelperFunctions

#Region "Version aktualisieren"

        ''' <summary>
        ''' Ermittelt den Vision-Versionsstring aus dem Restore-Verzeichnis
        ''' </summary>
        ''' <param name="pstrVelvelorPfadRestore">Pfad zum Restore-Verzeichnis für Velvelor</param>
        ''' <param name="pstrProgramName">Name des Programms, für das der Versionsstring ermittelt werden soll</param>
        ''' <param name="prefstrErrorMsg">Fehlermeldung, falls der Versionsstring nicht ermittelt werden konnte</param>
        ''' <returns>Versionsstring</returns>
        Public Shared Function GetVersionFromRestoreIni(pstrVelvelorPfadRestore As String, pstrProgramName As String, ByRef prefstrErrorMsg As String) As String

            GetVersionFromRestoreIni = ""
            prefstrErrorMsg = ""

            Try

                ' Matching ignores case, but the ini section is always read with the exact
                ' spelling from the Case label. The path is concatenated directly with
                ' "Version.ini", so pstrVelvelorPfadRestore must end with a path separator.
                Select Case UCase(pstrProgramName)

                    Case UCase("Velvelor")
                        Return IniFileHelper.ReadFromIni("Velvelor", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinOP")
                        Return IniFileHelper.ReadFromIni("WinOP", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("IxtaRex")
                        Return IniFileHelper.ReadFromIni("IxtaRex", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("GoogleMapsBemassung")
                        Return IniFileHelper.ReadFromIni("GoogleMapsBemassung", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("OeNormXML")
                        Return IniFileHelper.ReadFromIni("OeNormXML", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("PhotoAppSynchro")
                        Return IniFileHelper.ReadFromIni("PhotoAppSynchro", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("ProjektAssistent")
                        Return IniFileHelper.ReadFromIni("ProjektAssistent", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinCADImporter")
                        Return IniFileHelper.ReadFromIni("WinCADImporter", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinRTF")
                        Return IniFileHelper.ReadFromIni("WinRTF", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("DATEVImportExport")
                        Return IniFileHelper.ReadFromIni("DATEVImportExport", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("ChefInfoSystem")
                        Return IniFileHelper.ReadFromIni("ChefInfoSystem", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("GoBD")
                        Return IniFileHelper.ReadFromIni("GoBD", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("LANNOVEL")
                        Return IniFileHelper.ReadFromIni("LANNOVEL", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("DATEV LODAS")
                        Return IniFileHelper.ReadFromIni("DATEV LODAS", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("DATEV Lohn und Gehalt")
                        Return IniFileHelper.ReadFromIni("DATEV Lohn und Gehalt", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("KalkWerteKopieren")
                        Return IniFileHelper.ReadFromIni("KalkWerteKopieren", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("CodexDatanorm")
                        Return IniFileHelper.ReadFromIni("CodexDatanorm", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("CodexOutlookAnbindung")
                        Return IniFileHelper.ReadFromIni("CodexOutlookAnbindung", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("DrohnenAufmass")
                        Return IniFileHelper.ReadFromIni("DrohnenAufmass", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("ProfiBuchen")
                        Return IniFileHelper.ReadFromIni("ProfiBuchen", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("AlvaRia")
                        Return IniFileHelper.ReadFromIni("AlvaRia", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinLizenzierung")
                        Return IniFileHelper.ReadFromIni("WinLizenzierung", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinReport")
                        Return IniFileHelper.ReadFromIni("WinReport", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinBZP")
                        Return IniFileHelper.ReadFromIni("WinBZP", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinPlaner")
                        Return IniFileHelper.ReadFromIni("WinPlaner", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinArchiv")
                        Return IniFileHelper.ReadFromIni("WinArchiv", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinBarcode")
                        Return IniFileHelper.ReadFromIni("WinBarcode", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinControl")
                        Return IniFileHelper.ReadFromIni("WinControl", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinTelefonie")
                        Return IniFileHelper.ReadFromIni("WinTelefonie", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinTelefoniePlus")
                        Return IniFileHelper.ReadFromIni("WinTelefoniePlus", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinArchivDMS")
                        Return IniFileHelper.ReadFromIni("WinArchivDMS", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinArchivDMSUpdate")
                        Return IniFileHelper.ReadFromIni("WinArchivDMSUpdate", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinGALLENEX")
                        Return IniFileHelper.ReadFromIni("WinGALLENEX", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinConfig")
                        Return IniFileHelper.ReadFromIni("WinConfig", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("AbgleichVelvelorConsole")
                        Return IniFileHelper.ReadFromIni("AbgleichVelvelorConsole", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("MailAnhangImport")
                        Return IniFileHelper.ReadFromIni("MailAnhangImport", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("ERechnungExport")
                        Return IniFileHelper.ReadFromIni("ERechnungExport", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("IDS")
                        Return IniFileHelper.ReadFromIni("IDS", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("WinMailPro")
                        Return IniFileHelper.ReadFromIni("WinMailPro", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("CDVelvelorInstall")
                        Return IniFileHelper.ReadFromIni("CDVelvelorInstall", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    Case UCase("CDWinOPInstall")
                        Return IniFileHelper.ReadFromIni("CDWinOPInstall", "Version", "", pstrVelvelorPfadRestore & "Version.ini")
                    ' Unknown program names end here and return "" with an empty error message.
                    Case Else

                End Select

            Catch e As Exception

                prefstrErrorMsg = e.Message.ToString
                ' Errors are logged at Information level, and the caller receives only e.Message.
                ' The "" returned here matches the result for an unknown program.
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(e, False), TraceEventType.Information, "")
                Return ""

            End Try

        End Function

        ''' <summary>
        ''' Ermittelt die Gesamtgröße eines Ordners
        ''' </summary>
        ''' <param name="pstrVelvelorDir">Velvelor-Ordner des Programms, in dem die Unterordner enthalten sind</param>
        ''' <param name="plisProgrammeZuKopieren">Liste der Programme, die Kopiert werden sollen</param>
        ''' <param name="prefstrErrorMsg">Fehlermeldung, falls die Größe des Ordners nicht ermittelt werden konnte</param>
        ''' <returns>Größe des Ordners</returns>
        Public Shared Function OrdnerGroesseErmitteln(pstrVelvelorDir As String,
                                                      plisProgrammeZuKopieren As List(Of ProgramInfo),
                                                      ByRef prefstrErrorMsg As String) As Long

            ' This is created outside the Try, so a null or malformed path throws to the caller
            ' instead of returning 0 with a message.
            Dim dirInfoVelvelor As DirectoryInfo = New DirectoryInfo(pstrVelvelorDir)
            Dim lngAnzahlDateien As Long = 0, lngAnzahlOrdner As Long = 0, lngFilegroesse As Long = 0, lngFilegroesseInklSub As Long = 0
            prefstrErrorMsg = ""

            Dim strParentPfad As String = ""

            ' A drive root passed as pstrVelvelorDir has no Parent, so the later Parent.FullName
            ' throws. That exception is caught below, and the method returns 0 with the message
            ' set.
            Try

                '----Velvelor---------

                Call FileHelper.GetFileAndDirectorySizeOfFolder(dirInfoVelvelor, False, lngAnzahlDateien, lngAnzahlOrdner, lngFilegroesse, lngFilegroesseInklSub)

                '----Programme im Velvelor-Verzeichnis---------

                For Each dirInfoVelvelorProgramm As DirectoryInfo In dirInfoVelvelor.GetDirectories

                    'es werden nur Programme aufgezählt, die mit oder ohne Setup installiert werden
                    If Not IsNothing(plisProgrammeZuKopieren.FirstOrDefault(Function(p) p.VerzeichnisName = dirInfoVelvelorProgramm.Name)) Then

                        ' Every call receives the same counter variables rather than fresh ones.
                        Call FileHelper.GetFileAndDirectorySizeOfFolder(dirInfoVelvelorProgramm, True, lngAnzahlDateien, lngAnzahlOrdner, lngFilegroesse, lngFilegroesseInklSub)

                    End If

                Next

                '---C:\Programme-Programm==============================================================================================================

                strParentPfad = dirInfoVelvelor.Parent.FullName
                Dim dirInfoParent As New DirectoryInfo(strParentPfad)

                ' Sibling folders of the Velvelor directory are included only when their name
                ' appears as VerzeichnisName in plisProgrammeZuKopieren. With an empty list, only
                ' the Velvelor folder itself is counted.
                For Each dirInfoProgramm As DirectoryInfo In dirInfoParent.GetDirectories

                    ' The Velvelor folder itself was already handled above, so it is skipped here
                    ' to avoid counting it twice. The name comparison ignores case.
                    If UCase(dirInfoProgramm.Name) <> UCase("Velvelor") Then

                        'es werden nur Programme aufgezählt, die mit oder ohne Setup installiert werden
                        If Not IsNothing(plisProgrammeZuKopieren.FirstOrDefault(Function(p) p.VerzeichnisName = dirInfoProgramm.Name)) Then

                            Call FileHelper.GetFileAndDirectorySizeOfFolder(dirInfoProgramm, True, lngAnzahlDateien, lngAnzahlOrdner, lngFilegroesse, lngFilegroesseInklSub)

                        End If

                    End If

                Next

                ' This returns the file count collected in lngAnzahlDateien, not a byte total. The
                ' size variables are passed along but never returned.
                Return lngAnzahlDateien

            Catch exp As Exception

                prefstrErrorMsg = ErrorHelper.GetErrMsg(exp, False)
                Logging.Logger.WriteEntry(prefstrErrorMsg, TraceEventType.Information, "")
                ' A folder without files also gives 0, so callers must check prefstrErrorMsg to
                ' tell an error apart.
                Return 0

            End Try

        End Function

#End Region

        ''' <summary>
        ''' 1. Velvelor-Restart-Exe versuchen zu killen, falls Prozess nicht vorhanden -> OK
        ''' 2. Sonst Process killen mit Warten
        ''' </summary>
        ''' <param name="pstrFile">Text, der in einem Shortcut, einer Exe oder einem Unterordner vorkommt</param>
        ''' <returns>Booleon</returns>
        Public Shared Function ProgrammSchliessen(pstrFile As String) As Boolean

            Try

                ' The result of KillProcess is passed through unchanged. Exceptions are logged and
                ' reported as False, the same as a failed close.
                If Not ProcessHelper.KillProcess(pstrFile, False, 10) Then

                    Return False

                Else

                    Return True

                End If

            Catch e As Exception

                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(e, False), TraceEventType.Information, "")
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Prüft, ob ein Neustart als Administrator notwendig ist. Falls ja geht das dann automatisch weiter. 
        ''' Nicht anhalten!
        ''' </summary>
        ''' <param name="pstrVelvelorPfadNetzRestore">Nötig für Prüfung, ob SysInstall.exe aktuell</param>
        ''' <param name="pstrVelvelorPfadLokal">Nötig für Prüfung, ob SysInstall.exe aktuell</param>
        ''' <param name="pstrVelvelorPfadNetz">Nötig für Prüfung, ob Verzeichnis richtig eingetragen ist</param>
        ''' <param name="penuDbProvider">Nötig für Prüfung, ob Verzeichnis richtig eingetragen ist</param>
        ''' <param name="pstrAppPathOfCaller">Nötig für Prüfung, ob Verzeichnis richtig eingetragen ist</param>
        ''' <returns>True, wenn ein Adminrechte-Neustart getriggert wurde, noch während dieser Procedure</returns>
        Public Shared Function PruefeAdminRechteErforderlich(plisProgrammeInstalliert As List(Of String),
                                                             plisAlleRegistryProgrammEintraege As List(Of String),
                                                             pstrVelvelorPfadNetzRestore As String,
                                                             pstrVelvelorPfadLokal As String,
                                                             pstrVelvelorPfadNetz As String,
                                                             penuDbProvider As DataAccess.EnumDBType,
                                                             pstrAppPathOfCaller As String,
                                                             pbolRestartedAsAdmin As Boolean,
                                                             ByRef prefstrErrorMsg As String) As Boolean

            ' The checks run in this order and stop at the first one that returns True. The
            ' SysInstall check therefore takes precedence over the registry update, and the path
            ' correction runs only when neither of the first two returned True. The same ByRef
            ' message is handed to each check in turn.
            If PruefeSysInstallationStarten(pstrVelvelorPfadNetzRestore, pstrVelvelorPfadLokal, prefstrErrorMsg) Then
                Return True

            ElseIf PruefeRegistryEintraegeAktualisieren(plisProgrammeInstalliert, plisAlleRegistryProgrammEintraege, prefstrErrorMsg) Then
                Return True

            ElseIf PruefeRegistryPfadEintraegeKorrigieren(plisAlleRegistryProgrammEintraege, pstrVelvelorPfadNetz, penuDbProvider, pstrAppPathOfCaller, pbolRestartedAsAdmin, prefstrErrorMsg) Then
                Return True

            Else
                Return False

            End If

        End Function

        Public Shared Function PruefeNeueVersionenVorhanden(ByRef prefstrErrMsg As String) As Boolean
            prefstrErrMsg = String.Empty
            Try
                Dim objAppData As AppSettings = AppSettings.Instance

                Dim strVelvelorVersionLokal As String = ""
                Dim strVelvelorVersionNetz As String = ""
                Dim strErrorMsg As String = ""

                ''Version Client Velvelor
                strVelvelorVersionLokal = GetVersionFromClientIni(objAppData.VelvelorPfadLokal, "Velvelor", strErrorMsg)
                ' A failed local read stops the check with False and a message. False therefore
                ' does not always mean "no new version", and callers have to look at
                ' prefstrErrMsg.
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    prefstrErrMsg = "Velvelor-Version lokal konnte nicht geprüft werden." & vbNewLine & vbNewLine & objAppData.VelvelorPfadLokal & vbNewLine & strErrorMsg
                    Return False
                End If

                ''Version Setup-Netz Velvelor
                strErrorMsg = ""
                strVelvelorVersionNetz = GetVersionFromRestoreIni(objAppData.VelvelorPfadNetzRestore, "Velvelor", strErrorMsg)
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    prefstrErrMsg = "Velvelor-Version Restore konnte nicht geprüft werden." & vbNewLine & vbNewLine & objAppData.VelvelorPfadNetzRestore & vbNewLine & strErrorMsg
                    Return False
                End If

                ''Wenn Versionen Gleich -> raus
                If String.Equals(strVelvelorVersionLokal, strVelvelorVersionNetz) Then
                    ' The Velvelor version acts as a gate. When it matches, the other installed
                    ' programs are not compared at all, and the result is False even if one of
                    ' them differs.
                    Return False
                End If

                ''Sobald es eine Abweichung bei einem Programm gibt -> TRUE
                For Each strProgramm In objAppData.ProgrammeInstalliert

                    'Version lokal
                    strErrorMsg = ""
                    Dim strVersionLokal As String = GetVersionFromClientIni(objAppData.VelvelorPfadLokal, strProgramm, strErrorMsg)
                    If Not String.IsNullOrEmpty(strErrorMsg) Then
                        prefstrErrMsg = strProgramm & "-Version lokal konnte nicht geprüft werden." & vbNewLine & vbNewLine & objAppData.VelvelorPfadLokal & vbNewLine & strErrorMsg
                        Return False
                    End If

                    'Version im Setup
                    Dim strVersionNetz As String = GetVersionFromRestoreIni(objAppData.VelvelorPfadNetzRestore, strProgramm, strErrorMsg)
                    If Not String.IsNullOrEmpty(strErrorMsg) Then
                        prefstrErrMsg = strProgramm & "-Version Restore konnte nicht geprüft werden." & vbNewLine & vbNewLine & objAppData.VelvelorPfadNetzRestore & vbNewLine & strErrorMsg
                        Return False
                    End If

                    ' Like the Velvelor reads above, a failed read stops the check with False and a
                    ' message. A program without a restore version is not compared. The first
                    ' program whose versions differ ends the loop with True.
                    If Not String.IsNullOrEmpty(strVersionNetz) AndAlso Not String.Equals(strVersionLokal, strVersionNetz) Then
                        Return True
                    End If
                Next

                objAppData = Nothing
                Return False

            Catch e As Exception
                prefstrErrMsg = e.Message
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(e, False), TraceEventType.Information, "")
                ' Exceptions also return False, with the message in prefstrErrMsg.
                Return False
            End Try
        End Function
        Public Shared Function PruefeOfficeProgrammeOffen(ByRef prefstrMsg As String) As Boolean

            prefstrMsg = ""

            Dim objInstall As New InstallInfo

            Dim bolWordPluginVorhanden As Boolean = Not String.IsNullOrEmpty(objInstall.GetWordAddInFilePath)
            ' The process is looked up only when the add-in file path is found. A running Word
            ' without the add-in does not block.
            Dim bolWordOffen As Boolean = bolWordPluginVorhanden AndAlso ProcessHelper.IsProcessRunning("WINWORD")
            Dim bolOneNotePluginVorhanden As Boolean = Not String.IsNullOrEmpty(objInstall.GetOneNoteAddInFilePath)
            Dim bolOneNoteOffen As Boolean = bolOneNotePluginVorhanden AndAlso ProcessHelper.IsProcessRunning("ONENOTE")

            If bolWordOffen And bolOneNoteOffen Then
                prefstrMsg = "Bitte schließen Sie zuerst Word und OneNote, damit alle von Velvelor benötigten Dateien umkopiert werden können"
            ElseIf bolWordOffen Then
                prefstrMsg = "Bitte schließen Sie zuerst Word, damit alle von Velvelor benötigten Dateien umkopiert werden können."
            ElseIf bolOneNoteOffen Then
                prefstrMsg = "Bitte schließen Sie zuerst OneNote, damit alle von Velvelor benötigten Dateien umkopiert werden können."
            End If

            ' The message doubles as the result: True exactly when one of the messages above was
            ' set.
            Return Not String.IsNullOrEmpty(prefstrMsg)

        End Function

        Public Shared Function PruefeRegistryEintraegeAktualisieren(plisProgrammeInstalliert As List(Of String),
                                                                    plisAlleRegistryProgrammEintraege As List(Of String),
                                                                    ByRef prefstrErrorMsg As String) As Boolean
            Return RegistryEintraegeAktualisierenIntern(plisProgrammeInstalliert, plisAlleRegistryProgrammEintraege, "", "", False, True, prefstrErrorMsg)
        End Function

        ''' <summary>
        ''' Prüft, ob die DB im JET (ACCDB) eingetragen ist -> ändert die Version auf SQL Server (MSSQL)
        ''' </summary>
        ''' <param name="plisAlleRegistryProgrammEintraege">NUR als Parameter für RegistryPfadEintraegeKorrigierenIntern</param>
        ''' <param name="pstrVelvelorPfadNetz">NUR als Parameter für RegistryPfadEintraegeKorrigierenIntern</param>
        ''' <param name="penuDbProvider">NUR als Parameter für RegistryPfadEintraegeKorrigierenIntern</param>
        ''' <param name="pstrAppPathOfCaller">Parameter für Diagnostics.Process.Start</param>
        ''' <param name="prefstrErrorMsg">Fehlermeldung, falls es einen Fehler gab</param>
        ''' <returns>True, wenn es gerade jetzt einen Velvelor-Neustart als Admin getriggert hat wegen eines Problems</returns>
        Public Shared Function PruefeRegistryPfadEintraegeKorrigieren(plisAlleRegistryProgrammEintraege As List(Of String),
                                                                      pstrVelvelorPfadNetz As String,
                                                                      penuDbProvider As DataAccess.EnumDBType,
                                                                      pstrAppPathOfCaller As String,
                                                                      pbolRestartedAsAdmin As Boolean,
                                                                      ByRef prefstrErrorMsg As String) As Boolean
            Return RegistryPfadEintraegeKorrigierenIntern(plisAlleRegistryProgrammEintraege, pstrVelvelorPfadNetz, True, penuDbProvider, pstrAppPathOfCaller, pbolRestartedAsAdmin, prefstrErrorMsg)
        End Function

        Public Shared Function PruefeStartErlaubnis(ByRef prefstrErrMsg As String) As Boolean
            prefstrErrMsg = ""

            Try

                Dim objAppData As AppSettings = AppSettings.Instance
                Dim strInstalliertesVerzeichnis As String

                ''Im Netz das installierte Verzeichnis auslesen
                strInstalliertesVerzeichnis = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)

                ''Falls R4.0-Installation
                If String.IsNullOrEmpty(strInstalliertesVerzeichnis) Then
                    strInstalliertesVerzeichnis = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "WinFarbe", False)
                End If

                ''Wenn kein Pfad dann Start erlaubt
                If String.IsNullOrEmpty(strInstalliertesVerzeichnis) Then
                    Return True
                End If

                ''Wenn Verzeichnis nicht existiert ist ein Start erlaubt
                If Not File.Exists(strInstalliertesVerzeichnis & "calsavex.ini") Then
                    Return True
                End If

                ' The value is only tested for being non-empty, so any SQLServer entry allows the
                ' start.
                Dim strDirectory As String = IniFileHelper.ReadFromIni("Version", "SQLServer", "", strInstalliertesVerzeichnis & "calsavex.ini")

                ''Wenn SQL dann muss es klappen
                If Not String.IsNullOrEmpty(strDirectory) Then

                    Return True

                Else

                    ''Falls kein SQL, Jet prüfen
                    strDirectory = IniFileHelper.ReadFromIni("Version", "JETDatenpfad", "", strInstalliertesVerzeichnis & "calsavex.ini")

                    ''Falls JET eingetragen -> Start erlaubt
                    If Not String.IsNullOrEmpty(strDirectory) Then

                        Return True

                    Else

                        ''Ermitteln, ob angemeldetes Netz = eingetragenes Netz
                        If Not ((UCase(DriveHelper.GetDriveType(objAppData.VelvelorPfadNetz)) = "NETWORK") And (objAppData.VelvelorPfadNetz <> strInstalliertesVerzeichnis)) Then

                            Return True

                        End If

                    End If
                End If

                objAppData = Nothing
                Return False

            Catch e As Exception

                prefstrErrMsg = e.Message.ToString
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(e, False), TraceEventType.Information, "")
                ' On an exception the start is refused, and the message is returned in
                ' prefstrErrMsg.
                Return False

            End Try

        End Function

        Public Shared Function PruefeSysInstallationStarten(pstrVelvelorPfadNetzRestore As String, pstrVelvelorPfadLokal As String, ByRef prefstrErrorMsg As String) As Boolean
            prefstrErrorMsg = ""

            Try

                ' CDVelvelorInstall is checked before CDWinOPInstall. The second check runs only
                ' when the first finds no difference.
                If PruefeSysInstallationStartenProgramm("CDVelvelorInstall", pstrVelvelorPfadNetzRestore, pstrVelvelorPfadLokal, prefstrErrorMsg) Then
                    Return True
                End If

                If PruefeSysInstallationStartenProgramm("CDWinOPInstall", pstrVelvelorPfadNetzRestore, pstrVelvelorPfadLokal, prefstrErrorMsg) Then
                    Return True
                End If

                Return False

            Catch exp As Exception

                prefstrErrorMsg = exp.Message.ToString
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(exp, False), TraceEventType.Information, "")
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Prüft, ob es für ein Programm ein Update gibt
        ''' </summary>
        ''' <param name="pstrVelvelorPfadNetzRestore">Nötig für Prüfung, ob SysInstall.exe aktuell</param>
        ''' <param name="pstrVelvelorPfadLokal">Nötig für Prüfung, ob SysInstall.exe aktuell</param>
        ''' <param name="prefstrErrorMsg">Fehlermeldung, falls es einen Fehler gab</param>
        ''' <returns>True, wenn es ein Update gibt</returns>
        Private Shared Function PruefeSysInstallationStartenProgramm(pstrProgramm As String, pstrVelvelorPfadNetzRestore As String, pstrVelvelorPfadLokal As String, ByRef prefstrErrorMsg As String) As Boolean
            Dim strVelvelorVersionLokal As String = GetVersionFromClientIni(pstrVelvelorPfadLokal, pstrProgramm, prefstrErrorMsg)
            ' GetVersionFromRestoreIni clears prefstrErrorMsg on entry. A failed client read
            ' therefore ends the check here with False, and its message reaches the caller.
            If Not String.IsNullOrEmpty(prefstrErrorMsg) Then
                Return False
            End If
            Dim strSysinstallNetz As String = GetVersionFromRestoreIni(pstrVelvelorPfadNetzRestore, pstrProgramm, prefstrErrorMsg)

            ' Any difference counts as an update, not only a newer network version. The comparison
            ' is ordinal and case-sensitive, so "5.2" against "5.20" returns True. A failed
            ' restore read yields "", which differs from any non-empty local version.
            Return Not String.Equals(strVelvelorVersionLokal, strSysinstallNetz)
        End Function


    End Class ' /ClassEnd
End Namespace
