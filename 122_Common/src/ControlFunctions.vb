' Turns command-line arguments into one background action and runs it against the tray window.
' GetCommandLineArgs parses "KEY=value" arguments into AppSettings, so it must run before Start,
' which reads only those settings. Start picks a branch by AppSettings.Aktion, checks that
' branch's required settings in a fixed order and calls one StartAktion* worker. Results go back
' through AppSettings.ApplicationExitCode, through a log entry that most branches write with
' Protokoll.WriteProtokoll, and through the main window's message text and progress bar. Shared
' state is AppSettings, the cached progress bar and the rejected action text.
Imports Calvario.AppLicenseCheck.Contract
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs
Imports Dokumentenmanagement.API
Imports System.IO
Imports Telerik.Windows.Controls
Imports Microsoft.SqlServer.Types
Imports System.Windows
Imports System.Windows.Threading
Imports System.ComponentModel
Imports Common.VB.Data.Entities
Imports System.Web
Imports DataObjects

''' <summary>
''' Every member is Shared and every UI helper casts Application.Current.MainWindow to
''' PhotoAppNotifyIcon, so these methods need that window to be the main window and, apart from the
''' property-changed handler, must run on the UI thread.
''' </summary>
Public Class ControlFunctions

#Region "Private Fields"

    ''' <summary>
    ''' Holds the trimmed, upper-cased value of an AKTION argument that matched no known code. Only
    ''' the Case Else in GetCommandLineArgs sets it, and only the "99" branch of Start reads it for
    ''' its log line.
    ''' </summary>
    Private Shared _AktionInvalid As String = String.Empty
    ''' <summary>
    ''' Lazily filled reference to the main window's status progress bar. Once set, it is kept for
    ''' the life of the process.
    ''' </summary>
    Private Shared _ProgBar As RadProgressBar

#End Region

