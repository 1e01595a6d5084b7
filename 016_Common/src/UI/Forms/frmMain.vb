' Main window of a telephony client. It watches a configured TAPI line through the AddTapi
' library, keeps a per-user call list in the database, opens a tab with a PhoneCallInfoControl for
' each call, and dials numbers taken from the address search, the call list or an external
' phone-book program. Evt_frmMain_Load builds the settings, checks the licence and customer
' record, starts TAPI and three hotkeys, and logs the user in; the company selection that follows
' loads the call list and opens the line. TAPI events run through IncomingCall, OutgoingCall and
' CallDisconnected, which marshal to the UI thread, strip or add the outside-line prefix, fill the
' shared _CurrentCallLog in GetAnruflisteObjekt and store it through SaveCall, which reloads the
' grid. Settings changes reported by the settings object are written one property at a time.
' Closing the window only hides it to the notification area unless FormSchließen set _Close first.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports LIC_Check_Interfaces
Imports Traysoft.AddTapi

Namespace UI.Forms
''' <summary>
''' The form lives for the whole session. A normal close only hides it, and the TAPI subscriptions,
''' hotkeys and settings object set up in Load stay in place until FormSchließen lets the close go
''' through.
''' </summary>
Public Class frmMain
#Region "Fields"
    ''' <summary>
    ''' Filter indices for cmbFilterAnrufliste. They must match the order in which Load adds the
    ''' three entries, because LadeAnrufeliste maps the selected index back to a status string
    ''' through these values.
    ''' </summary>
    Const ANRUFLISTE_FILTER_ALLE As Integer = 0
    Const ANRUFLISTE_FILTER_EINGEHENDE As Integer = 1
    Const ANRUFLISTE_FILTER_AUSGEHENDE As Integer = 2

    ''' <summary>
    ''' MOD_CTRL is the Control modifier flag passed to RegisterHotKey. WM_HOTKEY is the window
    ''' message that Windows posts to this form's handle when a registered hotkey is pressed;
    ''' WndProc filters on it.
    ''' </summary>
    Const MOD_CTRL As Integer = &H2
    Const WM_HOTKEY As Integer = &H312
    ''' <summary>
    ''' Outside-line prefix copied from the settings by OpenTapiLine. Dial prepends it, while
    ''' IncomingCall and CallDisconnected strip it from caller IDs unless
    ''' _TelefonanlageFiltertAmtskennziffer says the phone system already removes it.
    ''' </summary>
    Dim _Amtskennziffer As String = ""
    ''' <summary>
    ''' Length threshold held as text and converted to Integer in Dial: numbers whose length does
    ''' not exceed it are dialled without the prefix. When it is empty, the prefix goes in front of
    ''' every dialled number.
    ''' </summary>
    Dim _AmtskennzifferWennTelNrZeichen As String = ""
    ''' <summary>
    ''' Used only in Load to tick the matching menu item; LadeAnrufeliste reads the count from the
    ''' settings object instead.
    ''' </summary>
    Dim _AnzahlLetzteAnrufeAnzeigen As Integer = 0
    Dim _AppSettings As Classes.AppSettings = Nothing
    Dim _Benutzer As VelvelorPasswd = Nothing
    ''' <summary>
    ''' Set only by FormSchließen. While it is False, Evt_frmMain_FormClosing cancels the close and
    ''' hides the form instead.
    ''' </summary>
    Dim _Close As Boolean
    ''' <summary>
    ''' Call-log row for the call being handled, shared by the TAPI paths and the hotkeys.
    ''' GetAnruflisteObjekt replaces or refreshes it and SaveCall persists it.
    ''' </summary>
    Dim _CurrentCallLog As Anrufliste = Nothing
    Dim _DataService As Classes.DataService
    Dim _EntgangeneNichtAnzeigen As Boolean
    Dim _FensterInVordergrundEingehendeAnrufe As Boolean = False
    Dim _MediaModeInteractiveVoice As Boolean = False
    Dim _SuchMaskenService As Classes.SuchMaskenService
    ''' <summary>
    ''' Call last reported by an IncomingCall or OutgoingCall event. The connected and disconnected
    ''' handlers compare its CallerID with the event's call to decide whether the event concerns
    ''' this call.
    ''' </summary>
    Dim _TapiCall As TapiCall = Nothing
    ''' <summary>
    ''' Line picked by OpenTapiLine by matching the configured line name. Dial refuses to dial while
    ''' it is Nothing or closed.
    ''' </summary>
    Dim _TapiLine As TapiLine = Nothing
    Dim _TelefonanlageFiltertAmtskennziffer As Boolean = False

    ''' <summary>
    ''' Registers a system-wide hotkey whose WM_HOTKEY messages carry the given id. Load uses ids
    ''' 100, 200 and 300, and WndProc and Evt_frmMain_FormClosing use the same ids.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="RegisterHotKey")>
    Private Shared Function RegisterHotKey(hwnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Integer
    End Function

    <DllImport("User32.dll", EntryPoint:="UnregisterHotKey")>
    Private Shared Function UnregisterHotKey(hwnd As IntPtr, id As Integer) As Integer
    End Function
#End Region

#Region "Constructor"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

#End Region

#Region "Event Handler"
    ''' <summary>
    ''' Places an outgoing call with the text in cmbTelephoneNumber through Dial; it does not act on
    ''' _TapiCall.
    ''' </summary>
    Private Sub Evt_btnAcceptCall_Click(sender As Object, e As EventArgs) Handles btnAcceptCall.Click
        Dial()
    End Sub

    Private Sub Evt_btnAllCalls_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub Evt_btnAnrufliste_Click(sender As Object, e As EventArgs) Handles btnAnrufliste.Click
        Try
            ' The new flag comes from the grid's current visibility rather than from the stored
            ' flag, so the button toggles what the user actually sees. AnruflisteGridEinAusblenden
            ' then applies the flag to the grid and the window height.
            If CType(gridAnrufliste.Visible, Boolean) Then
                _AppSettings.Einstellungen.AnruflisteAnzeigen = False
            Else
                _AppSettings.Einstellungen.AnruflisteAnzeigen = True
            End If
            AnruflisteGridEinAusblenden()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnDetails_Click(sender As Object, e As EventArgs) Handles btnDetails.Click
    End Sub

    Private Sub Evt_btnHangUpCall_Click(sender As Object, e As EventArgs) Handles btnHangUpCall.Click
        Try
            If Not _TapiCall Is Nothing Then
                _TapiCall.Disconnect()
                ' Dropping the reference and the number list after Disconnect makes a second click
                ' do nothing.
                _TapiCall = Nothing
                cmbTelephoneNumber.Items.Clear()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnPhoneBook_Click(sender As Object, e As EventArgs) Handles btnPhoneBook.Click
        Try
            TelefonbuchAnbindung()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the address search dialog and loads the chosen contact's or address's numbers into
    ''' cmbTelephoneNumber, ready for Dial.
    ''' </summary>
    Private Sub Evt_btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        Try
            Dim errMsg As String = String.Empty
            Dim strAdressSuche As String
            strAdressSuche = _SuchMaskenService.AdressSuche(_AppSettings.Einstellungen.BenutzerNr, errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then
                Windows.Forms.MessageBox.Show("Fehler bei der Adress-Suche:" & vbCrLf & errMsg, "WinTelefonie - Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                If Not String.IsNullOrEmpty(strAdressSuche) Then
                    ' The search result is parsed as a one-character address kind, a customer
                    ' number, a comma and a record number. For "X100,7" the kind is "X" and the
                    ' record number is 7. For "X100,0" the record number is 0, and the Else branch
                    ' extracts "100" as the customer number.
                    Dim strAdressArt As String = Strings.Left(strAdressSuche, 1)
                    Dim eAdressgruppe As EnumAdressgruppe = Adresse.GetAdressgruppe(strAdressArt)
                    Dim strTempRecNr As String = strAdressSuche.Substring(strAdressSuche.IndexOf(",") + 1)
                    Dim intRecNr As Integer
                    Integer.TryParse(strTempRecNr, intRecNr)
                    ' A positive record number selects a contact person. Zero, or text that does
                    ' not parse, falls back to loading the whole address by customer number.
                    If intRecNr > 0 Then 'Ansprechpartner 
                        Dim AP As Ansprechpartner = _DataService.GetAnsprechpartnerByRecordNr(eAdressgruppe, intRecNr, errMsg)
                        If Not String.IsNullOrEmpty(errMsg) Then
                            Dim msg As String = "Fehler beim Laden des Ansprechpartners aus der Datenbank"
                            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            Exit Sub
                        Else
                            TelefonnummernInComboBox(AP)
                        End If
                    Else
                        Dim strKundenNr As String
                        ' Takes the text between the kind character and the comma: Left cuts
                        ' before the comma and Mid drops the first character.
                        strKundenNr = Mid(Strings.Left(strAdressSuche, strAdressSuche.IndexOf(",")), 2) 'Adresse
                        Dim adr As Adresse = _DataService.GetAdresseByKundenNr(eAdressgruppe, strKundenNr, errMsg)
                        If Not String.IsNullOrEmpty(errMsg) Then
                            Dim msg As String = "Fehler beim Laden der Adresse aus der Datenbank"
                            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            Exit Sub
                        Else
                            TelefonnummernInComboBox(adr)
                        End If
                    End If
                    ' Index 0 exists in both branches because TelefonnummernInComboBox always
                    ' appends an empty entry; with no stored numbers, the selection is that empty
                    ' entry.
                    cmbTelephoneNumber.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the grid with the chosen filter without touching the TAPI line. Load sets index 0
    ''' before any company is bound, and LadeAnrufeliste returns early in that case.
    ''' </summary>
    Private Sub Evt_cmbFilterAnrufliste_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFilterAnrufliste.SelectedIndexChanged
        LadeAnrufeliste(False, cmbFilterAnrufliste.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Attached in code rather than with Handles, so Anmeldung can detach it while rebinding the
    ''' company list. Passing True means a company selection that loads the list also runs
    ''' OpenTapiLine, which is how the line first gets opened after login.
    ''' </summary>
    Private Sub Evt_cmbFirma_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            LadeAnrufeliste(True, cmbFilterAnrufliste.SelectedIndex)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Enter dials the typed number, and Ctrl+N pulls the next number from the phone-book files
    ''' through NeueTelefonnummer.
    ''' </summary>
    Private Sub Evt_cmbTelephoneNumber_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles cmbTelephoneNumber.KeyDown
        Try
            If e.KeyCode = Windows.Forms.Keys.Enter Then
                Dial()
            End If
            If e.Control AndAlso e.KeyCode = Windows.Forms.Keys.N Then
                NeueTelefonnummer()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Persists one setting per change notification: the changed property's name is passed as a
    ''' one-element list, so only that value is written. An empty or missing property name is
    ''' ignored.
    ''' </summary>
    Private Sub Evt_Einstellungen_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        Try
            If Not String.IsNullOrEmpty(e.PropertyName) Then
                Dim errMsg As String = ""
                Dim PropertyNames As New List(Of String)
                PropertyNames.Add(e.PropertyName)
                _DataService.UpdateXTelefoniePlusGlobalEinstellungen(_AppSettings.Einstellungen, errMsg, PropertyNames)
                If Not String.IsNullOrEmpty(errMsg) Then
                    Dim msg As String = "Fehler beim Speichern der WinTelefonie-Einstellungen."
                    CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Has two outcomes. After FormSchließen it is a real close; otherwise it is a hide to the
    ''' notification area, from which Evt_NotifyIcon1_MouseDoubleClick restores the window.
    ''' </summary>
    Protected Sub Evt_frmMain_FormClosing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.FormClosing
        Try
            If _Close Then
                e.Cancel = False
                If Not IsNothing(_AppSettings) AndAlso Not IsNothing(_AppSettings.Einstellungen) Then
                    ' Copies the grid's last visibility into the settings object before the form
                    ' goes away.
                    _AppSettings.Einstellungen.AnruflisteAnzeigen = gridAnrufliste.Visible
                End If
                ' Releases the three hotkey ids registered in Load; without this they would stay
                ' registered for this window's handle.
                UnregisterHotKey(Me.Handle, 100)
                UnregisterHotKey(Me.Handle, 200)
                UnregisterHotKey(Me.Handle, 300)
            Else
                ' Cancelling keeps the form, the TAPI subscriptions and the open line alive while
                ' the window is hidden, so incoming calls are still handled and bring the form
                ' back.
                e.Cancel = True
                Me.Hide()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Protected Sub Evt_frmMain_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.Control AndAlso e.KeyCode = Windows.Forms.Keys.N Then
                NeueTelefonnummer()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Startup runs in this order: read paths and database access from the registry and ini files,
    ''' check the licence and customer record, start TAPI and the hotkeys, load the stored settings,
    ''' log in, create the empty call tab and restore the window layout. A failed check before TAPI
    ''' starts closes the form through FormSchließen.
    ''' </summary>
    Public Sub Evt_frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim blnErrOccured As Boolean = False
        Try
            Dim AS1 As Classes.AppSettings = GetAppSettings()
            If String.IsNullOrEmpty(AS1.VelvelorPathServer) Then
                Windows.Forms.MessageBox.Show("Velvelor konnte nicht gefunden werden. Bitte überprüfen Sie die Einträge in der Registry.")
                FormSchließen()
                Exit Sub
            End If
            Logger.WriteEntry("ProgrammStart", TraceEventType.Verbose, "")
            Dim objLIC As ILizenzierung = Nothing
            ' A failed licence check ends startup through FormSchließen.
            If Not Lizenzierung.LizenzPruefung(Me, AS1.WinLizenzierungPath, AS1.DataAccess.DatabasePath, AS1.DataAccess.Server, AS1.DataAccess.Password, AS1.DataAccess.User, 1400, objLIC) Then
                FormSchließen()
                Exit Sub
            End If
            Dim VelvelorTransmitRep As New VelvelorTransmitRepository(AS1.DataAccess)
            Dim errmsg As String = ""
            Dim VelvelorTransmit As VelvelorTransmit = VelvelorTransmitRep.Get(errmsg)
            If Not String.IsNullOrEmpty(errmsg) Then
                Dim msg As String = "Fehler beim Einlesen der Calvario-Kundendaten"
                Windows.Forms.MessageBox.Show(msg & vbCrLf & vbCrLf & errmsg, "WinTelefonie - Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                FormSchließen()
                Exit Sub
            End If
            ' A missing record, or an empty Kunde value, is treated as not set up and also ends
            ' startup.
            If IsNothing(VelvelorTransmit) OrElse String.IsNullOrEmpty(VelvelorTransmit.Kunde) Then
                Windows.Forms.MessageBox.Show("Sie haben keine Berechtigung WinTelefoniePlus zu starten, bitte führen Sie das Setup aus" & vbCrLf & "oder wenden Sie sich an den Calvario-Support", "KundenNr nicht vorhanden", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                FormSchließen()
                Exit Sub
            End If
            ' From this point on, an exception that reaches the Catch below is shown without
            ' closing the form.
            blnErrOccured = True
            TapiApp.SerialNumber = "YOUR-ADDTAPI-SERIAL-NUMBER"
            ' Initialisation comes before the event subscriptions below and before any
            ' OpenTapiLine call, which enumerates TapiApp.Lines.
            TapiApp.Initialize("WinTelefoniePlus")
            _AppSettings = AS1
            _SuchMaskenService = New Classes.SuchMaskenService(_AppSettings.DataAccess, _AppSettings.TelerikTheme)
            _DataService = New Classes.DataService(_AppSettings.DataAccess)
            _Benutzer = New VelvelorPasswd

            RegisterHotKey(Me.Handle, 100, MOD_CTRL, Windows.Forms.Keys.N)
            RegisterHotKey(Me.Handle, 200, MOD_CTRL, Windows.Forms.Keys.K)
            RegisterHotKey(Me.Handle, 300, MOD_CTRL, Windows.Forms.Keys.I)
            AddHandler TapiApp.IncomingCall, AddressOf Evt_TapiApp_IncomingCall
            AddHandler TapiApp.OutgoingCall, AddressOf Evt_TapiApp_OutgoingCall
            AddHandler TapiApp.TapiError, AddressOf Evt_TapiApp_TapiError
            AddHandler TapiApp.CallConnected, AddressOf Evt_TapiApp_CallConnected
            AddHandler TapiApp.CallDisconnected, AddressOf Evt_TapiCall_CallDisconnected
            AddHandler cmbFirma.SelectedIndexChanged, AddressOf Evt_cmbFirma_SelectedIndexChanged
            AddHandler tsmiLetzte10Anzeigen.CheckedChanged, AddressOf Evt_tsmiLetzteAnzeigen_CheckedChanged
            AddHandler tsmiLetzte20Anzeigen.CheckedChanged, AddressOf Evt_tsmiLetzteAnzeigen_CheckedChanged
            AddHandler tsmiLetzte30Anzeigen.CheckedChanged, AddressOf Evt_tsmiLetzteAnzeigen_CheckedChanged

            ' Entries are added in the order of the ANRUFLISTE_FILTER_ constants. Setting the
            ' index fires Evt_cmbFilterAnrufliste_SelectedIndexChanged, which does nothing yet
            ' because no company is selected.
            cmbFilterAnrufliste.Items.Clear()
            cmbFilterAnrufliste.Items.Add("Alle Anrufe anzeigen")
            cmbFilterAnrufliste.Items.Add("Eingehende anzeigen")
            cmbFilterAnrufliste.Items.Add("Ausgehende anzeigen")
            cmbFilterAnrufliste.SelectedIndex = ANRUFLISTE_FILTER_ALLE

            ' The settings object is replaced by the stored one. An error here returns early and
            ' leaves the form open without login, company list or call tab.
            _AppSettings.Einstellungen = _DataService.GetXTelefoniePlusGlobalEinstellungen(errmsg)
            If Not String.IsNullOrEmpty(errmsg) Then
                Dim msg As String = "Fehler beim Laden der WinTelefonie-Einstellungen."
                CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errmsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Exit Sub
            End If
            ' Because the subscription comes after loading, the load itself is not written back.
            ' The menu assignments below, however, can raise CheckedChanged handlers that set
            ' settings properties and so reach Evt_Einstellungen_PropertyChanged.
            AddHandler _AppSettings.Einstellungen.PropertyChanged, AddressOf Evt_Einstellungen_PropertyChanged
            _AppSettings.FirmenNr = _AppSettings.Einstellungen.Letzte_Firma
            _EntgangeneNichtAnzeigen = _AppSettings.Einstellungen.AnruflisteEntgangeneNichtAnzeigen
            ' When the state changes, setting Checked raises
            ' Evt_tsmiEntgangeneNichtAnzeigen_CheckedChanged, which writes the same value back to
            ' the settings and the field.
            tsmiEntgangeneNichtAnzeigen.Checked = _EntgangeneNichtAnzeigen
            ' A stored count of 0 is treated as 30. Any value other than 10 or 20 ticks the 30
            ' item, and if that item's state changes, its CheckedChanged handler stores 30.
            _AnzahlLetzteAnrufeAnzeigen = If(_AppSettings.Einstellungen.AnruflisteAnzahlLetzteAnrufeAnzeigen <> 0, _AppSettings.Einstellungen.AnruflisteAnzahlLetzteAnrufeAnzeigen, 30)
            Select Case _AnzahlLetzteAnrufeAnzeigen
                Case 10
                    tsmiLetzte10Anzeigen.Checked = True
                Case 20
                    tsmiLetzte20Anzeigen.Checked = True
                Case Else
                    tsmiLetzte30Anzeigen.Checked = True
            End Select
            ' False uses the stored user number and prompts for a password only when it is 0.
            ' Anmeldung binds the company list, and the resulting selection change loads the call
            ' list and opens the TAPI line.
            Anmeldung(False)
            ' Creates the placeholder tab. With an empty number its title trims to "Anruf", which
            ' InitializePhoneCallInfoControl removes as soon as a real call tab is added.
            InitializePhoneCallInfoControl(New Anrufliste, Nothing)
            'Form-Window
            Dim strFormWindow As String = _AppSettings.Einstellungen.FrmMain_Window
            ' FrmMain_Window holds left, top, width, height and window state separated by spaces,
            ' as written by Evt_frmMain_ResizeEnd. Split() with no arguments splits on whitespace,
            ' and the strings are converted implicitly to the Integer properties.
            If Not String.IsNullOrEmpty(strFormWindow) Then
                Dim strValues() As String = strFormWindow.Split()
                Me.Left = strValues(0)
                Me.Top = strValues(1)
                Me.Width = strValues(2)
                Me.Height = strValues(3)
                Me.WindowState = strValues(4)
            End If
            ' A saved position with a negative top or left is pulled back to 0 so the title bar
            ' stays reachable.
            If Me.Top < 0 Then
                Me.Top = 0
            End If
            If Me.Left < 0 Then
                Me.Left = 0
            End If
            ' Runs last so the grid visibility setting can override the restored height.
            AnruflisteGridEinAusblenden()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            ' Only failures before TAPI initialisation close the form; later ones leave it running
            ' with whatever was set up.
            If Not blnErrOccured Then
                FormSchließen()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores the window geometry, converted to device-independent units, plus the window state. It
    ''' uses the five-field layout that Evt_frmMain_Load and AnruflisteGridEinAusblenden read back
    ''' by index.
    ''' </summary>
    Private Sub Evt_frmMain_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Dim dbxl As Double = 0     'double left position
        Dim dbxt As Double = 0      'double top position
        Dim dbxw As Double = 0     'double width
        Dim dbxh As Double = 0     'double height
        dbxl = PixelHelper.PixelsToDipsX(Me.Left)
        dbxh = PixelHelper.PixelsToDipsY(Me.Height)
        dbxt = PixelHelper.PixelsToDipsY(Me.Top)
        dbxw = PixelHelper.PixelsToDipsX(Me.Width)
        _AppSettings.Einstellungen.FrmMain_Window = dbxl.ToString & " " & dbxt.ToString & " " & dbxw.ToString & " " & dbxh.ToString & " " & Me.WindowState
    End Sub

    ''' <summary>
    ''' Opens a call tab for a row of the call list and puts its number into cmbTelephoneNumber for
    ''' a call back.
    ''' </summary>
    Private Sub Evt_gridAnrufliste_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridAnrufliste.CellDoubleClick
        Try
            Dim intRow As Integer
            intRow = e.RowIndex
            ' RowIndex is -1 when the header is double-clicked.
            If intRow < 0 Then Exit Sub
            ' The row index is used directly as an index into the bound list, which relies on the
            ' grid showing the rows in list order.
            Dim lstCallLogs As List(Of Anrufliste) = CType(gridAnrufliste.DataSource, List(Of Anrufliste))
            Dim objCallLog As Anrufliste = lstCallLogs.Item(intRow)
            Dim strErrMsg As String = ""
            Dim adr As Adresse = Nothing
            ' The address is looked up only when the row carries both a customer kind and a
            ' customer number; otherwise the tab opens without an address.
            If Not String.IsNullOrEmpty(objCallLog.KundenNr) And Not String.IsNullOrEmpty(objCallLog.KundenArt) Then
                Dim eAdressgruppe As EnumAdressgruppe = Adresse.GetAdressgruppe(objCallLog.KundenArt)
                adr = _DataService.GetAdresseByKundenNr(eAdressgruppe, objCallLog.KundenNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim msg As String = "Fehler beim Laden der Adresse aus der Datenbank"
                    CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If
            End If
            InitializePhoneCallInfoControl(objCallLog, adr)
            cmbTelephoneNumber.Text = objCallLog.TelefonNummer
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_gridAnrufliste_ColumnHeaderMouseClick(sender As Object, e As Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridAnrufliste.ColumnHeaderMouseClick
    End Sub

    ''' <summary>
    ''' Every data exception is logged. Format errors are swallowed so a badly formatted cell does
    ''' not interrupt the grid, while any other exception is rethrown by the grid.
    ''' </summary>
    Private Sub Evt_gridAnrufliste_DataError(sender As Object, e As Windows.Forms.DataGridViewDataErrorEventArgs) Handles gridAnrufliste.DataError
        Try
            If Not IsNothing(e.Exception) Then
                Logger.WriteEntry(ErrorHelper.GetErrMsg(e.Exception, False), TraceEventType.Error, "")
            End If
            If Not IsNothing(e.Exception) AndAlso TypeOf e.Exception Is System.FormatException Then
                e.ThrowException = False
            Else
                e.ThrowException = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart to the hide in Evt_frmMain_FormClosing: restores the window from the
    ''' notification area.
    ''' </summary>
    Private Sub Evt_NotifyIcon1_MouseDoubleClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Try
            Me.Show()
            Me.WindowState = FormWindowState.Normal
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#Region "PhoneCallInfoControl Handler"
    ''' <summary>
    ''' Each PhoneCallInfoControl sits alone in its own TabPage, so its parent is the tab to remove.
    ''' </summary>
    Private Sub Evt_PhoneCallInfoControl_Closed(sender As Controls.PhoneCallInfoControl)
        Try
            Dim tabPage As TabPage = Nothing
            tabPage = CType(sender.Parent, TabPage)
            TabControl1.TabPages.Remove(tabPage)
            ' When the last tab goes, the number list is cleared and a blank placeholder tab is
            ' created, so the tab control does not stay empty.
            If TabControl1.TabPages.Count = 0 Then
                cmbTelephoneNumber.Items.Clear()
                InitializePhoneCallInfoControl(New Anrufliste, Nothing)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handles tabs the same way as Closed, then reloads the call list with the current filter so
    ''' the saved entry appears in the grid.
    ''' </summary>
    Private Sub Evt_PhoneCallInfoControl_Saved(sender As Controls.PhoneCallInfoControl)
        Try
            Dim tabPage As TabPage = Nothing
            tabPage = CType(sender.Parent, TabPage)
            TabControl1.TabPages.Remove(tabPage)
            If TabControl1.TabPages.Count = 0 Then
                cmbTelephoneNumber.Items.Clear()
                InitializePhoneCallInfoControl(New Anrufliste, Nothing)
            End If
            LadeAnrufeliste(False, cmbFilterAnrufliste.SelectedIndex)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Tapi Handler"
    ''' <summary>
    ''' Raised when a call is answered. It acts only on the call tracked in _TapiCall, matched by
    ''' CallerID.
    ''' </summary>
    Private Sub Evt_TapiApp_CallConnected(sender As Object, e As TapiEventArgs)
        Dim strPhoneNumber As String = ""
        Try
            If _TapiCall.CallerID = e.Call.CallerID Then
                ' An answered incoming call goes to IncomingCall with the connected flag, which
                ' updates the existing log row to the accepted status instead of opening another
                ' tab.
                If e.Call.Direction = TapiCallDirection.Outgoing Then
                    'AusgehendeRufnummern
                    strPhoneNumber = e.Call.CalledID
                Else
                    strPhoneNumber = e.Call.CallerID
                    'Abhängig von Telefonanlage 
                    Logger.WriteEntry("CallConnected: " & strPhoneNumber & " CallID: " & e.Call.CallID.ToString, TraceEventType.Information, "")
                    IncomingCall(strPhoneNumber, True, e.Call.Guid, e.Call.CallID)
                End If
            End If
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
        End Try
    End Sub

    Private Sub Evt_TapiApp_IncomingCall(ByVal sender As System.Object, ByVal args As Traysoft.AddTapi.TapiEventArgs)
        Dim strPhoneNumber As String = ""
        Try
            ' Only calls on the line named in the settings are handled. The window is shown if it
            ' is hidden, and the call becomes the tracked _TapiCall.
            If args.Line.Name = _AppSettings.Einstellungen.TapiLine Then
                If Me.Visible = False Then
                    Me.Show()
                    Me.WindowState = FormWindowState.Normal
                End If
                _TapiCall = args.Call
                strPhoneNumber = args.Call.CallerID
                Logger.WriteEntry("Event Incoming Call " & args.Call.CallerID, TraceEventType.Information, "")
                'Abhängig von Telefonanlage 
                IncomingCall(strPhoneNumber, False, args.Call.Guid, args.Call.CallID)

            End If
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Tracks the new outgoing call and records it through OutgoingCall. Unlike the incoming
    ''' handler, it does not compare the line name.
    ''' </summary>
    Private Sub Evt_TapiApp_OutgoingCall(sender As Object, e As TapiEventArgs)
        Try
            _TapiCall = e.Call
            Logger.WriteEntry("Event Outgoing Call" &
                              " TelNr: " & e.Call.CalledID &
                              " CallID: " & e.Call.CallID.ToString, TraceEventType.Information, "")
            OutgoingCall(e.Call.CalledID, e.Call.Guid, e.Call.CallID)
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
        End Try
    End Sub

    Private Sub Evt_TapiApp_TapiError(sender As Object, e As TapiErrorEventArgs)
    End Sub

    ''' <summary>
    ''' Records missed calls. If the call was answered, CallConnected has already set the row to the
    ''' accepted status, so only an incoming call whose row still has the plain incoming status
    ''' reaches CallDisconnected.
    ''' </summary>
    Private Sub Evt_TapiCall_CallDisconnected(sender As Object, e As TapiEventArgs)
        Dim strPhoneNumber As String = ""
        Try
            If _TapiCall.CallerID = e.Call.CallerID Then
                Logger.WriteEntry("Call Disconnected: " & e.Call.CallerID & " CurrentCall: " & e.Call.CallID.ToString, TraceEventType.Information, "")
                If e.Call.Direction = TapiCallDirection.Incoming And _CurrentCallLog.Status = "Eingehend" Then
                    CallDisconnected(e.Call.CallerID, e.Call.Guid, e.Call.CallID, _CurrentCallLog.Status)
                End If
            End If
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' True forces the password prompt, so the user can switch to another account.
    ''' </summary>
    Private Sub Evt_tsmiAnmeldung_Click(sender As Object, e As EventArgs) Handles tsmiAnmeldung.Click
        Try
            Anmeldung(True)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the choice in the settings and in the field read by LadeAnrufeliste; the grid picks
    ''' it up on its next reload.
    ''' </summary>
    Private Sub Evt_tsmiEntgangeneNichtAnzeigen_CheckedChanged(sender As Object, e As EventArgs) Handles tsmiEntgangeneNichtAnzeigen.CheckedChanged
        _AppSettings.Einstellungen.AnruflisteEntgangeneNichtAnzeigen = tsmiEntgangeneNichtAnzeigen.Checked
        _EntgangeneNichtAnzeigen = tsmiEntgangeneNichtAnzeigen.Checked
    End Sub

    ''' <summary>
    ''' Shared by the three count items to make them behave like radio buttons. Unchecking the other
    ''' two raises this handler for them, but their branch does nothing when unchecked, so there is
    ''' no loop. The grid uses the new count on its next reload.
    ''' </summary>
    Private Sub Evt_tsmiLetzteAnzeigen_CheckedChanged(sender As Object, e As EventArgs)
        Dim tsmiBuffer As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Select Case tsmiBuffer.Name
            Case "tsmiLetzte10Anzeigen"
                If tsmiLetzte10Anzeigen.Checked Then
                    tsmiLetzte20Anzeigen.Checked = False
                    tsmiLetzte30Anzeigen.Checked = False
                    _AppSettings.Einstellungen.AnruflisteAnzahlLetzteAnrufeAnzeigen = 10
                End If
            Case "tsmiLetzte20Anzeigen"
                If tsmiLetzte20Anzeigen.Checked Then
                    tsmiLetzte10Anzeigen.Checked = False
                    tsmiLetzte30Anzeigen.Checked = False
                    _AppSettings.Einstellungen.AnruflisteAnzahlLetzteAnrufeAnzeigen = 20
                End If
            Case "tsmiLetzte30Anzeigen"
                If tsmiLetzte30Anzeigen.Checked Then
                    tsmiLetzte10Anzeigen.Checked = False
                    tsmiLetzte20Anzeigen.Checked = False
                    _AppSettings.Einstellungen.AnruflisteAnzahlLetzteAnrufeAnzeigen = 30
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Goes through FormSchließen so the close is not turned into a hide.
    ''' </summary>
    Private Sub Evt_tsmiSchliessen_Click(sender As Object, e As EventArgs) Handles tsmiSchliessen.Click
        Try
            FormSchließen()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' After the settings dialog, OpenTapiLine reapplies the dialling settings and opens the newly
    ''' configured line if it is not open yet.
    ''' </summary>
    Private Sub Evt_tsmiTapi_Click(sender As Object, e As EventArgs) Handles tsmiTapi.Click
        Try
            Dim frmS As New frmSettings(_AppSettings)
            frmS.Initialize()
            frmS.ShowDialog()
            OpenTapiLine()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Identifies the user and rebinds the company list. If the stored user number is 0, or a
    ''' prompt is forced, the user is asked for a password; otherwise the stored number is used.
    ''' Whichever exit is taken, the Finally block leaves one subscription of
    ''' Evt_cmbFirma_SelectedIndexChanged, provided there was at most one on entry.
    ''' </summary>
    Private Sub Anmeldung(pbolGetUserByPasswd As Boolean)
        Try
            Dim errMsg As String = ""
            Dim WinPW As VelvelorPasswd
            If _AppSettings.Einstellungen.BenutzerNr = 0 Or pbolGetUserByPasswd Then
                Dim input As String = InputBox("Bitte geben Sie Ihr Velvelor-Passwort ein.",
                                             "Anmeldung WinTelefonie",
                                             "")
                WinPW = _DataService.GetBenutzerByPasswd(input, errMsg)
            Else
                WinPW = _DataService.GetBenutzerByBenutzerNr(_AppSettings.Einstellungen.BenutzerNr, errMsg)
            End If
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim msg As String = "Fehler beim Laden der Benutzer-Daten aus der Datenbank"
                CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                              "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Exit Sub
            End If
            ' If no user matches, the label, user and company list are left as they were.
            If Not WinPW Is Nothing Then
                lblUsername.Text = WinPW.Name
                ' Storing the number lets the next Anmeldung(False) skip the password prompt.
                _AppSettings.Einstellungen.BenutzerNr = WinPW.Nummer
                _Benutzer = WinPW

                Dim lstFirmen As List(Of VelvelorBenutzerFirma) = _DataService.GetListBenutzerFirmen(WinPW.Nummer, errMsg)
                If Not String.IsNullOrEmpty(errMsg) Then
                    Dim msg As String = "Fehler beim Laden der Benutzer-Firmen aus der Datenbank"
                    CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                                "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Sub
                End If

                ' The handler is detached while the data source is replaced, so binding the list
                ' does not reload the call list with a half-set-up selection.
                RemoveHandler cmbFirma.SelectedIndexChanged, AddressOf Evt_cmbFirma_SelectedIndexChanged
                cmbFirma.DataSource = lstFirmen
                AddHandler cmbFirma.SelectedIndexChanged, AddressOf Evt_cmbFirma_SelectedIndexChanged

                ' Clearing the selection first makes the next assignment a real index change, even
                ' when the binding already selected the same item, so
                ' Evt_cmbFirma_SelectedIndexChanged fires, loads the call list and opens the line.
                ' The intermediate change to no selection reaches LadeAnrufeliste, which returns
                ' at once.
                cmbFirma.SelectedItem = Nothing
                ' Prefers the company stored in FirmenNr; if it is not in this user's list, the
                ' first company is taken.
                cmbFirma.SelectedItem = lstFirmen.FirstOrDefault(Function(f) f.RecordNr = _AppSettings.FirmenNr)
                If IsNothing(cmbFirma.SelectedItem) And (cmbFirma.Items.Count > 0) Then
                    cmbFirma.SelectedItem = cmbFirma.Items(0)
                End If
            End If
        Finally
            RemoveHandler cmbFirma.SelectedIndexChanged, AddressOf Evt_cmbFirma_SelectedIndexChanged
            AddHandler cmbFirma.SelectedIndexChanged, AddressOf Evt_cmbFirma_SelectedIndexChanged
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the call list grid and sizes the window to match. Showing restores the saved
    ''' height and grows it to at least the grid top plus the panel height plus 150 pixels in
    ''' device-independent units. Hiding shrinks the window to the same sum with 50 in place of 150.
    ''' </summary>
    Private Sub AnruflisteGridEinAusblenden()
        Dim dblFormHeight As Double = 0
        If _AppSettings.Einstellungen.AnruflisteAnzeigen Then
            dblFormHeight = gridAnrufliste.Top + panAnmeldeInfo.Height + PixelHelper.PixelsToDipsY(150)
            Dim strFormWindow As String = _AppSettings.Einstellungen.FrmMain_Window
            If Not String.IsNullOrEmpty(strFormWindow) Then
                Dim strValues() As String = strFormWindow.Split()
                Me.Height = strValues(3)
            End If
            ' For example, with grid top 120, panel height 40 and a converted 150, the minimum is
            ' 310. A saved height of 250 becomes 310, while 400 is kept.
            If CInt(dblFormHeight) > Me.Height Then
                Me.Height = dblFormHeight
            End If
            gridAnrufliste.Visible = True
        Else
            dblFormHeight = gridAnrufliste.Top + panAnmeldeInfo.Height + PixelHelper.PixelsToDipsY(50)
            Me.Height = dblFormHeight
            gridAnrufliste.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Handles the end of an unanswered incoming call. It normalises the number the same way as
    ''' IncomingCall and removes duplicate log rows for this call. It then saves the tabs of the
    ''' current call that have no notice text.
    ''' </summary>
    Private Sub CallDisconnected(pstrPhoneNumber As String, pCallGuid As Guid, pintAnrufID As Integer, pstrStatus As String)
        ' TAPI events may be raised off the UI thread, so the call is re-run on the form's thread
        ' via Invoke before any control is touched.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() CallDisconnected(pstrPhoneNumber, pCallGuid, pintAnrufID, pstrStatus)))
        Else 'eingehende Nummern
            ' For example, with prefix "0" and a phone system that does not filter it, caller ID
            ' "0123" becomes "123". A caller ID that does not start with the prefix is left alone.
            If Not String.IsNullOrEmpty(_Amtskennziffer) And Not _TelefonanlageFiltertAmtskennziffer Then
                If pstrPhoneNumber.StartsWith(_Amtskennziffer, StringComparison.Ordinal) Then
                    pstrPhoneNumber = pstrPhoneNumber.Substring(_Amtskennziffer.Length)
                End If
            End If
            ' Deletes older rows that share this number, the plain incoming status and the call
            ' ID, keeping the newest.
            KorrekturAnruflisteEingehende(pstrPhoneNumber, pintAnrufID)
            Dim phoneInfoCtrl As Controls.PhoneCallInfoControl
            Dim tabPage As TabPage
            ' Expects each tab to hold a PhoneCallInfoControl as its first control, as
            ' InitializePhoneCallInfoControl builds them.
            For Each tabPage In TabControl1.TabPages
                phoneInfoCtrl = CType(tabPage.Controls(0), Controls.PhoneCallInfoControl)
                If String.Equals(phoneInfoCtrl.CallLog.CallGUID, _CurrentCallLog.CallGUID) Then
                    ' A tab with a notice typed in stays open for the user to save, while one with
                    ' no notice is saved automatically.
                    If String.IsNullOrEmpty(phoneInfoCtrl.txtNotice.Text) Then
                        phoneInfoCtrl.Save()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Dials the number in cmbTelephoneNumber on the open line and decides whether to put the
    ''' outside-line prefix in front.
    ''' </summary>
    Private Sub Dial()
        Try
            If Not _TapiLine Is Nothing AndAlso _TapiLine.IsOpen Then
                If Not String.IsNullOrEmpty(_AmtskennzifferWennTelNrZeichen) Then
                    ' For example, with threshold "4", "2150" (4 characters) is dialled as is,
                    ' while "0891234" gets the prefix. A threshold that is not a number makes the
                    ' conversion throw, which the Catch reports.
                    If cmbTelephoneNumber.Text.Length <= CType(_AmtskennzifferWennTelNrZeichen, Integer) Then
                        _TapiLine.Dial(cmbTelephoneNumber.Text)
                    Else
                        _TapiLine.Dial(_Amtskennziffer + cmbTelephoneNumber.Text)
                    End If
                Else
                    _TapiLine.Dial(_Amtskennziffer + cmbTelephoneNumber.Text)
                End If
            Else
                Windows.Forms.MessageBox.Show("TapiLine nicht gefunden oder nicht geöffnet.")
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Brings the form back for the hotkeys. TopMost stays set afterwards, so the window remains
    ''' above others.
    ''' </summary>
    Private Sub FormAnzeigen()
        Me.Show()
        Me.TopLevel = True
        Me.TopMost = True
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Setting _Close before Close is what lets Evt_frmMain_FormClosing allow the close instead of
    ''' hiding.
    ''' </summary>
    Private Sub FormSchließen()
        _Close = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the first address whose phone numbers match, or Nothing when there is none or the
    ''' lookup reports an error.
    ''' </summary>
    Private Function GetAdresse(pPhoneNumber As String) As Adresse
        Dim errMsg As String = ""
        Dim adr As Adresse = Nothing
        Dim lstAdresse As List(Of Adresse) = _DataService.GetListAdressenByPhoneNumber(pPhoneNumber, errMsg)
        If Not String.IsNullOrEmpty(errMsg) Then
            Dim msg As String = "Fehler beim Laden der Adressen aus der Datenbank"
            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                          "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Return adr
        End If

        adr = lstAdresse.FirstOrDefault
        Return adr
    End Function

    ''' <summary>
    ''' Fills _CurrentCallLog for a call. A new call without an ID gets a fresh row; otherwise the
    ''' row stored under this number and call ID is used, falling back to the current row when it
    ''' belongs to the same call GUID. The fields below are then overwritten in every case, so a
    ''' reused row gets the new status, user and customer data.
    ''' </summary>
    Private Sub GetAnruflisteObjekt(pPhoneNumber As String, pStatus As String, pblnNew As Boolean, pstrCallGUID As String, pAnrufID As Integer)
        Dim Adress As Adresse = GetAdresse(pPhoneNumber)
        'Voher prüfen ob Objekt schon existiert und aus Datenbank laden
        If pAnrufID = 0 And pblnNew = True Then
            _CurrentCallLog = New Anrufliste
            _CurrentCallLog.Datum = Date.Now
        Else
            Dim errMsg As String = ""
            Dim AL As Anrufliste = _DataService.GetAnrufByAnrufIDAndTelNr(pPhoneNumber, pAnrufID, errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim msg As String = "Fehler beim Laden der Anrufliste aus der Datenbank"
                CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                              "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Exit Sub
            End If
            ' A row found in the database keeps its RecordNr, so SaveCall updates it rather than
            ' inserting a second one. This is how an answered call turns the stored incoming row
            ' into an accepted one.
            If Not AL Is Nothing Then
                _CurrentCallLog = AL
            Else
                ' Without a stored row, the current row is kept only for an update to the same
                ' call: the new flag is False, a current row exists and its call GUID matches.
                If pblnNew = True OrElse _CurrentCallLog Is Nothing OrElse _CurrentCallLog.CallGUID <> pstrCallGUID Then
                    _CurrentCallLog = New Anrufliste
                    _CurrentCallLog.Datum = Date.Now
                End If
            End If
        End If

        _CurrentCallLog.Benutzer = _Benutzer.Name
        _CurrentCallLog.BenutzerNummer = _Benutzer.Nummer
        _CurrentCallLog.CallGUID = pstrCallGUID
        _CurrentCallLog.AnrufID = pAnrufID

        ' A caller ID of "P" is logged as unknown.
        If pPhoneNumber = "P" Then
            _CurrentCallLog.TelefonNummer = "Unbekannt"
        Else
            _CurrentCallLog.TelefonNummer = pPhoneNumber
        End If
        _CurrentCallLog.Titel = "Anruf"
        _CurrentCallLog.Status = pStatus
        _CurrentCallLog.Notiz = ""
        ' Note and callback data are reset each time, including when a stored row is reused.
        _CurrentCallLog.BenutzerNrRueckruf = Nothing
        _CurrentCallLog.DatumRueckruf = Nothing

        ' Customer kind, number and name/place come from the address matched by phone number; the
        ' name/place text has the form "Name1, Ort".
        If Not IsNothing(Adress) Then
            _CurrentCallLog.KundenArt = Adress.AdressKuerzel
            _CurrentCallLog.KundenNr = Adress.KundenNr
            _CurrentCallLog.KundenNameOrt = String.Format("{0}, {1}", Adress.Name1, Adress.Ort)
        Else
            _CurrentCallLog.KundenArt = ""
            _CurrentCallLog.KundenNameOrt = ""
        End If
        Logger.WriteEntry(" _CurrentCallLog: " & _CurrentCallLog.AnrufID.ToString & " TelNr: " & pPhoneNumber, TraceEventType.Information, "")
    End Sub

    ''' <summary>
    ''' Builds the settings from the 32-bit registry view, the ini files under the server path and
    ''' the common application data folder, then decides the database type and the DMS licence. A
    ''' missing registry entry does not raise an error: it yields an empty server path, which Load
    ''' checks.
    ''' </summary>
    Private Function GetAppSettings() As Classes.AppSettings
        Dim AS1 As New Classes.AppSettings
        With AS1
            .VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Calvario\Pfade", "Velvelor", False)
            ' A missing value becomes an empty string and a trailing backslash is removed, because
            ' later paths are built by appending "\..." to this value.
            .VelvelorPathServer = If(.VelvelorPathServer, "").TrimEnd("\")
            .VelvelorPathClient = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Calvario\Client\Velvelor")
            ' Only the executable's base name is kept, without its extension.
            .VelvelorClientName = IniFileHelper.ReadFromIni("Velvelor", "EXEName", "", .VelvelorPathServer & "\Setups\Restore\Version.ini")
            .VelvelorClientName = Path.GetFileNameWithoutExtension(.VelvelorClientName)
            .WinArchivPath = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Calvario\Client\WinArchiv")
            .WinLizenzierungPath = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Calvario\Client\WinLizenzierung")

            .VelvelorDokuPath = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", .VelvelorPathServer & "\calsavex.ini")
            ' Falls back to the Dokumente folder under the server path when the ini file has no
            ' entry.
            If String.IsNullOrEmpty(.VelvelorDokuPath) Then
                .VelvelorDokuPath = .VelvelorPathServer & "\Dokumente"
            End If
            .TelerikTheme = IniFileHelper.ReadFromIni("Version", "TelerikTheme", "Vista", .VelvelorPathServer & "\calsavex.ini")
            .DataAccess = New Common.VB.Classes.DataAccess
            With .DataAccess
                .DatabasePath = AS1.VelvelorPathServer & "\" & "Daten"
                .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", AS1.VelvelorPathServer & "\calsavex.ini")
                .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", AS1.VelvelorPathServer & "\calsavex.ini")
                .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", AS1.VelvelorPathServer & "\calsavex.ini")
                ' An empty server name selects the Access database under the Daten folder; any
                ' server name selects SQL Server.
                .DBType = If(String.IsNullOrEmpty(.Server), Common.VB.Classes.DataAccess.EnumDBType.Access, Common.VB.Classes.DataAccess.EnumDBType.SQLServer)
            End With

            'LizenzprüfungDMS
            Dim ILizenzierung As LIC_Check_Interfaces.ILizenzierung = Nothing
            Dim errMsg As String = ""
            ' The DMS flag is set only when loading and reading the licences both report no error
            ' and the module is activated; otherwise it keeps its default.
            ILizenzierung = Lizenzierung.LizenzierungLaden(.WinLizenzierungPath, AS1.VelvelorPathServer & "\Daten", .DataAccess.Server, .DataAccess.User, .DataAccess.Password, errMsg)

            If String.IsNullOrEmpty(errMsg) Then
                ILizenzierung.LizenzenEinlesen()

                If String.IsNullOrEmpty(ILizenzierung.LastError) Then
                    If ILizenzierung.IstModulAktiviert(1500) Then
                        .WinArchivDMSLizenziert = True
                    End If
                End If
            End If

            .WinArchivDMSPath = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Calvario\Client\WinArchivDMS")
        End With
        Return AS1
    End Function

    ''' <summary>
    ''' Puts the caller's number into cmbTelephoneNumber and records the call. A ringing call gets a
    ''' new row with the plain incoming status and its own tab. A connected call updates the
    ''' existing row to the accepted status and keeps the tab opened while it was ringing.
    ''' </summary>
    Private Sub IncomingCall(pstrPhoneNumber As String, pbolConnected As Boolean, pCallGuid As Guid, pintAnrufID As Integer)
        ' Marshals to the UI thread like CallDisconnected, since TAPI events may arrive on another
        ' thread.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() IncomingCall(pstrPhoneNumber, pbolConnected, pCallGuid, pintAnrufID)))
        Else 'eingehende Nummern
            If Not String.IsNullOrEmpty(_Amtskennziffer) And Not _TelefonanlageFiltertAmtskennziffer Then
                If pstrPhoneNumber.StartsWith(_Amtskennziffer, StringComparison.Ordinal) Then
                    pstrPhoneNumber = pstrPhoneNumber.Substring(_Amtskennziffer.Length)
                End If
            End If
            ' The combo holds only this number, so Dial calls the caller back and OutgoingCall can
            ' compare against it.
            cmbTelephoneNumber.Items.Clear()
            cmbTelephoneNumber.Items.Add(pstrPhoneNumber)
            cmbTelephoneNumber.SelectedIndex = 0
            If pbolConnected = True Then
                GetAnruflisteObjekt(pstrPhoneNumber, "Eingehend Angenommen", False, pCallGuid.ToString, pintAnrufID)
                SaveCall(_CurrentCallLog)
            Else
                GetAnruflisteObjekt(pstrPhoneNumber, "Eingehend", True, pCallGuid.ToString, pintAnrufID)
                SaveCall(_CurrentCallLog)
                InitializePhoneCallInfoControl(_CurrentCallLog, GetAdresse(pstrPhoneNumber))
            End If

            ' Controlled by the setting that OpenTapiLine copies into the field.
            If _FensterInVordergrundEingehendeAnrufe Then
                Me.BringToFront()
                Me.WindowState = FormWindowState.Normal
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a tab hosting a PhoneCallInfoControl for the given call and address and selects it. A
    ''' lone placeholder tab is replaced, and once more than five tabs exist, the oldest tab's
    ''' control is asked to save.
    ''' </summary>
    Private Sub InitializePhoneCallInfoControl(ByRef poCallLog As Anrufliste, pAdress As Adresse)
        Dim uclot As Controls.PhoneCallInfoControl = Nothing
        Dim tmppage As TabPage = Nothing
        Dim usrctl As TabPage = Nothing

        If TabControl1.TabPages.Count = 1 Then
            usrctl = TabControl1.TabPages(0)
            ' Only the placeholder has the bare title, because the tab for a call with a number
            ' has the number appended to its title.
            If Trim(usrctl.Text) = "Anruf" Then
                TabControl1.TabPages.Remove(usrctl)
            End If
        End If

        Dim PhoneInfoControl1 As New Controls.PhoneCallInfoControl(_AppSettings, _Benutzer)
        PhoneInfoControl1.Dock = DockStyle.Fill
        AddHandler PhoneInfoControl1.Closed, AddressOf Evt_PhoneCallInfoControl_Closed
        AddHandler PhoneInfoControl1.Saved, AddressOf Evt_PhoneCallInfoControl_Saved
        Dim firma As VelvelorBenutzerFirma = TryCast(cmbFirma.SelectedItem, VelvelorBenutzerFirma)
        ' Without a selected company, the control is added but not initialised with the call data.
        If Not firma Is Nothing Then
            PhoneInfoControl1.Initialize(poCallLog, pAdress)
        End If

        tmppage = New TabPage
        tmppage.Text = String.Format("Anruf {0}", poCallLog.TelefonNummer)
        tmppage.Controls.Add(PhoneInfoControl1)
        TabControl1.TabPages.Add(tmppage)
        TabControl1.SelectTab(tmppage)
        ' For example, adding a sixth tab makes the count 6, so the first tab's control saves; if
        ' that control raises Saved, Evt_PhoneCallInfoControl_Saved removes its tab.
        If TabControl1.TabPages.Count > 5 Then
            usrctl = TabControl1.TabPages(0)
            uclot = CType(usrctl.Controls(0), Controls.PhoneCallInfoControl)
            uclot.Save()
        End If
    End Sub

    ''' <summary>
    ''' Removes duplicate missed-call rows for one call: among rows with this number, the plain
    ''' incoming status and this call ID, all but the one with the highest RecordNr are deleted.
    ''' </summary>
    Private Sub KorrekturAnruflisteEingehende(pPhoneNumber As String, pAnrufID As Integer)
        Dim errMsg As String = ""
        Dim lstAL As List(Of Anrufliste) = _DataService.GetListAnrufeByTelNrStatusAnrufID(pPhoneNumber,
                                                                                         "Eingehend",
                                                                                         pAnrufID,
                                                                                         errMsg)
        If Not String.IsNullOrEmpty(errMsg) Then
            Dim msg As String = "Fehler beim Laden der Anrufliste aus der Datenbank"
            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                          "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Exit Sub
        End If

        lstAL = lstAL.OrderBy(Function(al) al.RecordNr).ToList()
        If lstAL.Count > 0 Then
            ' For example, RecordNr 11, 14 and 17 leave 11 and 14 in the list for deletion and
            ' keep 17. With one row nothing is deleted; with none, an empty list is passed.
            lstAL = lstAL.Take(lstAL.Count - 1).ToList()
        End If
        _DataService.DeleteAnrufliste(lstAL, errMsg)
        If Not String.IsNullOrEmpty(errMsg) Then
            Dim msg As String = "Fehler beim Löschen der Anrufliste aus der Datenbank"
            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                          "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Loads the current user's last calls into the grid, filtered by status, and optionally opens
    ''' the TAPI line. Without a selected company it returns before reading any settings, which
    ''' keeps the early calls during startup harmless.
    ''' </summary>
    Private Sub LadeAnrufeliste(pOpenTapiLine As Boolean, pFilter As Integer)
        If cmbFirma.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Dim intAnzahl As Integer
        Dim lstAnrufe As List(Of Anrufliste)
        Dim firma As VelvelorBenutzerFirma = CType(cmbFirma.SelectedItem, VelvelorBenutzerFirma)
        ' The chosen company is remembered in FirmenNr, the value Anmeldung uses to preselect it.
        _AppSettings.FirmenNr = firma.RecordNr
        Dim strStatus As String = ""
        ' Indices 0, 1 and 2 map to the status texts. Any other index, such as -1 for no
        ' selection, leaves the status empty.
        Select Case pFilter
            Case ANRUFLISTE_FILTER_ALLE
                strStatus = "Alle"
            Case ANRUFLISTE_FILTER_EINGEHENDE
                strStatus = "Eingehend"
            Case ANRUFLISTE_FILTER_AUSGEHENDE
                strStatus = "Ausgehend"
        End Select
        Dim errMsg As String = ""
        intAnzahl = _AppSettings.Einstellungen.AnruflisteAnzahlLetzteAnrufeAnzeigen
        ' A count of 0 means the setting was never chosen and falls back to 30, as in Load.
        If intAnzahl = 0 Then
            intAnzahl = 30
        End If
        lstAnrufe = _DataService.GetListAnrufeByBenutzerNr(_Benutzer.Nummer,
                                                            _EntgangeneNichtAnzeigen,
                                                            True,
                                                            strStatus,
                                                            intAnzahl,
                                                            errMsg)
        If Not String.IsNullOrEmpty(errMsg) Then
            Dim msg As String = "Fehler beim Laden der Anrufliste aus der Datenbank"
            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                          "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Exit Sub
        End If
        ' Binds the list object itself, which is the list that Evt_gridAnrufliste_CellDoubleClick
        ' casts back; the columns are styled again after each rebind.
        gridAnrufliste.DataSource = lstAnrufe
        StyleCallLogColumns()
        If pOpenTapiLine Then
            OpenTapiLine()
        End If
    End Sub

    Private Sub NeueTelefonnummer()
        Dim intLine As Integer = 0
        Dim intNummer As Integer = 0
        Dim strNeueNummerRegistry As String = ""
        Dim strZeile As String = ""
        Dim strNeueTelefonnummer As String = ""
        Dim strTelefonbuchdatei As String = ""
        Try
            strNeueNummerRegistry = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Calvario\WinTelefoniePlus", "NeueNummer", False)
            If strNeueNummerRegistry.Length = 0 Then
                strNeueNummerRegistry = "Mayer,1"
            End If
            Select Case True
                Case strNeueNummerRegistry.StartsWith("Mayer")
                    intNummer = strNeueNummerRegistry.Substring(strNeueNummerRegistry.LastIndexOf(",") + 1)
                    strTelefonbuchdatei = "Mayer Berlin.csv"
                Case strNeueNummerRegistry.StartsWith("Müller")
                    intNummer = strNeueNummerRegistry.Substring(strNeueNummerRegistry.LastIndexOf(",") + 1)
                    strTelefonbuchdatei = "Müller München.csv"
                Case strNeueNummerRegistry.StartsWith("Schmidt")
                    intNummer = strNeueNummerRegistry.Substring(strNeueNummerRegistry.LastIndexOf(",") + 1)
                    strTelefonbuchdatei = "Schmidt Frankfurt.csv"
                Case strNeueNummerRegistry.StartsWith("Schulz")
                    intNummer = strNeueNummerRegistry.Substring(strNeueNummerRegistry.LastIndexOf(",") + 1)
                    strTelefonbuchdatei = "Schulz Hamburg.csv"
            End Select

            Dim SR As New IO.StreamReader(_AppSettings.VelvelorPathServer.TrimEnd("\") & "\Daten\Telefonbuch\" & strTelefonbuchdatei)

            ' Reads up to the stored line number and takes that line with all spaces removed.
            Do While SR.Peek <> -1
                strZeile = SR.ReadLine()
                intLine += 1 'bis=50, vom=75
                If intLine = intNummer Then
                    strNeueTelefonnummer = strZeile.Replace(" ", "")
                    Exit Do
                End If
            Loop
            ' The counter moves one past the line just used. If the file ended before the stored
            ' line, the counter stays at the file's line count and no number is taken.
            If intLine = intNummer Then
                intLine = intLine + 1
            End If
            SR.Close()
            If intLine > 75 Then
                Select Case True
                    Case strNeueNummerRegistry.StartsWith("Mayer")
                        strNeueNummerRegistry = "Müller,1"
                    Case strNeueNummerRegistry.StartsWith("Müller")
                        strNeueNummerRegistry = "Schmidt,1"
                    Case strNeueNummerRegistry.StartsWith("Schmidt")
                        strNeueNummerRegistry = "Schulz,1"
                    Case strNeueNummerRegistry.StartsWith("Schulz")
                        strNeueNummerRegistry = "Mayer,1"
                End Select
            Else
                strNeueNummerRegistry = strNeueNummerRegistry.Substring(0, strNeueNummerRegistry.LastIndexOf(",")) & "," & intLine
            End If
            RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Calvario\WinTelefoniePlus", "NeueNummer", strNeueNummerRegistry, False)

            ' An empty number, from a file too short for the stored line, is passed on as well and
            ' runs the phone-book program in its process-ID mode.
            TelefonbuchAnbindung(strNeueTelefonnummer)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the line whose name matches the setting and copies the dialling settings into the
    ''' fields used by Dial and the call handlers. It then opens the line if it is closed, using the
    ''' interactive voice media mode when configured. If no line matches, the fields and _TapiLine
    ''' keep their previous values.
    ''' </summary>
    Private Sub OpenTapiLine()
        Dim objTestLine As TapiLine
        For Each objTestLine In TapiApp.Lines
            If objTestLine.Name = _AppSettings.Einstellungen.TapiLine Then
                _TapiLine = objTestLine
                _Amtskennziffer = _AppSettings.Einstellungen.Amtskennziffer
                _AmtskennzifferWennTelNrZeichen = _AppSettings.Einstellungen.AmtskennzifferWennTelNrZeichen
                _TelefonanlageFiltertAmtskennziffer = _AppSettings.Einstellungen.TelefonanlageFiltertAmtskennziffer
                _MediaModeInteractiveVoice = _AppSettings.Einstellungen.MediaModeInteractiveVoice
                _FensterInVordergrundEingehendeAnrufe = _AppSettings.Einstellungen.FensterInVordergrundEingehendeAnrufe
                ' An already open line has its settings re-read but is not reopened.
                If _TapiLine.IsOpen = True Then
                    Exit Sub
                Else
                    If _MediaModeInteractiveVoice Then
                        _TapiLine.Open(True, Nothing, TapiMediaMode.InteractiveVoice)
                    Else
                        _TapiLine.Open(True, Nothing)
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records a new outgoing call with the outgoing status, saves it and opens a tab for it,
    ''' marshalled to the UI thread like IncomingCall.
    ''' </summary>
    Private Sub OutgoingCall(pstrPhoneNumber As String, pCallGuid As Guid, pintAnrufID As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() OutgoingCall(pstrPhoneNumber, pCallGuid, pintAnrufID)))
        Else
            ' A number dialled here (Dial) is logged without the outside-line prefix it was dialled with.
            If pstrPhoneNumber = _Amtskennziffer & cmbTelephoneNumber.Text Then pstrPhoneNumber = cmbTelephoneNumber.Text
            GetAnruflisteObjekt(pstrPhoneNumber, "Ausgehend", True, pCallGuid.ToString, pintAnrufID)
            SaveCall(_CurrentCallLog)
            InitializePhoneCallInfoControl(_CurrentCallLog, GetAdresse(pstrPhoneNumber))
        End If
    End Sub

    ''' <summary>
    ''' Inserts a row that has no RecordNr and updates one that has, then reloads the grid with the
    ''' current filter. On an error, the grid is not reloaded.
    ''' </summary>
    Private Sub SaveCall(pCallLog As Anrufliste)
        Dim errMsg As String = ""
        If pCallLog.RecordNr > 0 Then
            _DataService.UpdateAnruf(pCallLog, errMsg)
            Logger.WriteEntry("Update: " & pCallLog.AnrufID.ToString & " Status: " & pCallLog.Status, TraceEventType.Information, "")
        Else
            _DataService.InsertAnruf(pCallLog, errMsg)
            Logger.WriteEntry("Insert: " & pCallLog.AnrufID.ToString & " Status: " & pCallLog.Status, TraceEventType.Information, "")
        End If
        If Not String.IsNullOrEmpty(errMsg) Then
            Dim msg As String = "Fehler beim Speichern des Anruflisten-Eintrags in der Datenbank"
            CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg,
                          "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Exit Sub
        End If
        LadeAnrufeliste(False, cmbFilterAnrufliste.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Hides the column of every Anrufliste property, then shows date, notice, number and customer
    ''' with German headers. It also adds an unbound status column whose cells are replaced row by
    ''' row with an icon or text.
    ''' </summary>
    Private Sub StyleCallLogColumns()
        Try
            ' Looking columns up by property name expects the grid to have one column per public
            ' property of Anrufliste.
            GetType(Anrufliste).GetProperties().ToList().ForEach(Sub(pi) gridAnrufliste.Columns(pi.Name).Visible = False)

            With gridAnrufliste.Columns("Datum")
                .HeaderText = "Datum/Zeit"
                ' Shows the weekday abbreviation, the date and a 24-hour time, formatted with the
                ' current culture.
                .DefaultCellStyle.Format = "ddd dd.MM.yyyy HH:mm"
                .Visible = True
                .DisplayIndex = 4
            End With
            With gridAnrufliste.Columns("Notiz")
                .HeaderText = "Notiz"
                .Visible = True
                .DisplayIndex = 5
            End With
            With gridAnrufliste.Columns("TelefonNummer")
                .HeaderText = "Rufnummer"
                .Visible = True
                .DisplayIndex = 3
            End With
            With gridAnrufliste.Columns("KundenNameOrt")
                .HeaderText = "An/Von"
                .Visible = True
                .DisplayIndex = 2
            End With

            ' The unbound column survives rebinding, so it is added only the first time.
            If Not gridAnrufliste.Columns.Contains("StatusBild") Then
                gridAnrufliste.Columns.Add("StatusBild", "Status")
            End If
            gridAnrufliste.Columns("StatusBild").ValueType = GetType(DataGridViewImageColumn)
            With gridAnrufliste.Columns("StatusBild")
                .Visible = True
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .DisplayIndex = 1
            End With

            ' The comparison ignores case. The three known statuses get the missed, incoming and
            ' outgoing icons, and any other status appears as its own text in a text cell.
            For i As Integer = 0 To gridAnrufliste.Rows.Count - 1
                Select Case UCase(gridAnrufliste.Rows(i).Cells("Status").Value.ToString)
                    Case UCase("EINGEHEND")
                        gridAnrufliste.Rows(i).Cells("StatusBild") = New DataGridViewImageCell
                        gridAnrufliste.Rows(i).Cells("StatusBild").Value = My.Resources.MissedCall_24.ToBitmap
                    Case UCase("EINGEHEND ANGENOMMEN")
                        gridAnrufliste.Rows(i).Cells("StatusBild") = New DataGridViewImageCell
                        gridAnrufliste.Rows(i).Cells("StatusBild").Value = My.Resources.IncomingCall_24.ToBitmap
                    Case UCase("AUSGEHEND")
                        gridAnrufliste.Rows(i).Cells("StatusBild") = New DataGridViewImageCell
                        gridAnrufliste.Rows(i).Cells("StatusBild").Value = My.Resources.OutgoingCall_24.ToBitmap
                    Case Else
                        gridAnrufliste.Rows(i).Cells("StatusBild") = New DataGridViewTextBoxCell
                        gridAnrufliste.Rows(i).Cells("StatusBild").Value = gridAnrufliste.Rows(i).Cells("Status").Value.ToString
                End Select
            Next

            gridAnrufliste.AutoResizeColumns()
            gridAnrufliste.AutoResizeRows()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the external phone-book program from the client folder, waits for it to finish, and
    ''' reads the address it writes to a log file in the temp folder. With a number, the program
    ''' gets "0 &lt;number&gt;" and the file is Telefonbuch0.log; without one, it gets this
    ''' process's ID and the file name carries that ID. If the program file is missing, nothing
    ''' happens.
    ''' </summary>
    Private Sub TelefonbuchAnbindung(Optional pstrPhoneNumber As String = "")
        Dim i As Integer = 0
        Dim Adress As Adresse = Nothing
        Dim PhoneInfoControl As Controls.PhoneCallInfoControl = Nothing
        Dim p1 As Process = Nothing
        Dim psi As ProcessStartInfo = Nothing
        Dim tabPage As TabPage = Nothing
        Dim strFile As String = ""
        Dim strLine As String = ""
        Dim strClientPath As String = ""
        strClientPath = _AppSettings.VelvelorPathClient
        If File.Exists(Path.Combine(strClientPath, "CalvarioTelefonbuchCD.exe")) Then
            psi = New ProcessStartInfo
            If Not String.IsNullOrEmpty(pstrPhoneNumber) Then
                strFile = Path.Combine(System.IO.Path.GetTempPath,
                                        String.Format("CalvarioTelefonbuchCD\Telefonbuch{0}.log", "0"))
                psi.Arguments = "0 " & pstrPhoneNumber
            Else
                strFile = Path.Combine(System.IO.Path.GetTempPath,
                                        String.Format("CalvarioTelefonbuchCD\Telefonbuch{0}.log", CStr(Process.GetCurrentProcess.Id)))
                psi.Arguments = Process.GetCurrentProcess.Id
            End If
            psi.FileName = Path.Combine(strClientPath, "CalvarioTelefonbuchCD.exe")
            p1 = New Process
            p1.StartInfo = psi
            p1.Start()
            ' WaitForExit blocks the UI thread until the program closes, so the log file is
            ' complete before it is read.
            p1.WaitForExit()
        End If
        If Not String.IsNullOrEmpty(strFile) Then
            If File.Exists(strFile) Then
                Adress = New Adresse
                Using sr As New StreamReader(strFile, System.Text.Encoding.Default)
                    Do While sr.Peek <> -1
                        strLine = sr.ReadLine()
                        ' Fields are taken by the index of the file line. Indexes 0 and 1 form the
                        ' name, 15 and 16 the street, 17 the postcode and 18 the place. Indexes 19
                        ' to 26 form pairs joined with "/" for two phone numbers, the fax and the
                        ' mobile number. Index 2 and indexes 3 to 14 are skipped.
                        Select Case i
                            Case 0
                                Adress.Name1 = strLine
                            Case 1
                                Adress.Name1 = String.Format("{0}, {1}", Adress.Name1, strLine)
                            Case 2
                            Case 15
                                Adress.Straße = strLine
                            Case 16
                                Adress.Straße = String.Format("{0} {1}", Adress.Straße, strLine)
                            Case 17
                                Adress.PLZ1 = strLine
                            Case 18
                                Adress.Ort = strLine
                            Case 19
                                Adress.Telefon1 = strLine
                            Case 20
                                Adress.Telefon1 = String.Format("{0}/{1}", Adress.Telefon1, strLine)
                            Case 21
                                Adress.Telefon2 = strLine
                            Case 22
                                Adress.Telefon2 = String.Format("{0}/{1}", Adress.Telefon2, strLine)
                            Case 23
                                Adress.Telefax = strLine
                            Case 24
                                Adress.Telefax = String.Format("{0}/{1}", Adress.Telefax, strLine)
                            Case 25
                                Adress.Mobil1 = strLine
                            Case 26
                                Adress.Mobil1 = String.Format("{0}/{1}", Adress.Mobil1, strLine)
                        End Select
                        i += 1
                    Loop
                End Using
                ' The file is deleted after reading, so a later lookup does not pick up an old
                ' result. The address then opens in a new tab with an empty call row.
                File.Delete(strFile)
                InitializePhoneCallInfoControl(New Anrufliste, Adress)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists the contact's phone and car phone numbers, skipping empty ones.
    ''' </summary>
    Private Sub TelefonnummernInComboBox(pAP As Ansprechpartner)
        cmbTelephoneNumber.Items.Clear()
        If Not String.IsNullOrEmpty(pAP.Telefon) Then
            cmbTelephoneNumber.Items.Add(pAP.Telefon)
        End If
        If Not String.IsNullOrEmpty(pAP.Autotelefon) Then
            cmbTelephoneNumber.Items.Add(pAP.Autotelefon)
        End If
        cmbTelephoneNumber.Items.Add("") 'leerer Eintrag damit Event beim selektierten Eintrag ausgelöst wird
    End Sub

    ''' <summary>
    ''' Lists the address's two phone and two mobile numbers, skipping empty ones; the fax number is
    ''' not listed.
    ''' </summary>
    Private Sub TelefonnummernInComboBox(pAdresse As Adresse)
        cmbTelephoneNumber.Items.Clear()
        If Not String.IsNullOrEmpty(pAdresse.Telefon1) Then
            cmbTelephoneNumber.Items.Add(pAdresse.Telefon1)
        End If
        If Not String.IsNullOrEmpty(pAdresse.Telefon2) Then
            cmbTelephoneNumber.Items.Add(pAdresse.Telefon2)
        End If
        If Not String.IsNullOrEmpty(pAdresse.Mobil1) Then
            cmbTelephoneNumber.Items.Add(pAdresse.Mobil1)
        End If
        If Not String.IsNullOrEmpty(pAdresse.Mobil2) Then
            cmbTelephoneNumber.Items.Add(pAdresse.Mobil2)
        End If
        cmbTelephoneNumber.Items.Add("") 'leerer Eintrag damit Event beim selektierten Eintrag ausgelöst wird
    End Sub

#End Region

#Region "Overrides"
    ' '' Process Windows Messages 
    Protected Overrides Sub WndProc(ByRef m As Windows.Forms.Message)
        Dim strMeldung As String = ""

        ' Handles the hotkeys registered in Load, whose id arrives in wParam. Id 100 shows the
        ' form and fetches the next phone-book number. Ids 200 and 300 show the form and log a
        ' fixed number as an accepted incoming call in a new tab. Every message, hotkey or not, is
        ' still passed to the base WndProc.
        If m.Msg = WM_HOTKEY Then
            Dim wParam As IntPtr = m.WParam
            Select Case wParam.ToString
                Case "100"
                    FormAnzeigen()
                    NeueTelefonnummer()
                Case "200"
                    FormAnzeigen()
                    cmbTelephoneNumber.Items.Clear()
                    cmbTelephoneNumber.Items.Add("0301234567")
                    cmbTelephoneNumber.SelectedIndex = 0
                    ' An empty GUID and ID 0 with the new flag make GetAnruflisteObjekt create a
                    ' fresh row on each press.
                    GetAnruflisteObjekt(cmbTelephoneNumber.Text, "Eingehend Angenommen", True, "", 0)
                    SaveCall(_CurrentCallLog)
                    InitializePhoneCallInfoControl(_CurrentCallLog, GetAdresse(cmbTelephoneNumber.Text))
                Case "300"
                    FormAnzeigen()
                    cmbTelephoneNumber.Items.Clear()
                    cmbTelephoneNumber.Items.Add("0409876543")
                    cmbTelephoneNumber.SelectedIndex = 0
                    GetAnruflisteObjekt(cmbTelephoneNumber.Text, "Eingehend Angenommen", True, "", 0)
                    SaveCall(_CurrentCallLog)
                    InitializePhoneCallInfoControl(_CurrentCallLog, GetAdresse(cmbTelephoneNumber.Text))
            End Select
        End If
        MyBase.WndProc(m)
    End Sub
#End Region
End Class
End Namespace
