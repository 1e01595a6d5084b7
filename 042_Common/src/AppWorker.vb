' AppWorker carries out the steps that the AppWorkflow requests through its events, using the
' document-management service, a distributed lock provider, the settings store and the progress
' view model of the main window. The constructor subscribes one handler per request event, and
' each handler reports its outcome back through the event arguments (Error, PermissionGranted,
' InProgress, Docs) instead of return values. The shared state is _WriteLockHandle: while it is
' held, progress changes and the workflow state are mirrored into a settings section. An instance
' without the lock only reads that section back through DisplayProgress. The handlers catch
' exceptions, log them, and show the message in the progress view model instead of passing them
' on.
Imports System.ComponentModel
Imports System.Reflection
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Medallion.Threading
Imports Workflow

Public Class AppWorker

    ''' <summary>
    ''' Settings section used both for writing (PropertyChanged mirroring and WriteCurrentAppState)
    ''' and for reading (DisplayProgress and the in-progress check). Its keys are ProgressViewModel
    ''' property names plus "WorkflowZustand".
    ''' </summary>
    Private Const SettingsSectionProgress As String = "OcrTool_Progress"

    ''' <summary>
    ''' Set only while this instance holds the distributed lock "OcrToolWritePermission". Disposing
    ''' it releases the lock, and HasWritePermission is derived from whether it is Nothing.
    ''' </summary>
    Private _WriteLockHandle As IDistributedSynchronizationHandle
    Private _AppSettings As AppSettings
    Private _AppWorkFlow As AppWorkflow
    Private _MainVM As ViewModels.MainViewModel
    Private _DokuManService As Services.DokuManService
    Private _LockService As IDistributedLockProvider
    Private _SettingsService As Common.VB.Interfaces.ISettings

    ''' <summary>
    ''' Allgemeine Applikations-Einstellungen
    ''' </summary>
    Private ReadOnly Property AppSettings As AppSettings
        Get
            Return _AppSettings
        End Get
    End Property

    ''' <summary>
    ''' Zugriff auf Zustandsübergänge in der AppWorkflow-Komponente
    ''' </summary>
    Private ReadOnly Property AppWorkFlow As AppWorkflow
        Get
            Return _AppWorkFlow
        End Get
    End Property

    ''' <summary>
    ''' Das ViewModel des MainWindows
    ''' </summary>
    Private ReadOnly Property MainVM As ViewModels.MainViewModel
        Get
            Return _MainVM
        End Get
    End Property

    ''' <summary>
    ''' API-Zugriff auf Dokumenten-Management
    ''' </summary>
    Private ReadOnly Property DokuManService As Services.DokuManService
        Get
            Return _DokuManService
        End Get
    End Property

    ''' <summary>
    ''' Sperr-Dienst zur Koordination mehrerer OCR-Client-Instanzen
    ''' </summary>
    Private ReadOnly Property LockService As IDistributedLockProvider
        Get
            Return _LockService
        End Get
    End Property

    ''' <summary>
    ''' Speichern / laden von Programm-Einstellungen in / aus Konfigurations-Datei odg.
    ''' </summary>
    Private ReadOnly Property SettingsService As Common.VB.Interfaces.ISettings
        Get
            Return _SettingsService
        End Get
    End Property

    ''' <summary>
    ''' Referenz auf das ViewModel des Fenster-Teils zur Anzeige des aktuellen Fortschritts
    ''' </summary>
    Private ReadOnly Property ProgressVM As ProgressViewModel
        Get
            ' Read through MainVM on each access, so MainVM and its ProgressVM must already exist
            ' when the constructor subscribes to PropertyChanged.
            Return MainVM.ProgressVM
        End Get
    End Property

    ''' <summary>
    ''' Gibt an, ob wir als Hauptinstanz schreibenden Zugriff auf den Status haben,
    ''' z.B. um Fortschritt oder Kommandos zu ändern.
    ''' </summary>
    Private ReadOnly Property HasWritePermission As Boolean
        Get
            Return Not IsNothing(_WriteLockHandle)
        End Get
    End Property

    ''' <summary>
    ''' The fields are assigned before the AddHandler calls because ProgressVM and AppWorkFlow read
    ''' them. Two workflow events, search progress and OCR progress, share a single display handler.
    ''' </summary>
    Public Sub New(appWorkFlow As AppWorkflow, mainVM As ViewModels.MainViewModel, appSettings As AppSettings, dokuManService As Services.DokuManService, lockService As IDistributedLockProvider, settingsService As Common.VB.Interfaces.ISettings)
        _AppWorkFlow = appWorkFlow
        _MainVM = mainVM
        _AppSettings = appSettings
        _DokuManService = dokuManService
        _LockService = lockService
        _SettingsService = settingsService

        ' Ereignishandler zuweisen
        AddHandler ProgressVM.PropertyChanged, AddressOf Evt_ProgressVM_PropertyChanged
        AddHandler AppWorkFlow.StateTransitioned, AddressOf Evt_AppWorkflow_StateTransitioned
        AddHandler AppWorkFlow.RequestInitDmsApi, AddressOf Evt_AppWorkflow_RequestInitDmsApi
        AddHandler AppWorkFlow.RequestAquireWritePermission, AddressOf Evt_AppWorkflow_RequestAquireWritePermission
        AddHandler AppWorkFlow.RequestCheckIsOcrInProgress, AddressOf Evt_AppWorkflow_RequestCheckIsOcrInProgress
        AddHandler AppWorkFlow.RequestDisplaySearchProgress, AddressOf Evt_AppWorkflow_RequestDisplayProgress
        AddHandler AppWorkFlow.RequestDisplayOcrProgress, AddressOf Evt_AppWorkflow_RequestDisplayProgress
        AddHandler AppWorkFlow.RequestSearchDocs, AddressOf Evt_AppWorkflow_RequestSearchDocs
        AddHandler AppWorkFlow.RequestPeformOcr, AddressOf Evt_AppWorkflow_RequestPerformOcr
        AddHandler AppWorkFlow.RequestResetWritePermission, AddressOf Evt_AppWorkflow_RequestResetWritePermission
    End Sub 'New

    ''' <summary>
    ''' Aktuellen Bearbeitungszustand in Einstellungs-Datei schreiben
    ''' </summary>
    Private Sub WriteCurrentAppState()
        Try
            If HasWritePermission Then
                ' Only the state name is stored as a string. RequestCheckIsOcrInProgress later
                ' compares it with WfAppState.PerformOcr.ToString().
                SettingsService.WriteSetting(SettingsSectionProgress, "WorkflowZustand", MainVM.WorkflowZustand.ToString())
            End If

        Catch ex As Exception
            ' The exception is swallowed, so a failed save never interrupts the state transition
            ' that triggered it.
            Logging.Logger.WriteEntry("Fehler beim Speichern des aktuellen Programm-Zustands" & vbNewLine & ex.ToString(), TraceEventType.Error)
        End Try
    End Sub ' WriteCurrentAppState

    ''' <summary>
    ''' Bearbeitungs-Fortschritt anzeigen.
    ''' </summary>
    Private Sub DisplayProgress()
        ' Zuletzt geschriebene Fortschritts-Daten übertragen (kann auch in anderem Programm-Lauf geschrieben worden sein.)
        Dim val As Object

        ' Each key is read separately. A missing value (Nothing) leaves the current view-model
        ' value unchanged, so partially written data still shows what exists.
        val = SettingsService.ReadSetting(SettingsSectionProgress, "StepsCount", GetType(Int32))

        If Not IsNothing(val) Then
            ProgressVM.StepsCount = val
        End If

        val = SettingsService.ReadSetting(SettingsSectionProgress, "CurrentStep", GetType(Int32))

        If Not IsNothing(val) Then
            ' Clamped to StepsCount, e.g. StepsCount 10 and a stored CurrentStep of 12 display as
            ' 10. If StepsCount was missing, the clamp uses the value already in the view model.
            ProgressVM.CurrentStep = Math.Min(CInt(val), ProgressVM.StepsCount)
        End If

        val = SettingsService.ReadSetting(SettingsSectionProgress, "ProgressMsg1", GetType(String))

        If Not IsNothing(val) Then
            ProgressVM.ProgressMsg1 = val
        End If

        val = SettingsService.ReadSetting(SettingsSectionProgress, "ProgressMsg2", GetType(String))

        If Not IsNothing(val) Then
            ProgressVM.ProgressMsg2 = val
        End If

    End Sub ' DisplayProgress

