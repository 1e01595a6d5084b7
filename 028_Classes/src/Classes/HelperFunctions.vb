' Works out which programs and modules a setup folder's InstallInfo.ini marks as installed, then
' compares that list with per-program registry values to find which entries are expected, missing
' or obsolete. ErmittleInstallierteProgramme builds the installed-names list, and
' ErmittleRegistryProgrammEintraegeVorhanden reduces a caller-supplied list of candidate names to
' those whose registry entries count as set up. ErmittleRegistryProgrammEintraegeErwartet and
' ErmittleRegistryProgrammEintraegeObsolet take the installed list, and
' ErmittleRegistryProgrammEintraegeFehlend combines the expected and present results, so those
' lists must be built first. The functions are Shared and keep no state between calls; everything
' passes through parameters and return values.
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging

Namespace Classes
Partial Public Class HelperFunctions

    ''' <summary>
    ''' Returns the ini key names whose value is exactly "1", in the order they are checked here.
    ''' The keys come from the sections PROGRAMME, MODULEVELVELOR, MODULEOP and MODULESONSTIGE. The
    ''' two add-ins are the exception and are detected through InstallInfo instead. Each name is
    ''' checked once, so the list has no duplicates. On an exception the message goes into
    ''' prefstrErrorMsg, gets logged, and whatever was collected before the failure is still
    ''' returned.
    ''' </summary>
    Public Shared Function ErmittleInstallierteProgramme(pstrVelvelorPfadSetup As String, ByRef prefstrErrorMsg As String) As List(Of String)
        Dim strInstallInfoString As String = ""
        Dim lisInstallierteProgramme As New List(Of String)
        ' Cleared first so that an empty message after the call means every check ran without an
        ' exception.
        prefstrErrorMsg = ""

        Try
            ' The file name is appended directly, so pstrVelvelorPfadSetup must already end with a
            ' path separator. Otherwise the path points to a sibling file instead of the setup
            ' folder.
            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "Velvelor", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            ' Only the exact text "1" counts. A missing key yields the "" default and is skipped,
            ' as are values such as "0" or "2". The IsNullOrEmpty test does not change the
            ' outcome, because the equality alone decides. The same pattern repeats for every key
            ' below.
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("Velvelor")
            End If

            ' The list entry is "WinOP", as in the ini. The registry functions below rename it to
            ' "OP" before comparing.
            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinOP", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinOP")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinBZP", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinBZP")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinPlaner", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinPlaner")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinArchiv", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinArchiv")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinBarcode", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinBarcode")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinControl", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinControl")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinTelefonie", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinTelefonie")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinTelefoniePlus", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinTelefoniePlus")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("PROGRAMME", "WinGALLENEX", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinGALLENEX")
            End If

            ' These two entries do not depend on InstallInfo.ini at all. Any non-empty string
            ' returned for the add-in file path counts as installed.
            Dim objInstallHelper = New Common.VB.Classes.InstallInfo
            If Not String.IsNullOrEmpty(objInstallHelper.GetOneNoteAddInFilePath) Then lisInstallierteProgramme.Add("OneNoteAddIn")
            If Not String.IsNullOrEmpty(objInstallHelper.GetWordAddInFilePath) Then lisInstallierteProgramme.Add("WordAddIn")

            ' From here on the keys come from the MODULEVELVELOR section rather than PROGRAMME.
            ' The list entry is still just the key name, so a name found under two sections could
            ' not be told apart in the result.
            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "IxtaRex", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("IxtaRex")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "GoogleMapsBemassung", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("GoogleMapsBemassung")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "OeNormXML", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("OeNormXML")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "PhotoAppSynchro", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("PhotoAppSynchro")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "ProjektAssistent", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("ProjektAssistent")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "WinCADImporter", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinCADImporter")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "WinRTF", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinRTF")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "DATEVImportExport", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("DATEVImportExport")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "ChefInfoSystem", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("ChefInfoSystem")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "GoBD", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("GoBD")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "LANNOVEL", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("LANNOVEL")
            End If

            ' Key names with spaces are used verbatim both as the ini key and as the list entry,
            ' so callers comparing against registry names must use the same spelling.
            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "DATEV LODAS", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("DATEV LODAS")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "DATEV Lohn und Gehalt", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("DATEV Lohn und Gehalt")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "KalkWerteKopieren", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("KalkWerteKopieren")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "CodexDatanorm", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("CodexDatanorm")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "CodexOutlookAnbindung", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("CodexOutlookAnbindung")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "DrohnenAufmass", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("DrohnenAufmass")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "ERechnungExport", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("ERechnungExport")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEVELVELOR", "IDS", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("IDS")
            End If

            ' MODULEOP holds a single key. It is checked like the others and its entry follows the
            ' MODULEVELVELOR modules.
            strInstallInfoString = IniFileHelper.ReadFromIni("MODULEOP", "AlvaRia", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("AlvaRia")
            End If

            ' The remaining keys are read from MODULESONSTIGE. Adding a new product means adding
            ' another read-and-test block in whichever section it belongs to.
            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "ProfiBuchen", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("ProfiBuchen")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "WinLizenzierung", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinLizenzierung")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "WinReport", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinReport")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "WinArchivDMS", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinArchivDMS")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "WinArchivDMSUpdate", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinArchivDMSUpdate")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "WinConfig", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinConfig")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "AbgleichVelvelorConsole", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("AbgleichVelvelorConsole")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "MailAnhangImport", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("MailAnhangImport")
            End If

            strInstallInfoString = IniFileHelper.ReadFromIni("MODULESONSTIGE", "WinMailPro", "", pstrVelvelorPfadSetup + "InstallInfo.ini")
            If Not String.IsNullOrEmpty(strInstallInfoString) AndAlso strInstallInfoString = "1" Then
                lisInstallierteProgramme.Add("WinMailPro")
            End If

            ' The same list object is returned on success and in the Catch. Only prefstrErrorMsg
            ' tells a complete result from a partial one.
            Return lisInstallierteProgramme

        Catch ex As Exception
            prefstrErrorMsg = ex.Message.ToString()
            ' Logs the formatted exception text as an Error trace event, in addition to passing
            ' the plain message back to the caller.
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Error, "")
            Return lisInstallierteProgramme
        End Try
    End Function

    ''' <summary>
    ''' Returns the candidate registry names that also appear in the installed list, after "WinOP"
    ''' is mapped to "OP". Example: installed {Velvelor, WinOP, GoBD} and candidates {OP, WinBZP,
    ''' Velvelor} give {OP, Velvelor}. GoBD drops out because it is not a candidate, and WinBZP
    ''' because it is not installed. The result follows the candidate list's order, and Intersect
    ''' removes duplicates.
    ''' </summary>
    Public Shared Function ErmittleRegistryProgrammEintraegeErwartet(plisProgrammeInstalliert As List(Of String), plisAlleRegistryProgrammEintraege As List(Of String)) As List(Of String)
        ' Copies the installed list so the renaming below does not alter the caller's list.
        Dim lisRegistryProgrammeInstalliertErwartet As New List(Of String)(plisProgrammeInstalliert)

        'Umwandlung WinOP in Registry-OP
        If lisRegistryProgrammeInstalliertErwartet.Contains("WinOP") Then
            ' Remove deletes only the first match. That is enough for a list from
            ' ErmittleInstallierteProgramme, where each name occurs once.
            lisRegistryProgrammeInstalliertErwartet.Remove("WinOP")
            lisRegistryProgrammeInstalliertErwartet.Add("OP")
        End If

        ' Intersect uses default string equality, which is case-sensitive, so "op" in the
        ' candidate list would not match "OP".
        Return plisAlleRegistryProgrammEintraege.Intersect(lisRegistryProgrammeInstalliertErwartet).ToList
    End Function

    ''' <summary>
    ''' Expected entries minus present entries. Example: expected {OP, Velvelor} and present
    ''' {Velvelor} give {OP}. An empty present list returns every expected entry once, because
    ''' Except also removes duplicates.
    ''' </summary>
    Public Shared Function ErmittleRegistryProgrammEintraegeFehlend(plisErwarteteRegistryProgrammEintraege As List(Of String), plisVorhandeneRegistryProgrammEintraege As List(Of String)) As List(Of String)
        Dim lisResultat As List(Of String)

        lisResultat = plisErwarteteRegistryProgrammEintraege.Except(plisVorhandeneRegistryProgrammEintraege).ToList

        Return lisResultat
    End Function

    ''' <summary>
    ''' Returns the present registry entries that are not installed, after the same WinOP-to-OP
    ''' mapping. Example: present {OP, WinBZP} with installed {WinOP, Velvelor} gives {WinBZP}. The
    ''' candidate list is not needed here, because the present entries come from
    ''' ErmittleRegistryProgrammEintraegeVorhanden, which already limits them to candidates.
    ''' </summary>
    Public Shared Function ErmittleRegistryProgrammEintraegeObsolet(plisProgrammeInstalliert As List(Of String), plisVorhandeneRegistryProgrammEintraege As List(Of String)) As List(Of String)
        Dim lisResultat As List(Of String)
        ' A copy again, so the caller's installed list keeps "WinOP" for the other functions.
        Dim lisRegistryProgrammeInstalliert As New List(Of String)(plisProgrammeInstalliert)

        'Umwandlung WinOP in Registry-OP
        If lisRegistryProgrammeInstalliert.Contains("WinOP") Then
            lisRegistryProgrammeInstalliert.Remove("WinOP")
            lisRegistryProgrammeInstalliert.Add("OP")
        End If

        ' Unlike Except, this query keeps the present list's order and any duplicates it contains.
        ' The check is case-sensitive.
        lisResultat = (From x In plisVorhandeneRegistryProgrammEintraege Where Not lisRegistryProgrammeInstalliert.Contains(x)).ToList

        Return lisResultat
    End Function

    ''' <summary>
    ''' Keeps a candidate name only when two values under the same name are readable from
    ''' LocalMachine: the one under the Pfade key must be non-empty and the one under the Setup key
    ''' must be exactly "3". Example: a Pfade value "C:\X" with Setup "2" is excluded, and Setup "3"
    ''' with an empty Pfade value is excluded too. The candidates' order is preserved.
    ''' </summary>
    Public Shared Function ErmittleRegistryProgrammEintraegeVorhanden(plisAlleRegistryProgrammEintraege As List(Of String)) As List(Of String)
        Dim lisResultat As New List(Of String)

        For Each strProgramm In plisAlleRegistryProgrammEintraege
            ' Both values are read for every candidate before the test, so each name costs two
            ' registry lookups whether or not it qualifies.
            Dim strRegistryProgrammPfadeEintrag = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strProgramm, True)
            Dim strRegistryProgrammSetupEintrag = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Setup", strProgramm, True)
            ' A Setup value of Nothing makes String.Equals return False, so a missing value
            ' excludes the name. And does not short-circuit, but both operands are plain string
            ' checks on values already read.
            If Not String.IsNullOrEmpty(strRegistryProgrammPfadeEintrag) And String.Equals(strRegistryProgrammSetupEintrag, "3") Then lisResultat.Add(strProgramm)
        Next

        Return lisResultat
    End Function

End Class
End Namespace
