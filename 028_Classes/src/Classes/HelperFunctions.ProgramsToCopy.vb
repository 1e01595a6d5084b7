' Builds the list of programs and shared components that must be copied from a network restore
' location to a local installation. For each name in AppSettings.Instance.ProgrammeInstalliert
' that matches a Case, the method reads the local version through GetVersionFromClientIni, then
' the network version and archive name through ErmittleFileVersionNetzAusIni. It adds a
' ProgramInfo when the two versions differ. The VelveLor, WinBZP and WinPlaner cases also ask the
' Umkopieren...Notwendig helpers about shared components, and each of those is added at most once.
' The version, archive-name and client-folder variables sit outside the loop and are shared by all
' cases. A caught exception is reported through the ByRef message together with an empty list.
Option Explicit On
Option Infer Off
Imports System.Data.OleDb
Imports System.IO
Imports System.Web
Imports System.Management
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Namespace Classes
Partial Public Class HelperFunctions

    ''' <summary>
    ''' Ermittelt welche Programme kopiert werden müssen
    ''' </summary>
    Public Shared Function ErmittleZuKopierendeProgramme(pstrVelvelorpfadNetzRestore As String,
                                                         ByVal pstrVelvelorPfadLokal As String,
                                                         ByRef prefstrErrorMsg As String) As List(Of ProgramInfo)

        ' This collects one ProgramInfo per program whose network version differs from the local
        ' one, plus any shared components that need copying.
        Dim lstProgramInfo As New List(Of ProgramInfo)
        ' Holds the network version of the program being handled. It is declared once outside the
        ' loop and never cleared inside it. Each case reads it only after passing it to
        ' ErmittleFileVersionNetzAusIni, so the comparison depends on what that helper leaves in
        ' it for the current key.
        Dim strversionNetz As String = ""
        ' Every case that reads this assigns it from the return value of GetVersionFromClientIni,
        ' so a version read for an earlier program cannot leak into a later comparison.
        Dim strversionLokal As String = ""
        ' Holds the archive name read alongside the network version. It becomes the ZipName of
        ' every entry a case adds, including shared components. It is also passed to each
        ' Umkopieren...Notwendig helper, so those helpers work with the archive of the program
        ' whose case is running.
        Dim strZipNameNeuste As String = ""

        ' Passed to both ini helpers in every case but never assigned in this method. It starts
        ' empty and lives across all loop iterations, so anything the helpers put into it is still
        ' there when the next program's lookups run.
        Dim strPfadzumClientOrdner As String = ""
        ' The message is cleared up front so a successful run always returns with an empty
        ' message.
        prefstrErrorMsg = ""
        ' One Try covers the path handling and the whole loop. An exception while handling one
        ' program therefore stops the walk over all remaining programs, rather than skipping only
        ' that one.
        Try

            ' Trimming first makes LastIndexOf find the parent separator rather than a trailing
            ' one. The parameter is ByVal, so the caller's string is unchanged. A Nothing path
            ' throws here and ends in the Catch.
            pstrVelvelorPfadLokal = pstrVelvelorPfadLokal.TrimEnd("\"c)

            ' This is the parent folder of the local path, with a trailing backslash, e.g.
            ' "C:\Prog\Velvelor" gives "C:\Prog\". A path without any backslash makes LastIndexOf
            ' return -1, Substring throws, and the Catch returns an empty list.
            Dim strVelvelorLokalParentPfad As String = pstrVelvelorPfadLokal.Substring(0, pstrVelvelorPfadLokal.LastIndexOf("\")) & "\"
            ' From here on the path has exactly one trailing backslash, e.g. "C:\Prog\Velvelor\\"
            ' becomes "C:\Prog\Velvelor\". Every helper below receives this form.
            pstrVelvelorPfadLokal = pstrVelvelorPfadLokal & "\"

            ' Both sides go through UCase, so entries match regardless of case, and entries
            ' without a Case are skipped with no message. Main programs are not checked for
            ' duplicates, so a name that appears twice in ProgrammeInstalliert is added twice.
            For Each fileinfo As String In AppSettings.Instance.ProgrammeInstalliert
                ' The Case expressions are evaluated at run time and compared, in order, with the
                ' upper-cased entry until one is equal. For example, the entry "velvelor" becomes
                ' "VELVELOR", which equals UCase("VelveLor"), so the first case runs. The
                ' comparison is on whole strings, so a name that merely starts with a label does
                ' not match it.
                Select Case UCase(fileinfo)
                    ' Most cases below follow the same three steps: read the local version, read
                    ' the network version and archive name, then compare to decide on the entry.
                    ' Apart from the shared-component checks here and in WinBZP and WinPlaner, the
                    ' cases differ only in ini key, Name and FileName.
                    Case UCase("VelveLor")

                        ' The ini key is passed as "Velvelor", spelled differently from the Case
                        ' label. The Case match ignored letter case, but the helpers receive this
                        ' exact spelling.
                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "Velvelor", strPfadzumClientOrdner)
                        ' This runs after the local lookup, with the same strPfadzumClientOrdner.
                        ' The comparison and the shared-component checks below read strversionNetz
                        ' and strZipNameNeuste as this call leaves them.
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "Velvelor", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        ' Any difference counts as an update, compared case-sensitively and
                        ' ordinally. A local version that is newer, or "1.2" against "1.2.0", also
                        ' lists the program. An empty network version never lists it, and an empty
                        ' local version with a non-empty network version always does.
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' The file name is built from AppSettings.AktuellesJahr, so it follows
                            ' that setting rather than anything read from the ini.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "Velvelor", .FileName = "Velvelor" & AppSettings.AktuellesJahr.ToString & ".exe", .ZipName = strZipNameNeuste})
                        End If
                        ' The lookup keeps WinLizenzierung to one entry, because the WinBZP and
                        ' WinPlaner cases run the same check. AndAlso skips
                        ' UmkopierenWinLizenzierungNotwendig once the entry exists. The entry
                        ' takes the archive name just read for this program, so whichever case
                        ' adds it first decides its ZipName.
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinLizenzierung"))) _
                        AndAlso (UmkopierenWinLizenzierungNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            ' This If does not depend on the version comparison above, so a
                            ' Velvelor version that matches the network can still produce a
                            ' WinLizenzierung entry. The list is keyed by the name
                            ' "WinLizenzierung", while the file to copy is LIC_Check.dll.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinLizenzierung", .FileName = "LIC_Check.dll", .ZipName = strZipNameNeuste})
                        End If
                        ' The same single-entry rule as for WinLizenzierung applies, shared with
                        ' the WinBZP and WinPlaner cases.
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinReport"))) _
                        AndAlso (UmkopierenWinReportNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            ' WinReport receives the archive name from the Velvelor network
                            ' lookup. If the Velvelor entry was added just before, this is the
                            ' same value stored on it.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinReport", .FileName = "WinReport.exe", .ZipName = strZipNameNeuste})
                        End If
                        ' WinArchivDMS and WinArchivDMSUpdate are only checked when VelveLor is
                        ' installed. WinBZP and WinPlaner check only WinLizenzierung and
                        ' WinReport.
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinArchivDMS"))) _
                        AndAlso (UmkopierenWinArchivDMSNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            ' No case in this method reads a version for WinArchivDMS itself. This
                            ' entry therefore carries the archive name read for Velvelor, and only
                            ' UmkopierenWinArchivDMSNotwendig decides whether it is listed.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinArchivDMS", .FileName = "WinArchivDMS.exe", .ZipName = strZipNameNeuste})
                        End If
                        ' WinArchivDMSUpdate is decided by its own helper, separately from
                        ' WinArchivDMS. Either one can be listed without the other, depending on
                        ' what the two helpers return.
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinArchivDMSUpdate"))) _
                        AndAlso (UmkopierenWinArchivDMSUpdateNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinArchivDMSUpdate", .FileName = "WinArchivDMSUpdate.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' IxtaRex is a plain program case. No shared components are checked here, so
                    ' the only entry it can add is its own.
                    Case UCase("IxtaRex")

                        ' The Case label and this ini key differ in case ("Infocenter" vs
                        ' "InfoCenter"). Only the UCase match makes them meet, and the key passed
                        ' to the helpers is spelled as here.
                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "IxtaRex", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "IxtaRex", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        ' Worked example: a local version "7.4.2" and a network version "7.4.3"
                        ' make String.Equals return False, so the entry is added. With "7.4.3" on
                        ' both sides, nothing is added for this program.
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "IxtaRex", .FileName = "IxtaRex.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' Here the Name, the ini key and the base name of the executable are the same
                    ' string. This also holds for most of the plain cases below.
                    Case UCase("GoogleMapsBemassung")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "GoogleMapsBemassung", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "GoogleMapsBemassung", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "GoogleMapsBemassung", .FileName = "GoogleMapsBemassung.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("OeNormXML")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "OeNormXML", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "OeNormXML", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "OeNormXML", .FileName = "OeNormXML.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("PhotoAppSynchro")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "PhotoAppSynchro", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "PhotoAppSynchro", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "PhotoAppSynchro", .FileName = "PhotoAppSynchro.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("ProjektAssistent")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "ProjektAssistent", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "ProjektAssistent", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "ProjektAssistent", .FileName = "ProjektAssistent.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("WinCADImporter")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinCADImporter", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinCADImporter", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinCADImporter", .FileName = "WinCADImporter.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("WinRTF")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinRTF", strPfadzumClientOrdner)
                        ' If GetVersionFromClientIni returns Nothing rather than an empty string,
                        ' String.Equals still returns False against any non-empty network version,
                        ' so a missing local version lists the program as well.
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinRTF", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinRTF", .FileName = "WinRTF.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("DATEVImportExport")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "DATEVImportExport", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "DATEVImportExport", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "DATEVImportExport", .FileName = "DATEVImportExport.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("ChefInfoSystem")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "ChefInfoSystem", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "ChefInfoSystem", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "ChefInfoSystem", .FileName = "ChefInfoSystem.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("GoBD")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "GoBD", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "GoBD", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "GoBD", .FileName = "GoBD.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("LANNOVEL")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "LANNOVEL", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "LANNOVEL", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' Name is the ini key and the list key, while FileName is the
                            ' executable, and the two need not match. The same holds for WinOP,
                            ' WinControl, IDS and CodexOutlookAnbindung.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "LANNOVEL", .FileName = "LANNOVELSchnittstelle.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' The ini key contains a space and is passed unchanged to both helpers. UCase
                    ' keeps the space, so the installed-program entry must contain it too in order
                    ' to match this case.
                    Case UCase("DATEV LODAS")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "DATEV LODAS", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "DATEV LODAS", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' This has the same FileName as the "DATEV Lohn und Gehalt" entry. If
                            ' both are installed and both differ, the list holds two entries for
                            ' one executable, told apart only by Name and ZipName.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "DATEV LODAS", .FileName = "de.eltetor.dbToLodasAsciiConverter.starter.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' Although this case copies the same executable as DATEV LODAS, it reads its
                    ' own ini key. Its version is therefore compared on its own, and the two
                    ' entries are added or skipped independently.
                    Case UCase("DATEV Lohn und Gehalt")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "DATEV Lohn und Gehalt", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "DATEV Lohn und Gehalt", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "DATEV Lohn und Gehalt", .FileName = "de.eltetor.dbToLodasAsciiConverter.starter.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("KalkwerteKopieren")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "KalkwerteKopieren", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "KalkwerteKopieren", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "KalkwerteKopieren", .FileName = "KalkwerteKopieren.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("CodexDatanorm")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "CodexDatanorm", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "CodexDatanorm", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "CodexDatanorm", .FileName = "CodexDatanorm.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("CodexOutlookAnbindung")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "CodexOutlookAnbindung", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "CodexOutlookAnbindung", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "CodexOutlookAnbindung", .FileName = "Codex.AddressSynchronizer.UI.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("DrohnenAufmass")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "DrohnenAufmass", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "DrohnenAufmass", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "DrohnenAufmass", .FileName = "DrohnenAufmass.exe", .ZipName = strZipNameNeuste})
                        End If
                    ' WinBZP follows the plain pattern first. It then runs the WinLizenzierung and
                    ' WinReport checks with the archive name from its own network lookup, not the
                    ' one from Velvelor.
                    Case UCase("WinBZP")
                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinBZP", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinBZP", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' Because this Add comes before the shared checks, WinBZP's own entry
                            ' comes before any WinLizenzierung or WinReport entry that this case
                            ' adds.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinBZP", .FileName = "WinBZP.exe", .ZipName = strZipNameNeuste})
                        End If
                        ' These are the same checks as in the VelveLor case. The lookups keep each
                        ' shared component to one entry when several of these programs are
                        ' installed.
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinLizenzierung"))) _
                            AndAlso (UmkopierenWinLizenzierungNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            ' Worked example: with ProgrammeInstalliert holding "WinBZP" before
                            ' "VelveLor", this line adds WinLizenzierung with WinBZP's archive
                            ' name. The later VelveLor case then finds the entry and skips both
                            ' its helper call and its Add.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinLizenzierung", .FileName = "LIC_Check.dll", .ZipName = strZipNameNeuste})
                        End If
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinReport"))) _
                            AndAlso (UmkopierenWinReportNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinReport", .FileName = "WinReport.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' The structure matches WinBZP, with WinPlaner's own ini key and executable
                    ' feeding the comparison and the shared checks.
                    Case UCase("WinPlaner")
                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinPlaner", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinPlaner", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinPlaner", .FileName = "WinPlaner.exe", .ZipName = strZipNameNeuste})
                        End If
                        ' As in WinBZP, whichever of VelveLor, WinBZP or WinPlaner comes first in
                        ' ProgrammeInstalliert supplies the ZipName of the shared entries.
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinLizenzierung"))) _
                         AndAlso (UmkopierenWinLizenzierungNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            ' When WinPlaner is the only one of VelveLor, WinBZP and WinPlaner
                            ' that is installed, this is the only place WinLizenzierung can be
                            ' added, and it carries WinPlaner's archive name.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinLizenzierung", .FileName = "LIC_Check.dll", .ZipName = strZipNameNeuste})
                        End If
                        If IsNothing(lstProgramInfo.FirstOrDefault(Function(pi) UCase(pi.Name) = UCase("WinReport"))) _
                         AndAlso (UmkopierenWinReportNotwendig(pstrVelvelorpfadNetzRestore, pstrVelvelorPfadLokal, strZipNameNeuste)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinReport", .FileName = "WinReport.exe", .ZipName = strZipNameNeuste})
                        End If
                    ' WinArchiv is compared as a plain program with its own ini key and adds only
                    ' its own entry, despite the similar name of the DMS components.
                    Case UCase("WinArchiv")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinArchiv", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinArchiv", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinArchiv", .FileName = "WinArchiv.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("WinOP")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinOP", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinOP", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' The list entry is named WinOP, but the file to copy is OP.exe.
                            ' Anything that looks up this entry has to use the Name, not the file
                            ' name.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinOP", .FileName = "OP.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("ProfiBuchen")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "ProfiBuchen", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "ProfiBuchen", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "ProfiBuchen", .FileName = "ProfiBuchen.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("AlvaRia")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "AlvaRia", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "AlvaRia", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "AlvaRia", .FileName = "AlvaRia.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' These three names match a Case but have no statements. For them no ini is
                    ' read and no entry is added, which gives the same result as a name with no
                    ' matching Case.
                    Case UCase("OneNoteAddIn")
                        ' Wird von Velvelor.exe kopiert
                    Case UCase("WinJournal")
                        ' Wird von Velvelor.exe kopiert
                    Case UCase("WordAddIn")
                        ' Wird von Velvelor.exe kopiert

                    Case UCase("WinTelefonie")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinTelefonie", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinTelefonie", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinTelefonie", .FileName = "WinTelefonie.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' WinTelefonie and WinTelefoniePlus are separate labels. Because whole strings
                    ' are compared, "WINTELEFONIEPLUS" never matches the WinTelefonie case, and
                    ' each program reads its own ini key.
                    Case UCase("WinTelefoniePlus")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinTelefoniePlus", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinTelefoniePlus", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinTelefoniePlus", .FileName = "WinTelefoniePlus.exe", .ZipName = strZipNameNeuste})
                        End If


                    Case UCase("WinControl")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinControl", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinControl", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' The umlaut is part of the executable name, so the literal must match
                            ' the file on disk exactly.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinControl", .FileName = "Geräteverwaltung.exe", .ZipName = strZipNameNeuste})
                        End If


                    ' WinBarcode, WinGALLENEX and WinConfig use the plain pattern. Their FileName
                    ' is the Name followed by ".exe".
                    Case UCase("WinBarcode")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinBarcode", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinBarcode", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinBarcode", .FileName = "WinBarcode.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("WinGALLENEX")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinGALLENEX", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinGALLENEX", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinGALLENEX", .FileName = "WinGALLENEX.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("WinConfig")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinConfig", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinConfig", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinConfig", .FileName = "WinConfig.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("AbgleichVelvelorConsole")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "AbgleichVelvelorConsole", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "AbgleichVelvelorConsole", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' The Name has no dot, while the executable is
                            ' AbgleichVelvelor.Console.exe. The file name cannot be built by
                            ' appending ".exe" to the Name here.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "AbgleichVelvelorConsole", .FileName = "AbgleichVelvelor.Console.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("MailAnhangImport")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "MailAnhangImport", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "MailAnhangImport", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "MailAnhangImport", .FileName = "MailAnhangImport.exe", .ZipName = strZipNameNeuste})
                        End If

                    Case UCase("ERechnungExport")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "ERechnungExport", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "ERechnungExport", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "ERechnungExport", .FileName = "ERechnungExport.exe", .ZipName = strZipNameNeuste})
                        End If
                    Case UCase("IDS")
                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "IDS", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "IDS", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            ' The short Name "IDS" serves as both ini key and list key. The
                            ' executable has the unrelated name Codex.IDSWrapper.exe.
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "IDS", .FileName = "Codex.IDSWrapper.exe", .ZipName = strZipNameNeuste})
                        End If

                    ' This is the last Case. A new program is added by writing a Case like this
                    ' one with its ini key, Name and FileName, because nothing else in this method
                    ' maps program names to files.
                    Case UCase("WinMailPro")

                        strversionLokal = GetVersionFromClientIni(pstrVelvelorPfadLokal, "WinMailPro", strPfadzumClientOrdner)
                        ErmittleFileVersionNetzAusIni(pstrVelvelorpfadNetzRestore, "WinMailPro", strversionNetz, strZipNameNeuste, strPfadzumClientOrdner)
                        If (Not String.IsNullOrEmpty(strversionNetz)) AndAlso (Not String.Equals(strversionNetz, strversionLokal)) Then
                            lstProgramInfo.Add(New ProgramInfo With {.Name = "WinMailPro", .FileName = "WinMailPro.exe", .ZipName = strZipNameNeuste})
                        End If

                End Select
            Next
            ' The order follows ProgrammeInstalliert, with shared components right after the
            ' program whose case added them. An empty list here means no installed program differs
            ' from the network version.
            Return lstProgramInfo
        Catch ex As Exception

            ' Any exception from the path handling or an ini helper ends up here. The items
            ' collected so far are dropped and an empty list is returned, so a caller can only
            ' tell a failure from "nothing to copy" by a non-empty prefstrErrorMsg.
            prefstrErrorMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

            ' The entry is written with TraceEventType.Information, so filtering the log for
            ' errors will not show it.
            Common.VB.Classes.Logging.Logger.WriteEntry(prefstrErrorMsg, System.Diagnostics.TraceEventType.Information, "")
            ' The list returned here is a new instance, not lstProgramInfo, so the caller never
            ' receives a partly filled result after a failure.
            Return New List(Of ProgramInfo)
        End Try
    End Function

End Class
End Namespace
