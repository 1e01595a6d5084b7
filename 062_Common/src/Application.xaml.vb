' Handles application startup and last-chance error handling. GetCommandLineArgs fills AppSettings
' from the arguments first, because GetAppSettings later prefers the SQL values it stored over
' calsavex.ini. GetAppSettings then resolves the server path from the registry, checks for
' calsavex.ini, builds the SQL Server data access object, loads global settings and collects
' colors from My.Settings. The splash screen appears only if all of that succeeds. Unhandled
' dispatcher exceptions are logged, and the user decides whether to continue or close.
Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Windows
Imports CommonPlanBZP.DataObjects
Imports System.IO.File
Imports System.Windows.Media
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Microsoft.Win32

Partial Public Class Application

    ''' <summary>
    ''' Last-chance handler for exceptions on the UI thread; it always marks them handled, so the
    ''' process keeps running unless the user chooses to quit.
    ''' </summary>
    Private Sub Evt_Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException

        ' Logging gets its own Try so that a failing logger cannot stop the message box from
        ' appearing.
        Try
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(e.Exception, False), TraceEventType.Critical, "")
        Catch
            ' Fehler unterdrücken
        End Try
        Dim result As MessageBoxResult = ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel)
        ' OK keeps the application running; Cancel, or any other result, ends it through Shutdown.
        If result <> MessageBoxResult.OK Then
            Try
                Logging.Logger.WriteEntry("Unbehandelte Ausnahme -> Programm wird geschlossen.", TraceEventType.Information, "")
            Catch
                ' Fehler unterdrücken
            End Try
            Shutdown()
        End If
        ' Also set after Shutdown, so WPF never applies its default crash handling to this
        ' exception.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Order matters: the arguments fill the ParaSQL fields before GetAppSettings reads them.
    ''' </summary>
    Private Sub Evt_Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup

        Try

            GetCommandLineArgs(e.Args)

            ' On failure GetAppSettings has already shown its own message, so this only shuts
            ' down; the Return keeps the splash screen from being created.
            If Not GetAppSettings() Then
                Shutdown()
                Return
            End If

            Dim SplashMain As New SplashScreen("graphics/" & AppSettings.SplashImage)
            ' With autoClose and topMost both True, WPF keeps the splash in front and closes it by
            ' itself once the application has loaded.
            SplashMain.Show(True, True)

        Catch ex As Exception
            ' An exception here is reported but does not shut the application down.
            ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when every step passes; each failing check shows its own error and returns
    ''' False, leaving later AppSettings fields unassigned, and any exception is reported and also
    ''' yields False.
    ''' </summary>
    Private Shared Function GetAppSettings() As Boolean
        Try

#Region "Variables"

            Const cErrMsgTitle1 As String = "Fehler beim Überprüfen der Dateipfade."
            Const cErrMsgTitle2 As String = "Fehler beim Überprüfen der Datenbank-Verbindung."
            Const cErrMsgTitle3 As String = "Fehler beim Laden der globalen WinBZP-Einstellungen."

            Dim strErrMessage As String = ""
            Dim strErrDetails As String = ""

#End Region

#Region "Anwendungs-Einstellungen"

            AppSettings.AppName = "WinBZP"

#End Region

