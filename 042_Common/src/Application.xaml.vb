' Starts the single-instance tray application. On startup it places a main view model behind the
' tray icon, reads settings from the command-line arguments, and builds the document-management
' service, a file-based lock provider and database access. These are handed to AppWorker together
' with AppWorkflow, and only then is the workflow started. The view model's ExitApp event shuts
' the application down, and the Exit handler unhooks that event, disposes the tray icon and ends
' the process.
Imports Common.VB.Classes
Imports Common.VB.Classes.SingleInstanceApplication
Imports Common.VB.Dialogs
Imports Hardcodet.Wpf.TaskbarNotification
Imports Medallion.Threading
Imports Medallion.Threading.FileSystem
Imports System.Windows
Imports Services
Imports ViewModels
Imports Workflow
Imports Dokumentenmanagement.API


Public Class Application
    Inherits SingleInstanceApplicationBaseClass

    Private _SysTrayIcon As TaskbarIcon
    Private _AppWorkflow As AppWorkflow
    Private _AppWorker As AppWorker
    Private _MainVM As MainViewModel

#Region "Windows Form Designer generated code "
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <Global.System.Diagnostics.DebuggerHidden()>
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Any exception during setup is shown in an error dialog, and the remaining steps, including
    ''' starting the workflow, are skipped.
    ''' </summary>
    Private Sub Evt_Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        Try
            'Find and assign the SysTray icon
            _SysTrayIcon = CType(FindResource("SysTrayIcon"), TaskbarIcon)

            _MainVM = New MainViewModel
            _SysTrayIcon.DataContext = _MainVM
            AddHandler _MainVM.ExitApp, AddressOf Evt_MainVM_ExitApp

            Dim settingsProvider = New AppSettingsProvider(e.Args)
            Dim settings = settingsProvider.GetAppSettings()

            _AppWorkflow = New AppWorkflow()

            Dim dokuMan = DokumentenmanagementFactory.Create()
            Dim dokuManService = New DokuManService(dokuMan, "WinArchivDMS OCR-Tool", 0, Environment.MachineName)

            ' Lock files live in a Sperrdateien subfolder of OcrToolServerPath, so processes given
            ' the same server path work with the same lock directory.
            Dim sperrDateiPath = settings.OcrToolServerPath & "\Sperrdateien"
            Dim sperrFileProvider As New FileDistributedSynchronizationProvider(New System.IO.DirectoryInfo(sperrDateiPath))

            Dim dataAccess As New DataAccess With {
                .DBType = DataAccess.EnumDBType.SQL,
                .Server = settings.SqlServer,
                .User = settings.SqlUser,
                .Password = settings.SqlPasswort}

            Dim userDBSettings As New UserDBSettings(dataAccess, "XWinArchivDMSGlobal", "")

            _AppWorker = New AppWorker(_AppWorkflow, _MainVM, settings, dokuManService, sperrFileProvider, userDBSettings)

            ' Start comes last, so the workflow begins only after AppWorker has been constructed
            ' with it and with all services.
            _AppWorkflow.Start()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Evt_Application_StartupNextInstance(sender As Object, e As StartupNextInstanceEventArgs) Handles Me.StartupNextInstance

    End Sub

    Private Sub Evt_MainVM_ExitApp(sender As Object, e As EventArgs)
        'Exit the application
        Shutdown()
    End Sub

    ''' <summary>
    ''' The Environment.Exit(0) at the end ends the process with exit code 0, even if non-background
    ''' threads are still running.
    ''' </summary>
    Private Sub Evt_Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit

        'Cleanup
        RemoveHandler _MainVM.ExitApp, AddressOf Evt_MainVM_ExitApp
        _SysTrayIcon.Dispose()

        'Shutdown
        Environment.Exit(0)

    End Sub

End Class
