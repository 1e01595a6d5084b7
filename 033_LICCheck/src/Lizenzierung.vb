Imports CommonLIC.Classes
Imports Common.VB.Classes
Imports LIC_Check_Interfaces

''' <summary>
''' Objekt zu Verwaltung der Lizenzierung der in Velvelor anzubindene Module (Softwareteile). Ein Art
''' Registrierungs-Datenbank wird aufgebaut um Module an den Client anzubinden und zu lizenzieren.
''' Untrerscheiden werden zwei Lizenztypen: Hauptlizenzen und Unterlizenzen. Unterlizenzen sind solche
''' die eine Abhängigkeit zu einer Hauptlizenz haben und nur funktionsfähig sind wenn die Hauptlizenz
''' auf dem Client aktiv ist.
''' </summary>
''' <remarks>
''' Diese Objekt wird in zwei Fällen verwendet: 
''' 1) Im Programm Velvelor.Join zu die Registrierung bzw. Lizenzierung der Clients. 
''' Beim Join-Vorgang wird eine Datenbank-Tabelle "Velvelor_LIC" in der Velvelor.mde-Datei aufgebaut. 
''' In diese Tabelle werden alle für die Lizenzierung relevanten Daten gespeichert. 
''' 2) Beim Start eines Velvelor-Modules auf Client-Seite. 
'''</remarks>
<ComClass("814d111c-5b65-4c0b-8ea7-b483619f8b3d", "cb3a5e8b-43ab-4b3e-9d68-fc1f139b51eb", "33af2b8c-c0bf-4650-8242-0d04a3149734")>
Public Class Lizenzierung
    Implements ILizenzierung

