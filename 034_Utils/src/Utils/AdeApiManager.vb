' Wraps the Ade API client. It connects to a catalog or the start page, disconnects, and exports
' data into a downloaded file, logging through the shared logger. Connect closes any open session
' first. Every failing API result goes through ShowAdeApiResultMessagebox, so its code, text and
' hints are logged before the user sees a message box.
Imports System.Net
Imports System.Windows
Imports Brineria.Ade.Api

Namespace Utils
Public Class AdeApiManager
    Private Const AdeApiUrl = "http://api.ausschreiben.de"
    Private Const AdeApiVersion = "v2"
    Public Const SoftwareIdCodex = "<software-id>"
    Private ReadOnly mAdeApi As AdeApi
    Private ReadOnly mLogger As AdeApiLoggerBase

    Public ReadOnly Property ViewMode As AdeCatalogViewMode
        Get
            Return mAdeApi.ViewMode
        End Get
    End Property

    ''' <summary>
    ''' SoftwareIdCodex is passed as the software id, and the client is created once and kept for
    ''' the manager's lifetime.
    ''' </summary>
    Sub New(logger As AdeApiLoggerBase)
        mLogger = logger
        ' The setting AdeApiUrl of the program's config file points the client at another server.
        mAdeApi = New AdeApi(If(System.Configuration.ConfigurationManager.AppSettings("AdeApiUrl"), AdeApiUrl), SoftwareIdCodex, AdeApiVersion, mLogger)
    End Sub

    Public Function Connect(viewMode As AdeCatalogViewMode, catalogName As String, registerCallbackDragStart As Boolean, registerCallbackExport As Boolean, registerCallbackLocationChanged As Boolean) As String
        mLogger.InfoMethodName("Connect")

        If mAdeApi.IsConnected Then
            mLogger.Info("Trenne aktuelle Verbindung...")
            ' If the old session cannot be closed, an empty string is returned and no new
            ' connection is attempted.
            If Disconnect() = False Then Return String.Empty
        End If

        Dim result As AdeApiResult
        ' An empty or Nothing catalog name opens the start page instead of a catalog.
        If String.IsNullOrEmpty(catalogName) Then
            result = mAdeApi.ConnectStartPage(viewMode, registerCallbackDragStart, registerCallbackExport, registerCallbackLocationChanged)
        Else
            result = mAdeApi.ConnectCatalog(viewMode, catalogName, registerCallbackDragStart, registerCallbackExport, registerCallbackLocationChanged)
        End If

        If result.IsSuccess = True Then
            mLogger.Info("Verbindung hergestellt")
            mLogger.Info("Konfigurierter IE Kompatibilitätsmodus -> (" & WebControlHelper.GetInternetExplorerCompatibilityMode.ToString & ")")
        Else
            ShowAdeApiResultMessagebox(result)
        End If

        ' Returned whether or not the connection succeeded; it is Nothing when the client has no
        ' start-up URI.
        Return mAdeApi.StartUpUri?.AbsoluteUri
    End Function

    Public Function Disconnect() As Boolean
        mLogger.InfoMethodName("Disconnect")
        If mAdeApi.IsConnected Then
            Dim result As AdeApiResult = mAdeApi.Disconnect()

            If result.IsSuccess = False Then
                ShowAdeApiResultMessagebox(result)
            End If

            Return result.IsSuccess
        Else
            ' Being not connected counts as success, so a second Disconnect call also returns
            ' True.
            Return True
        End If

    End Function

    Private Sub ShowAdeApiResultMessagebox(result As AdeApiResult)
        ' Hints that are Nothing become an empty string; for example, hints a and b are logged as
        ' a,b.
        Dim debugHints As String = If(Not result.DebugHints Is Nothing, String.Join(",", result.DebugHints), String.Empty)
        mLogger.ErrorFormat("ErrorCode: {0}, ErrorText: {1}, DebugHints: {2}", result.ErrorCode, result.ErrorText, debugHints)
        MessageBox.Show(result.DisplayMessage, result.DisplayTitle, MessageBoxButton.OK)
    End Sub

    Public Async Function ExportAsync(source As AdeExportSource, options As AdeExportOptions, exportFilePath As String) As Task(Of Boolean)
        ' The export call itself is synchronous; only the download is awaited.
        Dim result As AdeApiResult = mAdeApi.[Export](options, source)

        'Fehler aufgetreten
        If result.IsSuccess = False Then
            ShowAdeApiResultMessagebox(result)
            Return False
        End If

        'Datei downloaden
        Try
            Using webClient = New WebClient()

                ' A failed download is logged in full and shown to the user by its message only,
                ' and the method returns False. WebClient overwrites any existing file at
                ' exportFilePath.
                Await webClient.DownloadFileTaskAsync(result.ResultUri, exportFilePath)
            End Using
        Catch ex As Exception
            mLogger.Error("Fehler beim Download: " & ex.ToString)
            MessageBox.Show("Fehler beim Download: " & ex.Message)
            Return False
        End Try

        mLogger.Info("Export erfolgreich. Datei: " & exportFilePath)
        Return True
    End Function
End Class
End Namespace
