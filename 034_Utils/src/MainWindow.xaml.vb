' Hosts a WebView2 browser that shows an online article catalog and turns exported catalog items
' into positions on the view model. On load, the API manager connects and returns the page URL. A
' scripting object is then exposed to that page, and its callbacks either download an export
' directly or start a drag whose drop on the position list or the drop area triggers the same
' download. DownloadDataAsync exports a zip to the temp path, extracts it and reads the X81 file
' into the transmitted-data text box and into the positions. Closing asks whether to keep the
' positions, sets DialogResult accordingly and disconnects the manager.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Common.VB.Classes.ViewStateManager
Imports ViewModels
Imports Callbacks
Imports DataClasses


Partial Public Class MainWindow
    Implements IViewStateManagerClient

    ''' <summary>
    ''' Connects on load, performs exports and disconnects on close; it writes through the same
    ''' logger the window uses.
    ''' </summary>
    Private ReadOnly mAdeApiMan As Utils.AdeApiManager
    Private ReadOnly mLogger As Utils.AdeApiLogger
    ''' <summary>
    ''' Created only when Connect returns a URL, so it stays Nothing when the browser falls back to
    ''' about:blank.
    ''' </summary>
    Private mObjectForScripting As Brineria.Ade.Api.AdeApiCallbackHandlerObjectForScripting

#Region " BINDING-Properties "

    Private ReadOnly Property VM() As MainWindowViewModel
        Get
            ' CType throws if DataContext holds another type, so every member below depends on
            ' DataContext being a MainWindowViewModel.
            Return CType(DataContext, MainWindowViewModel)
        End Get
    End Property
#End Region

#Region "Window Loading & Init"

    Private _VSM As ViewStateManager
    Public ReadOnly Property VSM() As ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' Built lazily on first access because it needs VM.ComputerSettings, which exists only
            ' once DataContext is set.
            If IsNothing(_VSM) Then
                _VSM = New ViewStateManager
                _VSM.ViewStates.Add(New WindowViewState("AusschreibenDe_VSM_MainWindow", VM.ComputerSettings))
                ' Uses the same key string as the window state and adds the name of grdMain to it.
                _VSM.ViewStates.Add(New GridViewState("AusschreibenDe_VSM_MainWindow", NameOf(grdMain), VM.ComputerSettings))
            End If
            Return _VSM
        End Get
    End Property

#End Region