#Region "Public Properties"

    Private Shared _IsBusy As Boolean

    Public Shared ReadOnly Property IsBusy As Boolean
        Get
            Return _IsBusy
        End Get
    End Property

    Public Shared ReadOnly Property ProgBar As RadProgressBar
        Get
            ' The first access casts MainWindow to PhotoAppNotifyIcon, so calling this before that
            ' window is the main window throws. Later calls return the cached control without
            ' looking at MainWindow again.
            If IsNothing(_ProgBar) Then _ProgBar = CType(Application.Current.MainWindow, PhotoAppNotifyIcon).radprgStatus
            Return _ProgBar
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Mirrors ProgressViewModel changes onto the main window. ProgressPercent drives the progress
    ''' bar, and either message property rebuilds the message text. Other property names are
    ''' ignored.
    ''' </summary>
    Private Shared Sub Evt_ProgressViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        If Not Application.Current.Dispatcher.CheckAccess Then
            ' Dispatcher.Invoke is synchronous, so the raising thread waits until the UI has been
            ' updated. The re-entered call then passes CheckAccess and takes the Else branch.
            Application.Current.Dispatcher.Invoke(New PropertyChangedEventHandler(AddressOf Evt_ProgressViewModel_PropertyChanged), sender, e)
        Else
            Try
                ' The sender must be a ProgressViewModel. Any other sender fails the cast and ends
                ' up in the Catch as an error box.
                Dim obj As ProgressViewModel = CType(sender, ProgressViewModel)

                With CType(Application.Current.MainWindow, PhotoAppNotifyIcon)
                    Select Case e.PropertyName
                        Case "ProgressPercent"
                            .radprgStatus.Value = obj.ProgressPercent
                        Case "ProgressMsg1", "ProgressMsg2"
                            ' Both messages are rebuilt whichever one changed. Example: Msg1
                            ' "Update" and Msg2 "Table A" give "Update: Table A", and with an
                            ' empty Msg2 the text is just "Update".
                            .txbMessage.Text = obj.ProgressMsg1 & If(Not String.IsNullOrEmpty(obj.ProgressMsg2), ": " & obj.ProgressMsg2, "")
                        Case Else
                    End Select
                End With
            Catch ex As Exception
                CdMsgBox.ShowErr(ex)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the cached Lohnarten list has a default entry and at least one entry
    ''' of each of types 2, 3 and 4. The first missing one jumps to the shared return with False.
    ''' StartAktionDownloadZeitwerteAsync depends on a True result here, because afterwards it reads
    ''' .Nummer from Find results for exactly these four conditions.
    ''' </summary>
    Private Shared Function CheckStandardLohnarten() As Boolean

        Dim bolResult As Boolean

        'Standardlohnarten einlesen sofern dies nicht bereits der Fall ist
        If IsNothing(AppSettings.LohnartenStamm) Then
            ' The list is loaded only when nothing is cached yet. A list already set by a caller,
            ' for example the GetDataLohnarten(0) call in the Zeitwerte download, is checked as it
            ' is and not reloaded.
            AppSettings.LohnartenStamm = SynchroData.GetDataLohnarten
        End If

        If IsNothing(AppSettings.LohnartenStamm.Find(Function(fc) fc.IsDefault)) Then bolResult = False : GoTo endOfFunc
        If IsNothing(AppSettings.LohnartenStamm.Find(Function(fc) fc.LohnartTyp = 2)) Then bolResult = False : GoTo endOfFunc       'Pause
        If IsNothing(AppSettings.LohnartenStamm.Find(Function(fc) fc.LohnartTyp = 3)) Then bolResult = False : GoTo endOfFunc       'Schlechtwetter
        If IsNothing(AppSettings.LohnartenStamm.Find(Function(fc) fc.LohnartTyp = 4)) Then bolResult = False : GoTo endOfFunc       'Fahrtzeit

        bolResult = True

endOfFunc:

        Return bolResult

    End Function

    ''' <summary>
    ''' Runs a fetch, save and delete sequence for work-progress records. Each step runs only while
    ''' prefstrErrMsg is still empty, so records are removed from the web server only after they
    ''' were saved locally. The log entry is handed to the fetch call, which can add to it.
    ''' </summary>
    Private Shared Sub DownloadArbeitsfortschritte(ByRef prefstrProtokollEintrag As String, ByRef prefstrErrMsg As String)

        ' The caller reuses one error variable across many steps. Clearing it here keeps an old
        ' message from being read as a failure of this download.
        prefstrErrMsg = ""

        Try

            ' Any text this call puts into prefstrErrMsg stops the sequence before anything is
            ' saved or deleted.
            Dim lstObj As List(Of Arbeitsfortschritt) = SynchroData.GetDataArbeitsfortschritteWebServer(prefstrProtokollEintrag, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then GoTo endOfFunc

            'Arbeitsfortschritte speichern
            SynchroData.SetDataArbeitsfortschritte(lstObj, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then GoTo endOfFunc

            'erfolgreich übertragenen Arbeitsfortschritte auf dem Webserver löschen
            SynchroData.DeleteArbeitsfortschritteWebServer(prefstrErrMsg)

            If Not String.IsNullOrEmpty(prefstrErrMsg) Then GoTo endOfFunc

        Catch ex As Exception
            ' Exceptions are turned into the same error-message contract as the step failures, so
            ' callers only need to test prefstrErrMsg. The full detail goes to the logger.
            prefstrErrMsg = ex.Message
            Logger.WriteEntry("Arbeitsfortschritte-Download: " & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error)
        End Try

endOfFunc:

    End Sub

    ''' <summary>
    ''' Fetches the bytes for one BildID and writes them to pstrFilePath. Images are re-encoded as
    ''' JPEG through ImageMagick. Voice notes, and images whose conversion fails, are written
    ''' unchanged. An empty payload only logs a warning, writes no file and leaves prefstrErrMsg
    ''' empty, so the caller sees no error.
    ''' </summary>
    Private Shared Sub DownloadImage(pstrFilePath As String,
                                     pstrBildID As String,
                                     pbolSprachnotiz As Boolean,
                                     ByRef prefstrErrMsg As String)

        ' Cleared first because callers pass one shared error variable for every row they process.
        prefstrErrMsg = ""

        Try

            Dim biData() As Byte = SynchroData.GetDataBilderImage(pstrBildID, pbolSprachnotiz, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then GoTo endOfFunc

            ' A Nothing array with no error message would throw inside Count and be reported
            ' through the outer Catch as a failed download.
            If biData.Count > 0 Then

                ' In der Instanz PhoAppNet liegt derzeit ausschließlich der Download des Projektbildes vor!
                ' --> keine Konvertierung - d.h. Speichern als NET-File
                Dim blnConverted As Boolean = False
                ' Voice notes skip conversion completely and go straight to the raw write below.
                If Not pbolSprachnotiz Then

                    Try

                        'Bild einlesen
                        Using img = New ImageMagick.MagickImage(biData)
                            ' Bild als JPG speichern
                            img.Format = ImageMagick.MagickFormat.Jpg
                            ' Setting Format to Jpg makes Write encode JPEG whatever the source
                            ' format was. The file extension comes from the caller's path.
                            img.Write(pstrFilePath)
                        End Using

                        blnConverted = True

                    Catch ex As Exception
                        ' A failed conversion is only a warning. blnConverted stays False, so the
                        ' original bytes are still written under the same file name.
                        Logger.WriteEntry("Bild-Download / Bild-Konvertierung: " & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
                    End Try
                End If

                ' Ohne Konvertierung: als NET-File speichern
                If Not blnConverted Then
                    Using ms As New MemoryStream(biData)
                        ' The fallback write for voice notes and unconverted images stores the
                        ' payload byte for byte.
                        StreamHelper.WriteStreamToFile(ms, pstrFilePath)
                    End Using
                End If
            Else
                Logger.WriteEntry(If(pbolSprachnotiz, "Sprachnotiz", "Bild") & "-Download: Anzahl der Datenbytes = 0", TraceEventType.Warning)
            End If

        Catch ex As Exception
            prefstrErrMsg = ex.Message
            Logger.WriteEntry(If(pbolSprachnotiz, "Sprachnotiz", "Bild") & "-Download: " & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error)
        End Try

endOfFunc:

    End Sub

    ''' <summary>
    ''' Reads the process arguments into AppSettings. Each argument is trimmed and upper-cased as a
    ''' whole before matching, so keys are case-insensitive and most values also arrive upper-cased.
    ''' Arguments with no known key, including the executable path that GetCommandLineArgs returns
    ''' first, fall into Case Else. A key that is repeated keeps its last value.
    ''' </summary>
    Public Shared Sub GetCommandLineArgs()

        Try
            'CommandLine einlesen
            Dim args() As String = Environment.GetCommandLineArgs

            'Überprüfen ob die Übrgabe des Action-Parameters "vergessen" wurde
            If IsNothing(args.FirstOrDefault(Function(p) p.ToUpper.StartsWith("AKTION="))) Then
                AppSettings.Aktion = "0"
                GoTo endOfSub
            End If

            For Each strArg As String In args
                ' Upper-casing the whole argument also changes its value. For example
                ' "xml=C:\Temp\a.xml" is stored as "C:\TEMP\A.XML", and BEZEICHNUNG and PRJNR
                ' values are upper-cased in the same way.
                strArg = strArg.Trim.ToUpper
                Select Case True
                    Case strArg.Trim.ToUpper.StartsWith("AKTION=")
                        ' The value is everything after the first "=", trimmed. For example
                        ' "XML=a=b" yields "A=B", and "AKTION=4" yields "4".
                        strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim
                        Select Case strArg.Trim.ToUpper
                            ' Only the codes listed here are accepted. Start additionally handles
                            ' "0" and "99", which only the parser itself assigns, and several
                            ' other codes that this parser never assigns.
                            Case "21" : AppSettings.Aktion = "21"   'Update ausführen
                            Case "2" : AppSettings.Aktion = "2"     'Projekte hochladen
                            Case "4" : AppSettings.Aktion = "4"     'Projektbilder downloaden
                            Case "6" : AppSettings.Aktion = "6"     'Registrierungsschlüssel zurücksetzen
                            Case "72" : AppSettings.Aktion = "72"   'Lohnarten hochladen
                            Case "9" : AppSettings.Aktion = "9"     'Dokumente hochladen
                            Case "10" : AppSettings.Aktion = "10"   'Standard-Lohnarten festlegen
                            Case "12" : AppSettings.Aktion = "12"   'Gerätetabelle downloaden
                            Case "14" : AppSettings.Aktion = "14"   'Dokumente downloaden
                            Case "15" : AppSettings.Aktion = "15"   'Kataloge downloaden
                            Case "16" : AppSettings.Aktion = "16"   'DachProjekte downloaden
                            Case "18" : AppSettings.Aktion = "18"   'Projektstatus setzen
                            Case "17" : AppSettings.Aktion = "17"   'DachProjekt downloaden
                            Case "20" : AppSettings.Aktion = "20"   'AdresseGPS
                            ' Both sides are upper-case, so "aktion=performupdate" matches. The
                            ' stored value is the mixed-case "PerformUpdate", which is what Start
                            ' compares against.
                            Case "PerformUpdate".ToUpper : AppSettings.Aktion = "PerformUpdate"   'Update-Aktion ausführen
                            ' An unknown code is kept for the log and mapped to "99". For example
                            ' "AKTION=3" sets Aktion "99" and _AktionInvalid "3".
                            Case Else : _AktionInvalid = strArg : AppSettings.Aktion = "99"     'ungültiger Parameter
                        End Select

                    Case strArg.Trim.ToUpper.StartsWith("KUNDENR=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.KundeNr = strArg
                    Case strArg.Trim.ToUpper.StartsWith("XML=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.XML = strArg
                    Case strArg.Trim.ToUpper.StartsWith("DACHAPPXML=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.DachAppXML = strArg

                    Case strArg.Trim.ToUpper.StartsWith("REGKEYCODE=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.RegKeyCodeFromCmdLine = strArg
                    ' Only the exact value TRUE sets this flag, and the same rule applies to
                    ' ISMASTERPRJ and ISMASTERDOKU. Any other value, such as "1" or "FALSE",
                    ' leaves the setting unchanged instead of setting False.
                    Case strArg.Trim.ToUpper.StartsWith("SHOWRETURNVALUE=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : If strArg.ToUpper = "TRUE" Then AppSettings.ShowReturnValue = True
                    Case strArg.Trim.ToUpper.StartsWith("ISMASTERPRJ=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : If strArg.ToUpper = "TRUE" Then AppSettings.IsMasterPrj = True
                    Case strArg.Trim.ToUpper.StartsWith("ISMASTERDOKU=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : If strArg.ToUpper = "TRUE" Then AppSettings.IsMasterDoku = True

                    Case strArg.Trim.ToUpper.StartsWith("PRJNR=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.PrjNr = strArg
                    Case strArg.Trim.ToUpper.StartsWith("BEZEICHNUNG=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.Bezeichnung = strArg
                    Case strArg.Trim.ToUpper.StartsWith("UPLOADFILE=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.UploadFile = strArg
                    ' AppCode and DachAppStatus are explicitly upper-cased, although the whole
                    ' argument already is.
                    Case strArg.Trim.ToUpper.StartsWith("APPCODE=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.AppCode = strArg.ToUpper
                    Case strArg.Trim.ToUpper.StartsWith("DACHAPPSTATUS=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.DachAppStatus = strArg.ToUpper
                    ' DeviceList is the only value forced to lower case. Because strArg was
                    ' upper-cased first, the stored text is entirely lower case.
                    Case strArg.Trim.ToUpper.StartsWith("DEVICELIST=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : AppSettings.DeviceList = strArg.ToLower

                    ' Integer.TryParse guards the numeric keys. A non-numeric value such as
                    ' "DOKUTYP=abc" leaves the previous setting unchanged. Each Case has its own
                    ' block scope, which is why intNumber can be declared on every one of these
                    ' lines.
                    Case strArg.Trim.ToUpper.StartsWith("DOKUTYP=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : Dim intNumber As Integer = 0 : If Integer.TryParse(strArg, intNumber) Then AppSettings.DokuTyp = intNumber
                    ' Start treats a FirmenNr of 0 as missing, so "FIRMENNR=0" is rejected later
                    ' like an absent argument.
                    Case strArg.Trim.ToUpper.StartsWith("FIRMENNR=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : Dim intNumber As Integer = 0 : If Integer.TryParse(strArg, intNumber) Then AppSettings.FirmenNrFromCmdLine = intNumber
                    Case strArg.Trim.ToUpper.StartsWith("BENUTZERNR=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : Dim intNumber As Integer = 0 : If Integer.TryParse(strArg, intNumber) Then AppSettings.BenutzerNr = intNumber
                    ' The list is split on ";". For example "UPDATENR=1.2;1.3" gives
                    ' {"1.2","1.3"}, and an empty value gives an empty list, which Start rejects
                    ' as a missing UpdateNr. A trailing ";" adds an empty entry that
                    ' StartAktionPerformUpdate maps to a property name it does not find, so that
                    ' entry is skipped.
                    Case strArg.Trim.ToUpper.StartsWith("UPDATENR=") : strArg = strArg.Trim.Substring(strArg.IndexOf("=") + 1).Trim : If strArg = String.Empty Then AppSettings.UpdateNrListe = New List(Of String) Else AppSettings.UpdateNrListe = strArg.Split(";").ToList
                    Case Else
                End Select
            Next

endOfSub:

        Catch ex As Exception
            ' A parse exception only shows a message. Settings assigned before the failure stay as
            ' they are.
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Both paths go through Path.GetFullPath, so ".." segments are resolved before the prefix
    ''' test. The trailing separator keeps "C:\T\A" from matching "C:\T\AB\x". Example: folder
    ''' "C:\T\" with "C:\T\..\x.pdf" resolves to "C:\x.pdf" and returns False. Paths that
    ''' GetFullPath rejects also return False.
    ''' </summary>
    Private Shared Function IsPathInsideFolder(pstrFolder As String, pstrPath As String) As Boolean

        Try
            Dim strBase As String = Path.GetFullPath(pstrFolder)
            If Not strBase.EndsWith(Path.DirectorySeparatorChar) Then strBase &= Path.DirectorySeparatorChar
            Return Path.GetFullPath(pstrPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Matches the exact runtime type only, so a subclass window is not found. The first open match
    ''' is returned, and Nothing if there is none.
    ''' </summary>
    Private Shared Function GetWindowByType(ByVal pType As Type) As Window

        For Each w As Window In My.Application.Windows
            If w.GetType = pType Then
                Return w
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Called through ProgBar.Dispatcher.Invoke at Background priority from the download loops, one
    ''' step per row. It does not check Maximum.
    ''' </summary>
    Public Shared Sub IncrementProgressbar()

        ProgBar.Value += 1

    End Sub

    ''' <summary>
    ''' True disables the menu and all three sync buttons. False re-enables the photo and document
    ''' sync buttons only when their license flags in AppSettings are set.
    ''' </summary>
    Public Shared Sub LockControls(ByVal pbolLockControls As Boolean)

        With CType(Application.Current.MainWindow, PhotoAppNotifyIcon)

            .radmnuMain.IsEnabled = Not pbolLockControls
            .radbtnSynchroPhotos.IsEnabled = Not pbolLockControls And AppSettings.AltePhotoAppLizenziert
            .radbtnSynchroZeitwerte.IsEnabled = Not pbolLockControls
            .radbtnSynchroDokumente.IsEnabled = Not pbolLockControls And AppSettings.AlteDokuAppLizenziert

        End With

    End Sub

    Private Shared Sub RefreshInfoText()

        ' Forces a layout pass on the message text. SetInfoText queues this at Background
        ' priority.
        CType(Application.Current.MainWindow, PhotoAppNotifyIcon).txbMessage.UpdateLayout()

    End Sub

    ''' <summary>
    ''' Shows the firm name for pintFirmenNr in the main window. A load error shows a detailed
    ''' message box and leaves the current text unchanged. If no firm is returned and there is no
    ''' error, the text is cleared.
    ''' </summary>
    Public Shared Sub SetFirma(pintFirmenNr As Integer)

        Try

            Dim strErrMsg As String = ""

            Dim objFirma As VelvelorFirma = SynchroData.GetDataFirma(pintFirmenNr, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim strMsgTitle As String = "Fehler beim Laden der Firmen-Daten."
                CdMsgBox.ShowMsg(strMsgTitle, "Fehlermeldung", strMsgTitle & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                GoTo endOfFunc
            End If

            CType(Application.Current.MainWindow, PhotoAppNotifyIcon).txbFirma.Text = If(Not IsNothing(objFirma), objFirma.Firmenname, "")

endOfFunc:

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the message text and then waits on a Background-priority dispatcher call. WPF runs
    ''' Background below Render, so the synchronous Invoke returns only after pending render work
    ''' has been processed. This lets the new message show up even though the long-running work that
    ''' follows keeps the UI thread busy.
    ''' </summary>
    Public Shared Sub SetInfoText(pstrInfotext As String)

        Try

            With CType(Application.Current.MainWindow, PhotoAppNotifyIcon).txbMessage
                .Text = pstrInfotext

                ' CrossAppDomainDelegate is used here only because it is a parameterless Sub
                ' delegate type that fits RefreshInfoText.
                Dim va As New CrossAppDomainDelegate(AddressOf RefreshInfoText)
                .Dispatcher.Invoke(va, DispatcherPriority.Background)
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Public Shared Sub SetMenuItems()

        Try

            With CType(Application.Current.MainWindow, PhotoAppNotifyIcon)
                ' Both menu items are visible only for the user whose Nummer is 999, and collapsed
                ' for everyone else. A missing Benutzer throws and is shown by the Catch.
                .radmnuitmSupervisorEinstellungen.Visibility = If(AppSettings.Benutzer.Nummer = 999, Visibility.Visible, Visibility.Collapsed)
                .radmnuitmFirmenLogo.Visibility = If(AppSettings.Benutzer.Nummer = 999, Visibility.Visible, Visibility.Collapsed)
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Public Shared Sub SetStatusProgessBar(pbolVisible As Boolean)

        Try

            ' Shows or collapses the whole status panel that holds the progress bar. Download
            ' workers call it with True before their loop and with False afterwards.
            CType(Application.Current.MainWindow, PhotoAppNotifyIcon).stpStatus.Visibility = If(pbolVisible, Visibility.Visible, Visibility.Collapsed)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the pending database updates (Updater, behind its licence check) and shows the error they report.
    ''' </summary>
    Public Shared Async Function PerformUpdatesAsync() As Task
        Try
            ' Async methods cannot take ByRef parameters, so the updater reports its error through
            ' this Ref(Of String) holder.
            Dim refErrMsg As New Ref(Of String)("")
            Await New Updater(AppSettings.DataAccess, New ProgressViewModel).PerformUpdatesAsync(refErrMsg)
            ' A non-empty message is wrapped in an Exception only so it can be shown through the
            ' same error box as real exceptions.
            If Not String.IsNullOrEmpty(refErrMsg.Value) Then CdMsgBox.ShowErr(New Exception(refErrMsg.Value))
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Function

    ''' <summary>Ausführen der per Kommandozeile übergebenen Aktion.</summary>
    Public Shared Async Function Start() As Task

        ' The separator line and the date text form the header of every log entry that Start
        ' writes. strDatum uses the dd.MM.yy date format followed by the HH:mm time in brackets.
        Dim strTrennlinie As String = "============================================================================================================================================"
        Dim strDatum As String = Date.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)"

        Try

            ' Select Case True runs the first branch whose condition holds. Inside a branch, the
            ' checks stop at the first missing setting, so only that one is reported. For example
            ' Aktion "4" with an empty RegKeyCode and FirmenNr 0 reports only the RegKeyCode
            ' problem. Branches "10", "12", "20" and "21" write no log entry.
            Select Case True

                Case AppSettings.Aktion = "0"
                    SetInfoText("Fehlender Parameter: Aktion")
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterAktionNotExist

                ' Action "21" calls no worker here. It only validates FirmenNr and BenutzerNr and
                ' sets the success exit code.
                Case AppSettings.Aktion = "21"
                    If AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    ElseIf AppSettings.BenutzerNr = 0 Then
                        SetInfoText("Fehlender Parameter: BenutzerNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterBenutzerNrNotExist
                    Else
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.StartPhotoAppNotifiyIconSuccess
                    End If

                Case AppSettings.Aktion = "99"
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.InvalidAction
                    ' Builds its header inline, with the same date text as strDatum, and adds the
                    ' rejected AKTION value kept by GetCommandLineArgs.
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & Date.Today.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & " Uhr)" & vbNewLine & "ungültiger Aufruf: Aktion: " & _AktionInvalid
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                ' The checks run in this order: internet connection, XML argument, XML file on
                ' disk, registration key. A missing file sets only the info text, so its log entry
                ' holds just the header. The worker gets the entry ByRef and adds its result to
                ' it.
                Case AppSettings.Aktion = "2"
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Upload Projekte."
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                        strProtokollEintrag &= vbNewLine & "keine Internetverbindung verfügbar."
                    ElseIf String.IsNullOrEmpty(AppSettings.XML) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterXMLNotExist
                        SetInfoText("Fehlender Parameter: XML")
                        strProtokollEintrag &= vbNewLine & "fehlende XML-Datei (Übergabeparameter)."
                    ElseIf Not File.Exists(AppSettings.XML) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterXMLFileNotExist
                        SetInfoText("XML-Datei: " & AppSettings.XML & " liegt nicht vor!")
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: RegKeyCode"
                    Else
                        SetInfoText("Bitte etwas Geduld, Projekte werden auf den Webserver hochgeladen...")
                        StartAktionUploadProjekte(strProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                Case AppSettings.Aktion = "4"
                    ' A Ref(Of String) is used because StartAktionDownloadBilder takes the log
                    ' entry through that holder, which branch "17" also passes it.
                    Dim refProtokollEintrag As New Ref(Of String)(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Download Bilder.")
                    If String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        refProtokollEintrag.Value &= vbNewLine & "Fehlender Parameter: RegKeyCode"
                    ElseIf AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    Else
                        SetInfoText("Bitte etwas Geduld, Bilder werden transferiert...")
                        StartAktionDownloadBilder(refProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(refProtokollEintrag.Value)

                Case AppSettings.Aktion = "14"
                    Dim refProtokollEintrag As New Ref(Of String)(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Download Dokumente.")
                    If String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        refProtokollEintrag.Value &= vbNewLine & "Fehlender Parameter: RegKeyCode"
                    ElseIf AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    Else
                        SetInfoText("Bitte etwas Geduld, Dokumente werden transferiert...")
                        ' The worker is Async, so it is awaited here and the log entry travels in
                        ' a Ref because Async methods cannot take ByRef parameters.
                        Await StartAktionDownloadDokumenteAsync(refProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(refProtokollEintrag.Value)

                Case AppSettings.Aktion = "6"
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Lösche Registrierungsschlüssel."
                    Dim strInfoText As String = ""
                    SetInfoText("Bitte etwas Geduld." & vbNewLine & "Lösche den Registrierungsschlüssel...")
                    ' The worker fills strInfoText on both success and failure. That same text is
                    ' then shown and appended to the log below.
                    If StartAktionDeleteRegKeyCode(strInfoText) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.RegKeyCodeDeleteSuccess
                    Else
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.RegKeyCodeDeleteError
                    End If
                    SetInfoText(strInfoText)
                    Protokoll.WriteProtokoll(strProtokollEintrag & vbNewLine & strInfoText)

                Case AppSettings.Aktion = "71"
                    ' Needs an internet connection, FirmenNr and RegKeyCode. The awaited worker
                    ' sets the exit code itself once the license check passes.
                    Dim refProtokollEintrag As New Ref(Of String)(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Upload Mitarbeiter.")
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                        refProtokollEintrag.Value &= vbNewLine & "keine Internetverbindung verfügbar."
                    ElseIf AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        refProtokollEintrag.Value &= vbNewLine & "fehlender Registrierungsschlüssel."
                    Else
                        SetInfoText("Bitte etwas Geduld, Mitarbeiter werden übertragen...")
                        Await StartAktionUploadMitarbeiterAsync(refProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(refProtokollEintrag.Value)

                Case AppSettings.Aktion = "72"
                    Dim refProtokollEintrag As New Ref(Of String)(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Upload Lohnarten.")
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                        refProtokollEintrag.Value &= vbNewLine & "keine Internetverbindung verfügbar."
                    ElseIf AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        refProtokollEintrag.Value &= vbNewLine & "fehlender Registrierungsschlüssel."
                    Else
                        SetInfoText("Bitte etwas Geduld, Lohnarten werden übertragen...")
                        Await StartAktionUploadLohnartenAsync(refProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(refProtokollEintrag.Value)

                Case AppSettings.Aktion = "8"
                    ' This branch does not test the internet connection. The worker itself decides
                    ' which web-server steps to run, based on RegKeyCode.
                    Dim refProtokollEintrag As New Ref(Of String)(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Download Arbeitszeiten und Lohnwerte.")
                    If AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    Else
                        SetInfoText("Bitte etwas Geduld, Arbeitszeiten/Lohnwerte werden transferiert...")
                        Await StartAktionDownloadZeitwerteAsync(refProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(refProtokollEintrag.Value)

                Case AppSettings.Aktion = "OpenWinMailProUI"
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: WinMailPro öffnen."
                    ' Runs without checking any settings. The worker adds its own messages to the
                    ' log entry.
                    StartAktionOpenWinMailProUI(strProtokollEintrag)
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                ' Checks run in this order: internet, RegKeyCode, FirmenNr, Bezeichnung and
                ' UploadFile. Then, when IsMasterDoku is set, the master upload runs without any
                ' PrjNr checks. Otherwise PrjNr must be present and start with P or R in either
                ' case, so "p5678" passes and "5678" is rejected.
                Case AppSettings.Aktion = "9"
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Upload Dokumente."
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                        strProtokollEintrag &= vbNewLine & "keine Internetverbindung verfügbar."
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: RegKeyCode"
                    ElseIf AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    ElseIf String.IsNullOrEmpty(AppSettings.Bezeichnung) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterBezeichnungNotExist
                        SetInfoText("Fehlender Parameter: Bezeichnung")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: Bezeichnung"
                    ElseIf String.IsNullOrEmpty(AppSettings.UploadFile) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterUploadFileNotExist
                        SetInfoText("Fehlender Parameter: UploadFile")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: UploadFile"
                    ElseIf AppSettings.IsMasterDoku Then
                        StartAktionUploadDokumenteMasterDokument(strProtokollEintrag)
                    ElseIf String.IsNullOrEmpty(AppSettings.PrjNr) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterPrjNrNotExist
                        SetInfoText("Fehlender Parameter: PrjNr")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: PrjNr"
                    ElseIf Not AppSettings.PrjNr.ToUpper.StartsWith("P") AndAlso Not AppSettings.PrjNr.ToUpper.StartsWith("R") Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterPrjNrKennungNotExist
                        SetInfoText("Fehlender Parameter: 'P' bzw. 'R' vor der Projektnummer")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: 'P' bzw. 'R' vor der Projektnummer"
                    ElseIf String.IsNullOrEmpty(AppSettings.Bezeichnung) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterBezeichnungNotExist
                        SetInfoText("Fehlender Parameter: Bezeichnung")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: Bezeichnung"
                    ElseIf String.IsNullOrEmpty(AppSettings.UploadFile) Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterUploadFileNotExist
                        SetInfoText("Fehlender Parameter: UploadFile")
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: UploadFile"
                    Else
                        StartAktionUploadDokumente(strProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                Case AppSettings.Aktion = "10"
                    If AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    Else
                        ' Opens the standard Lohnarten dialog modally. This branch sets no exit
                        ' code on success.
                        Dim frm As New LohnartenStandard
                        frm.ShowDialog()
                    End If

                ' Needs internet, RegKeyCode, AppCode and XML. The worker splits AppCode on "|"
                ' and writes the device list to the XML path. This branch writes no log entry.
                Case AppSettings.Aktion = "12"
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                    ElseIf String.IsNullOrEmpty(AppSettings.AppCode) Then
                        SetInfoText("Fehlender Parameter: AppCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterAppCodeNotExist
                    ElseIf String.IsNullOrEmpty(AppSettings.XML) Then
                        SetInfoText("Fehlender Parameter: XML")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterXMLNotExist
                    Else
                        SetInfoText("Bitte etwas Geduld, Verbindung zum Webserver wird hergestellt...")
                        StartAktionGetDeviceList(AppSettings.AppCode)
                    End If

                Case AppSettings.Aktion = "15"
                    ' Needs internet, RegKeyCode and the XML argument. The worker maps the
                    ' catalogue upload's return code to a log line.
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Upload Katalog."
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                        strProtokollEintrag &= vbNewLine & "keine Internetverbindung verfügbar."
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        strProtokollEintrag &= vbNewLine & "fehlender Übergabeparameter 'RegKeyCode'."
                    ElseIf String.IsNullOrEmpty(AppSettings.XML) Then
                        SetInfoText("Fehlender Parameter: XML")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterXMLNotExist
                        strProtokollEintrag &= vbNewLine & "fehlender Übergabeparameter 'XML'."
                    Else
                        SetInfoText("Bitte etwas Geduld, Verbindung zum Webserver wird hergestellt...")
                        StartAktionUploadKatalog(strProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                Case AppSettings.Aktion = "16"
                    ' Without an internet connection, only the exit code is set and the log entry
                    ' keeps just its header.
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Download Projektliste von der DachApp."
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        strProtokollEintrag &= vbNewLine & "fehlender Übergabeparameter 'RegKeyCode'."
                    ElseIf String.IsNullOrEmpty(AppSettings.XML) Then
                        SetInfoText("Fehlender Parameter: XML")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterXMLNotExist
                        strProtokollEintrag &= vbNewLine & "fehlender Übergabeparameter 'XML'."
                    Else
                        SetInfoText("Bitte etwas Geduld, Verbindung zum Webserver wird hergestellt...")
                        StartAktionDachAppProjektListe(strProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                Case AppSettings.Aktion = "17"
                    ' Runs two workers in a row: the XML content download and then the image
                    ' download, filtered by this PrjNr and source "D".
                    Dim refProtokollEintrag As New Ref(Of String)(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Download Projekt von der DachApp.")
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        refProtokollEintrag.Value &= vbNewLine & "fehlender Übergabeparameter 'RegKeyCode'."
                    ElseIf AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    ElseIf String.IsNullOrEmpty(AppSettings.XML) Then
                        SetInfoText("Fehlender Parameter: XML")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterXMLNotExist
                        refProtokollEintrag.Value &= vbNewLine & "fehlender Übergabeparameter 'XML'."
                    ElseIf String.IsNullOrEmpty(AppSettings.PrjNr) Then
                        SetInfoText("Fehlender Parameter: PrjNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterPrjNrNotExist
                        refProtokollEintrag.Value &= vbNewLine & "Fehlender Parameter: PrjNr"
                    Else
                        SetInfoText("Bitte etwas Geduld, Verbindung zum Webserver wird hergestellt...")
                        ' Passing refProtokollEintrag.Value ByRef makes VB copy the property value
                        ' in and write it back afterwards, so the worker's additions reach the
                        ' Ref.
                        StartAktionDownloadDachAppProjekt(refProtokollEintrag.Value)
                        ' StartAktionDownloadBilder overwrites ApplicationExitCode with its own
                        ' photo result. Saving and restoring the value makes the process report
                        ' the XML download's result instead.
                        Dim intExitCode As Integer = AppSettings.ApplicationExitCode
                        StartAktionDownloadBilder(refProtokollEintrag, AppSettings.PrjNr, "D")
                        AppSettings.ApplicationExitCode = intExitCode
                    End If
                    Protokoll.WriteProtokoll(refProtokollEintrag.Value)

                Case AppSettings.Aktion = "18"
                    Dim strProtokollEintrag As String = strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: DachApp-Status setzen."
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                        strProtokollEintrag &= vbNewLine & "fehlender Übergabeparameter 'RegKeyCode'."
                    ElseIf String.IsNullOrEmpty(AppSettings.PrjNr) Then
                        SetInfoText("Fehlender Parameter: PrjNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterPrjNrNotExist
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: PrjNr"
                    ElseIf IsNothing(AppSettings.DachAppStatus) Then
                        SetInfoText("Fehlender Parameter: DachAppStatus")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterDachAppStatusNotExist
                        strProtokollEintrag &= vbNewLine & "Fehlender Parameter: DachAppStatus"
                    Else
                        SetInfoText("Bitte etwas Geduld, Verbindung zum Webserver wird hergestellt...")
                        StartAktionDachAppStatus(strProtokollEintrag)
                    End If
                    Protokoll.WriteProtokoll(strProtokollEintrag)

                Case AppSettings.Aktion = "20"
                    If Not INetConHelper.IsInternetConnectionAvailable Then
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.NetWorkNotAvailable
                    ElseIf String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                        SetInfoText("Fehlender Parameter: RegKeyCode")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterRegKeyCodeNotExist
                    Else
                        ' Needs internet and RegKeyCode. The result is reported only through the
                        ' exit code the worker sets, and no log entry is written.
                        StartAktionGetAdresseGPS()
                    End If

                Case AppSettings.Aktion = "PerformUpdate"
                    ' The header is logged before validation and lists the update numbers joined
                    ' by ", ". For example {"1.2","1.3"} gives "Aktion: Perform Update 1.2, 1.3.".
                    Protokoll.WriteProtokoll(strTrennlinie & vbNewLine & strDatum & vbNewLine & "Aktion: Perform Update " & If(IsNothing(AppSettings.UpdateNrListe), "", String.Join(", ", AppSettings.UpdateNrListe)) & ".")
                    If AppSettings.FirmenNrFromCmdLine = 0 Then
                        SetInfoText("Fehlender Parameter: FirmenNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterFirmenNrNotExist
                    ElseIf AppSettings.BenutzerNr = 0 Then
                        SetInfoText("Fehlender Parameter: BenutzerNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterBenutzerNrNotExist
                    ElseIf IsNothing(AppSettings.UpdateNrListe) OrElse AppSettings.UpdateNrListe.Count = 0 Then
                        SetInfoText("Fehlender Parameter: UpdateNr")
                        AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ParameterUpdateNrNotExist
                    Else
                        StartAktionPerformUpdate()
                    End If

            End Select

        Catch ex As Exception
            ' If an exception escapes a branch before its WriteProtokoll call, that branch's log
            ' entry is never written.
            CdMsgBox.ShowErr(ex)
        End Try

    End Function

    ''' <summary>Download der Projektliste von der DachApp.</summary>
    Private Shared Sub StartAktionDachAppProjektListe(ByRef pstrProtokollEintrag As String)

        ' Keeps only the projects with a DachAppStatus and writes them to the XML path. With none,
        ' it sets its own exit code and writes no file. An exception sets the failure code without
        ' a message box or log line.
        Try

            'Projektliste aus der DachApp einlesen
            Dim lst As List(Of Projekt) = SynchroData.GetDataProjekteWebServerDachApp()

            'Exportieren der Projektliste in die XML-Datei
            Dim lstDachAppProjekte As List(Of Projekt) = lst.FindAll(Function(fc) Not fc.DachAppStatus = String.Empty)
            If lstDachAppProjekte.Count = 0 Then
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppPrjListNoProjects 'in der DachApp liegen keine Projekte vor
                pstrProtokollEintrag &= vbNewLine & "es liegen keine Projekte aus der DachApp vor."
                GoTo endOfSub
            End If

            If XML.WriteXMLFile_Projekte(AppSettings.XML, lstDachAppProjekte) Then
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppPrjListSuccess 'Projektliste erfolgreich heruntergeladen
                pstrProtokollEintrag &= vbNewLine & "Projekte aus der DachApp wurden erfolgreich heruntergeladen."
            Else
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppPrjListXMLFailed 'Fehler beim Erstellen der XML Datei
                pstrProtokollEintrag &= vbNewLine & "Fehler beim Erstellen der XML Datei.."
            End If

endOfSub:

        Catch ex As Exception
            AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppPrjListFailed 'Fehler bei der Projektliste aus der DachApp
        End Try

    End Sub

    ''' <summary>Aktualisieren des DachApp-Status eines Projekts.</summary>
    Private Shared Sub StartAktionDachAppStatus(ByRef pstrProtokollEintrag As String)

        ' Everything, including any log text, is left to SynchroData.UpdateDachAppStatus. Only an
        ' exception is handled here, with an error box.
        Try
            'Projektstatus aktualisieren
            SynchroData.UpdateDachAppStatus(pstrProtokollEintrag)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>Löschen des Registrierungsschlüssels.</summary>
    Private Shared Function StartAktionDeleteRegKeyCode(ByRef prefstrInfoText As String) As Boolean

        Try

            ' The in-memory setting is cleared before saving. It stays empty even when the save
            ' below fails.
            AppSettings.EinstellungenGlobal.RegKeyCode = String.Empty

            Dim strErrMsg As String = ""
            ' The one-item list names the RegKeyCode column as the field to update.
            SynchroData.UpdateXPASGlobalEinstellungen(AppSettings.EinstellungenGlobal, strErrMsg, New List(Of String) From {"RegKeyCode"})
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrInfoText = "Fehler beim Löschen des Registrierungsschlüssels."
                CdMsgBox.ShowMsg(prefstrInfoText, "Fehlermeldung", prefstrInfoText & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

            prefstrInfoText = "Der Registrierungsschlüssel wurde erfolgreich zurückgesetzt."

            Return True

        Catch ex As Exception
            prefstrInfoText = "Der Registrierungsschlüssel konnte nicht zurückgesetzt werden."
            CdMsgBox.ShowErr(ex)
            Return False
        End Try

    End Function

    ''' <summary>Download der Bilder.</summary>
    Private Shared Sub StartAktionDownloadBilder(pRefProtokollEintrag As Ref(Of String), Optional pstrPrjNr As String = Nothing, Optional pstrPhotoSource As String = Nothing)

        Try

            Dim strErrMsg As String = ""
            Dim strErrText As String = ""

            ' DokuPath is joined directly with "Kunden\" and the other folder names, so it must
            ' end with a backslash.
            Dim strDokuPath As String = AppSettings.DokuPath

            'Herunterladen der für das Repository bestimmten Dokumente
            Dim dataset As DataSet = SynchroData.GetDataBilder(AppSettings.RegKeyCode, strErrMsg, pstrPrjNr, pstrPhotoSource)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                strErrText = "Download fehlgeschlagen: " & strErrMsg
                SetInfoText(strErrText)

                pRefProtokollEintrag.Value &= vbNewLine & strErrText
                GoTo endOfFunc
            End If

            'Einlesen der notwendigen Stammdaten
            AppSettings.ProjekteStamm = SynchroData.GetDataProjekte

            ' Only image rows are counted, since voice notes share their image's BildID in their
            ' own rows. The progress Maximum below counts all rows. For example 3 images and 2
            ' voice notes give numRows 3 and Maximum 5.
            Dim numRows As Integer = dataset.Tables(0).Select("Sprachnotiz = 0 OR Sprachnotiz IS NULL").Count

            If numRows = 0 Then
                'keine Bilder
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.PhotosNotExist
                SetInfoText("Es liegen derzeit keine neuen Bilder vor.")
                pRefProtokollEintrag.Value &= vbNewLine & "Ergebnis: Es liegen derzeit keine neuen Bilder vor."
                GoTo endOfFunc
            End If

            ' Example: 3 rows give "Es liegen 3 neue Bilder vor.", and 1 row uses the singular
            ' wording.
            pRefProtokollEintrag.Value &= vbNewLine & "Ergebnis: Es " & If(numRows = 1, "liegt ein neues Bild ", "liegen " & numRows.ToString & " neue Bilder") & " vor."

            SetStatusProgessBar(True)

            'Progressbar initialisieren
            With ProgBar
                If .Visibility = Visibility.Collapsed Then
                    .Visibility = Visibility.Visible
                End If
                .Minimum = 0
                .Maximum = dataset.Tables(0).Rows.Count
                .Value = 0
            End With

            Dim lstObj As New List(Of PhotoStatistik)
            Dim lstBildID As New List(Of String)
            Dim lstImportInfoBilder = New List(Of ImportInfoBild)

            'Übertragen der Bilder
            For Each dr As DataRow In dataset.Tables(0).Rows

                ' The bar steps once per row, including voice-note rows and rows skipped later, so
                ' it ends at Maximum.
                ProgBar.Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf IncrementProgressbar), DispatcherPriority.Background)

                'Infotext setzen
                SetInfoText("übertrage Bild " & ProgBar.Value.ToString & " von " & ProgBar.Maximum.ToString)

                Dim strBildID As String = DataAccess.CStr(dr.Item("BildID"))

                Dim blnSprachnotiz As Boolean = DataAccess.CBool(dr.Item("Sprachnotiz"))
                ' Looks for a voice-note row with the same BildID. Single quotes are doubled for
                ' the DataTable filter syntax, so "a'b" becomes 'a''b'.
                Dim bolExistsSprachnotiz As Boolean = dataset.Tables(0).Select("BildID = '" & strBildID.Replace("'", "''") & "' AND Sprachnotiz = 1").Count > 0

                ' Voice-note rows do no work of their own. They are only picked up through their
                ' image's BildID.
                If Not blnSprachnotiz Then

                    ' ======================================================================================
                    ' Bild + Sprachnotiz sichern + in DokuMan einstellen
                    ' ======================================================================================
                    Dim strPrjNr As String = DataAccess.CStr(dr.Item("PrjNr"))
                    ' CRLF is turned into CR first, so each line break becomes exactly one space.
                    ' The text is then trimmed and cut to 300 characters. For example "Dach" +
                    ' CRLF + "Nord" becomes "Dach Nord".
                    Dim strZusatzinfo As String = Left(DataAccess.CStr(dr.Item("Zusatzinfo")).Replace(vbNewLine, vbCr).Replace(vbLf, vbCr).Replace(vbCr, " ").Trim, 300)
                    ' A Nothing capture date falls back to the fixed date given here. That date
                    ' then drives both the folder name and the file name.
                    Dim datAufnahme As Date = If(DataAccess.CDate(dr.Item("Aufnahme")), New Date(2000, 1, 1))
                    Dim strKundeNr As String = DataAccess.CStr(dr.Item("KundeNr2"))
                    Dim strGeräteID As String = DataAccess.CStr(dr.Item("GeräteID"))
                    Dim strDeviceName As String = If(String.IsNullOrEmpty(DataAccess.CStr(dr.Item("DeviceName"))), "kein Gerätename definiert", DataAccess.CStr(dr.Item("DeviceName")))
                    Dim bolReparatur As Boolean = DataAccess.CBool(dr.Item("Reparatur"))

                    ' Rows with this literal PrjNr are handled as images without a project. They
                    ' skip the project lookup, go to the "KEIN PROJEKT" folder, skip DokuMan and
                    ' keep their metadata in the .META ini file.
                    Dim bolBildOhnePrjNr As Boolean = String.Equals(strPrjNr, "00000000")

                    Dim objVelveLorProjekt As Projekt = Nothing
                    If Not bolBildOhnePrjNr Then
                        ' A match needs both PrjNr and the Reparatur flag, because the same number
                        ' can exist as a project and as a repair. An unknown project is logged
                        ' only to the logger. The row is skipped and remains on the server.
                        objVelveLorProjekt = AppSettings.ProjekteStamm.Find(Function(fc) fc.PrjNr = strPrjNr And fc.Reparatur = bolReparatur)
                        If IsNothing(objVelveLorProjekt) Then
                            'fehlendes Projekt
                            Logger.WriteEntry(String.Format("Das Bild mit der ID {0} wurde nicht heruntergeladen", strBildID) & _
                                              String.Format(", weil kein Projekt mit der zum Bild hinterlegten ProjektNr {0} in Firma {1} vorliegt.", strPrjNr, AppSettings.DataAccess.FirmenNr), TraceEventType.Information)
                            Continue For
                        End If
                    End If

                    Dim strProjektSuchbegriff As String = String.Empty
                    Dim strProjektKunde As String = String.Empty

                    If Not IsNothing(objVelveLorProjekt) Then
                        strProjektSuchbegriff = objVelveLorProjekt.Suchbegriff
                        strProjektKunde = objVelveLorProjekt.HName1
                    End If

                    Dim dblGPSLatitude As Double = 0
                    Dim dblGPSLongitude As Double = 0

                    Try
                        If Not IsDBNull(dr.Item("GPS")) Then
                            ' TryCast leaves a non-geography value as Nothing, and the coordinates
                            ' then stay 0. Read errors only log a warning.
                            Dim objGeoPoint As SqlGeography = TryCast(dr.Item("GPS"), SqlGeography)
                            If Not IsNothing(objGeoPoint) Then
                                dblGPSLatitude = objGeoPoint.Lat.Value
                                dblGPSLongitude = objGeoPoint.Long.Value
                            End If
                        End If
                    Catch ex As Exception
                        Logger.WriteEntry("Probleme bei der Aufbereitung der GPS-Daten aufgetreten:" & vbNewLine & ErrorHelper.GetErrMsg(ex), TraceEventType.Warning)
                    End Try

                    If Not IsNothing(objVelveLorProjekt) Then
                        ' The project's customer number replaces the KundeNr2 value from the image
                        ' row.
                        If Not strKundeNr = objVelveLorProjekt.KundeNr Then
                            strKundeNr = objVelveLorProjekt.KundeNr
                        End If
                    End If

                    Dim strTyp As String = If(bolReparatur, "\Reparatur\", "\Projekt\")           '1 = Reparatur
                    Dim strDownloadDir As String = String.Empty

                    ' Images without a project are saved under PhotoAppSynchroPathServer with a
                    ' trailing backslash ensured. KundeNr is cleared so the customer switch below
                    ' is skipped.
                    If bolBildOhnePrjNr Then
                        strDownloadDir = AppSettings.PhotoAppSynchroPathServer
                        strDownloadDir &= If(strDownloadDir.EndsWith("\"), String.Empty, "\") & "KEIN PROJEKT\"
                        strKundeNr = String.Empty
                    End If

                    ' A project row whose customer number is empty goes to the Else below. It is
                    ' logged as having no customer number, nothing is downloaded and the row stays
                    ' on the server.
                    If Not String.IsNullOrEmpty(strKundeNr) Or bolBildOhnePrjNr Then

                        Dim strKundenTyp As String = "K"        'K ... Kunde, I ... Interessent, M ... Manuell, S ... Steuerberater
                        If Not String.IsNullOrEmpty(strKundeNr) Then
                            Select Case True
                                Case strKundeNr.StartsWith("K")
                                    strKundeNr = strKundeNr.Substring(1)
                                    strDownloadDir = strDokuPath & "Kunden\" & strKundeNr & strTyp & strPrjNr & "\Bilder\" & datAufnahme.ToString("dd.MM.yy") & "\"
                                Case strKundeNr.StartsWith("I")
                                    strKundenTyp = "I"
                                    strKundeNr = strKundeNr.Substring(1)
                                    strDownloadDir = strDokuPath & "Interessenten\" & strKundeNr & strTyp & strPrjNr & "\Bilder\" & datAufnahme.ToString("dd.MM.yy") & "\"
                                Case strKundeNr.StartsWith("M")
                                    strKundenTyp = "M"
                                    strKundeNr = strKundeNr.Substring(1)
                                    strDownloadDir = strDokuPath & "Manuell\" & strTyp & strPrjNr & "\Bilder\" & datAufnahme.ToString("dd.MM.yy") & "\"
                                Case Else
                                    strDownloadDir = strDokuPath & "Kunden\" & strKundeNr & strTyp & strPrjNr & "\Bilder\" & datAufnahme.ToString("dd.MM.yy") & "\"
                            End Select

                        End If

                        ' Directory.CreateDirectory also creates any missing parent folders.
                        If Not Directory.Exists(strDownloadDir) Then
                            Directory.CreateDirectory(strDownloadDir)
                        End If

                        Dim strFileName As String = String.Empty
                        Dim intIncrement As Integer = 1

                        'Dateinamen festlegen
                        '-------------------------------
                        Do
                            ' The name is PrjNr_yyyyMMdd_HHmm_NNN, and the suffix grows while a
                            ' .JPG with that name exists. For example, a second photo taken in the
                            ' same minute for project 5678 gets _002. Only .JPG files are tested,
                            ' so the voice note and side files share the stem that was chosen.
                            strFileName = strPrjNr & "_" & datAufnahme.ToString("yyyyMMdd") & "_" & datAufnahme.ToString("HHmm") & "_" & intIncrement.ToString("000")
                            If File.Exists(strDownloadDir & strFileName & ".JPG") Then
                                '-- der Dateiname existiert bereits --> Increment eines Suffixes
                                intIncrement += 1
                            Else
                                Exit Do
                            End If
                        Loop

                        'Bild downloaden
                        '----------------------------------
                        Dim strBildFullName As String = strDownloadDir & strFileName & ".JPG"
                        ' The shared error variable is reset inside DownloadImage, so an error
                        ' left from an earlier row does not count here.
                        DownloadImage(strBildFullName, strBildID, False, strErrMsg)
                        ' A failed download deletes any partial file, adds a log line and skips
                        ' the row. Its BildID stays on the server.
                        If Not String.IsNullOrEmpty(strErrMsg) Then
                            'Löschen der "defekten" File
                            If File.Exists(strBildFullName) Then
                                Try
                                    File.Delete(strBildFullName)
                                Catch ex As Exception
                                    Logger.WriteEntry("Die defekte Datei " & strBildFullName & " konnte nicht gelöscht werden.", TraceEventType.Warning)
                                End Try
                            End If

                            pRefProtokollEintrag.Value &= vbNewLine & "Download fehlgeschlagen: " & strErrMsg & " (Bild-ID: " & strBildID & ", Projekt: " & strPrjNr & ", Aufnahmedatum: " & datAufnahme.ToString("dd.MM.yyyy HH:mm") & ")"
                            Continue For
                        End If

                        Dim strSprachnotizFullName As String = ""
                        ' The voice note keeps the image's file stem, with an .m4a extension, in a
                        ' Sprachnotizen folder next to the Bilder folder.
                        If bolExistsSprachnotiz Then
                            'Sprachnotiz-Verzeichnis
                            '--------------------------------
                            Dim strDownloadDirSpNot As String = strDownloadDir.Replace("\Bilder\", "\Sprachnotizen\")
                            If Not Directory.Exists(strDownloadDirSpNot) Then
                                Directory.CreateDirectory(strDownloadDirSpNot)
                            End If

                            strSprachnotizFullName = strDownloadDirSpNot & strFileName & ".m4a"
                            DownloadImage(strSprachnotizFullName, strBildID, True, strErrMsg)
                        End If

                        ' Images are registered only when license module 1500 is active and the
                        ' image has a project.
                        If AppSettings.Lizenzierung.IstModulAktiviert(1500) And Not bolBildOhnePrjNr Then
                            Dim strPrjRepNr As String = ""
                            Dim strDokuBezeichnung As String = ""
                            If Not String.IsNullOrEmpty(strPrjNr) Then
                                ' Example: repair 5678 gives "R5678" and the label
                                ' "Reparatur-Bild".
                                strPrjRepNr = If(bolReparatur, "R", "P") & strPrjNr
                                strDokuBezeichnung = If(bolReparatur, "Reparatur", "Projekt") & "-Bild"
                            Else
                                If strKundenTyp.Equals("K") Then
                                    strDokuBezeichnung = "Kunden-Bild"
                                ElseIf strKundenTyp.Equals("I") Then
                                    strDokuBezeichnung = "Interessent-Bild"
                                Else
                                    strDokuBezeichnung = "Bild"
                                End If
                            End If

                            AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr,
                                                                    strBildFullName,
                                                                    "I54",
                                                                    strDokuBezeichnung,
                                                                    strZusatzinfo,
                                                                    "",
                                                                    strPrjRepNr,
                                                                    If(strKundenTyp.Equals("K"), strKundeNr, ""), If(strKundenTyp.Equals("L"), strKundeNr, ""), If(strKundenTyp.Equals("A"), strKundeNr, ""), If(strKundenTyp.Equals("I"), strKundeNr, ""), If(strKundenTyp.Equals("S"), strKundeNr, ""),
                                                                    "", "", datAufnahme, "", datAufnahme.ToString("dd.MM.yy"), "", "", "")

                            ' A registration error skips the row after the image is already on
                            ' disk. Its BildID is not collected, so the server keeps it and the
                            ' next run downloads it again under the next suffix.
                            If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                                'Fehler beim Speichern des Bildes in WinArchivDMS
                                pRefProtokollEintrag.Value &= vbNewLine & "Speichern des Bildes in WinArchivDMS fehlgeschlagen: " & AppSettings.DokuMan.LastError & " (Bild-ID: " & strBildID & ", Projekt: " & strPrjNr & ", Aufnahmedatum: " & datAufnahme.ToString("dd.MM.yyyy HH:mm") & ")"
                                Continue For
                            End If

                            ' Registration depends on the .m4a file existing, so a voice note that
                            ' was not written is simply not registered.
                            If File.Exists(strSprachnotizFullName) Then
                                AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr,
                                                                        strSprachnotizFullName,
                                                                        "I52",
                                                                        "Sprachnotiz",
                                                                        If(bolReparatur, "ReparaturNr.: ", "ProjektNr.: ") & Mid(strPrjRepNr, 2) & " " & strProjektSuchbegriff,
                                                                        "",
                                                                        strPrjRepNr,
                                                                        If(strKundenTyp.Equals("K"), strKundeNr, ""), If(strKundenTyp.Equals("L"), strKundeNr, ""), If(strKundenTyp.Equals("A"), strKundeNr, ""), If(strKundenTyp.Equals("I"), strKundeNr, ""), If(strKundenTyp.Equals("S"), strKundeNr, ""),
                                                                        "", "", datAufnahme, "", datAufnahme.ToString("dd.MM.yy"), "", "", "")

                                If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                                    'Fehler beim Speichern des Bildes in WinArchivDMS
                                    pRefProtokollEintrag.Value &= vbNewLine & "Speichern der Sprachnotiz in WinArchivDMS fehlgeschlagen: " & AppSettings.DokuMan.LastError & " (Bild-ID: " & strBildID & ", Projekt: " & strPrjNr & ", Aufnahmedatum: " & datAufnahme.ToString("dd.MM.yyyy HH:mm") & ")"
                                    Continue For
                                End If
                            End If
                        End If

                        'Meta-Daten speichern
                        '--------------------------------

                        'Meta-Datei
                        Dim strMetaFile As String = strDownloadDir & strFileName & ".META"

                        '-- Aufnahme-Datum + Uhrzeit
                        'Aufnahme: Info in die META-Datei wegschreiben
                        If bolBildOhnePrjNr Then
                            ' The .META ini file is written only for images without a project.
                            ' Project images store Zusatzinfo in a .PHOAPP file and GPS in a .GPS
                            ' file instead.
                            IniFileHelper.WriteToIni("Metadaten", "Aufnahme", datAufnahme.ToString("dd.MM.yyyy HH:mm"), strMetaFile)
                        End If

                        '-- Zusatzinfo: File mit dem Namen beschreiben
                        If Not String.IsNullOrEmpty(strZusatzinfo) Then
                            If bolBildOhnePrjNr Then
                                IniFileHelper.WriteToIni("Metadaten", "Zusatzinfo", strZusatzinfo, strMetaFile)
                            Else
                                'Neben der Info in der Meta-Datei auch die auf der Festplatte befindliche .PHOAPP-File aktualisieren.
                                'PHOAPP-File mit dem Namen lesen und beschreiben
                                Dim strPhoAppFile As String = String.Empty
                                strPhoAppFile = strDownloadDir & strFileName & ".PHOAPP"
                                If Not FileHelper.WriteAllText(strPhoAppFile, strZusatzinfo) Then
                                    Logger.WriteEntry("Bild-Download: Speichern der PHOAPP-Datei fehlgeschlagen.", TraceEventType.Warning)
                                End If
                            End If

                        End If

                        '-- GPS: Info in die META-Datei wegschreiben.
                        '-- Bei Vorliegen der .GPS-File in den meisten Fällen nicht ausreichend genau
                        If dblGPSLatitude > 0 And dblGPSLongitude > 0 Then
                            Dim strGPSInfo As String = dblGPSLatitude.ToString & "|" & dblGPSLongitude.ToString
                            If bolBildOhnePrjNr Then
                                IniFileHelper.WriteToIni("Metadaten", "GPS", strGPSInfo, strMetaFile)
                            Else
                                If Not FileHelper.WriteAllText(strDownloadDir & strFileName & ".GPS", strGPSInfo) Then
                                    Logger.WriteEntry("Bild-Download: Speichern der GPS-Datei fehlgeschlagen.", TraceEventType.Warning)
                                End If
                            End If
                        End If

                        'BildID zur Liste hinzufügen
                        lstBildID.Add(strBildID)

                        'Statistik aktualisieren
                        Dim objPhotoStatistik As PhotoStatistik = lstObj.Find(Function(fc) fc.GeräteID = strGeräteID)
                        If IsNothing(objPhotoStatistik) Then
                            lstObj.Add(New PhotoStatistik With {.GeräteID = strGeräteID, .PhotosDownload = 1})
                        Else
                            objPhotoStatistik.PhotosDownload += 1
                        End If

                        pRefProtokollEintrag.Value &= vbNewLine & "Download erfolgreich: " & strBildFullName & " (Projekt: " & strPrjNr & ")"

                        lstImportInfoBilder.Add(New ImportInfoBild With {.FileName = strBildFullName, .GeraeteName = strDeviceName, .KundeNr = strKundeNr, .Latitude = dblGPSLatitude, .Longitude = dblGPSLongitude, .PrjNr = strPrjNr, .PrjSuchbegriff = If(String.IsNullOrEmpty(strProjektSuchbegriff), "(ohne Suchbegriff)", strProjektSuchbegriff), .KundeName = strProjektKunde, .Reparatur = bolReparatur, .ZusatzInfo = strZusatzinfo, .ImportDatum = DateTime.Now, .AufnahmeDatum = datAufnahme})
                        ' ======================================================================================

                    Else
                        pRefProtokollEintrag.Value &= vbNewLine & "für Projekt: " & strPrjNr & " liegt KEINE Kundenummer vor."
                    End If

                End If

            Next

            ' Import info is stored once, after the loop, and only when at least one image was
            ' processed.
            If lstImportInfoBilder.Count > 0 Then
                SynchroData.SetDataImportInfoBilder(lstImportInfoBilder)
            End If

            If lstBildID.Count > 0 Then
                SetInfoText("Es wurde" & If(lstBildID.Count = 1, " ein neues Bild heruntergeladen", "n " & lstBildID.Count.ToString & " Bilder heruntergeladen"))
            Else
                SetInfoText("Es wurden keine neuen Bilder heruntergeladen")
            End If

            SetStatusProgessBar(False)

            'Löschen der erfolgreich übertragenen Bilder auf dem Webserver
            SynchroData.DeleteBilder(lstBildID)

            'Setzen der DownloadZahl (INSERT oder UPDATE)
            If lstObj.Count > 0 Then
                SynchroData.SetStatistik(lstObj)
            End If

            AppSettings.ApplicationExitCode = AppSettings.ReturnValues.PhotoDownloadSuccess

        Catch ex As Exception
            ' An exception skips the cleanup above, so the progress panel stays visible and the
            ' exit code keeps its earlier value.
            CdMsgBox.ShowErr(ex)
        End Try

endOfFunc:

    End Sub

    ''' <summary>Download des XML-Inhalts (inkl. verschlüsselter Passwörter).</summary>
    Private Shared Sub StartAktionDownloadDachAppProjekt(ByRef pstrProtokollEintrag As String)

        Dim intRetCode As Integer = 0

        Try

            'XML-Inhalt einlesen (inkl. Passwörter)
            Dim bolRepara As Boolean = False
            Dim strProjnr As String = String.Empty

            If Not IsNothing(AppSettings.PrjNr) Then
                If AppSettings.PrjNr.Trim.ToUpper.StartsWith("P") Then
                    strProjnr = AppSettings.PrjNr.Substring(1)
                ElseIf AppSettings.PrjNr.Trim.ToUpper.StartsWith("R") Then
                    strProjnr = AppSettings.PrjNr.Substring(1)
                    bolRepara = True
                Else
                    strProjnr = AppSettings.PrjNr
                End If
            End If

            Dim strXMLContentEncrypt As String = String.Empty

            intRetCode = SynchroData.GetDataProjekteWebServerXMLContent(strProjnr, bolRepara, strXMLContentEncrypt)

            ' The raw return code from SynchroData becomes the process exit code directly.
            AppSettings.ApplicationExitCode = intRetCode

            If AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppXMLContentSuccess Then
                'XML-Datei erstellen und füllen
                If Not XML.WriteXMLFile_XMLContent(AppSettings.XML, strXMLContentEncrypt) Then
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppXMLContentXMLCreateFailed 'Fehler beim Schreiben in die XML-Datei
                End If
            End If

        Catch ex As Exception
            AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DachAppXMLContentSQLError 'Fehler beim Download des XML-Inhalts
        Finally
            ' The Finally block adds exactly one result line on every path. The text is chosen
            ' from intRetCode, which stays 0 if the call threw before returning.
            If intRetCode = AppSettings.ReturnValues.DachAppXMLContentSuccess Then
                pstrProtokollEintrag &= vbNewLine & "Download des XML-Inhalts war erfolgreich (Rückgabewert: " & intRetCode.ToString & ")"
            Else
                pstrProtokollEintrag &= vbNewLine & "Download des XML-Inhalts fehlgeschlagen (Rückgabewert: " & intRetCode.ToString & ")"
            End If
        End Try

    End Sub

    ''' <summary>Download der Adresse für GPS.</summary>
    Private Shared Sub StartAktionGetAdresseGPS()

        'Adresse für GPS (aus VelveLorProExp XPASEinstellungen) downloaden
        Try

            Dim strErrMsg As String = ""

            'Einstellungen über RegCode auswählen
            Dim objTeltaLiaCloudArbeitszeitKonfig As TeltaLiaCloudArbeitszeitKonfig = SynchroData.GetDataArbZeitKonfig(strErrMsg)
            ' Missing configuration is reported as an unknown address. The same happens for any
            ' AdresseGPS value other than "K" or "B".
            If IsNothing(objTeltaLiaCloudArbeitszeitKonfig) Then
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.AdresseUnknown
                GoTo endOfSub
            End If

            strErrMsg = objTeltaLiaCloudArbeitszeitKonfig.AdresseGPS

            Select Case strErrMsg
                Case "K"
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.AdresseKunde
                Case "B"
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.AdresseBaustelle
                Case Else
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.AdresseUnknown
            End Select

endOfSub:

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>Downloaden der Geräteinformationen.</summary>
    Private Shared Sub StartAktionGetDeviceList(pstrAppCodes As String)

        Try

            Dim lstAppCodes As List(Of String) = Nothing
            ' Multiple app codes are separated by "|", so "ZA|DA" becomes {"ZA","DA"}. An empty
            ' argument passes Nothing.
            If Not String.IsNullOrEmpty(pstrAppCodes) Then lstAppCodes = pstrAppCodes.Split("|").ToList

            Dim lst As List(Of Registrierung) = SynchroData.GetDataRegistrierungWebServer(lstAppCodes)

            ' Both Nothing and an empty list give DeviceListEmpty, and in that case no XML file is
            ' written.
            If IsNothing(lst) OrElse lst.Count = 0 Then
                'Fehler bei der Abfrage der GeräteTabelle
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DeviceListEmpty
            Else
                If XML.WriteXMLFile_GeräteListe(AppSettings.XML, lst) Then
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.XMLCreated     'Geräteinformationen erfolgreich erstellt
                Else
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.XMLNotCreated     'Umsetzungsfehler der einzelnen Tabellenwerte
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>Öffnen von WinMailPro.</summary>
    Private Shared Sub StartAktionOpenWinMailProUI(ByRef pstrProtokollEintrag As String)

        ' strText always names the current step, so the Catch can report "Fehler beim <step>".
        Dim strText As String = ""

        Try

            'Überprüfen ob hinsichtlich der Module 1200 und 1201 eine Lizenzierung besteht
            strText = "Überprüfen der WinMail-Lizenzen"
            Dim intResult As Integer = AppSettings.Lizenzierung.ModulRegistrieren(1200)
            ' Any non-zero result from registering module 1200 stops here. Lizenzierung.LastError
            ' is shown and logged.
            If Not intResult = 0 Then
                strText = "WinMail: " & AppSettings.Lizenzierung.LastError
                SetInfoText(strText)
                pstrProtokollEintrag &= vbNewLine & strText
                GoTo endOfSub
            End If

            strText = "Überprüfen der WinMailPro-Aktivierung"
            If Not AppSettings.Lizenzierung.IstModulAktiviert(1201) Then
                strText = "WinMailPro ist nicht lizenziert."
                SetInfoText(strText)
                pstrProtokollEintrag &= vbNewLine & strText
                GoTo endOfSub
            End If

            strText = "Starten von WinMailPro"

            WinMailPro.Launch(True)

endOfSub:

        Catch ex As Exception

            strText = "Fehler beim " & strText

            SetInfoText(strText)
            pstrProtokollEintrag &= vbNewLine & strText & vbNewLine & ErrorHelper.GetErrMsg(ex)
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)

        End Try

    End Sub
    ''' <summary>Durchführung von Update(s).</summary>
    Private Shared Sub StartAktionPerformUpdate()

        Try

            Dim strErrMsg As String = ""

            ' Loads the global settings once. Each update number is then looked up as a Boolean
            ' property on that object.
            Dim remoteEinstellungen = SynchroData.GetXPASGlobalEinstellungen(strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(strErrMsg)

            For Each strUpdateNr As String In AppSettings.UpdateNrListe

                ' Dots become underscores, so "1.2" maps to the property "Update_1_2_Done".
                Dim strProp As String = String.Format("Update_{0}_Done", strUpdateNr.Replace(".", "_"))

                Dim propInfo = GetType(XPASGlobalEinstellungen).GetProperty(strProp, GetType(Boolean))

                ' Numbers that have no matching public Boolean property are skipped without any
                ' message.
                If Not IsNothing(propInfo) Then
                    Dim bolIsDone As Boolean = CBool(propInfo.GetValue(remoteEinstellungen))

                    'wenn Aktion bereits ausgeführt wurde
                    If bolIsDone Then

                        'Aktion zurücksetzen und entsprechende Spalte in der XPASGlobalEinstellungen Tabelle auf False zurücksetzen
                        propInfo.SetValue(remoteEinstellungen, False)

                        ' Only the changed property is saved, named in the one-item list. A save
                        ' error throws, which stops the loop and skips the exit code below.
                        SynchroData.UpdateXPASGlobalEinstellungen(remoteEinstellungen, strErrMsg, New List(Of String) From {strProp})
                        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(strErrMsg)

                    End If

                End If

            Next

            AppSettings.ApplicationExitCode = 21000

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>Upload Mitarbeiter und Lohnarten.</summary>
    Private Shared Async Function StartAktionUploadMitarbeiterAsync(pRefProtokollEintrag As Ref(Of String)) As Task

        Try

            ' An unlicensed result shows and logs the checker's message and leaves the exit code
            ' unchanged.
            Dim cLicenceCheckResult As AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Online, New List(Of String) From {"Z", "T", "A", "O", "A"})
            If cLicenceCheckResult.Licensed = False Then
                Dim strErrMsg As String = cLicenceCheckResult.Message
                SetInfoText(strErrMsg)
                pRefProtokollEintrag.Value &= vbNewLine & strErrMsg
                GoTo endOfFunc
            End If

            'Einlesen der Mitarbeiter
            AppSettings.MitarbeiterStamm = SynchroData.GetDataMitarbeiterStammdaten()

            'Synchronisierungsroutine
            AppSettings.ApplicationExitCode = SynchroData.SetDataSynchronisierungMitarbeiter(AppSettings.MitarbeiterStamm, pRefProtokollEintrag.Value)

            Select Case AppSettings.ApplicationExitCode
                Case AppSettings.ReturnValues.MitarbeiterLohnartUploadSuccess
                    SetInfoText("Upload Mitarbeiter/Lohnarten erfolgreich.")
                    pRefProtokollEintrag.Value &= vbNewLine & "Upload Mitarbeiter erfolgreich abgeschlossen."
                Case AppSettings.ReturnValues.NetWorkNotAvailable
                    SetInfoText("keine Internetverbindung verfügbar.")
                    pRefProtokollEintrag.Value &= vbNewLine & "keine Internetverbindung verfügbar."
                Case Else
                    SetInfoText("Unerwarteter Fehler aufgetreten.")
                    pRefProtokollEintrag.Value &= vbNewLine & "Unerwarteter Fehler aufgetreten."
            End Select

endOfFunc:

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Function

    ''' <summary>Upload Lohnarten.</summary>
    Private Shared Async Function StartAktionUploadLohnartenAsync(pRefProtokollEintrag As Ref(Of String)) As Task

        Try

            ' The same online check as the employee upload, with a shorter code list. The exit
            ' code and messages follow the same pattern.
            Dim cLicenceCheckResult As AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Online, New List(Of String) From {"Z", "T", "A"})
            If cLicenceCheckResult.Licensed = False Then
                Dim strErrMsg As String = cLicenceCheckResult.Message
                SetInfoText(strErrMsg)
                pRefProtokollEintrag.Value &= vbNewLine & strErrMsg
                GoTo endOfFunc
            End If

            'Einlesen der Lohnarten
            AppSettings.LohnartenStamm = SynchroData.GetDataLohnarten

            'Synchronisierungsroutine
            AppSettings.ApplicationExitCode = SynchroData.SetDataSynchronisierungLohnarten(AppSettings.LohnartenStamm, pRefProtokollEintrag.Value)

            Select Case AppSettings.ApplicationExitCode
                Case AppSettings.ReturnValues.MitarbeiterLohnartUploadSuccess
                    SetInfoText("Upload Mitarbeiter/Lohnarten erfolgreich.")
                    pRefProtokollEintrag.Value &= vbNewLine & "Upload Lohnarten erfolgreich abgeschlossen."
                Case AppSettings.ReturnValues.NetWorkNotAvailable
                    SetInfoText("keine Internetverbindung verfügbar.")
                    pRefProtokollEintrag.Value &= vbNewLine & "keine Internetverbindung verfügbar."
                Case Else
                    SetInfoText("Unerwarteter Fehler aufgetreten.")
                    pRefProtokollEintrag.Value &= vbNewLine & "Unerwarteter Fehler aufgetreten."
            End Select

endOfFunc:

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Function

    ''' <summary>Download von Dokumenten.</summary>
    Private Shared Async Function StartAktionDownloadDokumenteAsync(pRefProtokollEintrag As Ref(Of String)) As Task
        Try

            Dim strTempPath As String = PathHelper.GetTempPath
            ' Each run gets its own temp folder named DOKU_DOWNLOAD_TMP\yyMMdd_HHmmss\. If that
            ' folder already exists, its files are cleared first.
            strTempPath &= If(strTempPath.EndsWith("\"), String.Empty, "\") & "DOKU_DOWNLOAD_TMP\" & Date.Now.ToString("yyMMdd") & "_" & Date.Now.ToString("HHmmss") & "\"

            If Not Directory.Exists(strTempPath) Then
                Directory.CreateDirectory(strTempPath)
            Else 'Vorsichtshalber evtl. alle bestehenden Dateien löschen
                Dim tmpDir As New DirectoryInfo(strTempPath)
                Dim fls As FileInfo() = tmpDir.GetFiles
                For Each f As FileInfo In fls
                    f.Delete()
                Next
            End If

            Dim strErrMsg As String = ""
            Dim bolProceed As Boolean = False
            ' Licensed for "O" means DokuMan does the download. If that check only ran without
            ' success, a second check for "K" selects the download path below. A failed check, or
            ' one with neither license, stops with the checker's message.
            Dim cLicenceCheckResult As AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Online, New List(Of String) From {"O"})
            If cLicenceCheckResult.Licensed = True Then
                bolProceed = True
            ElseIf cLicenceCheckResult.Success = True Then
                cLicenceCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Online, New List(Of String) From {"K"})
                If cLicenceCheckResult.Licensed = True Then
                    bolProceed = False
                Else
                    strErrMsg = cLicenceCheckResult.Message
                    SetInfoText(strErrMsg)
                    pRefProtokollEintrag.Value &= vbNewLine & strErrMsg
                    GoTo endOfFunc
                End If
            Else
                strErrMsg = cLicenceCheckResult.Message
                SetInfoText(strErrMsg)
                pRefProtokollEintrag.Value &= vbNewLine & strErrMsg
                GoTo endOfFunc
            End If

            'ClodeXDokuMan verfügbar
            '--------------------------------------
            If bolProceed Then
                Dim intResult As Integer = AppSettings.DokuMan.DokumenteDownloaden
                If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                    strErrMsg = "Fehler beim Übertragen der Dokumente." & vbNewLine & AppSettings.DokuMan.LastError
                ElseIf intResult = 0 Then
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DokumenteNotExist
                    strErrMsg = "Es liegen derzeit keine neuen Dokumente vor."
                Else
                    ' Example: 1 gives "1 Dokument übertragen." and 3 gives "3 Dokumente
                    ' übertragen.".
                    strErrMsg = intResult.ToString & " Dokument" & If(intResult > 1, "e", "") & " übertragen."
                End If

                SetInfoText(strErrMsg)
                pRefProtokollEintrag.Value &= vbNewLine & strErrMsg

            Else
                'ClodeXDokuMan NICHT verfügbar
                '------------------------------------------------

                Dim lstDoku As List(Of DataObjects.Dokument) = SynchroData.GetDataDokumenteWebServer(, True)

                ' An empty list sets DokumenteNotExist and stops before any progress UI is shown.
                If lstDoku.Count = 0 Then
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DokumenteNotExist 'Es liegen derzeit keine Dokumente vor
                    SetInfoText("Es liegen derzeit keine neuen Dokumente vor.")
                    pRefProtokollEintrag.Value &= vbNewLine & "Ergebnis: Es liegen derzeit keine neuen Dokumente vor."
                    GoTo endOfFunc
                End If

                SetStatusProgessBar(True)

                'Progressbar initialisieren
                With ProgBar
                    If .Visibility = Visibility.Collapsed Then
                        .Visibility = Visibility.Visible
                    End If
                    .Minimum = 0
                    .Maximum = lstDoku.Count
                    .Value = 0
                End With

                Dim intNumErrDownload As Integer = 0

                For Each objDokument As DataObjects.Dokument In lstDoku

                    ProgBar.Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf IncrementProgressbar), DispatcherPriority.Background)

                    'Infotext setzen
                    SetInfoText("übertrage Dokument " & ProgBar.Value.ToString & " von " & ProgBar.Maximum.ToString & " (" & objDokument.Bezeichnung & ")")

                    Dim strPrjStatus As String = String.Empty
                    If objDokument.Reparatur Then
                        strPrjStatus = "R"
                    Else
                        strPrjStatus = "P"
                    End If

                    Dim strDokuName As String = strPrjStatus & objDokument.PrjNr & "_" & objDokument.Typ.ToString("00") & "_XX.PDF"
                    Dim strServerDokuPfad As String = "ftp://files.example/Dokumente/" & objDokument.DokuName
                    Dim strLocalPath As String = ""
                    Dim strLocalDokuFullPath As String = strTempPath & objDokument.DokuName

                    objDokument.FullDokuName = strLocalDokuFullPath
                    Dim myreturnValue As Boolean = False
                    ' DokuName comes from the server list. A name that resolves outside the temp
                    ' folder, for example "..\x.pdf", is not downloaded and is counted as a
                    ' failure.
                    If IsPathInsideFolder(strTempPath, strLocalDokuFullPath) Then
                        myreturnValue = WebServerClient.DownLoadFile(strServerDokuPfad, strLocalDokuFullPath, "ftp_user", "<FTP_PASSWORD>", strLocalPath)
                    End If
                    ' DownloadInfo receives whatever text strLocalPath holds after the call, or an
                    ' empty string when no download was attempted.
                    objDokument.DownloadInfo = strLocalPath
                    ' Download and IsSelected carry each result into the dialog, so failed
                    ' documents start unselected there.
                    If Not myreturnValue Then
                        intNumErrDownload += 1
                        objDokument.Download = False
                        objDokument.IsSelected = False
                    Else
                        objDokument.Download = True
                        objDokument.IsSelected = True
                    End If
                Next

                ' Example: 5 documents with 1 failure give "übertrage Dokumente: 4 von 5".
                SetInfoText("übertrage Dokumente: " & (lstDoku.Count - intNumErrDownload).ToString & " von " & lstDoku.Count.ToString)

                SetStatusProgessBar(False)

                'View öffnen
                Dim objDokuView As New DokuDownloadView(lstDoku)
                objDokuView.ShowDialog()
                ' The dialog's protocol text is appended exactly as it is, with no separator added
                ' here.
                pRefProtokollEintrag.Value &= objDokuView.Protokoll

                'kontrolliertes Löschen des Temp-Ordners
                Dim TempDir As New DirectoryInfo(strTempPath)
                If Not IsNothing(TempDir) Then
                    ' Only the top-level files are deleted before the folder itself is removed.
                    For Each obj As FileInfo In TempDir.GetFiles
                        File.Delete(obj.FullName) 'ohne sichere Bestätigung!
                    Next
                    Directory.Delete(strTempPath)
                End If
            End If

endOfFunc:

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Function

    ''' <summary>Download von Zeitwerten.</summary>
    Private Shared Async Function StartAktionDownloadZeitwerteAsync(pRefProtokollEintrag As Ref(Of String)) As Task

        ' strSelectedTask is updated before every step, so both the error messages and the Catch
        ' name the step that failed.
        Dim strSelectedTask As String = ""
        Dim strErrMsg As String = ""
        Dim strInfotext As String = ""

        Try

            'Vermeiden dass das Zeitwerte-Fenster mehrfach geladen wird
            strSelectedTask = "Vermeiden dass das Zeitwerte-Fenster mehrfach geladen wird"

            ' If a Zeitwerte window is already open, it is brought to the front and the method
            ' returns without touching the exit code.
            Dim wnd As Window = GetWindowByType(GetType(Zeitwerte))
            If Not IsNothing(wnd) Then
                WindowHelper.BringToFront(wnd)
                GoTo endOfFunc
            End If

            'Anlegen und sperren der *.lock-Datei
            strSelectedTask = "Sperren des Zeitwerte-Downloads für andere User"
            Dim sLockFileName As String = String.Concat(AppSettings.LockFilesPathServer, "Zeitwerte.lock")
            Dim objFileInfo As New FileInfo(sLockFileName)
            Dim myLock As New Medallion.Threading.FileSystem.FileDistributedLock(objFileInfo)
            ' Passing Nothing as the timeout gives a zero TimeSpan, so the lock is tried once
            ' without waiting. The Using block keeps the lock for all the processing, including
            ' the modal window. Leaving through GoTo still disposes the handle.
            Using objLockHandle = myLock.TryAcquire(Nothing, Nothing)

                If IsNothing(objLockHandle) Then
                    ' The other user's name comes from the owner recorded in the lock file's
                    ' access control list. If that cannot be read, generic wording is used.
                    Dim strOwner As String = objFileInfo.GetAccessControl()?.GetOwner(GetType(System.Security.Principal.NTAccount))?.ToString()
                    Dim strBenutzer As String = If(String.IsNullOrEmpty(strOwner), "Ein anderer Benutzer", String.Format("Benutzer {0}", strOwner))
                    strInfotext = String.Format("Download abgebrochen. {0} bearbeitet zurzeit die Zeitwerte.", strBenutzer)
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext
                    GoTo endOfFunc
                End If

                strSelectedTask = "Anzeigen eines Warte-Hinweises"
                strInfotext = "Bitte etwas Geduld, Daten werden eingelesen..."
                SetInfoText(strInfotext)

                strSelectedTask = "Prüfen ob die ZeitApp registriert ist"
                Dim cLicenceCheckResult As AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.Offline, New List(Of String) From {"Z", "T", "A"})
                If cLicenceCheckResult.Licensed = False Then
                    strInfotext = cLicenceCheckResult.Message
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext
                    GoTo endOfFunc
                End If

                strSelectedTask = "Einlesen der Projekte aus der Datenbank"
                AppSettings.ProjekteStamm = SynchroData.GetDataProjekte()

                strSelectedTask = "Einlesen der Planer-/BZP-Projekte aus der Datenbank"
                AppSettings.ProjektePlanBZPProjekte = SynchroData.GetDataProjekte_PlanBZPProjekte(False)

                strSelectedTask = "Einlesen der Lohnarten aus der Datenbank"
                ' Loading a fresh list here means CheckStandardLohnarten below tests this list and
                ' does not load its own.
                AppSettings.LohnartenStamm = SynchroData.GetDataLohnarten(0)

                strSelectedTask = "Einlesen der Mitarbeiter aus der Datenbank"
                AppSettings.MitarbeiterStamm = SynchroData.GetDataMitarbeiterStammdaten()

                strSelectedTask = "Einlesen der Arbeitszeit-Gruppen aus der Datenbank"
                AppSettings.ArbeitszeitGruppen = SynchroData.GetDataArbeitszeitGruppen()

                strSelectedTask = "Einlesen des Standard-Projekts der Arbeitszeit-App"
                Dim strStandardProjekt As String = SynchroData.GetDataArbeitszeitAppStandardProjekt()

                strSelectedTask = "Prüfen ob die erforderlichen Lohnarten vorliegen"
                ' If required Lohnarten are missing, the dialog lets the user add them and the
                ' check runs again. A second failure stops the whole run.
                If Not CheckStandardLohnarten() Then
                    MessageBox.Show("Es wurden nicht alle für die ZeitApp erforderlichen Lohnarten definiert." & vbNewLine &
                                    "Bitte ergänzen Sie die Lohnarten in der folgenden Maske.", "Prüfe Lohnarten...",
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                    Dim frmLohnarten As New LohnartenStandard
                    frmLohnarten.ShowDialog()

                    'Prüfen ob alle Lohnarten vorliegen
                    If Not CheckStandardLohnarten() Then
                        MessageBox.Show("Die Schnittstelle zur ZeitApp kann erst aktiviert werden wenn alle erforderlichen Lohnarten vorliegen." & vbNewLine &
                                        "Bitte stellen Sie sicher, dass folgende Lohnarten in VelveLor bzw. dem WinPlaner definiert wurden:" & vbNewLine &
                                        "Pausen, Schlechtwetter und Fahrzeiten." & vbNewLine &
                                        "Synchronisieren Sie anschließend die Lohnarten " & vbNewLine &
                                        "(siehe Funktionen: 'Mitarbeiter und Lohnarten an ZeitApp übertragen.')", "Prüfe Lohnarten...",
                                        MessageBoxButton.OK, MessageBoxImage.Information)
                        GoTo endOfFunc
                    End If
                End If

                strSelectedTask = "Laden der App-Konfigurations-Einstellungen"
                Dim objArbeitsZeitKonfig As TeltaLiaCloudArbeitszeitKonfig = SynchroData.GetDataArbZeitKonfig(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                ' These Find(...).Nummer calls succeed only because the check above confirmed
                ' every condition on the same list. Without it, a missing type would throw a
                ' NullReferenceException.
                Dim strStandardlohnart As String = AppSettings.LohnartenStamm.Find(Function(fc) fc.IsDefault).Nummer, strPauseLohnart As String = AppSettings.LohnartenStamm.Find(Function(fc) fc.LohnartTyp = 2).Nummer
                Dim strSchlechtwetterLohnart As String = AppSettings.LohnartenStamm.Find(Function(fc) fc.LohnartTyp = 3).Nummer, strFahrzeitLohnart As String = AppSettings.LohnartenStamm.Find(Function(fc) fc.LohnartTyp = 4).Nummer
                Dim strUeberstundenLohnart As String = objArbeitsZeitKonfig.UeberstundenLohnartNr

                'Arbeitsnotizen vom Webserver downloaden
                'nur wenn Mirco-Einstellung (=RegKeyCode) erfasst
                If Not String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                    strSelectedTask = "Herunterladen der Arbeitsnotizen"
                    SynchroData.GetDataArbeitsnotizen(pRefProtokollEintrag.Value, strErrMsg)
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        strInfotext = "Fehler beim " & strSelectedTask
                        SetInfoText(strInfotext)
                        pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                        GoTo endOfFunc
                    End If

                    'Arbeitsfortschritte vom Webserver downloaden
                    'nur wenn Mirco-Einstellung (=RegKeyCode) erfasst

                    strSelectedTask = "Herunterladen der Arbeitsfortschritte"
                    DownloadArbeitsfortschritte(pRefProtokollEintrag.Value, strErrMsg)
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        strInfotext = "Fehler beim " & strSelectedTask
                        SetInfoText(strInfotext)
                        pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                        GoTo endOfFunc
                    End If

                    strSelectedTask = "Herunterladen der Zeitwerte vom Webserver"

                    Dim lst As List(Of Zeitwert) = SynchroData.GetDataZeitwerteWebServer(strErrMsg)
                    If Not String.IsNullOrEmpty(strErrMsg) Then

                        strInfotext = "Fehler beim " & strSelectedTask
                        SetInfoText(strInfotext)
                        pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                        GoTo endOfFunc
                    End If

                    strSelectedTask = "Hinzufügen der heruntergeladen Zeitwerte zum Download-Protokoll"

                    ' Values are stamped with the current user and saved locally before they are
                    ' deleted on the server. A failed save therefore leaves them on the server.
                    lst.ForEach(Sub(zw) zw.DownloadVon = AppSettings.Benutzer.Name)
                    SynchroData.SetDataZeitwerte(EnumZeitwertTabelle.Download, lst, strErrMsg)

                    If Not String.IsNullOrEmpty(strErrMsg) Then

                        strInfotext = "Fehler beim " & strSelectedTask
                        SetInfoText(strInfotext)
                        pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                        GoTo endOfFunc
                    End If

                    strSelectedTask = "Löschen der heruntergeladen Zeitwerte auf dem Webserver"

                    If lst.Count > 0 Then
                        ' Distinct makes each server ID appear only once in the delete request.
                        SynchroData.DeleteZeitwerteWebServer(lst.Select(Function(zw) zw.ID_Zeitwert).Distinct.ToList, strErrMsg)
                        If Not String.IsNullOrEmpty(strErrMsg) Then

                            strInfotext = "Fehler beim " & strSelectedTask
                            SetInfoText(strInfotext)
                            pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                            GoTo endOfFunc
                        End If
                    End If
                    'aktuelle Daten aus der Download-Tabelle einlesen
                End If

                strSelectedTask = "Einlesen der Zeitwerte aus dem Download-Protokoll"

                Dim lstZeitwerte = SynchroData.GetDataZeitwerteAktuell(EnumZeitwertTabelle.Download, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then

                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                'Prüfen ob die DownloadVon-Spalte ausgefüllt ist,
                'wenn nicht Überschreiben mit dem Namen des angemeldeten Benutzers
                'Hintergrund: seit 19.05.01 wird der Mitarbeiter-Name auf dem Webserver erfasst
                '-----------------------------------------------------------------
                strSelectedTask = "Einstellen der DownloadVon-Spalte im Download-Protokoll"

                ' Only rows with an empty DownloadVon get the current user's name. Names that are
                ' already set are kept.
                lstZeitwerte.ForEach(Sub(zw)
                                         If String.IsNullOrEmpty(zw.DownloadVon) Then zw.DownloadVon = AppSettings.Benutzer.Name
                                     End Sub)
                SynchroData.SetDataZeitwerte(EnumZeitwertTabelle.Download, lstZeitwerte, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                'Aufbereitung der Zeitwerte
                'Funktion stellt sicher dass neue Zeitwerte in die Tabelle eingelesen werden
                'Die Zeitwerte stehen mit DownloadDatum = NULL zur Verarbeitung zur Verfügung
                '------------------------------------------------------------------------------
                strSelectedTask = "Aufbereiten der Zeitwerte"

                ZeitwertAufbereitung.ZeitwerteAufbereiten(objArbeitsZeitKonfig, lstZeitwerte, AppSettings.MitarbeiterStamm, AppSettings.ArbeitszeitGruppen, strStandardlohnart, strPauseLohnart, strSchlechtwetterLohnart, strFahrzeitLohnart, strUeberstundenLohnart, strStandardProjekt, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                strSelectedTask = "Übertragen der Zeitwerte in die Import-Tabelle"

                Dim datLastDownload As Date = Date.Now

                'Einlesen der neuen Zeitwerte und übertragen in die Import-Tabelle
                For Each objZeitwert As Zeitwert In lstZeitwerte
                    ' All values share one DownloadAm timestamp, and the same timestamp is then
                    ' written back to the re-read Download rows.
                    objZeitwert.RecordNr = 0
                    objZeitwert.DownloadAm = datLastDownload
                    objZeitwert.Import = True
                Next

                SynchroData.SetDataZeitwerte(EnumZeitwertTabelle.Import, lstZeitwerte, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                'Lesen der "aktuellen" Zeitwerte aus der Download-Tabelle
                '-----------------------------------------------------------------
                strSelectedTask = "Wieder-Einlesen der Zeitwerte aus dem Download-Protokoll"

                ' The Download table is read again after the Import insert. The DownloadAm stamp
                ' below is written to these current rows, not to the list that was inserted.
                lstZeitwerte = SynchroData.GetDataZeitwerteAktuell(EnumZeitwertTabelle.Download, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                'Download-Datum im Download-Protokoll einstellen
                '-----------------------------------------------------------------
                strSelectedTask = "Einstellen des Download-Datums im Download-Protokoll"

                lstZeitwerte.ForEach(Sub(zw) zw.DownloadAm = datLastDownload)
                SynchroData.SetDataZeitwerte(EnumZeitwertTabelle.Download, lstZeitwerte, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                strSelectedTask = "Einlesen der Zeitwerte aus der Import-Tabelle"
                lstZeitwerte = SynchroData.GetDataZeitwerteAktuell(EnumZeitwertTabelle.Import, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    strInfotext = "Fehler beim " & strSelectedTask
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                    GoTo endOfFunc
                End If

                ' The Import table decides whether anything is left to show. If it is empty, the
                ' exit code becomes ZeitwerteNotExist and the window is not opened.
                If lstZeitwerte.Count = 0 Then
                    AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ZeitwerteNotExist
                    strInfotext = "Es liegen derzeit keine neuen Zeitwerte vor."
                    SetInfoText(strInfotext)
                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext
                    GoTo endOfFunc
                End If

                strSelectedTask = "Anlegen fehlender Planer-/BZP-Projekte"

                If AppSettings.DataAccess.GetTableExists("Plan", "BZP_Projekte") Then

                    ' Keys combine the R/P marker with the number, so repair 5678 is "R5678" and
                    ' project 5678 is "P5678".
                    Dim lstPrjNr As List(Of String) = (From lst In lstZeitwerte Select If(lst.Reparatur, "R", "P") & lst.PrjNr).Distinct.ToList

                    For Each strPrjNr As String In lstPrjNr

                        ' Only numbers missing from the planner list are inserted. Numbers that
                        ' are also absent from ProjekteStamm are skipped without a message.
                        If IsNothing(AppSettings.ProjektePlanBZPProjekte.Find(Function(fc) String.Equals(If(fc.Reparatur, "R", "P") & fc.PrjNr, strPrjNr))) Then
                            Dim objProjektBZP As Projekt = AppSettings.ProjekteStamm.Find(Function(fc) String.Equals(If(fc.Reparatur, "R", "P") & fc.PrjNr, strPrjNr))
                            If Not IsNothing(objProjektBZP) Then
                                SynchroData.InsertDataPlanBZPProjekte(objProjektBZP.PrjNr, objProjektBZP.Suchbegriff, objProjektBZP.Reparatur, objProjektBZP.KundeNr, objProjektBZP.HName1, strErrMsg)
                                If Not String.IsNullOrEmpty(strErrMsg) Then
                                    strInfotext = "Fehler beim " & strSelectedTask & " (" & If(objProjektBZP.Reparatur, "Rep.", "Prj.") & "-Nr: " & objProjektBZP.PrjNr & ")"
                                    SetInfoText(strInfotext)
                                    pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)
                                    GoTo endOfFunc
                                End If
                            End If
                        End If

                    Next

                End If

                strSelectedTask = "Entfernen des Warte-Hinweises"

                SetInfoText(String.Empty)

                strSelectedTask = "Anzeigen des Zeitwerte-Fensters"

                Dim frm As New Zeitwerte
                frm.ItemsSource = lstZeitwerte
                ' The window receives the current log text and returns the full text, which
                ' replaces the entry instead of being appended to it.
                frm.ProtokollEintrag = pRefProtokollEintrag.Value
                frm.WindowStartupLocation = WindowStartupLocation.CenterScreen
                frm.ShowDialog()
                pRefProtokollEintrag.Value = frm.ProtokollEintrag

                If Not frm.ImportStarted Then
                    pRefProtokollEintrag.Value &= vbNewLine & "Es liegen Arbeitszeiten bzw. Lohnwerte vor, Import wurde nicht gestartet."
                End If

                frm = Nothing

            End Using

            ' Every early exit jumps to endOfFunc past this line, so only a run that reaches the
            ' window ends with the success code.
            AppSettings.ApplicationExitCode = AppSettings.ReturnValues.ZeitwerteDownloadSuccess

endOfFunc:

        Catch ex As Exception
            ' The message names the step recorded last in strSelectedTask. It is shown, logged and
            ' added to the log entry.
            strErrMsg = ErrorHelper.GetErrMsg(ex)
            strInfotext = "Fehler beim " & strSelectedTask
            SetInfoText(strInfotext)
            pRefProtokollEintrag.Value &= vbNewLine & strInfotext & ": " & ErrorHelper.TruncateErrMsg(strErrMsg)

            Logger.WriteEntry(strErrMsg, TraceEventType.Error)
            CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)

        End Try

    End Function

    ''' <summary>Upload der Dokumente (PDFs).</summary>
    Private Shared Sub StartAktionUploadDokumente(ByRef pstrProtokollEintrag As String)

        Try

            'Neuen Dokumentennamen erzeugen
            Dim strDokumentname As String = Guid.NewGuid.ToString & ".PDF"

            'Schauen ob in dieser Installationen schon Dokumente für den aktuellen Kunden / Reparatur vorhanden sind.
            If Not IsNothing(AppSettings.PrjNr) And Not IsNothing(AppSettings.DokuTyp) Then

                Dim lstDoku As List(Of DataObjects.Dokument) = SynchroData.GetDataDokumenteWebServer(AppSettings.PrjNr)

                Dim i As Integer = 0
                Dim strName As String = ""
                Do

                    i = i + 1
                    ' The name is KundeNr_PrjNr_TT_NN.pdf, and NN counts up from 01 until the name
                    ' is not on the server. Example: "K1234", "P5678" and DokuTyp 3 with _01
                    ' already taken give "K1234_P5678_03_02.pdf".
                    strName = AppSettings.KundeNr & "_" & AppSettings.PrjNr & "_" & AppSettings.DokuTyp.ToString("00") & "_" & i.ToString("00") & ".pdf"
                Loop Until IsNothing(lstDoku.Find(Function(fc) fc.DokuName = strName))

                strDokumentname = strName
            End If

            If WebServerClient.UpLoadFile(AppSettings.UploadFile, "ftp://files.example/Dokumente/" & strDokumentname, "ftp_user", "<FTP_PASSWORD>") Then

                ' The exit code comes from registering the uploaded name, and it also picks the
                ' log text.
                AppSettings.ApplicationExitCode = SynchroData.SetDataDokumentUploadRegister(strDokumentname)

                If AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DokumentUploadSuccess Then
                    pstrProtokollEintrag &= vbNewLine & "Upload Dokument: " & AppSettings.UploadFile & " erfolgreich abgeschlossen."
                Else
                    pstrProtokollEintrag &= vbNewLine & "Upload Dokument: " & AppSettings.UploadFile & ": Registierung in Tabelle 'Dokumente' bzw. 'DokumenteRegistierung' ist fehlgeschlagen."
                End If

            Else
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DokumentUploadFailed
                pstrProtokollEintrag &= vbNewLine & "Upload Dokument: " & AppSettings.UploadFile & " fehlgeschlagen."
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>Upload des Dokuments (PDF) das als MusterProjekt hochgeladen wurde.</summary>
    Private Shared Sub StartAktionUploadDokumenteMasterDokument(ByRef pstrProtokollEintrag As String)

        Try
            'Neuen Dokumentennamen erzeugen
            Dim _Dokumentname As String = Guid.NewGuid.ToString & ".PDF"

            Dim lstDoku As List(Of DataObjects.Dokument) = SynchroData.GetDataDokumenteWebServerMusterProjekte
            ' Master-project documents with the same Bezeichnung are collected and passed along
            ' with the new name to SetDataDokument.
            Dim lstdokufilterd As List(Of DataObjects.Dokument) = lstDoku.FindAll(Function(fc) fc.Bezeichnung = AppSettings.Bezeichnung)

            If WebServerClient.UpLoadFile(AppSettings.UploadFile, "ftp://files.example/Dokumente/" & _Dokumentname, "ftp_user", "<FTP_PASSWORD>") Then
                AppSettings.ApplicationExitCode = SynchroData.SetDataDokument(_Dokumentname, lstdokufilterd)

                If AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DokumentUploadSuccess Then
                    pstrProtokollEintrag &= vbNewLine & "Upload Dokument: " & AppSettings.UploadFile & " erfolgreich abgeschlossen."
                Else
                    pstrProtokollEintrag &= vbNewLine & "Upload Dokument: " & AppSettings.UploadFile & ": Registierung in Tabelle 'Dokumente' bzw. 'DokumenteRegistierung' ist fehlgeschlagen."
                End If
            Else
                AppSettings.ApplicationExitCode = AppSettings.ReturnValues.DokumentUploadFailed
                pstrProtokollEintrag &= vbNewLine & "Upload Dokument: " & AppSettings.UploadFile & " fehlgeschlagen."
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>Upload des Kataloges.</summary>
    Private Shared Sub StartAktionUploadKatalog(ByRef pstrProtokollEintrag As String)

        Try

            ' Reads its input from the settings. The return code becomes the exit code and selects
            ' the log line, and codes not listed below add no line.
            AppSettings.ApplicationExitCode = SynchroData.SetDataKatalogUpload()

            Select Case AppSettings.ApplicationExitCode
                Case AppSettings.ReturnValues.KatalogXMLFileNotExist : pstrProtokollEintrag &= vbNewLine & "Katalog: " & AppSettings.XML & " liegt nicht vor."                            'fehlende Katalogdatei
                Case AppSettings.ReturnValues.KatalogXMLFileFormatError : pstrProtokollEintrag &= vbNewLine & "ungültiges Format der Katalogdatei: " & AppSettings.XML & " (Formatfehler)." 'fehlerhaftes Datenformat
                Case AppSettings.ReturnValues.KatalogUploadSuccess : pstrProtokollEintrag &= vbNewLine & "Upload des Kataloges war erfolgreich."                                        'Erfolg
                Case AppSettings.ReturnValues.KatalogSQLError : pstrProtokollEintrag &= vbNewLine & "Fehler bei der SQL Aktion(Insert)."                                           'SQL-Fehler
                Case AppSettings.ReturnValues.KatalogUploadFailedSonstige : pstrProtokollEintrag &= vbNewLine & "Fehler beim Upload des Kataloges."                                            'Fehler beim Upload
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub
    ''' <summary>Upload der Projekte.</summary>
    Private Shared Sub StartAktionUploadProjekte(ByRef pstrProtokollEintrag As String)

        Try

            Dim strErrMsg As String = String.Empty
            'aufgrund von ggf. hohen Datenvolumen sucher 'am Stück' --> als separate Funktion ausgelagert
            AppSettings.ApplicationExitCode = SynchroData.SetDataSynchronisierungProjekte(AppSettings.XML, pstrProtokollEintrag)

            ' Only XMLSuccess counts as success. Every other return code gets the same failure
            ' text on screen and in the log.
            If AppSettings.ApplicationExitCode = AppSettings.ReturnValues.XMLSuccess Then
                SetInfoText("Upload der Projekte war erfolgreich.")
                pstrProtokollEintrag &= vbNewLine & "Upload der Projekte war erfolgreich."
            Else
                SetInfoText("Upload der Projekte ist fehlgeschlagen.")
                pstrProtokollEintrag &= vbNewLine & "Upload der Projekte ist fehlgeschlagen."
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

#End Region

End Class
