' Runs the WPF application's startup. It parses the command-line arguments into AppSettings,
' builds the shared DataAccess from them, checks the licence against that connection, loads the
' companies and then shows Main as a modal dialog. Each step reports its own failures in a message
' box and returns False, which stops Application_Startup and shuts the application down.
' DataAccess is a Shared property set in SetDataAccess and read by LizenzPrüfung and SetMandanten,
' so those two must run after it. Unhandled dispatcher exceptions are logged, and the user chooses
' between continuing and closing.
Imports System.Windows
Imports System.Windows.Threading
Imports Classes.DataClasses
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs

Class Application

    ''' <summary>
    ''' Shared, so it can be reached without an Application instance; it is Nothing until
    ''' SetDataAccess runs.
    ''' </summary>
    Public Shared Property DataAccess As DataAccess

    Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException

        ' Logging is wrapped so that a failing logger cannot throw from inside the handler and
        ' prevent the error dialog.
        Try
            Logger.WriteEntry(ErrorHelper.GetErrMsg(e.Exception, False), TraceEventType.Critical, "")
        Catch ex As Exception
        End Try

        ' OK keeps the application running; any other result, such as Cancel, logs the decision
        ' and shuts down.
        If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) <> MessageBoxResult.OK Then
            Try
                Logger.WriteEntry("Unbehandelte Ausnahme -> ChefInfoSystem wird geschlossen.", TraceEventType.Information, "")
            Catch ex As Exception
            End Try
            Shutdown()
        End If

        ' Marking the exception as handled stops WPF from ending the process itself, so after OK
        ' the application carries on.
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Reads the Shared DataAccess, so SetDataAccess must have run first. Returns True only when
    ''' the licence data loads without error and the ChefInfoSystem module is activated.
    ''' </summary>
    Private Function LizenzPrüfung() As Boolean

        Dim lizenzPfad As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Calvario\Client\WinLizenzierung"
        Dim lizenz As LIC_Check_Interfaces.ILizenzierung = Nothing

        ' When this call succeeds, the code relies on the last argument having been filled with
        ' the licence object, because that object is used right after.
        If Not Lizenzierung.LizenzPruefung(lizenzPfad, DataAccess.DatabasePath, DataAccess.Server, DataAccess.Password, DataAccess.User, EnumModul.VelveLor, lizenz) Then
            Return False
        End If

        lizenz.LizenzenEinlesen()

        ' A non-empty LastError after reading means the licence data could not be loaded; this
        ' path shuts the application down directly as well as returning False.
        If Not String.IsNullOrEmpty(lizenz.LastError) Then
            Dim meldung As String = "Fehler beim Einlesen der Lizenz-Informationen"
            CdMsgBox.ShowMsg(meldung, "Fehlermeldung", meldung & vbCrLf & vbCrLf & lizenz.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
            Current.Shutdown()
            Return False
        ElseIf Not lizenz.IstModulAktiviert(EnumModul.ChefInfoSystem) Then
            MessageBox.Show("ChefInfoSystem ist nicht lizenziert.", "ChefInfoSystem - Lizenzierung", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Order matters: arguments, then DataAccess, then licence, then companies. Each failure
    ''' returns early. The Finally block still runs, so the program ends with exit code -1 after an
    ''' early return or error, and with 0 after Main is closed normally.
    ''' </summary>
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        Dim exitCode As Integer = -1

        Try
            Logger.WriteEntry("Programm-Start", TraceEventType.Verbose, "")

            ' e.Args holds the command-line arguments, expected as Name=Value pairs.
            If Not GetAppSettings(e.Args) Then Return

            SetDataAccess()

            If Not LizenzPrüfung() Then Return

            If Not SetMandanten() Then Return

            ' ShowDialog blocks until Main closes, so exitCode becomes 0 only after the main
            ' window ends without an exception.
            Dim frmMain As New Main
            frmMain.ShowDialog()
            exitCode = 0

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Shutdown(exitCode)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the company list into AppSettings.Firmen through the Shared DataAccess. Any exception
    ''' is shown and reported as False, so startup stops before Main opens.
    ''' </summary>
    Public Shared Function SetMandanten() As Boolean

        Try
            AppSettings.Firmen = Velvelor_Firma.GetFirmen(DataAccess)
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when every required argument is present and valid. Each Exit Try skips
    ''' setting result, so the function returns False and startup stops.
    ''' </summary>
    Private Function GetAppSettings(pCmdLineArgs As String()) As Boolean

        Dim result As Boolean = False

        Try
            Dim value As String
            ' Names are matched ignoring case, so "dbtype=sql" and "DBType=SQL" give the same key.
            Dim args As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            For i As Integer = 0 To pCmdLineArgs.Length - 1
                Dim arg As String = pCmdLineArgs(i)
                ' Splits at the first "=": "SQLPassword=a=b" gives the name "SQLPassword" and the
                ' value "a=b". An argument without "=" gets an empty value.
                Dim pos As Integer = arg.IndexOf("=")
                Dim argName As String = If(pos < 0, arg, arg.Substring(0, pos))
                Dim argValue As String = If(pos < 0, String.Empty, arg.Substring(pos + 1))
                ' Add throws on a repeated name, for example FirmenNr given twice; the Catch then
                ' shows the error and the function returns False.
                args.Add(argName, argValue)
            Next

            ' With no arguments at all, the function returns False without showing any message.
            If args.Count = 0 Then Exit Try

            ' A missing FirmenNr defaults to 1. A value that is present but not an integer leaves
            ' 0, which makes SetDataAccess stop before it sets DBType.
            AppSettings.FirmenNr = 0
            value = String.Empty
            If args.TryGetValue("FirmenNr", value) Then
                Dim nr As Integer = 0
                If Integer.TryParse(value, nr) Then
                    AppSettings.FirmenNr = nr
                End If
            Else
                AppSettings.FirmenNr = 1
            End If

            value = String.Empty
            ' DBType is the one argument that every run requires.
            AppSettings.DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined
            If Not args.TryGetValue("DBType", value) Then
                MessageBox.Show("Parameter 'DBType' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand)
                Exit Try
            End If

            If args.TryGetValue("DBType", value) Then
                ' Only "sql" and "jet" are recognised, in any case. Any other value leaves
                ' Undefined, which the next check rejects.
                Select Case value.ToLower
                    Case "sql"
                        AppSettings.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL
                    Case "jet"
                        AppSettings.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET
                End Select
            Else
                Exit Try
            End If

            If AppSettings.DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined Then
                MessageBox.Show("Parameter 'DBType' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand)
                Exit Try
            End If

            ' Server, user and password are required only for SQL. A value that is present but
            ' empty, such as "SQLUser=", passes here but makes SetDataAccess stop early.
            If AppSettings.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then

                AppSettings.SQLServer = String.Empty
                value = String.Empty
                If args.TryGetValue("SQLServer", value) Then
                    AppSettings.SQLServer = value
                Else
                    MessageBox.Show("Parameter 'SQLServer' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand)
                    Exit Try
                End If

                AppSettings.SQLUser = String.Empty
                value = String.Empty
                If args.TryGetValue("SQLUser", value) Then
                    AppSettings.SQLUser = value
                Else
                    MessageBox.Show("Parameter 'SQLUser' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand)
                    Exit Try
                End If

                AppSettings.SQLPassword = String.Empty
                value = String.Empty
                If args.TryGetValue("SQLPassword", value) Then
                    AppSettings.SQLPassword = value
                Else
                    MessageBox.Show("Parameter 'SQLPassword' fehlt.", "Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Hand)
                    Exit Try
                End If

            End If

            ' ModulSelect defaults to 1 when it is missing or not an integer; any other integer is
            ' taken as given, without a range check.
            AppSettings.ModulSelect = 1
            value = String.Empty
            If args.TryGetValue("ModulSelect", value) Then
                Dim modul As Integer = 0
                If Integer.TryParse(value, modul) Then
                    AppSettings.ModulSelect = modul
                End If
            End If

            ' Boolean.TryParse accepts "True" or "false" in any case; anything else, or no
            ' argument, keeps False.
            AppSettings.DemoModus = False
            If args.TryGetValue("DemoModus", value) Then
                Dim demo As Boolean = False
                If Boolean.TryParse(value, demo) Then
                    AppSettings.DemoModus = demo
                End If
            End If

            result = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Creates a new DataAccess on each call and copies the settings into it in order, stopping
    ''' silently at the first missing value. Later fields then keep whatever defaults DataAccess
    ''' gives them, and no error is reported here.
    ''' </summary>
    Public Shared Sub SetDataAccess()

        DataAccess = New DataAccess

        With DataAccess
            .FirmenNr = AppSettings.FirmenNr
            ' FirmenNr is 0 when its argument was present but not an integer.
            If .FirmenNr = 0 Then Exit Sub

            .DBType = AppSettings.DBType
            If .DBType = Common.VB.Classes.DataAccess.EnumDBType.Undefined Then Exit Sub

            ' For example, "S:\VelveLor" gives "S:\VelveLor\Daten".
            .DatabasePath = AppSettings.VelvelorPathServer & "\Daten"

            ' JET needs only the database path; the server and credential fields are copied for
            ' SQL alone.
            If .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                .Server = AppSettings.SQLServer
                If String.IsNullOrEmpty(.Server) Then Exit Sub

                .User = AppSettings.SQLUser
                If String.IsNullOrEmpty(.User) Then Exit Sub

                .Password = AppSettings.SQLPassword
                If String.IsNullOrEmpty(.Password) Then Exit Sub
            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns a new AssemblyInfo for the running assembly on each read; DebuggerHidden keeps the
    ''' debugger from stepping into it.
    ''' </summary>
    <DebuggerHidden()>
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
