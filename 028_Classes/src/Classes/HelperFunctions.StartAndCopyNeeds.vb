' Prepares and launches the current year's Velvelor executable, runs client installers, and
' decides whether client programs need to be copied again. Before the launch, a per-user
' compatibility value is written for the exe path, copied from the newest earlier-year entry when
' one exists, and the machine-wide side-by-side preference is set to 1. The installer routine runs
' two named installers in a fixed order. They share one progress model and one error string, and
' each is gated by a version check and followed by writing the version to the client ini. The copy
' checks compare the version from the local client ini with the version found under the restore
' path, and they also hand back a zip name.
Imports Common.VB.Classes

Namespace Classes
Partial Public Class HelperFunctions
    ''' <summary>
    ''' Sets the per-user compatibility flags and the machine-wide external manifest preference that
    ''' Velvelor needs. Both must be in place before the process starts.
    ''' </summary>
    Private Shared Sub SetzeRegistryEintraegeVorVelvelorStart(pstrVelvelorFilePath As String)
        ' The full exe path is the value name under the Layers key. A result of Nothing means this
        ' year's exe has no entry yet, and only then is anything written; an existing entry is
        ' left as it is.
        Dim result = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers", pstrVelvelorFilePath, False)
        If IsNothing(result) Then
            ' Nach Eintrag für Vorjahr suchen
            Dim strVelveLorDPI As String = ""
            ' The search runs from the previous year down to 2017, inclusive. For example, with a
            ' current year of 2025 it tries 2024, then 2023, and so on, and the first hit ends the
            ' loop, so the newest earlier year wins. If the current year is 2017 or lower, the
            ' loop does not run and the default is written.
            For i As Integer = AppSettings.AktuellesJahr - 1 To 2017 Step -1
                ' Strips the last eight characters, the four-digit year plus ".exe", and appends
                ' the earlier year. For example, "C:\W\Velvelor2024.exe" becomes
                ' "C:\W\Velvelor2023.exe" when i is 2023. The path must end in that form, and one
                ' shorter than eight characters throws here, outside the Try.
                Dim strVelvelorFilePathVorjahr As String = pstrVelvelorFilePath.Substring(0, Len(pstrVelvelorFilePath) - 8) & i.ToString & ".exe"
                ' Each candidate is looked up in the same Layers key as the current path, so a
                ' value can only be carried over from the same folder and file-name pattern.
                Dim resultVorjahr = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers", strVelvelorFilePathVorjahr, False)
                If Not IsNothing(resultVorjahr) Then
                    strVelveLorDPI = resultVorjahr.ToString
                    Exit For
                End If
            Next

            Try
                ' An empty earlier-year value counts the same as no entry, so the default flag is
                ' written.
                If Not String.IsNullOrEmpty(strVelveLorDPI) Then
                    ' Einstellung aus dem Vorjahr übernehmen
                    RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers", pstrVelvelorFilePath, strVelveLorDPI, True)
                Else
                    RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.CurrentUser, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers", pstrVelvelorFilePath, "~ HIGHDPIAWARE", True)
                End If
            Catch ex As Exception
                ' The message names the default flag even when the failed write was carrying over
                ' a value from an earlier year. After logging, the method continues with the
                ' manifest step.
                Logging.Logger.WriteEntry("DPI-Einstellung '~ HIGHDPIAWARE' konnte nicht in der Registry für Velvelor eingestellt werden." & Constants.vbCrLf &
                                          "Registry-Pfad: HKEY_CURRENT_USER\Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers\" & Constants.vbCrLf & Constants.vbCrLf &
                                        ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
            End Try

        Else
            Dim strResult As String = CStr(result)
            ' The comparison ignores case. Any other stored value, including one carried over from
            ' an earlier year, is only logged as a warning and is never replaced.
            If Not String.Equals(strResult, "~ HIGHDPIAWARE", StringComparison.InvariantCultureIgnoreCase) Then
                Logging.Logger.WriteEntry("In der Registry ist eine andere DPI-Einstellung als '~ HIGHDPIAWARE' für Velvelor eingestellt: '" & strResult & "'." & Constants.vbCrLf &
                                          "Registry-Pfad: HKEY_CURRENT_USER\Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers\", Diagnostics.TraceEventType.Warning, "")
            End If
        End If

        ' Das Manifest sorgt dafür, dass wenn Arialfonts auf dem Windows nicht verfügbar sind, die kompatiblen gleichartigen Fonts aus dem Manifest verwendet werden.
        Try
            Dim resultManifest As Object = Nothing
            ' The read and the later write use the same 64-bit or 32-bit helper variant, so both
            ' address the same registry view.
            If OSVersionHelper.Is64BitOS Then
                resultManifest = RegistryHelper.GetRegValue64(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\SideBySide", "PreferExternalManifest", False)
            Else
                resultManifest = RegistryHelper.GetRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\SideBySide", "PreferExternalManifest", False)
            End If
            ' OrElse tests for Nothing first, so CStr never sees a missing value. Any stored value
            ' whose string form is not "1" gets replaced. For example, a stored 0 becomes 1.
            If IsNothing(resultManifest) OrElse CStr(resultManifest) <> "1" Then
                If OSVersionHelper.Is64BitOS Then
                    RegistryHelper.SetRegValue64(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\SideBySide", "PreferExternalManifest", 1, True)
                Else
                    RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\SideBySide", "PreferExternalManifest", 1, True)
                End If
            End If
        Catch ex As Exception
            ' A failed write to the machine-wide key is logged only, and the method still returns
            ' normally, so the launch goes ahead.
            Logging.Logger.WriteEntry("SideBySide für ExternalManifest konnte nicht geschrieben werden" & Constants.vbCrLf &
                ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' The message parameter is passed by value, so whatever StartProcess puts into it does not
    ''' reach the caller.
    ''' </summary>
    Public Shared Sub StarteVelvelor(ByVal prefstrErrMsg As String)
        Dim strVelvelorPfadLokal = AppSettings.Instance.VelvelorPfadLokal
        ' No separator is added, so the local folder must end with one. For example, "C:\W\" with
        ' year 2024 gives "C:\W\Velvelor2024.exe". That trailing "2024.exe" is the eight-character
        ' form the earlier-year search relies on.
        Dim strVelvelorFilePath As String = strVelvelorPfadLokal & "Velvelor" & AppSettings.AktuellesJahr.ToString & ".exe"
        ' This runs before the start because the settings must already be in place when the
        ' process starts.
        SetzeRegistryEintraegeVorVelvelorStart(strVelvelorFilePath)
        ' The exe path is handed to explorer.exe as its argument instead of being started
        ' directly.
        ProcessHelper.StartProcess("explorer.exe", strVelvelorFilePath, False, 0, prefstrErrMsg, ProcessWindowStyle.Normal, 0, False)
    End Sub

    Public Shared Sub SysInstallationStarten(pProgress As ProgressViewModel,
                                             pstrVelvelorPfadNetzClients As String, pstrVelvelorPfadLokal As String,
                                             pstrVelvelorPfadNetzRestore As String,
                                             ByRef prefstrErrorMsg As String)
        ' The error string is cleared first, so it holds only messages from this run; the
        ' per-program helper appends to it.
        prefstrErrorMsg = ""
        Try
            pProgress.ProgressMsg1 = "Installationen werden gestartet..."
            pProgress.CurrentStep = 0
            pProgress.StepsCount = 0
            pProgress.StepsCount = 10

            ' CDVelvelorInstall
            pProgress.ProgressMsg1 = "Installiere Clients"
            ' Errors from the first installer are appended to the string, not thrown, so the
            ' second installer still runs after a failed first one.
            SysInstallationStartenProgramm("CDVelvelorInstall", pProgress,
                                           pstrVelvelorPfadNetzClients, pstrVelvelorPfadLokal, pstrVelvelorPfadNetzRestore, prefstrErrorMsg)
            ' CDWinOPInstall
            SysInstallationStartenProgramm("CDWinOPInstall", pProgress,
                                           pstrVelvelorPfadNetzClients, pstrVelvelorPfadLokal, pstrVelvelorPfadNetzRestore, prefstrErrorMsg)
        Catch ex As Exception
            ' This branch catches only exceptions that escape the helpers. The text is appended to
            ' the same error string, and the entry is logged at Information level.
            prefstrErrorMsg &= ex.Message.ToString
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Information, "")
        End Try
    End Sub
    Private Shared Sub SysInstallationStartenProgramm(pstrProgramm As String, pProgress As ProgressViewModel,
                                                      pstrVelvelorPfadNetzClients As String, pstrVelvelorPfadLokal As String,
                                                      pstrVelvelorPfadNetzRestore As String,
                                                      ByRef prefstrErrorMsg As String)
        Dim strErrMsg = ""
        ' The Boolean alone decides whether the installer runs. A version-check error is recorded,
        ' but it does not by itself prevent the install.
        Dim pblnStarting = PruefeSysInstallationStartenProgramm(pstrProgramm, pstrVelvelorPfadNetzRestore, pstrVelvelorPfadLokal, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then prefstrErrorMsg &= $"Fehler: Versionsnummer prüfen ({pstrProgramm}): " & strErrMsg & vbCrLf
        If pblnStarting Then
            pProgress.ProgressMsg2 = $"Installiere {pstrProgramm}"
            ' The network folder is joined without a separator. For example, "\\S\Clients\" plus
            ' "CDWinOPInstall" gives "\\S\Clients\CDWinOPInstall.exe".
            Dim strVelvelorFilePath As String = $"{pstrVelvelorPfadNetzClients}{pstrProgramm}.exe"
            Dim intExitCode As Integer = 0
            ProcessHelper.StartProcess(strVelvelorFilePath, "", True, intExitCode, strErrMsg, ProcessWindowStyle.Normal, 0, True)
            If Not String.IsNullOrEmpty(strErrMsg) Then prefstrErrorMsg &= $"Fehler: Installiere {pstrProgramm}: " & strErrMsg & vbCrLf
            ' A non-zero exit code is reported as an aborted installation, separately from any
            ' error text.
            If intExitCode <> 0 Then prefstrErrorMsg &= $"Die Installation von {pstrProgramm} wurde abgebrochen" & vbCrLf

            ' Aktualisierung der Versionsnummer in der ClientIni
            If String.IsNullOrEmpty(strErrMsg) And intExitCode = 0 Then
                ' A one-element list is built so the list-based ini update writes only this
                ' program's version, and only after an error-free run with exit code 0.
                Dim plstPrograms As New List(Of ProgramInfo) From {
                    New ProgramInfo() With {.Name = pstrProgramm}
                }
                SetVersionToClientIni(plstPrograms, pstrVelvelorPfadLokal, pstrVelvelorPfadNetzClients, Nothing, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then prefstrErrorMsg &= $"Fehler: Versionsnummer aktualisieren ({pstrProgramm}): " & strErrMsg & vbCrLf
            End If

            ' The step counter advances whenever the installer was attempted, whether or not it
            ' succeeded.
            pProgress.CurrentStep += 1
        End If
    End Sub

    ''' <summary>
    ''' The result is True only when a version was found under the restore path and differs from the
    ''' local ini version. For example, local "1.2" against restore "1.3" gives True, while an empty
    ''' restore version gives False whatever the local one is. pstrZipName comes back set by the
    ''' lookup helper.
    ''' </summary>
    Public Shared Function UmkopierenWinArchivDMSNotwendig(pstrPfadRestore As String, pstrVelvelorPfadLokal As String, ByRef pstrZipName As String) As Boolean
        Dim strErrMsg As String = ""
        Dim strFileVersion As String = ""
        Dim blnUmkopieren As Boolean = False

        Dim strFileVersionIni As String = ""
        Try
            ' A trailing backslash is added because the local folder is passed to the ini reader
            ' as is.
            If Not pstrVelvelorPfadLokal.EndsWith("\") Then pstrVelvelorPfadLokal = pstrVelvelorPfadLokal & "\"

            ' Bestimmung der Versionsdaten aus der WinArchivDMS.ini
            strFileVersionIni = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinArchivDMS", strErrMsg)

            ' Bestimmung der Versionsdaten aus der WinArchivDMS.ini
            ' Dabei erfolgt das Überschreiben von pstrZipName => Name der Folgedatei
            ErmittleFileVersionNetzAusIni(pstrPfadRestore, "WinArchivDMS", strFileVersion, pstrZipName,
                                          strErrMsg)

            If Not String.IsNullOrEmpty(strFileVersion) Then
                ' String.Equals compares ordinally and case-sensitively, so "1.0" and "1.00" count
                ' as different and trigger a copy.
                If Not String.Equals(strFileVersion, strFileVersionIni) Then
                    blnUmkopieren = True
                End If
            End If

            ' steht ausserhalb des if, damit ggf. strfolgedateien gelegt werden in Hilfsfunktion
            Return blnUmkopieren

        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Information, "")
            ' Any exception produces False, so a failed check is treated as "no copy needed".
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The logic is the same as the WinArchivDMS check, but it uses the WinArchivDMSUpdate entry in
    ''' both the local and the restore lookup.
    ''' </summary>
    Public Shared Function UmkopierenWinArchivDMSUpdateNotwendig(pstrPfadRestore As String, pstrVelvelorPfadLokal As String, ByRef pstrZipName As String) As Boolean
        Dim strErrMsg As String = ""
        Dim strFileVersion As String = ""
        Dim blnUmkopieren As Boolean = False

        Dim strFileVersionIni As String = ""
        Try
            If Not pstrVelvelorPfadLokal.EndsWith("\") Then pstrVelvelorPfadLokal = pstrVelvelorPfadLokal & "\"

            ' Bestimmung der Versionsdaten aus der WinArchivDMS.ini
            strFileVersionIni = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinArchivDMSUpdate", strErrMsg)

            ' Bestimmung der Versionsdaten aus der WinArchivDMS.ini
            ' Dabei erfolgt das Überschreiben von pstrZipName => Name der Folgedatei
            ErmittleFileVersionNetzAusIni(pstrPfadRestore, "WinArchivDMSUpdate", strFileVersion, pstrZipName,
                                          strErrMsg)

            If Not String.IsNullOrEmpty(strFileVersion) Then
                If Not String.Equals(strFileVersion, strFileVersionIni) Then
                    blnUmkopieren = True
                End If
            End If

            ' steht ausserhalb des if, damit ggf. strfolgedateien gelegt werden in Hilfsfunktion
            Return blnUmkopieren

        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Information, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other checks, this one clears the zip name first. If an exception occurs before
    ''' the lookup helper runs, the caller therefore gets an empty name instead of its own earlier
    ''' value.
    ''' </summary>
    Public Shared Function UmkopierenWinLizenzierungNotwendig(pstrPfadRestore As String, pstrVelvelorPfadLokal As String, ByRef pstrZipName As String) As Boolean
        Dim strErrMsg As String = ""
        Dim strFileVersion As String = ""
        Dim blnUmkopieren As Boolean = False

        Dim strFileVersionIni As String = ""
        Try
            pstrZipName = ""
            If Not pstrVelvelorPfadLokal.EndsWith("\") Then pstrVelvelorPfadLokal = pstrVelvelorPfadLokal & "\"

            ' Bestimmung der Versionsdaten aus der WinLizenzierung.ini
            strFileVersionIni = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinLizenzierung", strErrMsg)

            ' Bestimmung der Versionsdaten aus der WinLizenzierung.ini
            ' Dabei erfolgt das Überschreiben von pstrZipName => Name der Folgedatei
            ErmittleFileVersionNetzAusIni(pstrPfadRestore, "WinLizenzierung", strFileVersion, pstrZipName,
                                          strErrMsg)

            ' An empty restore-side version means nothing to compare, so the local installation is
            ' left alone.
            If Not String.IsNullOrEmpty(strFileVersion) Then
                If Not String.Equals(strFileVersion, strFileVersionIni) Then
                    blnUmkopieren = True
                End If
            End If

            ' steht ausserhalb des if, damit ggf. strfolgedateien gelegt werden in Hilfsfunktion
            Return blnUmkopieren

        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Information, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The logic is the same as the other checks and uses the WinReport entry. The zip name is not
    ''' cleared here, so on an early exception the caller keeps its previous value.
    ''' </summary>
    Public Shared Function UmkopierenWinReportNotwendig(pstrPfadRestore As String, pstrVelvelorPfadLokal As String, ByRef pstrZipName As String) As Boolean
        Dim strErrMsg As String = ""
        Dim strFileVersion As String = ""
        Dim blnUmkopieren As Boolean = False

        Dim strFileVersionIni As String = ""
        Try
            If Not pstrVelvelorPfadLokal.EndsWith("\") Then pstrVelvelorPfadLokal = pstrVelvelorPfadLokal & "\"

            ' Bestimmung der Versionsdaten aus der WinReport.ini
            strFileVersionIni = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinReport", strErrMsg)

            ' Bestimmung der Versionsdaten aus der WinReport.ini
            ' Dabei erfolgt das Überschreiben von pstrZipName => Name der Folgedatei
            ErmittleFileVersionNetzAusIni(pstrPfadRestore, "WinReport", strFileVersion, pstrZipName,
                                          strErrMsg)
            ' Copying is chosen only for a non-empty restore version that differs ordinally from
            ' the locally recorded one.
            If Not String.IsNullOrEmpty(strFileVersion) Then
                If Not String.Equals(strFileVersion, strFileVersionIni) Then
                    blnUmkopieren = True
                End If
            End If

            ' steht ausserhalb des if, damit ggf. strfolgedateien gelegt werden in Hilfsfunktion
            Return blnUmkopieren

        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Information, "")
            ' The exception is logged at Information level, and False tells the caller that no
            ' copy is needed.
            Return False
        End Try
    End Function

End Class
End Namespace
