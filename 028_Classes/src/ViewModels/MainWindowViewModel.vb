' Runs a workstation update and shows its progress to a bound view. VersionPruefenAsync calls
' closing of programs, cleanup of old files, installation and registry checks, copy planning,
' copying and registrations in that order, each on the thread pool through a small Async wrapper.
' Step text goes to the shared Progress object, the current phase to Überschrift, and collected
' error text to Fehlermeldung through SetFehlermeldung. The storage and program-list display
' properties read AppSettings.Instance and are re-announced whenever that object raises
' PropertyChanged.
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports Classes

Namespace ViewModels
Public Class MainWindowViewModel
    Inherits PropertyChangedBase

#Region "Fields"


#End Region 'Fields

#Region "Properties"

    ''' <summary> 
    ''' Gets the Fehlermeldung. 
    ''' </summary>
    Public ReadOnly Property Fehlermeldung As String

    ''' <summary> 
    ''' Gets or sets the IsBusy. 
    ''' </summary>
    Public Shadows Property IsBusy As Boolean
        Set(value As Boolean)
            _IsBusy = value
            OnPropertyChanged(IsBusyPropertyName)
        End Set
        Get
            Return _IsBusy
        End Get
    End Property

    ''' <summary> 
    ''' Gets the Progress. 
    ''' </summary>
    Public ReadOnly Property Progress As New ProgressViewModel()

    ''' <summary>
    ''' Chooses the unit by comparing against one GiB (1,073,741,824 bytes). GetCopyInfo sets 5 ×
    ''' 1024³ = 5,368,709,120 bytes, which gives 5.00, so the result is "5.00 GB". The number format
    ''' follows the current culture.
    ''' </summary>
    Public ReadOnly Property Speicherbedarf As String
        Get
            If AppSettings.Instance.NecessarySpace / (1024 * 1024 * 1024) < 1 Then
                Return String.Format("{0:F2} MB", AppSettings.Instance.NecessarySpace / (1024 * 1024))
            Else
                Return String.Format("{0:F2} GB", AppSettings.Instance.NecessarySpace / (1024 * 1024 * 1024))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the same unit rule as Speicherbedarf. For example, 536,870,912 free bytes is 0.5 GiB,
    ''' which is below 1, so it is divided by 1,048,576 and shows "512.00 MB".
    ''' </summary>
    Public ReadOnly Property VerfügbarerSpeicher As String
        Get
            If AppSettings.Instance.AvailableSpace / (1024 * 1024 * 1024) < 1 Then
                Return String.Format("{0:F2} MB", AppSettings.Instance.AvailableSpace / (1024 * 1024))
            Else
                Return String.Format("{0:F2} GB", AppSettings.Instance.AvailableSpace / (1024 * 1024 * 1024))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Joins the Name of each entry with ", ". An unset list gives an empty string, and so does an
    ''' empty list, because String.Join over no items returns "".
    ''' </summary>
    Public ReadOnly Property ZuKopierendeProgramme As String
        Get
            If IsNothing(AppSettings.Instance.ProgrammeZuKopieren) Then
                Return String.Empty
            Else
                Return String.Join(", ", AppSettings.Instance.ProgrammeZuKopieren.Select(Function(pi) pi.Name))
            End If
        End Get
    End Property

    Public Property Überschrift As String
        Get
            Return _Überschrift
        End Get
        Set(value As String)
            _Überschrift = value
            OnPropertyChanged(ÜberschriftPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Maps the AppSettings property names to the display properties that are derived from them. An
    ''' empty or null PropertyName means that all properties changed, so it refreshes all three.
    ''' </summary>
    Private Sub Evt_AppSettings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            ' Or does not short-circuit, but both operands are plain comparisons, so evaluating
            ' both has no side effect.
            If e.PropertyName = "AvailableSpace" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(VerfügbarerSpeicherPropertyName)
            End If
            If e.PropertyName = "NecessarySpace" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(SpeicherbedarfPropertyName)
            End If
            If e.PropertyName = "ProgrammeZuKopieren" Or String.IsNullOrEmpty(e.PropertyName) Then
                OnPropertyChanged(ZuKopierendeProgrammePropertyName)
            End If
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' Subscribes at construction so that the display properties follow AppSettings changes made
    ''' later, including those made by GetCopyInfo.
    ''' </summary>
    Public Sub New()
        AddEventHandlers()
    End Sub

#End Region 'Constructors

#Region "Methods"

    Private Sub AddEventHandlers()

        ' Removing the handler first means that a repeated call on the same instance leaves
        ' exactly one subscription instead of two, which would raise every notification twice.
        RemoveHandler AppSettings.Instance.PropertyChanged, AddressOf Evt_AppSettings_PropertyChanged
        AddHandler AppSettings.Instance.PropertyChanged, AddressOf Evt_AppSettings_PropertyChanged

    End Sub

    ''' <summary>
    ''' Runs three check-then-act pairs: the system installation, the registry entry update, and the
    ''' registry path correction. An error from a check is shown in a dialog, while an error from
    ''' the action that follows is only logged under "SetupFehlerSource". Each action runs only when
    ''' its check returns True.
    ''' </summary>
    Private Sub ArbeitsplatzInstallieren()
        Dim strErrorMsg As String = ""
        Try
            With AppSettings.Instance

                Me.Progress.ProgressMsg1 = "Prüfe Version der Installer..."
                strErrorMsg = ""
                ' Its result decides whether SysInstallationStarten runs. The helper reports a
                ' failure by writing text into strErrorMsg.
                Dim bolInstall = HelperFunctions.PruefeSysInstallationStarten(.VelvelorPfadNetzRestore, .VelvelorPfadLokal, strErrorMsg)
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    Dim tmpMsg As String = "Fehler beim Prüfen der Installer-Versionen."
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & strErrorMsg, "Details", MsgButton.OK, MsgImage.Error)
                End If
                If bolInstall Then
                    Logging.Logger.WriteEntry("System-Datei-Installation am: " & Now.ToString, TraceEventType.Information)
                    HelperFunctions.SysInstallationStarten(Me.Progress, .VelvelorPfadNetzClients, .VelvelorPfadLokal, .VelvelorPfadNetzRestore, strErrorMsg)
                    If Not String.IsNullOrEmpty(strErrorMsg) Then
                        Logging.Logger.WriteEntry("Fehler: System-Datei-Installation Starten " & strErrorMsg, TraceEventType.Error, "SetupFehlerSource")
                    End If
                End If

                Dim bolReg = HelperFunctions.PruefeRegistryEintraegeAktualisieren(.ProgrammeInstalliert, .ListeAllerRegistryProgrammEintraege, strErrorMsg)
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    Dim tmpMsg As String = "Fehler beim Prüfen der Registry-Einträge."
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & strErrorMsg, "Details", MsgButton.OK, MsgImage.Error)
                End If
                If bolReg Then
                    HelperFunctions.RegistryEintraegeAktualisieren(.ProgrammeInstalliert, .ListeAllerRegistryProgrammEintraege, .VelvelorPfadNetz, .AppPathOfCaller, .RestartedAsAdmin, strErrorMsg)
                    If Not String.IsNullOrEmpty(strErrorMsg) Then
                        Logging.Logger.WriteEntry("Fehler: Registry Aktualisieren " & strErrorMsg, TraceEventType.Error, "SetupFehlerSource")
                    End If
                End If

                Dim bolReg2 = HelperFunctions.PruefeRegistryPfadEintraegeKorrigieren(.ListeAllerRegistryProgrammEintraege, .VelvelorPfadNetz, .DbProvider, .AppPathOfCaller, .RestartedAsAdmin, strErrorMsg)
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    Dim tmpMsg As String = "Fehler beim Prüfen der Pfade in der Registry."
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & strErrorMsg, "Details", MsgButton.OK, MsgImage.Error)
                End If
                If bolReg2 Then
                    HelperFunctions.RegistryPfadEintraegeKorrigieren(.ListeAllerRegistryProgrammEintraege, .VelvelorPfadNetz, .DbProvider, .AppPathOfCaller, .RestartedAsAdmin, strErrorMsg)
                    If Not String.IsNullOrEmpty(strErrorMsg) Then
                        Logging.Logger.WriteEntry("Fehler: Registry Pfad-Korrektur " & strErrorMsg, TraceEventType.Error, "SetupFehlerSource")
                    End If
                End If

            End With
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills AppSettings.ProgrammeZuKopieren, AvailableSpace and NecessarySpace, and returns False
    ''' to stop VersionPruefenAsync. That happens on a helper error, on too little free space, or on
    ''' an exception. Each of these cases shows a dialog, and Progress.CurrentStep advances once
    ''' after each of the first two phases.
    ''' </summary>
    Private Function GetCopyInfo() As Boolean

        Dim strErrorMsg As String = ""
        Try
            With AppSettings.Instance

                Me.Progress.ProgressMsg1 = "Ermittle zu kopierende Programme..."
                strErrorMsg = ""
                ' Assigning this raises AppSettings.PropertyChanged, which through
                ' Evt_AppSettings_PropertyChanged refreshes ZuKopierendeProgramme in the view.
                .ProgrammeZuKopieren = HelperFunctions.ErmittleZuKopierendeProgramme(.VelvelorPfadNetzRestore, .VelvelorPfadLokal, strErrorMsg)
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    Dim tmpMsg As String = "Fehler beim Ermitteln der zu kopierenden Programme."
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & strErrorMsg, "Details", MsgButton.OK, MsgImage.Error)
                    Return False
                End If
                Me.Progress.CurrentStep += 1
                Me.Progress.ProgressMsg1 = "Ermittle Speicherbedarf..."
                .AvailableSpace = DriveHelper.GetAvailableFreeSpace(.VelvelorPfadLokal)
                ' The 1024L literal makes the product Long. It equals 5,368,709,120 bytes, a value
                ' beyond the range of Integer.
                .NecessarySpace = 5 * 1024 * 1024 * 1024L
                If Not String.IsNullOrEmpty(strErrorMsg) Then
                    Dim tmpMsg As String = "Fehler beim Ermitteln des Speicherbedarfs."
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & strErrorMsg, "Details", MsgButton.OK, MsgImage.Error)
                    Return False
                End If
                Me.Progress.CurrentStep += 1
                ' When free space is below the fixed 5 GiB requirement, the run ends here, after a
                ' dialog that names the local path.
                If .AvailableSpace < .NecessarySpace Then
                    DialogService.Instance.ShowMsg("Der Speicherplatz auf " & .VelvelorPfadLokal.ToString & " ist nicht ausreichend" & vbNewLine & " Velvelor kann nicht gestartet werden", "Velvelor starten")
                    Return False
                End If

            End With

            Return True

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' All failures here are written to the log only, and an exception is logged instead of being
    ''' shown. So a cleanup problem never stops the run and never adds to Fehlermeldung.
    ''' </summary>
    Private Sub ProgrammDateienBereinigen()
        Try
            Dim strErrorMsg As String = ""
            Dim lstNotDeleted = HelperFunctions.DeletePrevVelvelorExeFiles(AppSettings.Instance.VelvelorPfadLokal, strErrorMsg)

            If Not String.IsNullOrEmpty(strErrorMsg) Then
                Logging.Logger.WriteEntry("Fehler: Lösche Vorjahresversionen " & strErrorMsg, TraceEventType.Error, "SetupFehlerSource")
            End If

            ' Lists each file that could not be deleted, one per line, at Information level.
            If lstNotDeleted.Count > 0 Then
                Logging.Logger.WriteEntry("Folgende Programme konnten nicht gelöscht werden: " & vbNewLine & String.Join(vbNewLine, lstNotDeleted), TraceEventType.Information, "SetupFehlerSource")
            End If

        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error, "SetupFehlerSource")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the planned programs and then writes version data to the client ini. The ini step
    ''' runs even when some files failed to copy.
    ''' </summary>
    Private Sub ProgrammeKopieren()

        Try

            With AppSettings.Instance

                Dim tmpErrMsg As String = ""
                Dim lstErrors = HelperFunctions.CopyFilesAndFolders(.VelvelorPfadNetzRestore, .VelvelorPfadLokal, .ProgrammeZuKopieren, Me.Progress, tmpErrMsg)
                If Not String.IsNullOrEmpty(tmpErrMsg) Then
                    Dim tmpMsg As String = "Fehler beim Kopieren der Programme."
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & tmpErrMsg, "Details", MsgButton.OK, MsgImage.Error)
                End If

                If lstErrors.Count > 0 Then
                    ' Item1 of each error tuple is the file name. Only the names go into
                    ' Fehlermeldung, while the log entry below also includes Item2, the error
                    ' text.
                    Dim lstFileNames = (From i In lstErrors Select i.Item1).ToList
                    Dim tmpStr = "Folgende Komponenten konnten nicht kopiert werden: " & vbNewLine & String.Join(vbNewLine, lstFileNames)
                    Me.SetFehlermeldung(tmpStr)
                    Logging.Logger.WriteEntry("Folgende Komponenten konnten nicht kopiert werden: " & vbNewLine & String.Join(vbNewLine, From i In lstErrors Select $"Datei: {i.Item1}, Fehler: {i.Item2}"), TraceEventType.Information, "NotCopiedSource")
                End If

                ' The same tmpErrMsg variable is passed again, so any text written here is
                ' appended to Fehlermeldung.
                HelperFunctions.SetVersionToClientIni(.ProgrammeZuKopieren, .VelvelorPfadLokal, .VelvelorPfadNetzClients, Me.Progress, tmpErrMsg)
                If Not String.IsNullOrEmpty(tmpErrMsg) Then
                    Me.SetFehlermeldung(tmpErrMsg)
                End If

            End With

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False when the helper reports an error, when any program is still running, or when
    ''' an exception occurs. All three paths call SetFehlermeldung first, so Fehlermeldung is not
    ''' empty when the run reaches Abschluss.
    ''' </summary>
    Private Function ProgrammeSchliessen() As Boolean
        Try

            With AppSettings.Instance

                Dim lstNotClosed As List(Of String)
                Dim strFehlermeldung As String = ""
                lstNotClosed = HelperFunctions.AlleProgrammeSchliessen(AppSettings.Instance.ListeAllerCodexProgramme, Me.Progress, strFehlermeldung)

                If Not String.IsNullOrEmpty(strFehlermeldung) Then
                    Dim tmpMsg As String = "Fehler beim Schliessen der Programme."
                    SetFehlermeldung(tmpMsg)
                    DialogService.Instance.ShowMsg(tmpMsg, NameOf(Me.Fehlermeldung), tmpMsg & vbNewLine & vbNewLine & strFehlermeldung, "Details", MsgButton.OK, MsgImage.Error)
                    Return False
                End If

                If lstNotClosed.Count > 0 Then
                    Dim tmpStr = "Folgende Programme konnten nicht geschlossen werden: " & vbNewLine & String.Join(vbNewLine, lstNotClosed)
                    SetFehlermeldung(tmpStr)
                    Logging.Logger.WriteEntry(tmpStr, TraceEventType.Information, "NotCopiedSource")
                    Return False
                End If

            End With

            Return True

        Catch ex As Exception
            SetFehlermeldung(ex.Message)
            DialogService.Instance.ShowErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The flag is passed through unchanged to the helper. Errors from the helper are appended to
    ''' Fehlermeldung instead of being shown in a dialog.
    ''' </summary>
    Private Sub RegistrierungenAusfuehren(ByVal pbolSysDateienRegistrieren As Boolean)
        Try
            Dim strErrorMsg = ""

            HelperFunctions.RegistrierungenAusfuehren(pbolSysDateienRegistrieren, Me.Progress, strErrorMsg)
            If Not String.IsNullOrEmpty(strErrorMsg) Then
                Me.SetFehlermeldung(strErrorMsg)
            End If
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the new text after a blank line when a message is already present. For example, "A"
    ''' followed by "B" gives "A", an empty line, and then "B". It raises the change under
    ''' "Fehlermeldung", which is the value of NameOf(Me.Fehlermeldung).
    ''' </summary>
    Private Sub SetFehlermeldung(ByVal pstrFehlermeldung As String)
        Dim strTmp As String = Me.Fehlermeldung
        If Not String.IsNullOrEmpty(strTmp) Then
            strTmp &= vbNewLine & vbNewLine
        End If
        strTmp &= pstrFehlermeldung
        Me._Fehlermeldung = strTmp
        OnPropertyChanged(NameOf(Me.Fehlermeldung))
    End Sub



    ''' <summary>
    ''' Each Async wrapper runs its synchronous step on the thread pool, so awaiting it does not
    ''' block the caller's thread. The Boolean wrappers pass on the step's stop signal.
    ''' </summary>
    Private Async Function ArbeitsplatzInstallierenAsync() As Task
        Await Task.Run(Sub() ArbeitsplatzInstallieren())
    End Function
    Private Async Function GetCopyInfoAsync() As Task(Of Boolean)
        Return Await Task.Run(Function() GetCopyInfo())
    End Function
    Private Async Function ProgrammDateienBereinigenAsync() As Task
        Await Task.Run(Sub() ProgrammDateienBereinigen())
    End Function
    Private Async Function ProgrammeKopierenAsync() As Task
        Await Task.Run(Sub() ProgrammeKopieren())
    End Function
    Private Async Function ProgrammeSchliessenAsync() As Task(Of Boolean)
        Return Await Task.Run(Function() ProgrammeSchliessen())
    End Function
    Private Async Function RegistrierungenAusfuehrenAsync(pbolSysDateienRegistrieren As Boolean) As Task
        Await Task.Run(Sub() RegistrierungenAusfuehren(pbolSysDateienRegistrieren))
    End Function

    ''' <summary>
    ''' Runs the whole sequence. IsBusy is set for its full duration and is cleared in Finally even
    ''' after an exception. A False from closing or from copy planning jumps to Abschluss, which
    ''' skips the remaining steps.
    ''' </summary>
    Public Async Function VersionPruefenAsync() As Task

        Try
            Me.IsBusy = True
            Me.Überschrift = "Codex-Programme werden geschlossen."

            If Not Await Me.ProgrammeSchliessenAsync Then
                GoTo Abschluss
            End If

            Me.Überschrift = "Programmdateien werden bereinigt."
            Await Me.ProgrammDateienBereinigenAsync

            ' This check is evaluated before ArbeitsplatzInstallierenAsync runs, so the flag
            ' passed to the registrations reflects the state from before the installation step.
            Dim bolSysInstall = HelperFunctions.PruefeSysInstallationStarten(AppSettings.Instance.VelvelorPfadNetzRestore, AppSettings.Instance.VelvelorPfadLokal, "")
            Me.Überschrift = "Installationen werden ausgeführt!"
            Await Me.ArbeitsplatzInstallierenAsync

            Me.Überschrift = "Achtung ihre Version wird gerade geprüft!"
            If Not Await Me.GetCopyInfoAsync Then
                GoTo Abschluss
            End If

            ' Copying is skipped when the plan is empty. Registrations still run afterwards.
            If AppSettings.Instance.ProgrammeZuKopieren.Count > 0 Then
                Me.Überschrift = "Kopiervorgang wird ausgeführt."
                Await Me.ProgrammeKopierenAsync
            End If

            Me.Überschrift = "Registrierungen werden ausgeführt."
            Await Me.RegistrierungenAusfuehrenAsync(bolSysInstall)

' Reached both on normal completion and through GoTo. It clears the progress text and counters in
' every case.
Abschluss:
            Me.Überschrift = "Geschafft!"

            Me.Progress.ProgressMsg1 = ""
            Me.Progress.ProgressMsg2 = ""
            Me.Progress.CurrentStep = 0
            Me.Progress.StepsCount = 0

            ' The success text is written only when no error text was collected during the run.
            ' Otherwise Fehlermeldung keeps the collected errors.
            If String.IsNullOrEmpty(Me.Fehlermeldung) Then
                Me.SetFehlermeldung("Die Installation wurde erfolgreich durchgeführt!" & vbNewLine & vbNewLine &
                                    "Sie können dieses Fenster schließen und Velvelor starten." & vbNewLine & vbNewLine &
                                    "Erfolgreiches Arbeiten wünscht Ihnen Ihr Codex Team.")

            End If
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        Finally
            Me.IsBusy = False
        End Try

    End Function

#End Region 'Methods


    ''' <summary>
    ''' These constants must match the property names exactly. OnPropertyChanged passes them as
    ''' strings, and a mismatch would leave the bound view showing a stale value.
    ''' </summary>
    Public Const FehlermeldungPropertyName As String = "Fehlermeldung"

    Public Const IsBusyPropertyName As String = "IsBusy"

    Private _IsBusy As Boolean

    Public Const SpeicherbedarfPropertyName As String = "Speicherbedarf"
    Public Const VerfügbarerSpeicherPropertyName As String = "VerfügbarerSpeicher"
    Public Const ZuKopierendeProgrammePropertyName As String = "ZuKopierendeProgramme"


    Public Const ÜberschriftPropertyName As String = "Überschrift"

    ''' <summary>
    ''' Holds the phase headline that VersionPruefenAsync sets before each step. It is Nothing until
    ''' the first run starts.
    ''' </summary>
    Private _Überschrift As String

End Class
End Namespace