#Region "Dateipfade"

            'Server-Verzeichnis aus der Registry lesen
            Dim strParaValue As String = Common.VB.Classes.RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
            ' Normalises the path to exactly one trailing backslash, e.g. "X:\Server\\" becomes
            ' "X:\Server\"; a missing or empty registry value becomes empty and fails the check
            ' below.
            AppSettings.VelvelorPathServer = If(Not String.IsNullOrEmpty(strParaValue), strParaValue.TrimEnd("\"c) & "\", String.Empty)
            If String.IsNullOrEmpty(AppSettings.VelvelorPathServer) Then
                strErrMessage = cErrMsgTitle1
                strErrDetails = "ungültiger Eintrag in der Registrierung." & vbNewLine &
                                "Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor." & vbNewLine &
                                "Bitte melden Sie dies dem Fabrikam-Support."
                ShowMsg(strErrMessage, "Fehlermeldung", strErrMessage & vbNewLine & vbNewLine & strErrDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

            'calsavex.ini checken
            If Not File.Exists(AppSettings.VelvelorPathServer & "calsavex.ini") Then
                strErrMessage = cErrMsgTitle1
                strErrDetails = "Datei: calsavex.ini im Ordner: " & AppSettings.VelvelorPathServer & " nicht gefunden. " & vbNewLine &
                                "Möglicherweise ist der Eintrag in der Registrierung (Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor) ungültig." & vbNewLine &
                                "Bitte melden Sie dies dem Fabrikam-Support."
                ShowMsg(strErrMessage, "Fehlermeldung", strErrMessage & vbNewLine & vbNewLine & strErrDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

            ' The sibling folder is derived from the server path, e.g. "X:\Server\" plus
            ' "..\WinBZP\" resolves through GetFullPath to "X:\WinBZP\".
            strParaValue = AppSettings.VelvelorPathServer & "..\WinBZP\"
            AppSettings.WinBZPPathServer = IO.Path.GetFullPath(strParaValue)

#End Region

#Region "SQL-Einstellungen"

            'SQL-Parameter, die als Paramter an WinBZP übergeben wurden, haben Vorrang gegenüber den SQL-Parametern aus calsavex.ini
            Dim sqlServer = AppSettings.ParaSQLServer
            ' An empty argument such as "SQLServer=" counts as absent and falls back to calsavex.ini.
            ' User and password follow the same rule.
            If String.IsNullOrEmpty(sqlServer) Then
                sqlServer = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLServer", "", AppSettings.VelvelorPathServer & "calsavex.ini")
            End If
            Dim sqlUser = AppSettings.ParaSQLUser
            If String.IsNullOrEmpty(sqlUser) Then
                sqlUser = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLUser", "", AppSettings.VelvelorPathServer & "calsavex.ini")
            End If
            Dim sqlPassword = AppSettings.ParaSQLPasswort
            If String.IsNullOrEmpty(sqlPassword) Then
                sqlPassword = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", AppSettings.VelvelorPathServer & "calsavex.ini")
            End If
            ' DatabasePath is the Daten subfolder of the server path; inside the initializer
            ' .Server reads the property of the object being built, i.e. the merged value assigned
            ' just above.
            AppSettings.DataAccess = New Common.VB.Classes.DataAccess() With {
                .DatabasePath = AppSettings.VelvelorPathServer & "Daten",
                .Server = sqlServer,
                .User = sqlUser,
                .Password = sqlPassword,
                .DBType = If(String.IsNullOrEmpty(.Server), Common.VB.Classes.DataAccess.EnumDBType.MDBReports, Common.VB.Classes.DataAccess.EnumDBType.SQLServer)
            }
            ' An empty server name yields MDBReports, so startup only continues with a server name
            ' from the arguments or from calsavex.ini.
            If AppSettings.DataAccess.DBType <> Common.VB.Classes.DataAccess.EnumDBType.SQLServer Then
                strErrMessage = cErrMsgTitle2
                strErrDetails = "Keine SQL-Server-Datenbank-Verbindung erkannt."
                ShowMsg(strErrMessage, "Fehlermeldung", strErrMessage & vbNewLine & vbNewLine & strErrDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

#End Region

#Region "Globale Einstellungen"

            ' Problems are reported through strErrDetails rather than an exception; the variable
            ' is still empty here because every earlier failure returned, so any text afterwards
            ' counts as failure.
            AppSettings.EinstellungenGlobal = BZPData.ProjektData.GetXBZPGlobalEinstellungen(strErrDetails)
            If Not String.IsNullOrEmpty(strErrDetails) Then
                strErrMessage = cErrMsgTitle3
                ShowMsg(strErrMessage, "Fehlermeldung", strErrMessage & vbNewLine & vbNewLine & strErrDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

#End Region

#Region "Farben"

            ' Builds fourteen entries in a fixed order: Bauphase-1 to Bauphase-10 at indexes 0 to
            ' 9, then Reparatur, Geräte, closed phases and project calendar; SaveConfig holds the
            ' exact My.Settings property name each color came from.
            Dim arrColors As New List(Of DataObjects.Farbe)
            Dim objColor As Color
            For nI As Integer = 1 To 10
                ' Maps the counter to its setting, e.g. nI = 3 reads BauphaseColor3 and yields
                ' Bezeichnung "Bauphase-3" and SaveConfig "BauphaseColor3".
                Select Case nI
                    Case 1
                        objColor = My.Settings.BauphaseColor1
                    Case 2
                        objColor = My.Settings.BauphaseColor2
                    Case 3
                        objColor = My.Settings.BauphaseColor3
                    Case 4
                        objColor = My.Settings.BauphaseColor4
                    Case 5
                        objColor = My.Settings.BauphaseColor5
                    Case 6
                        objColor = My.Settings.BauphaseColor6
                    Case 7
                        objColor = My.Settings.BauphaseColor7
                    Case 8
                        objColor = My.Settings.BauphaseColor8
                    Case 9
                        objColor = My.Settings.BauphaseColor9
                    Case 10
                        objColor = My.Settings.BauphaseColor10
                End Select
                arrColors.Add(New DataObjects.Farbe With {.Bezeichnung = "Bauphase-" & nI.ToString, .SaveConfig = "BauphaseColor" & nI.ToString, .Farbe = objColor})
            Next
            objColor = My.Settings.ReparaturColor
            arrColors.Add(New DataObjects.Farbe With {.Bezeichnung = "Reparatur", .SaveConfig = "ReparaturColor", .Farbe = objColor})
            objColor = My.Settings.GeräteColor
            arrColors.Add(New DataObjects.Farbe With {.Bezeichnung = "Geräte", .SaveConfig = "GeräteColor", .Farbe = objColor})
            objColor = My.Settings.BauphaseAbgeschlossenColor
            arrColors.Add(New DataObjects.Farbe With {.Bezeichnung = "abgeschlossene Bauphasen", .SaveConfig = "BauphaseAbgeschlossenColor", .Farbe = objColor})
            objColor = My.Settings.BauphaseProjektkalenderColor
            arrColors.Add(New DataObjects.Farbe With {.Bezeichnung = "Projektkalender", .SaveConfig = "BauphaseProjektkalenderColor", .Farbe = objColor})

            AppSettings.Farben = arrColors

#End Region

#Region "Auslastungen"

            ' Three Auslastung brushes in setting order 1 to 3; DirectCast throws if a setting
            ' does not hold a Brush, and the Catch then turns that into a False result.
            Dim cols As New List(Of Brush)
            cols.Add(DirectCast(My.Settings.AuslastungColor1, Brush))
            cols.Add(DirectCast(My.Settings.AuslastungColor2, Brush))
            cols.Add(DirectCast(My.Settings.AuslastungColor3, Brush))
            AppSettings.ColorsAuslastung = cols

            ' A stored 0 counts as unset, so the default view shows 2 weeks and the info board 3.
            If My.Settings.VisibleWeeksDefault = 0 Then My.Settings.VisibleWeeksDefault = 2
            If My.Settings.VisibleWeeksInfoboard = 0 Then My.Settings.VisibleWeeksInfoboard = 3

#End Region

            Return True

        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the AutoStart, Infoboard, project and SQL fields of AppSettings from "Key=Value"
    ''' arguments; each field is reset to its default first, so a missing argument never leaves an
    ''' older value behind.
    ''' </summary>
    Private Shared Sub GetCommandLineArgs(ByVal parrCmdLineArgs As String())
        Try

#Region "Variables"

            Dim strValue As String = ""
            Dim nValue As Integer = 0
            Dim bValue As Boolean

#End Region

#Region "Read CommandLineArgs to Hashtable"

            ' Keys compare case-insensitively, so "prjnr=5" and "PrjNr=5" name the same key; a
            ' repeated key makes Add throw, the Catch reports it and all assignments below are
            ' skipped.
            Dim dicArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For i = 0 To parrCmdLineArgs.Length - 1
                Dim strArg = parrCmdLineArgs(i)
                ' Splits at the first "=" only: "PrjNr=12=3" gives key "PrjNr" and value "12=3",
                ' and an argument without "=" becomes a key with an empty value.
                Dim idx As Integer = strArg.IndexOf("=")
                Dim key As String = If(idx < 0, strArg, strArg.Substring(0, idx))
                Dim value As String = If(idx < 0, "", strArg.Substring(idx + 1))
                dicArgs.Add(key, value)
            Next

#End Region

#Region "commandline args nach AppSettings kopieren"

            'hier wird nur der Defaultwert gesetzt
            'das Auswerten der Args findet erst später statt
            'hintergrund: die Args könnten über die Funktion "MitarbeiterAuswahlfenstereintragen" noch geändert werden
            AppSettings.AnzahlMitarbeiterAutoStart = 1
            If dicArgs.TryGetValue("Mitarbeiter", strValue) Then
                ' A non-numeric value such as "Mitarbeiter=abc" keeps the default of 1.
                If Integer.TryParse(strValue, nValue) Then AppSettings.AnzahlMitarbeiterAutoStart = nValue
            End If

            AppSettings.PrjNrAutoStart = String.Empty
            If dicArgs.TryGetValue("PrjNr", strValue) Then AppSettings.PrjNrAutoStart = strValue

            AppSettings.Infoboard = False
            If dicArgs.TryGetValue("Infoboard", strValue) Then
                ' Boolean.TryParse accepts only "True" or "False" in any letter case, so
                ' "Infoboard=1" leaves the board off.
                If Boolean.TryParse(strValue, bValue) Then AppSettings.Infoboard = bValue
            End If

            AppSettings.BauleiterPersNr = String.Empty
            If dicArgs.TryGetValue("BauleiterPersNr", strValue) Then AppSettings.BauleiterPersNr = strValue

            AppSettings.Projektart = String.Empty
            If dicArgs.TryGetValue("Projektart", strValue) Then AppSettings.Projektart = strValue

            ' Reset to empty so GetAppSettings falls back to calsavex.ini when the argument is
            ' missing.
            AppSettings.ParaSQLServer = String.Empty
            If dicArgs.TryGetValue("SQLServer", strValue) Then AppSettings.ParaSQLServer = strValue

            AppSettings.ParaSQLUser = String.Empty
            If dicArgs.TryGetValue("SQLUser", strValue) Then AppSettings.ParaSQLUser = strValue

            AppSettings.ParaSQLPasswort = String.Empty
            If dicArgs.TryGetValue("SQLPasswort", strValue) Then AppSettings.ParaSQLPasswort = strValue

#End Region

        Catch ex As Exception
            ' Startup continues after this report, so GetAppSettings works with whatever fields
            ' were assigned before the failure.
            ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