#Region "Ereignishandler"

    Private Sub Evt_ProgressVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            ' Wenn diese Instanz Schreib-Zugriff auf die Steuer-Daten der gesamten Anwendung hand hat,
            If HasWritePermission Then
                ' The property is looked up by reflection from the event's name and read from
                ' sender. A PropertyChanged with an empty or Nothing name cannot be resolved and
                ' ends in the Catch, which only logs it.
                Dim value As Object = GetType(ProgressViewModel).GetProperty(e.PropertyName).GetValue(sender)
                SettingsService.WriteSetting(SettingsSectionProgress, e.PropertyName, value)
            End If

        Catch ex As Exception
            Logging.Logger.WriteEntry("Fehler beim Speichern der Fortschrittsanzeige" & vbNewLine & ex.ToString(), TraceEventType.Error)
        End Try
    End Sub ' Evt_ProgressVM_PropertyChanged

    Private Sub Evt_AppWorkflow_StateTransitioned(sender As Object, e As WfAppStateTransitionEventArgs)
        Logging.Logger.WriteEntry($"Zustandsübergang: Auslöser: {e.TriggerName}, vorheriger Zustand: {e.SourceState}, neuer Zustand: {e.DestState}", TraceEventType.Verbose)
        ' The view model is updated first because WriteCurrentAppState persists
        ' MainVM.WorkflowZustand, not the event's value.
        MainVM.WorkflowZustand = e.DestState

        ' Wenn wir die Anwendung im Debug-Modus starten, kann der Zustand nicht angezeigt werden, weil
        ' der Debug-Master nur ausgeführt wird und nicht selbst der Master wird, der den Zustand anzeigt.

        WriteCurrentAppState()
    End Sub ' Evt_AppWorkflow_StateTransitioned

    Private Sub Evt_AppWorkflow_RequestInitDmsApi(sender As Object, e As WfErrorEventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        Try
            ' Clearing the progress goes through PropertyChanged, so while the lock is held the
            ' cleared values are also written to the settings section.
            ProgressVM.Clear()
            ProgressVM.ProgressMsg1 = "Initialisiere WinArchivDMS-Programmierschnittstelle ..."

            ' Connection data comes from AppSettings. A non-success result is reported through the
            ' view model and e.Error, not through an exception.
            Dim serviceResult As Services.DokuManServiceResult = DokuManService.Init(AppSettings.SqlServer, AppSettings.SqlUser, AppSettings.SqlPasswort, "WinArchivDMS OCR-Tool", True)

            If serviceResult.Result <> Common.VB.Interfaces.ResultType.Success Then
                ProgressVM.ProgressMsg1 = serviceResult.Message
                ProgressVM.ProgressMsg2 = serviceResult.Details
                Logging.Logger.WriteEntry(serviceResult.Message & vbNewLine & serviceResult.Details, TraceEventType.Error)
                ' e.Error is True on every failure path. It is set to False only after Init
                ' returned Success.
                e.Error = True
                Return
            End If

            e.Error = False

        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Initialisieren der WinArchivDMS-Programmierschnittstelle"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
            e.Error = True
        End Try
    End Sub ' Evt_AppWorkflow_RequestInitDmsApi

    ''' <summary>
    ''' Any handle still held is disposed first, so a repeated request never leaves an earlier lock
    ''' handle behind. TryAcquireLock returns Nothing when another instance currently holds the same
    ''' lock name.
    ''' </summary>
    Private Sub Evt_AppWorkflow_RequestAquireWritePermission(sender As Object, e As WfPermissionEventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        ' Anfordern einer Exklusiv-Sperre,
        Try
            ' Gebe bei vorhandener Sperre frei,
            If Not IsNothing(_WriteLockHandle) Then
                _WriteLockHandle.Dispose()
                _WriteLockHandle = Nothing
            End If

            ' Einzigartige Sperre anfordern
            _WriteLockHandle = LockService.TryAcquireLock("OcrToolWritePermission")

            ' Granted only if a handle was obtained. The same handle later enables writing
            ' progress and state in the settings section.
            e.PermissionGranted = Not IsNothing(_WriteLockHandle)

        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Anfordern der Schreib-Erlaubnis"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
            e.PermissionGranted = False
            Return
        End Try

    End Sub ' Evt_AppWorkflow_RequestAquireWritePermission

    Private Sub Evt_AppWorkflow_RequestCheckIsOcrInProgress(sender As Object, e As WfInProgressEventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        Try
            Dim val As String = ""
            ' A missing value leaves val empty, which counts as not in progress. A stored
            ' "PerformOcr" state, e.g. from a run that ended during OCR, makes InProgress True.
            Dim currentAppState As Object = SettingsService.ReadSetting(SettingsSectionProgress, "WorkflowZustand", GetType(String))

            If Not IsNothing(currentAppState) Then
                val = currentAppState
            End If

            ' Wenn die vorherige Anwendungs-Instanz während der OCR-Bearbeitung abstürzte,
            ' setze die Daten zurück und suche nach Dokumenten ohne OCR-Text
            e.InProgress = (String.Equals(val, WfAppState.PerformOcr.ToString()))

        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Überprüfen des OCR-Bearbeitungsstatus"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
            ' On a read error the workflow is told that no OCR is in progress.
            e.InProgress = False
            Return
        End Try

    End Sub ' Evt_AppWorkflow_RequestCheckIsOcrInProgress

    ''' <summary>
    ''' Serves both the search and the OCR display requests. It only loads the last persisted values
    ''' into the view model.
    ''' </summary>
    Private Sub Evt_AppWorkflow_RequestDisplayProgress(sender As Object, e As EventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        Try
            DisplayProgress()

        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Anzeigen der Fortschrittsanzeige"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
        End Try
    End Sub

    Private Sub Evt_AppWorkflow_RequestSearchDocs(sender As Object, e As WfDocsEventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        Try
            ProgressVM.Clear()
            ProgressVM.ProgressMsg1 = "Suche nach Dokumenten ohne OCR-Text ..."
            Dim serviceResult As Services.DokuManServiceResult(Of List(Of Dokumentenmanagement.API.Dokument)) = DokuManService.GetPdfDokumenteOhneOcrText(True)

            If serviceResult.Result <> Common.VB.Interfaces.ResultType.Success Then
                ProgressVM.ProgressMsg1 = serviceResult.Message
                ProgressVM.ProgressMsg2 = serviceResult.Details
                Logging.Logger.WriteEntry(serviceResult.Message & vbNewLine & serviceResult.Details, TraceEventType.Error)
                ' Nothing signals failure, in contrast to an empty list, which means success with
                ' no documents found.
                e.Docs = Nothing
                Return
            End If

            Dim docs As List(Of Dokumentenmanagement.API.Dokument) = serviceResult.PayLoad
            ' A missing payload is treated as an empty result, not as an error.
            If docs Is Nothing Then docs = New List(Of Dokumentenmanagement.API.Dokument)

            ' Only the GUIDs are passed on, without duplicates, e.g. A, B, A becomes A, B, so each
            ' document is saved only once in the OCR step.
            Dim guids As List(Of String) = (From d As Dokumentenmanagement.API.Dokument In docs Select d.DokumentGUID).Distinct().ToList()

            e.Docs = guids
        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Suchen nach Dokumenten ohne OCR-Text"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
            e.Docs = Nothing
        End Try
    End Sub ' Evt_AppWorkflow_RequestSearchDocs

    Private Sub Evt_AppWorkflow_RequestPerformOcr(sender As Object, e As WfDocsEventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        Try
            ' With no list, the loop does not run and StepsCount becomes 0.
            Dim docs As List(Of String) = If(e.Docs, New List(Of String))
            ProgressVM.Clear()
            ProgressVM.StepsCount = docs.Count
            ProgressVM.ProgressMsg1 = "Führe OCR-Texterkennung aus ..."

            For Each docGuid As String In docs
                ' The displayed number is CurrentStep + 1, e.g. with 3 documents and CurrentStep 0
                ' after Clear, the first pass shows "Bearbeite Dokument 1 von 3".
                ProgressVM.ProgressMsg2 = "Bearbeite Dokument " & (ProgressVM.CurrentStep + 1).ToString() & " von " & docs.Count.ToString()
                ' The document is processed by saving it again through the service. A failed
                ' result only updates the message and the log.
                Dim serviceResult As Services.DokuManServiceResult = DokuManService.DokumentNeuAbspeichern(docGuid)

                If serviceResult.Result <> Common.VB.Interfaces.ResultType.Success Then
                    ProgressVM.ProgressMsg2 = serviceResult.Message
                    Logging.Logger.WriteEntry(serviceResult.Message & vbNewLine & serviceResult.Details, TraceEventType.Error)
                    ' Fahre trotz Fehler mit nächstem Schritt fort
                End If

                ' Incremented after failures too, so CurrentStep reaches StepsCount. While the
                ' lock is held, each increment is persisted via PropertyChanged so that other
                ' instances can follow the progress.
                ProgressVM.CurrentStep += 1
            Next docGuid

        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Ausführen der OCR-Texterkennung"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
            ' An exception ends the loop, and the remaining documents are not processed in this
            ' pass. The event arguments carry no outcome for this case.
            Return
        End Try
    End Sub ' Evt_AppWorkflow_RequestPerformOcr

    ''' <summary>
    ''' After the release, HasWritePermission is False: progress and state are no longer persisted,
    ''' and another instance's TryAcquireLock can succeed.
    ''' </summary>
    Private Sub Evt_AppWorkflow_RequestResetWritePermission(sender As Object, e As EventArgs)
        Logging.Logger.WriteEntry(MethodBase.GetCurrentMethod().Name, TraceEventType.Verbose)

        ' Sperre aufheben, um andere sperren zu starten
        Try
            If Not IsNothing(_WriteLockHandle) Then
                _WriteLockHandle.Dispose()
                ' The field is cleared so that HasWritePermission stops reporting the released
                ' lock.
                _WriteLockHandle = Nothing
            End If

        Catch ex As Exception
            ProgressVM.ProgressMsg1 = "Fehler beim Zurücksetzen der Schreib-Erlaubnis"
            ProgressVM.ProgressMsg2 = ex.Message
            Logging.Logger.WriteEntry(ProgressVM.ProgressMsg1 & vbNewLine & ex.ToString(), TraceEventType.Error)
            Return
        End Try
    End Sub ' Evt_AppWorkflow_RequestResetWritePermission

#End Region

End Class ' AppWorker