#Region "Member-Vars"

    ''' <summary>
    ''' Every public member clears this at the start, including the property getters. Reading any
    ''' property therefore discards the message from the previous call, so read LastError directly
    ''' after the call you want to check.
    ''' </summary>
    Private _LastError As String

#End Region

#Region "Property"

    ''' <summary>
    ''' Daten zu der Lizenzierung. Private Member-Vars.
    ''' </summary>
    Private _LicInfo As LicInfo

    ''' <summary>
    ''' Daten zu die Geräte-Bezeichnung und -ID. Private Member-Vars.
    ''' </summary>
    Private _Device As Device

    ''' <summary>
    ''' Datenbank-Zugriff auf TinyLIC.mdf. Private Member-Vars.
    ''' </summary>
    Private _DataAccess As DataAccess

    ''' <summary>
    ''' Pfadangabe zu Velvelor.mde-Datei.
    ''' </summary>
    Private _LicCheckDir As String

#End Region

    ''' <summary>
    ''' Init must be called before any other member. Until then, the data access and the device are
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Eine Lizenzdatei erstellen. In diese Datei werden die Modullizenzen und Testversionen registriert.
    ''' </summary>
    ''' <param name="pstrLicFileDestDir">Verzeichnis in welches die Lizenzdateui geschrieben werden soll.</param>
    ''' <param name="pbolEncrypted">Angabe ob die Lizenzdatei verschlüsselt werden soll.</param>
    ''' <returns>Der Pfad implusiev Dateiname der geschriebene Lizenzdatei.</returns>
    ''' <remarks>Diese Methode wird aufgerufen wenn der Join-Prozess (Velvelor.Setup) erfolgreich abgeschlossen wird. 
    ''' In diesem Fall wird die Lizenzierung in der Velvelor.mde-Datei gespeichert und eine lic.register-datei erstellt 
    ''' welche auf das Server-Verzeichnis kopiert wird. Beim joinen wird diese Datei eingelesen und die Lizenzdaten in
    ''' die Velvelor.mde-Datei übertragen.
    ''' </remarks>
    Public Function CreateLicFile(ByVal pbolEncrypted As Boolean, Optional ByVal pstrLicFileDestDir As String = "") As String Implements ILizenzierung.CreateLicFile

        Dim lobjVelvelor_LIC As Velvelor_LIC
        Dim lstrLicFileDestPath As String

        _LastError = ""
        CreateLicFile = ""

        Try

            lobjVelvelor_LIC = New Velvelor_LIC
            ' A read that succeeds but returns no record (RecordNr <= 0) also counts as failure.
            If Not lobjVelvelor_LIC.ReadFromDB(_DataAccess) Or lobjVelvelor_LIC.RecordNr <= 0 Then
                _LastError = "Die Lizenzierungs-Daten konnten nicht aus der Datenbank eingelesen werden."
                Exit Try
            End If

            lstrLicFileDestPath = pstrLicFileDestDir
            ' An empty or null directory falls back to the path given to Init. For example,
            ' "C:\Lic" becomes "C:\Lic\lic.register".
            If String.IsNullOrEmpty(lstrLicFileDestPath) Then lstrLicFileDestPath = _LicCheckDir
            lstrLicFileDestPath = System.IO.Path.Combine(lstrLicFileDestPath, "lic.register")

            ' Success needs both a true return from WriteToFile and the file actually present
            ' afterwards.
            If Not lobjVelvelor_LIC.LicFile.WriteToFile(lstrLicFileDestPath, pbolEncrypted) _
                Or Not System.IO.File.Exists(lstrLicFileDestPath) Then
                _LastError = "Schreiben der Lizenz-Datei fehlgeschlagen." & ControlChars.NewLine &
                    "Dateipfad: " & lstrLicFileDestPath
                Exit Try
            End If

            ' Die Lizenz-Datei (incl. Pfadangabe) zurückgeben
            CreateLicFile = lstrLicFileDestPath

        Catch ex As Exception
            ' Errors are reported only through LastError, and the function then returns "".
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                ' A failure while closing connections replaces any message set earlier in this
                ' call.
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Eine Hauptlizenz "einkaufen" bzw. freischalten.
    ''' </summary>
    ''' <param name="pintModulNr">Ganzzahliger Parameter. Die laufende Nummer des zu lizenzierenden Moduls.</param>
    ''' <param name="pintAnzahlLizenzen">Ganzzahliger Parameter. Die Anzahl zu kaufende Lizenzen.</param>
    ''' <remarks></remarks>
    Public Sub HauptLizenzFreischalten(ByVal pintModulNr As Integer, ByVal pintAnzahlLizenzen As Integer) Implements ILizenzierung.HauptLizenzFreischalten

        _LastError = ""

        Try

            ' Counts are limited to 1..999. The exception is caught below, so callers see only
            ' LastError, never an exception.
            If pintAnzahlLizenzen <= 0 Or pintAnzahlLizenzen > 999 Then
                Throw New ArgumentOutOfRangeException("pintAnzahlLizenzen")
            End If

            LizenzEinstellen(pintModulNr, pintAnzahlLizenzen, True)

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Hauptlizenz wieder sperren. 
    ''' </summary>
    ''' <param name="pintModulNr">Ganzzahliger Parameter. Die laufende Nummer des Moduls.</param>
    ''' <remarks></remarks>
    Public Sub HauptLizenzSperren(ByVal pintModulNr As Integer) Implements ILizenzierung.HauptLizenzSperren

        ' Count 0 means locking. It does not go through the range check in
        ' HauptLizenzFreischalten.
        LizenzEinstellen(pintModulNr, 0, True)

    End Sub

    Public Sub Init(ByVal pstrLicCheckDir As String, ByVal pstrJETDBDir As String, ByVal pstrSQLServer As String, ByVal pstrSQLUser As String, ByVal pstrSQLPassword As String) Implements ILizenzierung.Init

        Dim lTerminal As Cassia.TerminalServicesManager
        Dim lSession As Cassia.ITerminalServicesSession = Nothing

        _LastError = ""

        Try

            ' Clearing the cache here means every getter fails until LizenzenEinlesen has run. The
            ' getters then return their defaults, and LastError holds the NullReference message.
            _LicInfo = Nothing

            _LicCheckDir = pstrLicCheckDir

            _DataAccess = New DataAccess
            With _DataAccess
                .DatabasePath = pstrJETDBDir
                .Server = pstrSQLServer
                .User = pstrSQLUser
                .Password = pstrSQLPassword
                ' An empty server name selects type 2, any server name selects type 1.
                .DBType = CType(If(String.IsNullOrEmpty(.Server), 2, 1), DataAccess.EnumDBType)
            End With

            _Device = New Device

            lTerminal = New Cassia.TerminalServicesManager
            ' Errors from Cassia are ignored on purpose. Without a session, the local device name
            ' is used.
            Try
                lSession = lTerminal.CurrentSession
            Catch ex As Exception
            End Try
            ' If the application is being run over a remote desktop
            ' we want to return the terminal user's name and how they
            ' got connected.
            If Not IsNothing(lSession) AndAlso Not String.IsNullOrEmpty(lSession.ClientName) Then
                _Device.DeviceName = "Terminal-Server"
                _Device.DeviceID = lSession.UserName
            Else
                _Device.DeviceName = DeviceProperties.GetDeviceName()
                _Device.DeviceID = _Device.DeviceName
            End If

            ' Returns early, so DeviceID is not checked when the name is missing.
            If String.IsNullOrEmpty(_Device.DeviceName) Then
                _LastError = "Die Geräte-Bezeichnung konnte nicht ermittelt werden."
                Return
            End If

            If String.IsNullOrEmpty(_Device.DeviceID) Then
                ' Init never throws. Callers must check LastError, because the object stays usable
                ' in name only.
                _LastError = "Die Geräte-ID konnte nicht ermittelt werden."
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Eine Hauptlizenz bzw. die Unterlizenzen für das betreffende Modul einkaufen bzw. freischalten.
    ''' </summary>
    ''' <param name="pintModulNr">Ganzzahliger Parameter. Die laufende Nummer des zu lizenzierenden Moduls.</param>
    ''' <param name="pintAnzahlLizenzen">Ganzzahliger Parmaeter. Die Anzahl der zu kaufenden Lizenzen.Bei 
    ''' Unterlizenzen muss der Wert = 1 sein.</param>
    ''' <remarks></remarks>
    Private Sub LizenzEinstellen(ByVal pintModulNr As Integer, ByVal pintAnzahlLizenzen As Integer, ByVal pbolIstHauptModul As Boolean)

        Dim lobjModul As Modul
        Dim lobjWinach_LIC As Velvelor_LIC
        Dim lobjLicInfo As LicInfo
        Dim lobjModulLizenz As ModulLicense

        _LastError = ""

        Dim lstrReturn As String = ""
        Try

            lstrReturn = "Prüfen ob das Lizenzierungs-Objekt initialiert wurde"
            ' When Init has not run, the Finally block also fails on _DataAccess. That message is
            ' dropped because this one is already set.
            If IsNothing(_DataAccess) Then
                Throw New InvalidOperationException("Das Lizenzierungs-Objekt wurde nicht initialisiert.")
            End If

            lstrReturn = "Prüfen der Parameter"

            lobjModul = New Modul
            lobjModul.ModulNr = pintModulNr

            If lobjModul.ModulEnum = EnumModul.Unbekannt Then
                _LastError = "Ungültige Modul-Nr.: " & pintModulNr.ToString()
                Exit Try
            End If

            ' Stops a main licence from being switched through the sub-licence methods and vice
            ' versa.
            If lobjModul.IstHauptModul <> pbolIstHauptModul Then
                _LastError = "Modul " & lobjModul.ModulNr.ToString() & " (" & lobjModul.ModulName & ") ist kein " _
                    & If(pbolIstHauptModul, "Haupt", "Unter") & "modul."
                Exit Try
            End If

            ' The table is created only when unlocking. Locking never creates it.
            If pintAnzahlLizenzen > 0 Then lstrReturn = "Anlegen der Velvelor_LIC-Tabelle" : Velvelor_LIC.CreateTable(_DataAccess)

            lstrReturn = "Einlesen der Lizenz-Informationen"
            lobjWinach_LIC = New Velvelor_LIC
            lobjWinach_LIC.ReadFromDB(_DataAccess)
            lobjLicInfo = lobjWinach_LIC.LicFile.LicInfo

            ' Matching is by module number, and only the first matching entry is changed.
            lobjModulLizenz = lobjLicInfo.ModulLicenseList.FirstOrDefault(Function(ml) ml.Modul.ModulNr = pintModulNr)

            lstrReturn = "Prüfen ob das Modul bereits " & If(pintAnzahlLizenzen > 0, "freigeschaltet", "gesperrt") & " wurde"
            If pintAnzahlLizenzen > 0 Then
                If Not IsNothing(lobjModulLizenz) Then
                    ' If the count already matches, nothing is written. Any trial date on that
                    ' entry stays in place.
                    If lobjModulLizenz.AnzahlLizenzen = pintAnzahlLizenzen Then Exit Try
                End If

            Else
                If Not IsNothing(lobjModulLizenz) Then
                    ' Locking writes only when there is something to clear: a non-zero count or a
                    ' trial date. A missing entry is not added, and an entry that is already
                    ' locked leaves the database untouched.
                    If lobjModulLizenz.AnzahlLizenzen <> 0 OrElse lobjModulLizenz.TestVersionAblaufDatum IsNot Nothing Then _
                        GoTo FSperren
                End If

                Exit Try

            End If

