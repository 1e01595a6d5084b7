' Starts the WPF application from command-line arguments. Startup parses Name=Value arguments into
' the shared AppSettings and a new DataAccess, upgrades stored user settings, and then shows
' MainWindow modally with a MainWindowViewModel built on that DataAccess. When the window closes,
' the RecordNr of the view model's KundenBild becomes the process exit code, while any earlier
' failure ends with code 0. GetAppSettings must succeed before the view model is created, because
' the view model takes its DataAccess and Adresse from AppSettings. Unhandled dispatcher
' exceptions are shown to the user, who chooses whether the application keeps running.
Option Explicit On
Option Infer Off
Option Strict On

Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports ViewModels


Public Class Application
    ''' <summary>
    ''' Shows any exception that reached the dispatcher with OK and Cancel buttons. Cancel shuts the
    ''' application down and OK leaves it running. In both cases the exception is marked handled, so
    ''' WPF does not end the process by itself.
    ''' </summary>
    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Dim DlgRslt As MsgResult = Classes.DialogService.Instance.ShowErr(e.Exception, "Unbehandelte Ausnahme", MsgButton.OKCancel)
        If DlgRslt = MsgResult.Cancel Then Me.Shutdown()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Runs the whole session inside this handler. ShowDialog blocks until the main window closes,
    ''' and the Finally block then ends the application with lngImgRecID as the exit code.
    ''' </summary>
    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        ' The exit code stays 0 unless the window ran to completion. For example, a missing
        ' argument leads to Exit Sub, which still passes through Finally and calls Shutdown(0).
        Dim lngImgRecID As Integer = 0
        Try
            ' GetAppSettings has already shown its validation message, so a False result only
            ' needs to stop startup here.
            If Not Me.GetAppSettings(e.Args) Then Exit Sub
            Me.UpgradeMySettings()

            Dim mw As New MainWindow
            ' Must follow GetAppSettings, which creates the DataAccess instance and sets the
            ' Adresse that the view model receives here.
            Dim vm As New ViewModels.MainWindowViewModel(Classes.AppSettings.Instance.DataAccess)
            vm.Adresse = Classes.AppSettings.Instance.Adresse
            mw.DataContext = vm
            mw.ShowDialog()
            ' Read only after ShowDialog returns, so this is the picture record that was current
            ' when the window closed. An exception thrown before this assignment leaves the exit
            ' code at 0.
            lngImgRecID = vm.KundenBild.RecordNr

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        Finally
            Me.Shutdown(lngImgRecID)
        End Try
    End Sub

    ''' <summary>
    ''' Sets invariant culture as the process-wide default thread culture. Doing it in the
    ''' constructor puts it in place before the Startup event runs.
    ''' </summary>
    Public Sub New()
        System.Globalization.CultureInfo.DefaultThreadCurrentCulture = System.Globalization.CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Copies the arguments into a case-insensitive dictionary, then checks the required ones in a
    ''' fixed order and stores them in AppSettings and a new DataAccess. The first failed check
    ''' shows a message and leaves through Exit Try, so the method returns False, and values
    ''' assigned before that point stay in AppSettings. It returns True only when every check
    ''' passes.
    ''' </summary>
    Private Function GetAppSettings(pCmdLineArgs As String()) As Boolean
        Dim blnRet As Boolean = False
        Try
            Dim strValue As String = ""
            Dim intValue As Integer = 0
            Dim dctParam As New System.Collections.Generic.Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For i As Integer = 0 To pCmdLineArgs.Length - 1
                Dim arg As String = pCmdLineArgs(i)
                ' Splits at the first '=' only. 'SQLPassword=a=b' gives the name 'SQLPassword' and
                ' the value 'a=b', and an argument without '=' becomes a name with an empty value.
                Dim findEqual As Integer = arg.IndexOf("=")
                Dim strName As String = If(findEqual < 0, arg, arg.Substring(0, findEqual))
                Dim strWert As String = If(findEqual < 0, "", arg.Substring(findEqual + 1))
                ' Add throws on a repeated name, including one that differs only in case, such as
                ' 'Adresse' and 'adresse'. The Catch below then shows the error and the method
                ' returns False.
                dctParam.Add(strName, strWert)
            Next i
            With Classes.AppSettings.Instance
                .UserSettings = New UserConfigSettings(My.Settings)
                ' Each property is cleared before its lookup, so an absent argument is judged by
                ' the empty default rather than by whatever the shared instance held before.
                .Adresse = ""
                If dctParam.TryGetValue("Adresse", strValue) Then .Adresse = strValue
                If String.IsNullOrEmpty(.Adresse) Then
                    Classes.DialogService.Instance.ShowMsg("Parameter 'Adresse' fehlt.",
                                                   "Parameter-Prüfung",
                                                   MsgButton.OK,
                                                   MsgImage.Error,
                                                   MsgResult.None)
                    Exit Try
                End If

                .BildPfad = ""
                If dctParam.TryGetValue("BildPfad", strValue) Then .BildPfad = strValue
                If String.IsNullOrEmpty(.BildPfad) Then
                    Classes.DialogService.Instance.ShowMsg("Parameter 'BildPfad' fehlt.",
                                                   "Parameter-Prüfung",
                                                   MsgButton.OK,
                                                   MsgImage.Error,
                                                   MsgResult.None)
                    Exit Try
                End If

                .BenutzerNr = 0
                ' BenutzerNr must parse as an integer of at least 1. 'BenutzerNr=0',
                ' 'BenutzerNr=abc' and a missing argument all leave 0 and fail the check.
                If dctParam.TryGetValue("BenutzerNr", strValue) AndAlso Integer.TryParse(strValue, intValue) Then .BenutzerNr = intValue
                If .BenutzerNr < 1 Then
                    Classes.DialogService.Instance.ShowMsg("Parameter 'BenutzerNr' fehlt oder falsches Format. (Bsp. für gültiges Format: BenutzerNr=104)",
                                                   "Parameter-Prüfung",
                                                   MsgButton.OK,
                                                   MsgImage.Error,
                                                   MsgResult.None)
                    Exit Try
                End If

                .KundenNr = ""
                If dctParam.TryGetValue("KundenNr", strValue) Then .KundenNr = strValue
                If String.IsNullOrEmpty(.KundenNr) Then
                    Classes.DialogService.Instance.ShowMsg("Parameter 'KundenNr' fehlt.",
                                                   "Parameter-Prüfung",
                                                   MsgButton.OK,
                                                   MsgImage.Error,
                                                   MsgResult.None)
                    Exit Try
                End If

                .BaustellenNr = 0
                If dctParam.TryGetValue("BaustellenNr", strValue) AndAlso Integer.TryParse(strValue, intValue) Then .BaustellenNr = intValue
                ' BaustellenNr accepts 0, so a missing or unparsable value passes as 0. Only an
                ' explicit negative number such as 'BaustellenNr=-3' is rejected.
                If .BaustellenNr < 0 Then
                    Classes.DialogService.Instance.ShowMsg("Parameter 'BaustellenNr' fehlt oder falsches Format. (Bsp. für gültiges Format: BaustellenNr=0)",
                                                   "Parameter-Prüfung",
                                                   MsgButton.OK,
                                                   MsgImage.Error,
                                                   MsgResult.None)
                    Exit Try
                End If

                ' Without an AdressArt argument the type defaults to Manuell and passes. A given
                ' value is mapped by GetAdressArt and fails only when that mapping yields
                ' Undefined.
                .AdressArt = EnumAdressArt.Manuell
                If dctParam.TryGetValue("AdressArt", strValue) Then .AdressArt = GlobalConsts.GetAdressArt(strValue)
                If .AdressArt = EnumAdressArt.Undefined Then
                    Classes.DialogService.Instance.ShowMsg("Parameter 'AdressArt' fehlt oder falsches Format. (Bsp. für gültiges Format: AdressArt=K)",
                                                   "Parameter-Prüfung",
                                                   MsgButton.OK,
                                                   MsgImage.Error,
                                                   MsgResult.None)
                    Exit Try
                End If

                .DataAccess = New DataAccess
                With .DataAccess
                    .FirmenNr = 0
                    If dctParam.TryGetValue("FirmenNr", strValue) AndAlso Integer.TryParse(strValue, intValue) Then .FirmenNr = intValue
                    ' FirmenNr must be a positive integer. A missing, unparsable, zero or negative
                    ' value stops here.
                    If .FirmenNr <= 0 Then
                        Classes.DialogService.Instance.ShowMsg("Parameter 'FirmenNr' fehlt.",
                                                       "Parameter-Prüfung",
                                                       MsgButton.OK,
                                                       MsgImage.Error,
                                                       MsgResult.None)
                        Exit Try
                    End If

                    .DBType = DataAccess.EnumDBType.Undefined
                    If dctParam.TryGetValue("DBType", strValue) Then
                        ' Lower-casing makes the match case-insensitive, so 'SQL', 'Sql' and 'JET'
                        ' are all accepted. Any other text leaves DBType Undefined, which fails
                        ' the check below.
                        Dim strDBType As String = strValue.ToLower
                        If strDBType = "sql" Then
                            .DBType = DataAccess.EnumDBType.SQL
                        ElseIf strDBType = "jet" Then
                            .DBType = DataAccess.EnumDBType.JET
                        End If
                    End If
                    If .DBType = DataAccess.EnumDBType.Undefined Then
                        Classes.DialogService.Instance.ShowMsg("Parameter 'DBType' fehlt.",
                                                       "Parameter-Prüfung",
                                                       MsgButton.OK,
                                                       MsgImage.Error,
                                                       MsgResult.None)
                        Exit Try
                    End If

                    ' JET needs only VelvelorDataDir. SQL needs server and user, while the password
                    ' may be missing or empty.
                    If .DBType = DataAccess.EnumDBType.JET Then
                        .DatabasePath = ""
                        ' For JET, the database location comes from the VelvelorDataDir argument
                        ' and is stored as DatabasePath.
                        If dctParam.TryGetValue("VelvelorDataDir", strValue) Then .DatabasePath = strValue
                        If String.IsNullOrEmpty(.DatabasePath) Then
                            Classes.DialogService.Instance.ShowMsg("Parameter 'VelvelorDataDir' fehlt.",
                                                           "Parameter-Prüfung",
                                                           MsgButton.OK,
                                                           MsgImage.Error,
                                                           MsgResult.None)
                            Exit Try
                        End If
                    ElseIf .DBType = DataAccess.EnumDBType.SQL Then
                        .Server = ""
                        If dctParam.TryGetValue("SQLServer", strValue) Then .Server = strValue
                        If String.IsNullOrEmpty(.Server) Then
                            Classes.DialogService.Instance.ShowMsg("Parameter 'SQLServer' fehlt.",
                                                           "Parameter-Prüfung",
                                                           MsgButton.OK,
                                                           MsgImage.Error,
                                                           MsgResult.None)
                            Exit Try
                        End If

                        .User = ""
                        If dctParam.TryGetValue("SQLUser", strValue) Then .User = strValue
                        If String.IsNullOrEmpty(.User) Then
                            Classes.DialogService.Instance.ShowMsg("Parameter 'SQLUser' fehlt.",
                                                           "Parameter-Prüfung",
                                                           MsgButton.OK,
                                                           MsgImage.Error,
                                                           MsgResult.None)
                            Exit Try
                        End If

                        .Password = ""
                        If dctParam.TryGetValue("SQLPassword", strValue) Then .Password = strValue
                    End If
                End With
            End With
            ' Reached only when no check left the Try block early.
            blnRet = True

        Catch ex As Exception
            Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Upgrade copies user-setting values stored by an earlier application version into the current
    ''' settings. Clearing UpgradeNewRelease and saving keeps this from repeating on later starts.
    ''' </summary>
    Private Sub UpgradeMySettings()
        With My.Settings
            If .UpgradeNewRelease Then
                .Upgrade()
                .UpgradeNewRelease = False
                .Save()
            End If
        End With
    End Sub

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            ' Builds a new AssemblyInfo for the executing assembly on every read.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
