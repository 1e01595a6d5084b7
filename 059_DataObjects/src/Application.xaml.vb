' Sets up application-wide startup and crash handling for this WPF application. On Startup,
' GetAppSettings fills the shared AppSettings with the server path, the database connection and
' the global settings. If any check fails, the application shuts down before the splash screen
' appears. Otherwise a splash image named in AppSettings is shown. Any unhandled dispatcher
' exception is logged and shown to the user, who decides whether the application keeps running or
' closes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls

Partial Public Class Application

    ''' <summary>
    ''' The logging call sits in its own empty Try, so a failing logger cannot stop the error dialog
    ''' from appearing.
    ''' </summary>
    Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Try
            Logger.WriteEntry(ErrorHelper.GetErrMsg(e.Exception), TraceEventType.Critical)
        Catch
        End Try
        ' OK keeps the application running through the empty branch. Any other result is logged
        ' and then shuts the application down.
        If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) = MessageBoxResult.OK Then
        Else
            Try
                Logger.WriteEntry("Unbehandelte Ausnahme -> Programm wird geschlossen.", TraceEventType.Information)
            Catch
            End Try
            Application.Current.Shutdown()
        End If
        ' Set on both paths, so WPF never treats the exception as fatal by itself; shutting down
        ' happens only through the explicit Shutdown call.
        e.Handled = True
    End Sub

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            ' GetAppSettings has already shown its own message when it returns False, so this only
            ' shuts down without a second dialog.
            If Not GetAppSettings() Then
                Application.Current.Shutdown()
                Exit Sub
            End If

            ' AppSettings.SplashImage is read here, so it must be available once GetAppSettings
            ' has succeeded. It is looked up under the graphics folder.
            Dim SplashScreen = New SplashScreen($"graphics/{AppSettings.SplashImage}")
            SplashScreen.Show(autoClose:=True, topMost:=True)

        Catch ex As Exception
            ' A failure here, such as a missing splash image, is only shown; the application is
            ' not shut down.
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each check depends on the one before: registry path, then calsavex.ini in that folder, then SQL
    ''' Server, then global settings.
    ''' </summary>
    Private Shared Function GetAppSettings() As Boolean
        ' Every failed check shows its own message and returns False. An exception is shown the
        ' same way, so the caller only has to test the result.
        Try
            Dim sBox As String = ""
            Dim sDetails As String = ""
            AppSettings.AppName = "WinPlaner"

            Dim sHive As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor")
            ' Forces exactly one trailing backslash, e.g. "X:\Velvelor\\" becomes "X:\Velvelor\".
            ' Null or empty gives String.Empty, which fails the next check.
            AppSettings.VelvelorPathServer = If(Not String.IsNullOrEmpty(sHive), sHive.TrimEnd("\"c) & "\", String.Empty)

            If String.IsNullOrEmpty(AppSettings.VelvelorPathServer) Then
                sBox = "Fehler beim Überprüfen der Dateipfade."
                ' The {crlf} placeholder lets the message be written as one string literal, with
                ' line breaks inserted afterwards.
                sDetails = "ungültiger Eintrag in der Registrierung.{crlf}Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor.{crlf}Bitte melden Sie dies dem Planwerk-Support.".Replace("{crlf}", vbCrLf)

                CdMsgBox.ShowMsg(sBox, "Fehlermeldung", sBox & vbCrLf & vbCrLf & sDetails, "Details")
                Return False
            End If

            'bei "falschem" VelveLor-Registry-Key könnten irrtümlich(?) andere Dateien gefunden werden.
            'daher wird z.B. nach der Datei "calsavex.ini" geprüft.
            If Not File.Exists(AppSettings.VelvelorPathServer & "calsavex.ini") Then
                sBox = "Fehler beim Überprüfen der Dateipfade."
                sDetails = "Datei: calsavex.ini im Ordner: " & AppSettings.VelvelorPathServer & " nicht gefunden. {crlf}Möglicherweise ist der Eintrag in der Registrierung (Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor) ungültig.{crlf}Bitte melden Sie dies dem Planwerk-Support.".Replace("{crlf}", vbCrLf)

                CdMsgBox.ShowMsg(sBox, "Fehlermeldung", sBox & vbCrLf & vbCrLf & sDetails, "Details")
                Return False
            End If

            ' Sibling folder of the VelveLor path, e.g. "\\srv\Velvelor\" resolves to
            ' "\\srv\WinPlaner\".
            sHive = AppSettings.VelvelorPathServer & "..\WinPlaner\"
            ' GetFullPath resolves the "..\" segment, so the stored WinPlaner path no longer
            ' contains it.
            AppSettings.WinPlanerPathServer = Path.GetFullPath(sHive)

            ' Server, user and password come from the Version section of calsavex.ini with an
            ' empty default. A missing SQLServer key therefore yields an empty Server.
            AppSettings.DataAccess = New DataAccess With {
                .DatabasePath = AppSettings.VelvelorPathServer & "Daten",
                .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", AppSettings.VelvelorPathServer & "calsavex.ini"),
                .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", AppSettings.VelvelorPathServer & "calsavex.ini"),
                .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", AppSettings.VelvelorPathServer & "calsavex.ini")}
            'DBType: wird anhand Server-Eigenschaft gesetzt
            'Server leer:   Acces
            'Server gefüllt: SQL
            AppSettings.DataAccess.DBType = If(String.IsNullOrEmpty(AppSettings.DataAccess.Server), DataAccess.EnumDBType.Access, DataAccess.EnumDBType.SqlServer)

            ' DBType is Access exactly when Server is empty, so this rejects every configuration
            ' without an SQLServer entry; Access is never accepted here.
            If AppSettings.DataAccess.DBType <> DataAccess.EnumDBType.SqlServer Then
                sBox = "Fehler beim Überprüfen der Datenbank-Verbindung."
                sDetails = "Keine SQL-Server-Datenbank-Verbindung erkannt."

                CdMsgBox.ShowMsg(sBox, "Fehlermeldung", sBox & vbCrLf & vbCrLf & sDetails, "Details")
                Return False
            End If

            'Globale WinPlaner-Einstellungen laden
            AppSettings.Einstellungen.Global = PlanData.ProjektData.GetXPlanerGlobalEinstellungen(sDetails)

            ' sDetails is still empty going into the call, because every branch that sets it
            ' returns. A non-empty value afterwards is treated as the load error.
            If Not String.IsNullOrEmpty(sDetails) Then
                sBox = "Fehler beim Laden der globalen WinPlaner-Einstellungen."
                CdMsgBox.ShowMsg(sBox, "Fehlermeldung", sBox & vbCrLf & vbCrLf & sDetails, "Details")
                Return False
            End If

            Return True

        Catch ex As Exception
            ' Returning False here makes Startup shut the application down.
            CdMsgBox.ShowErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each read builds a new AssemblyInfo for the executing assembly. DebuggerHidden keeps the
    ''' debugger from stepping into the getter.
    ''' </summary>
    Friend ReadOnly Property Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