#Region "Events"

    Private Sub Evt_AdeApiCallback_DragStart(sender As Object, e As Brineria.Ade.Api.AdeApiCallbackExportEventArgs)
        Try
            mLogger.InfoMethodName(NameOf(Evt_AdeApiCallback_DragStart))
            mLogger.Info($"Export-Quelle: {e.ExportSource.ToString()}")
            ' The format name "MyDragData" must match the one read in HandleDragOverEvent and
            ' HandleDropEventAsync, or drops are ignored.
            Dim dragData = New DataObject("MyDragData", e.ExportSource)
            ' WPF's DoDragDrop blocks until the drag ends, and it allows only Copy, which is the
            ' effect the drop targets grant.
            DragDrop.DoDragDrop(WebBrowser, dragData, DragDropEffects.Copy)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_AdeApiCallback_LocationChanged(sender As Object, e As Brineria.Ade.Api.AdeApiCallbackLocationEventArgs)
        Try
            mLogger.InfoMethodName(NameOf(Evt_AdeApiCallback_LocationChanged))
            mLogger.Info($"Aktuell angezeigter Bereich: {e.Location.ToString()}")
            ' Only the catalog view carries a catalog name in its URL; other locations leave the
            ' stored setting unchanged.
            If e.Location = Brineria.Ade.Api.AdeLocation.Catalog Then
                Dim strHref = WebBrowser.Source.AbsoluteUri
                mLogger.Info(strHref)
                Dim strKatalog = System.Text.RegularExpressions.Regex.Match(strHref, "/catalog/([^/]*)")?.Groups(1).Value
                mLogger.Info($"Katalog: {strKatalog}")
                If Not String.IsNullOrEmpty(strKatalog) Then
                    'Vorgewählten Katalog merken
                    VM.UserSettings.WriteSetting("AusschreibenDe", "Katalog", strKatalog)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_lstPositionen_PreviewDragOver(sender As Object, e As DragEventArgs) Handles lstPositionen.PreviewDragOver
        Try
            HandleDragOverEvent(e)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' No prompt appears when DialogResult is already True, for example after the view
            ' model closed the dialog with True. Nullable.Equals also covers a DialogResult of
            ' Nothing.
            If VM.Positionen.Count > 0 And Not Nullable.Equals(Of Boolean)(DialogResult, True) Then
                Const strMsg As String = "Möchten Sie die Leistungen übernehmen?"
                Const strCapt As String = "Ausschreiben.de - Frage"
                ' Cancel keeps the window open and skips Disconnect, Yes keeps the positions and
                ' No discards them.
                Select Case MessageBox.Show(strMsg, strCapt, MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
                    Case MessageBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                    Case MessageBoxResult.Yes
                        DialogResult = True
                    Case Else
                        DialogResult = False
                End Select
            End If
            ' Runs on every close that is not cancelled.
            mAdeApiMan.Disconnect()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtDropArea_PreviewDragOver(sender As Object, e As DragEventArgs) Handles txtDropArea.PreviewDragOver
        Try
            HandleDragOverEvent(e)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Evt_VM_CloseDialog(sender As Object, e As CloseDialogEventArgs)
        ' In WPF, setting DialogResult on a window shown with ShowDialog closes it, which raises
        ' the Closing handler above.
        DialogResult = e.DialogResult
    End Sub

    Private Sub Evt_VM_HandleException(sender As Object, e As HandleExceptionEventArgs)
        If Not IsNothing(e.Exception) Then
            CdMsgBox.ShowErr(e.Exception, "", MessageBoxButton.OK)
        End If
    End Sub

    Private Sub Evt_VM_SelectAll(sender As Object, e As SelectAllEventArgs)
        Try
            Dim element = TryCast(FindName(e.ControlName), UIElement)
            If IsNothing(element) Then Throw New Exception($"Das Steuerelement {e.ControlName} wurde nicht gefunden.")
            ' Reflection lets any control with a public SelectAll method serve as the target, e.g.
            ' a TextBox or a ListBox.
            Dim MyMethod = element.GetType().GetMethod("SelectAll")
            If IsNothing(MyMethod) Then Throw New Exception($"Das Steuerelement {e.ControlName} enthält keine Methode SelectAll.")
            MyMethod.Invoke(element, Nothing)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_VM_SetFocus(sender As Object, e As SetFocusEventArgs)
        Try
            Dim control = TryCast(FindName(e.ControlName), UIElement)
            If IsNothing(control) Then Throw New Exception($"Das Steuerelement mit der Bezeichnung {e.ControlName} wurde nicht gefunden.")
            control.Focus()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Evt_VM_ShowMsgBox(sender As Object, e As ShowMsgBoxEventArgs)
        ' The view model reads e.Result after raising the event, so the answer reaches it
        ' synchronously.
        e.Result = MessageBox.Show(e.Text, e.Caption, e.Button, e.Image)
    End Sub

    Private Sub Evt_WebBrowser_CoreWebView2InitializationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2InitializationCompletedEventArgs)
        Try
            ' On failure CoreWebView2 does not exist, so the host object cannot be registered.
            If Not e.IsSuccess Then
                MessageBox.Show($"WebView2 creation failed with exception = {e.InitializationException}")
                Return
            End If
            WebBrowser.CoreWebView2.AddWebResourceRequestedFilter("*", Microsoft.Web.WebView2.Core.CoreWebView2WebResourceContext.Image)
            If Not IsNothing(mObjectForScripting) Then
                ' Page scripts reach the callback object under the name "AdeApi". This can only
                ' happen once CoreWebView2 exists, which is why it runs in this handler.
                WebBrowser.CoreWebView2.AddHostObjectToScript("AdeApi", mObjectForScripting)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' These bridges let the view model request dialogs, focus, selection and error display
            ' without holding a reference to the window.
            AddHandler VM.CloseDialog, AddressOf Evt_VM_CloseDialog
            AddHandler VM.ShowMsgBox, AddressOf Evt_VM_ShowMsgBox
            AddHandler VM.SetFocus, AddressOf Evt_VM_SetFocus
            AddHandler VM.SelectAll, AddressOf Evt_VM_SelectAll
            AddHandler VM.HandleException, AddressOf Evt_VM_HandleException

            ' The catalog remembered by Evt_AdeApiCallback_LocationChanged is passed back into
            ' Connect.
            Dim strCatalog = CStr(VM.UserSettings.ReadSetting("AusschreibenDe", "Katalog", GetType(String)))
            Dim strWebsiteUrl = mAdeApiMan.Connect(Brineria.Ade.Api.AdeCatalogViewMode.SearchArticle, strCatalog, True, True, True)
            If Not String.IsNullOrEmpty(strWebsiteUrl) Then
                mObjectForScripting = New Brineria.Ade.Api.AdeApiCallbackHandlerObjectForScripting(mLogger)
                AddHandler mObjectForScripting.Export, AddressOf Evt_AdeApiCallback_Export
                AddHandler mObjectForScripting.DragStart, AddressOf Evt_AdeApiCallback_DragStart
                AddHandler mObjectForScripting.LocationChanged, AddressOf Evt_AdeApiCallback_LocationChanged

                ' Attached before Source is set below, because setting Source starts the WebView2
                ' initialization that raises this event.
                AddHandler WebBrowser.CoreWebView2InitializationCompleted, AddressOf Evt_WebBrowser_CoreWebView2InitializationCompleted
            Else
                ' No scripting object or initialization handler is set up on this path, so no
                ' catalog callbacks arrive.
                strWebsiteUrl = "about:blank"
            End If

            ' Webseite laden:
            WebBrowser.Source = New Uri(strWebsiteUrl)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' InitializeComponent must run first so txtLoggingOutput exists before the logger is bound to
    ''' it. The logger is created before the manager because the manager receives it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        mLogger = New Utils.AdeApiLogger("00000000-0000-0000-0000-000000000000")
        mLogger.SetOutputTextbox(txtLoggingOutput)
        mAdeApiMan = New Utils.AdeApiManager(mLogger)
    End Sub

    Private Sub HandleDragOverEvent(e As DragEventArgs)
        ' Only data carrying an export source under "MyDragData" is accepted. Marking the preview
        ' event handled keeps later DragOver handling from replacing the Copy effect.
        If TypeOf e.Data.GetData("MyDragData") Is Brineria.Ade.Api.AdeExportSource Then
            e.Effects = DragDropEffects.Copy
            e.Handled = True
        Else
            e.Effects = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' The exception handling is inside this Async Sub because an exception escaping it could not
    ''' be caught by the caller that raised the event.
    ''' </summary>
    Private Async Sub Evt_AdeApiCallback_Export(sender As Object, e As Brineria.Ade.Api.AdeApiCallbackExportEventArgs)
        Try
            mLogger.InfoMethodName(NameOf(Evt_AdeApiCallback_Export))
            mLogger.Info($"Export-Quelle: {e.ExportSource.ToString}")
            Await DownloadDataAsync(e.ExportSource)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Async Sub Evt_lstPositionen_Drop(sender As Object, e As DragEventArgs) Handles lstPositionen.Drop
        Try
            Await HandleDropEventAsync(e)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Async Sub Evt_txtDropArea_Drop(sender As Object, e As DragEventArgs) Handles txtDropArea.Drop
        Try
            Await HandleDropEventAsync(e)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The busy flag covers only the export call. Extraction and parsing follow on the same unique
    ''' GUID name.
    ''' </summary>
    Private Async Function DownloadDataAsync(source As Brineria.Ade.Api.AdeExportSource) As System.Threading.Tasks.Task
        Try
            VM.DownloadLäuft = True
            ' The GUID name keeps each download separate. For TempPath C:\Temp and GUID g, the zip
            ' is C:\Temp\g.zip and it is extracted into C:\Temp\g.
            Dim zipTempFile = $"{VM.AppSettings.TempPath}\{Guid.NewGuid()}.zip"
            Dim options As New Brineria.Ade.Api.AdeExportOptions(Brineria.Ade.Api.AdeExportFormat.Zip) With {.GaebExchangePhase = Brineria.Ade.Api.AdeGaebExchangePhase.X82, .IncludeAttachments = True}
            Dim success = Await mAdeApiMan.ExportAsync(
                source,
                options,
                zipTempFile)
            VM.DownloadLäuft = False
            ' A failed export stops here before any file is touched.
            If Not success Then Exit Function

            ' Ausgabeverzeichnis erstellen
            Dim outputDirectory = $"{VM.AppSettings.TempPath}\{Path.GetFileNameWithoutExtension(zipTempFile)}"
            Directory.CreateDirectory(outputDirectory)

            ' Zip entpacken in Temp-Verzeichnis
            Common.VB.Classes.ZipFileHelper.ExtractToDirectory(zipTempFile, outputDirectory, Common.VB.Classes.ZipFileHelper.Overwrite.Always, "", Nothing, Nothing)
            ' X81-Datei für Transmissiondaten suchen
            Dim x81File = Directory.GetFiles(outputDirectory, "*.X81").FirstOrDefault()
            ' GetFiles searches only the top level of the extracted folder and the first match is
            ' used. With no X81 file, the error is logged and no positions are added.
            If String.IsNullOrEmpty(x81File) Then
                mLogger.Error($"Fehler: Aus Datei {zipTempFile} konnte keine X81-Datei entpackt werden.")
                Exit Function
            End If

            ' Transmissiondaten lesen
            Dim data = File.ReadAllText(x81File)
            ' XML beautify
            txtTransmittedData.Text = System.Xml.Linq.XElement.Parse(data).ToString()

            ' Positionen aus der X81-Datei lesen
            Utils.AdeBrineriaGaebXmlReader.ReadPositionen(x81File).ForEach(Sub(pos) VM.PosHinzu(New AusschreibenPositionViewModel(pos, "P"), -1))

        Catch ex As Exception
            ' Errors from extraction, from XElement.Parse on malformed XML or from reading
            ' positions end up here. The flag is reset and the exception goes to the calling event
            ' handler, which shows it.
            VM.DownloadLäuft = False
            Throw
        End Try
    End Function

    Private Async Function HandleDropEventAsync(e As DragEventArgs) As System.Threading.Tasks.Task
        Dim exportDaten = e.Data.GetData("MyDragData")
        ' A drop without an export source is ignored silently.
        If Not (TypeOf exportDaten Is Brineria.Ade.Api.AdeExportSource) Then Exit Function
        Await DownloadDataAsync(CType(exportDaten, Brineria.Ade.Api.AdeExportSource))
    End Function


End Class