' The unlock path falls through to here as well. Locking reaches it only through the GoTo.
FSperren:
            lstrReturn = If(pintAnzahlLizenzen > 0, "Freischalten", "Sperren") & " der Lizenz"
            If IsNothing(lobjModulLizenz) Then
                lobjModulLizenz = New ModulLicense
                lobjModulLizenz.Modul = lobjModul
                lobjLicInfo.ModulLicenseList.Add(lobjModulLizenz)
            End If

            lobjModulLizenz.AnzahlLizenzen = pintAnzahlLizenzen
            ' Both paths drop the trial date. Buying a licence ends the trial, and locking removes
            ' the trial along with the count.
            lobjModulLizenz.TestVersionAblaufDatum = Nothing

            lstrReturn = "Speichern der Lizenz-Änderungen in der Datenbank"
            lobjWinach_LIC.WriteToDB(_DataAccess)

            lstrReturn = "Aktualisieren der internen Lizenz-Infos"
            ' The cache is updated only if it was already loaded. Otherwise the next
            ' LizenzenEinlesen picks up the change.
            If Not IsNothing(_LicInfo) Then _LicInfo.Copy(lobjLicInfo)

        Catch ex As Exception
            ' lstrReturn holds the step that was running, so the message names the step that
            ' failed.
            _LastError = "Fehler beim " & lstrReturn & ControlChars.NewLine & ErrorHelper.GetErrMsg(ex, True)

        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                ' Closing errors are reported only when no earlier error exists.
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Sub

    Public Sub LizenzenEinlesen() Implements ILizenzierung.LizenzenEinlesen

        Dim lobjWinach_LIC As Velvelor_LIC

        _LastError = ""

        Try
            lobjWinach_LIC = New Velvelor_LIC
            If Not lobjWinach_LIC.ReadFromDB(_DataAccess) Then
                _LastError = "Die Lizenz-Informationen konnten nicht gelesen werden."
                Exit Try
            End If

            ' LizenzenEinlesen must run after Init and before the getters below.
            If IsNothing(_LicInfo) Then _LicInfo = New LicInfo
            _LicInfo.Copy(lobjWinach_LIC.LicFile.LicInfo)

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Ein Modul registriert bzw. untersucht ob das Modul lizenziert bzw. als 
    ''' Testversion verwendet werden kann.
    ''' </summary>
    ''' <param name="pintModulNr">Ganzzahliger Parameter. Die lfde Nummer des zu
    ''' prüfenden Moduls.</param>
    ''' <returns>
    ''' Ganzzahliger Wert. Wenn > 0 die lfde Nummer der Registrierung. Wenn < 0 Angabe der Fehlernummer.
    ''' </returns>
    ''' <remarks>
    ''' Bei diese Methode wird eine Registrierungs-Nummer generiert die ausschliselich
    ''' auf dem aktuellen Client gültig ist.
    ''' </remarks>
    Public Function ModulRegistrieren(ByVal pintModulNr As Integer) As Integer Implements ILizenzierung.ModulRegistrieren

        Dim lobjRegResult As Classes.RegResult
        Dim lobjModulDevice As ModulDevice
        Dim lstrMsg As String
        Dim lstrSetupCodexPath As String

        Dim lintReturn As Integer = -1

        _LastError = ""

        Try

            lobjModulDevice = New ModulDevice()
            lobjModulDevice.Device.Copy(_Device)
            lobjModulDevice.Modul.ModulNr = pintModulNr
            ' Unknown numbers throw, and the caller gets -1 with the message in LastError.
            If lobjModulDevice.Modul.ModulEnum = EnumModul.Unbekannt Then
                Throw New ArgumentException("Parameter-Prüfung, Ungültige Modul-Nr.: " & pintModulNr.ToString())
            End If

            ' Die setup.codex-Datei enthält die Entschlüsselungs-Information.
            lstrSetupCodexPath = System.IO.Path.Combine(_LicCheckDir, "setup.codex")

            lobjRegResult = Classes.Registration.RegisterModulDevice(_DataAccess, lobjModulDevice, lstrSetupCodexPath)
            lstrMsg = lobjRegResult.Message

            If Not IsNothing(lobjRegResult.Exception) Then
                lstrMsg &= ControlChars.NewLine & ControlChars.NewLine & ErrorHelper.GetErrMsg(lobjRegResult.Exception, True)
            End If
            ' LastError takes the result message whatever the error code is. The return value
            ' decides success: > 0 is the registration number, < 0 an error.
            _LastError = lstrMsg

            lintReturn = lobjRegResult.ErrorCodeEnum

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)


        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                ' Replaces any registration message.
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Try

        ' Stays -1 if anything throws before the result is read, including an unknown module
        ' number.
        Return lintReturn

    End Function

    ''' <summary>
    ''' Eine Unterlizenz für das betreffende Modul einkaufen bzw. freischalten.
    ''' </summary>
    ''' <param name="pintModulNr">Ganzzahliger Parameter. Die laufende Nummer des zu lizenzierenden Moduls.</param>
    ''' <remarks></remarks>
    Public Sub UnterLizenzFreischalten(ByVal pintModulNr As Integer) Implements ILizenzierung.UnterLizenzFreischalten

        ' Die Anzahl Unterlizenzen soll immer > 100 sein (eine Unterlizenz kann immer
        ' verwendet werden sofern die Hauptlizenz aktiviert wurde).
        LizenzEinstellen(pintModulNr, 999, False)

    End Sub

    ''' <summary>
    ''' Unterlizenz wieder sperren. 
    ''' </summary>
    ''' <param name="pintModulNr">Ganzzahliger Parameter. Die laufende Nummer des Moduls.</param>
    ''' <remarks></remarks>
    Public Sub UnterLizenzSperren(ByVal pintModulNr As Integer) Implements ILizenzierung.UnterLizenzSperren

        ' Locks a sub licence. Its count goes to 0, matching 999 when it is unlocked.
        LizenzEinstellen(pintModulNr, 0, False)

    End Sub
#End Region

#Region "Those Property will be called only in case of Velvelor.Join!"
    '''<summary>True wenn für das betreffende Modul eine Lizenz verfügbar ist bzw.
    ''' wenn es als Testversion verwendet werden kann. False in allen anderen Fällen.
    ''' </summary>
    Public ReadOnly Property IstModulAktiviert(ByVal pintModulNr As Integer) As Boolean Implements ILizenzierung.IstModulAktiviert
        Get

            Dim lobjModulLizenz As ModulLicense
            Dim lbolReturn As Boolean = False

            _LastError = ""

            Try

                ' _LicInfo being Nothing ends up in the Catch and returns False.
                lobjModulLizenz = _LicInfo.ModulLicenseList.FirstOrDefault(Function(ml) ml.Modul.ModulNr = pintModulNr)

                If Not IsNothing(lobjModulLizenz) Then
                    If lobjModulLizenz.TestVersionAblaufDatum IsNot Nothing Then
                        ' The trial date takes precedence over the count. A module with an expiry
                        ' date is active only before that day, and its licence count is ignored.
                        ' For example, with an expiry of 15.03 this returns True up to 14.03 and
                        ' False from 15.03 on, even if AnzahlLizenzen > 0.
                        If Date.Now.Date < lobjModulLizenz.TestVersionAblaufDatum.Value.Date Then
                            lbolReturn = True
                        End If
                    ElseIf lobjModulLizenz.AnzahlLizenzen > 0 Then
                        lbolReturn = True
                    End If
                End If

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lbolReturn

        End Get
    End Property

    '''<summary>True für kommerzielle Hauptlizenzen. Hauptlizenzen haben eine
    ''' Lizenzierte Anzahl >= 0. Bei der Anzahl "0" kann die Hauptlizenz für Tests/Ermittlungsphase 
    ''' verwendet werden.</summary>
    Public ReadOnly Property IstErmitllungsPhaseAktiv() As Boolean Implements ILizenzierung.IstErmitllungsPhaseAktiv
        Get

            _LastError = ""

            Try

                ' Eine einzige Hauptlizenz der eine Anzahl Lizenzen = 0 / mit gültigem Ablaufdatum hat
                ' reicht aus um die Ermittlungsphase zu starten.
                Return _LicInfo.ErmittlungsPhaseAblaufDatum.HasValue

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
                Return False
            End Try

        End Get
    End Property

    '''<summary>True wenn das Modul als Testversion verwendet werden kann bzw. dass
    ''' noch nicht abgelaufen ist</summary>
    Public ReadOnly Property IstTestVersion(ByVal pintModulNr As Integer) As Boolean Implements ILizenzierung.IstTestVersion
        Get

            Dim lobjModulLizenz As ModulLicense

            _LastError = ""

            Try

                lobjModulLizenz = _LicInfo.ModulLicenseList.FirstOrDefault(Function(ml) ml.Modul.ModulNr = pintModulNr)
                If IsNothing(lobjModulLizenz) Then Return False
                ' True whenever a trial date exists, even an expired one. Use IstModulAktiviert to
                ' check whether the trial is still usable.
                Return lobjModulLizenz.TestVersionAblaufDatum IsNot Nothing

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
                Return False
            End Try

        End Get
    End Property

    '''<summary>Das Ablaufdatum bei Hauptlizenzen mit Anzahl Lizenzen = 0 bzw. das Ablaufdatum bei der
    ''' Ermittlungspahe.
    '''</summary>
    Public ReadOnly Property ErmittlungsPhaseAblaufDatum() As Date Implements ILizenzierung.ErmittlungsPhaseAblaufDatum
        Get

            ' Vorgabewert ist das Datum 30.12.1899
            Dim ldtmReturn As Date = #12/30/1899#

            _LastError = ""

            Try

                ' Um die Ermittlungsphase starten zu können reicht es meistens eine Hauptlizenz der
                ' entweder eine Anzahl Lizenzen = 0 oder ein Ablaufdatum hat.
                ' Daher reicht es aus den erste Ablaufdatum einer dieser Hauptlizenzen zurückzugeben
                ' um eine dieser Hauptlizenzen als Verlängerung für die Ermittlungsphase zu verwenden.
                If _LicInfo.ErmittlungsPhaseAblaufDatum.HasValue Then
                    ldtmReturn = _LicInfo.ErmittlungsPhaseAblaufDatum.Value
                End If

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            ' 30.12.1899 is OLE Automation date 0, the value COM callers see when no date exists.
            Return ldtmReturn

        End Get
    End Property

    '''<summary>Das Datum bis wann die Testversion gültig ist. Wenn für das Modul aktuell 
    ''' kein Testdatum vorliegt ist dieser Wert = 30.12.1899.</summary>
    Public ReadOnly Property TestVersionAblaufDatum(ByVal pintModulNr As Integer) As Date Implements ILizenzierung.TestVersionAblaufDatum
        Get

            Dim lobjModulLizenz As ModulLicense

            ' Vorgabewert wenn kein Testdatum vorliegt.
            Dim lobjReturn As Date = #12/30/1899#

            _LastError = ""

            Try

                lobjModulLizenz = _LicInfo.ModulLicenseList.FirstOrDefault(Function(ml) ml.Modul.ModulNr = pintModulNr)
                ' With no entry for the module, the 1899 default is returned.
                If IsNothing(lobjModulLizenz) Then Return lobjReturn
                If lobjModulLizenz.TestVersionAblaufDatum IsNot Nothing Then
                    lobjReturn = lobjModulLizenz.TestVersionAblaufDatum.Value
                End If

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lobjReturn

        End Get
    End Property

    ''' <summary> Die Bezeichnung des Moduls zur laufenden Nummer pintModulNr.
    ''' </summary>
    Public ReadOnly Property ModulName(ByVal pintModulNr As Integer) As String Implements ILizenzierung.ModulName
        Get

            Dim lobjEnumModul As EnumModul

            Dim lstrReturn As String = ""

            _LastError = ""

            Try

                lobjEnumModul = EnumModul.Unbekannt
                ' Undefined numbers map to Unbekannt, so an unknown module yields that name
                ' instead of an exception.
                If System.Enum.IsDefined(GetType(EnumModul), pintModulNr) Then
                    lobjEnumModul = CType(pintModulNr, EnumModul)
                End If

                lstrReturn = Modul.GetModulName(lobjEnumModul)

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lstrReturn

        End Get
    End Property

    '''<summary>Bei ungebundenen Installationen einer Velvelor-Lizenzierung: Benötigte
    ''' Zusatztexte für das betreffende Modul.
    '''</summary>
    Public ReadOnly Property LizenzText(ByVal pintModulNr As Integer) As String Implements ILizenzierung.LizenzText
        Get

            Dim lobjModulLizenz As ModulLicense
            Dim lstrReturn As String = ""

            _LastError = ""

            Try

                lobjModulLizenz = _LicInfo.ModulLicenseList.FirstOrDefault(Function(ml) ml.Modul.ModulNr = pintModulNr)
                ' A module without an entry yields "".
                If IsNothing(lobjModulLizenz) Then Return lstrReturn

                lstrReturn = lobjModulLizenz.LizenzText

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lstrReturn

        End Get
    End Property

    '''<summary>Liste der Hauptlizenzen an die der Client angebunden ist. Array ist leer
    ''' (enthält keinen Eintrag) wenn der Client an keine Hauptlizenz angebunden ist.
    '''</summary>
    Public ReadOnly Property HauptLizenzen As String() Implements ILizenzierung.HauptLizenzen
        Get

            Dim laryReturn() As String = {}

            _LastError = ""

            Try

                ' Main modules count when they have a licence count or any trial date, expired or
                ' not.
                Dim llstModulLizenzen As List(Of ModulLicense) = _LicInfo.ModulLicenseList _
                    .Where(Function(ml) ml.Modul.IstHauptModul _
                                   And (ml.AnzahlLizenzen > 0 Or ml.TestVersionAblaufDatum IsNot Nothing)) _
                    .OrderBy(Function(l) l.Modul.ModulName) _
                    .ToList()
                Dim llstReturn As New List(Of String)
                ' Each entry has the form "Name" or "Name: LizenzText".
                llstModulLizenzen.ForEach(Sub(ml) llstReturn.Add(ml.Modul.ModulName _
                                & If(Not String.IsNullOrEmpty(ml.LizenzText), ": " & ml.LizenzText, "")))
                laryReturn = llstReturn.ToArray()

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return laryReturn

        End Get
    End Property

    '''<summary>Liste der Unterlizenzen an die der Client angebunden ist. Array ist leer
    ''' (enthält keinen Eintrag) wenn der Client an keine Unterlizenzen angebunden ist.
    '''</summary>
    Public ReadOnly Property UnterLizenzen As String() Implements ILizenzierung.UnterLizenzen
        Get

            Dim laryReturn() As String = {}

            _LastError = ""

            Try

                ' Sub modules count only with a count > 0. Entries that only have a trial date are
                ' left out.
                Dim llstModulLizenzen As List(Of ModulLicense) = _LicInfo.ModulLicenseList _
                    .Where(Function(ml) Not ml.Modul.IstHauptModul And ml.AnzahlLizenzen > 0) _
                    .OrderBy(Function(l) l.Modul.ModulName) _
                    .ToList()
                Dim llstReturn As New List(Of String)
                llstModulLizenzen.ForEach(Sub(ml) llstReturn.Add(ml.Modul.ModulName _
                                & If(Not String.IsNullOrEmpty(ml.LizenzText), ": " & ml.LizenzText, "")))
                laryReturn = llstReturn.ToArray()

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return laryReturn

        End Get
    End Property

    '''<summary>Liste der lizenzen an die der Client angebunden ist (Haupt- und Unterlizenzen). 
    ''' Array ist leer
    ''' (enthält keinen Eintrag) wenn der Client an keine Lizenzen angebunden ist.
    '''</summary>
    Public ReadOnly Property Lizenzen As String() Implements ILizenzierung.Lizenzen
        Get

            Dim laryReturn() As String = {}

            _LastError = ""

            Try

                ' Sorting descending on IstHauptModul puts main modules (True) before sub modules,
                ' then each group is sorted by name.
                Dim llstModulLizenzen As List(Of ModulLicense) = _LicInfo.ModulLicenseList _
                    .Where(Function(ml) ml.AnzahlLizenzen > 0 Or ml.TestVersionAblaufDatum IsNot Nothing) _
                    .OrderByDescending(Function(l) l.Modul.IstHauptModul) _
                    .ThenBy(Function(l) l.Modul.ModulName) _
                    .ToList()
                Dim llstReturn As New List(Of String)
                llstModulLizenzen.ForEach(Sub(ml) llstReturn.Add(ml.Modul.ModulName _
                                & If(Not String.IsNullOrEmpty(ml.LizenzText), ": " & ml.LizenzText, "")))
                laryReturn = llstReturn.ToArray()

            Catch ex As Exception
                _LastError = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return laryReturn

        End Get
    End Property
#End Region

    '''<summary> Sofern ein Fehler auftritt, enthält diese Property die Fehlerbeschreibung.
    ''' Als Kriterium zu Prüfung ob die einzelnen Methoden erfolgreich durchgeführt wurden 
    ''' kann diese Property benutzt werden: wenn eine Fehlermeldung vorliegt wurde der Prozess 
    ''' nicht erfolgreich durchgeführt. Wenn die Fehlermeldung = "" ist wurden die Operationen
    ''' erfolgreich ausgeführt.
    ''' </summary>
    Public ReadOnly Property LastError() As String Implements ILizenzierung.LastError
        Get
            Return _LastError
        End Get
    End Property

End Class
