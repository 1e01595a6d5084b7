' Builds launcher settings from the customer number and application settings, creates an
' NLog-backed logger, and starts a LauncherService kept in a shared field. StartAbgleich is the
' only entry point, and each call replaces the stored launcher with a new one.
Imports Calvario.AbgleichLauncher
Imports NLog.Extensions.Logging

Public Class Abgleich

    Private Shared _AbgleichLauncher As LauncherService
    Public Shared Sub StartAbgleich()

        Dim LauncherSettings As New Calvario.AbgleichLauncher.Contract.LauncherSettings()
        LauncherSettings.CalvarioKundenNr = SynchroData.GetKundeNr()
        LauncherSettings.FirmenNr = 0
        LauncherSettings.SqlServer = AppSettings.DataAccess.Server
        LauncherSettings.SqlUser = AppSettings.DataAccess.User
        LauncherSettings.SqlPassword = AppSettings.DataAccess.Password

        ' A missing path becomes an empty string, and trailing backslashes are trimmed, so
        ' "X:\Data\" becomes "X:\Data".
        LauncherSettings.VelvelorServerPath = If(AppSettings.VelvelorPathServer, "").TrimEnd("\"c)
        LauncherSettings.DokuPath = If(AppSettings.DokuPath, "").TrimEnd("\"c)

        LauncherSettings.ShowConsole = AppSettings.BetaShowAbgleich

        LauncherSettings.PerformDbUpdate = False
        ' Exactly one of the two flags is set, chosen by PerformWebSync.
        LauncherSettings.PerformAbgleich = Not AppSettings.PerformWebSync
        LauncherSettings.PerformWebSync = AppSettings.PerformWebSync

        NLog.GlobalDiagnosticsContext.Set("VelvelorServerPath", LauncherSettings.VelvelorServerPath)

        Dim loggerFactory = Microsoft.Extensions.Logging.LoggerFactory.Create(
            Sub(builder)
                builder.AddNLog()
            End Sub)

        Dim Logger = loggerFactory.CreateLogger("Codex.AbgleichLauncher")

        _AbgleichLauncher = New LauncherService(Logger, LauncherSettings)
        _AbgleichLauncher.Start()
    End Sub


End Class
