' A WinForms user control that shows one phone call log entry with its address, lets the user
' write a note, choose a callback user and date, then save the entry or launch external programs
' for the address. The constructor takes the settings, creates the data service and labels the
' archive button. Initialize must run next: it fills the fields, loads the users and stores the
' call log. The archive and open-address paths share the stored address. Every button handler
' routes exceptions to CdMsgBox.ShowErr.
Imports System.Windows
Imports System.IO

Namespace UI.Controls
Public Class PhoneCallInfoControl

#Region "Private Member"

    ''' <summary>
    ''' Set by Initialize. When no address is passed, it becomes a new Adresse holding only the
    ''' call's phone number, so later clicks can read it without a null check. OpenAddress may
    ''' change its Adressgruppe and insert it into the database.
    ''' </summary>
    Private _Address As Common.VB.Data.Entities.Adresse = Nothing
    Private _AppSettings As Classes.AppSettings = Nothing
    ''' <summary>
    ''' Set at the end of Initialize, or early if loading the users fails. Save may replace it with
    ''' the copy reloaded from the database.
    ''' </summary>
    Private _CallLog As Common.VB.Data.Entities.Anrufliste
    Private _DataService As Classes.DataService = Nothing
    ''' <summary>
    ''' Data source of the callback combo box. It stays Nothing if loading the users failed.
    ''' </summary>
    Private _Users As List(Of Common.VB.Data.Entities.VelvelorPasswd) = Nothing

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised by Save when the note is empty, instead of writing anything.
    ''' </summary>
    Public Event Closed(ByVal sender As PhoneCallInfoControl)
    ''' <summary>
    ''' Raised only after the database write reported no error message.
    ''' </summary>
    Public Event Saved(ByVal sender As PhoneCallInfoControl)

#End Region

#Region "Public Properties"

    Public ReadOnly Property CallLog() As Common.VB.Data.Entities.Anrufliste
        Get
            Return Me._CallLog
        End Get
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' The address key is AdressKuerzel followed directly by KundenNr, and only for Kunde or
    ''' Interessent; other groups send an empty key. For example, "K" and "1001" give "K1001".
    ''' </summary>
    Private Sub Evt_btnArchiv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchiv.Click
        Try
            Dim pstrArguments As String = ""
            Dim pstrKundenNr As String
            Dim pstrAdresse As String = ""

            pstrKundenNr = ""

            If (Me._Address.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Kunde) OrElse _
               (Me._Address.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Interessent) Then
                pstrAdresse = Me._Address.AdressKuerzel & Me._Address.KundenNr
            End If

            ' Same license and database-type test as in the constructor, so the button label
            ' matches the program that is started. Without DMS the arguments are FirmenNr, a
            ' space, then the key; with an empty key they end in a trailing space.
            If (Me._AppSettings.WinArchivDMSLizenziert = True) And
               (Not Me._AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET) Then
                Me.StartWinArchivDMSApplication(pstrAdresse)
            Else
                pstrArguments = Me._AppSettings.FirmenNr & " " & pstrAdresse
                Me.StartWinArchivApplication(pstrArguments)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the three open buttons passes a leading token ("P", "R" or empty) that OpenAddress
    ''' places before the comma and address key.
    ''' </summary>
    Private Sub Evt_btnCreateProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateProject.Click
        Try
            Call Me.OpenAddress("P")
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnCreateReparation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateReparation.Click
        Try
            Call Me.OpenAddress("R")
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnOpenAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenAddress.Click
        Try
            Call Me.OpenAddress("")
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Call Me.Save()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The label follows Save's rule: with an empty note, Save only raises Closed.
    ''' </summary>
    Private Sub Evt_txtNotice_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotice.TextChanged
        Try
            If String.IsNullOrEmpty(Me.txtNotice.Text) Then
                Me.btnSave.Text = "Schließen"
            Else
                Me.btnSave.Text = "Speichern"
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The user list and call data are not loaded here; Initialize must be called before Save or
    ''' the button clicks use the fields.
    ''' </summary>
    Public Sub New(ByVal pAppSettings As Classes.AppSettings, _
                   ByVal pBenutzer As Common.VB.Data.Entities.VelvelorPasswd)
        MyBase.New()

        Me.InitializeComponent()

        Me._AppSettings = pAppSettings
        Me._DataService = New Classes.DataService(Me._AppSettings.DataAccess)
        If (Me._AppSettings.WinArchivDMSLizenziert = True) And _
           (Not Me._AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET) Then
            Me.btnArchiv.Text = "ArchivDMS öffnen"
        Else
            Me.btnArchiv.Text = "Archiv öffnen"
        End If
    End Sub

#End Region

#Region "Public Functions"

    Public Sub Initialize(ByRef poCallLog As Common.VB.Data.Entities.Anrufliste, _
                          ByVal pAddress As Common.VB.Data.Entities.Adresse)
        Me._Address = pAddress

        Me.txtNotice.Text = poCallLog.Notiz
        Me.lblPhoneNumber.Text = String.Format("Telefonnummer: {0}", poCallLog.TelefonNummer)

        If Me._Address IsNot Nothing Then
            Me.lblInfo.Text = String.Format("{0}, {1}, {2} {3}", Me._Address.Name1, _
                                                                 Me._Address.Straße, _
                                                                 Me._Address.PLZ1, _
                                                                 Me._Address.Ort)
            ' The call date goes on a second line under the address.
            Me.lblInfo.Text &= vbNewLine & String.Format("{0}", poCallLog.Datum)
        Else
            If poCallLog.Datum IsNot Nothing Then
                Me.lblInfo.Text = String.Format("{0}", poCallLog.Datum)
            Else
                Me.lblInfo.Text = ""
            End If

            ' The placeholder address carries only the phone number. OpenAddress will then find no
            ' key and offer to create the address.
            Me._Address = New Common.VB.Data.Entities.Adresse
            Me._Address.Telefon1 = poCallLog.TelefonNummer
        End If

        Dim pstrDBMSG As String = ""
        ' The data service reports failure through the message string, not an exception; a
        ' non-empty message means the load failed.
        Dim pUsers As List(Of Common.VB.Data.Entities.VelvelorPasswd) = Me._DataService.GetListBenutzer(pstrDBMSG)

        If Not String.IsNullOrEmpty(pstrDBMSG) Then
            Dim pstrMSG As String = "Fehler beim Laden der Benutzer-Daten aus der Datenbank"
            Common.VB.Dialogs.CdMsgBox.ShowMsg(pstrMSG, "Fehlermeldung", String.Concat(pstrMSG, vbNewLine, vbNewLine, pstrDBMSG), "Details", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
            ' The call log is kept before returning, so save and the archive click can still use it.
            Me._CallLog = poCallLog
            ' Returning here skips filling the combo box and setting the callback date, so the
            ' picker keeps its previous value.
            Return
        Else
            Me._Users = pUsers

            Me.cmbRueckrufVon.DataSource = Me._Users
            Me.cmbRueckrufVon.DisplayMember = "Name"

            Dim pstrBenutzer As String = poCallLog.Benutzer
            ' Preselects the user whose Name equals the call's Benutzer. With no match,
            ' FirstOrDefault yields Nothing.
            Me.cmbRueckrufVon.SelectedItem = Me._Users.FirstOrDefault(Function(f) f.Name = pstrBenutzer)
        End If

        ' The callback date defaults to the current time on each Initialize.
        Me.dtpRueckrufDatum.Value = DateTime.Now

        Me._CallLog = poCallLog
    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' With no key (neither Kunde nor Interessent, or a placeholder address), the user picks Yes
    ''' for Kunde, No for Interessent or Cancel to stop. The chosen group is set on the address
    ''' before it is inserted, and a database error aborts without launching the client.
    ''' </summary>
    Private Sub OpenAddress(ByVal pstrArgument As String)
        Dim pAdresseNr As String = ""

        If (Me._Address.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Kunde) OrElse _
           (Me._Address.Adressgruppe = Common.VB.Data.Entities.EnumAdressgruppe.Interessent) Then
            pAdresseNr = Me._Address.AdressKuerzel & Me._Address.KundenNr
        End If

        Dim AnswerCreateAddress As DialogResult = DialogResult.None

        If pAdresseNr.Length = 0 Then
            AnswerCreateAddress = System.Windows.Forms.MessageBox.Show("Möchten Sie die Adresse in Velvelor neu anlegen?" & ControlChars.CrLf & _
                                                  "JA - Kunde neu anlegen" & ControlChars.CrLf & _
                                                  "NEIN - Interessent neu anlegen", "Adresse neu anlegen", MessageBoxButtons.YesNoCancel)
            If AnswerCreateAddress = DialogResult.Cancel Then Return

            Dim pstrDBMsg As String = ""
            Me._Address.Adressgruppe = If(AnswerCreateAddress = DialogResult.No, Common.VB.Data.Entities.EnumAdressgruppe.Interessent, Common.VB.Data.Entities.EnumAdressgruppe.Kunde)
            Me._DataService.InsertAdresse(Me._Address, pstrDBMsg)
            If Not String.IsNullOrEmpty(pstrDBMsg) Then
                Dim pstrMeldung As String = "Fehler beim Speichern der Adresse in der Datenbank."
                Common.VB.Dialogs.CdMsgBox.ShowMsg(pstrMeldung, _
                                                "Fehlermeldung", _
                                                pstrMeldung & vbNewLine & vbNewLine & pstrDBMsg, _
                                                "Details", _
                                                Windows.MessageBoxButton.OK, _
                                                Windows.MessageBoxImage.Error, _
                                                Windows.MessageBoxResult.None)
                Return
            End If
        End If

        ' For example, "P" with AdressKuerzel "K" and KundenNr "1001" becomes "P,K1001", and the
        ' plain open button gives ",K1001". The key is read from the address after any insert
        ' above.
        Dim pArguments As String = pstrArgument

        If Not AnswerCreateAddress = DialogResult.Cancel Then
            pArguments &= String.Format(",{0}{1}", Me._Address.AdressKuerzel, Me._Address.KundenNr)
        End If

        StartVelvelorApplication(pArguments)
    End Sub

    ''' <summary>
    ''' The record is reloaded by RecordNr first. Only the note, the callback user and the callback
    ''' date are copied onto it, so other fields keep their database values. If the reload returns
    ''' Nothing, the object from Initialize is edited instead.
    ''' </summary>
    Public Sub Save()
        If String.IsNullOrEmpty(Me.txtNotice.Text) Then
            RaiseEvent Closed(Me)
            Return
        End If

        Dim pstrDBMsg As String = ""
        Dim pCall As Common.VB.Data.Entities.Anrufliste = Me._DataService.GetAnrufByRecordNr(Me._CallLog.RecordNr, pstrDBMsg)

        If Not String.IsNullOrEmpty(pstrDBMsg) Then
            Dim pstrMSG As String = "Fehler beim Laden der Anrufliste aus der Datenbank"
            Common.VB.Dialogs.CdMsgBox.ShowMsg(pstrMSG, "Fehlermeldung", String.Concat(pstrMSG, vbNewLine, vbNewLine, pstrDBMsg), "Details", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
            Return
        Else
            If pCall IsNot Nothing Then
                Me._CallLog = pCall
            End If
        End If

        Me._CallLog.Notiz = Me.txtNotice.Text

        ' The callback user number is changed only when the selection is a VelvelorPasswd; with no
        ' selection, the stored number stays as it was.
        Dim pUser As Common.VB.Data.Entities.VelvelorPasswd = TryCast(Me.cmbRueckrufVon.SelectedItem, Common.VB.Data.Entities.VelvelorPasswd)
        If pUser IsNot Nothing Then
            Me._CallLog.BenutzerNrRueckruf = pUser.Nummer
        End If

        Me._CallLog.DatumRueckruf = Me.dtpRueckrufDatum.Value

        ' The write reports through the same variable, so it starts empty and any message
        ' afterwards comes from the write itself.
        pstrDBMsg = ""

        ' A RecordNr of 0 or less marks an entry not yet in the database, so it is inserted;
        ' positive numbers are updated.
        If (Me._CallLog.RecordNr > 0) Then
            Me._DataService.UpdateAnruf(Me._CallLog, pstrDBMsg)
        Else
            Me._DataService.InsertAnruf(Me._CallLog, pstrDBMsg)
        End If


        If Not String.IsNullOrEmpty(pstrDBMsg) Then
            Dim pstrMSG As String = "Fehler beim Speichern des Anruflisten-Eintrags in der Datenbank"
            Common.VB.Dialogs.CdMsgBox.ShowMsg(pstrMSG, "Fehlermeldung", String.Concat(pstrMSG, vbNewLine, vbNewLine, pstrDBMsg), "Details", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
            Return
        End If

        RaiseEvent Saved(Me)
    End Sub

    ''' <summary>
    ''' Starts WinArchiv.exe from the configured folder without a file check. If the start fails,
    ''' the exception reaches the archive click handler.
    ''' </summary>
    Private Sub StartWinArchivApplication(ByVal pArguments As String)
        Dim MyProc As Process = Nothing
        Dim MyStartInfo As ProcessStartInfo = Nothing

        MyStartInfo = New ProcessStartInfo
        MyStartInfo.FileName = IO.Path.Combine(Me._AppSettings.WinArchivPath, _
                                               "WinArchiv.exe")
        MyStartInfo.Arguments = pArguments

        MyProc = New Process
        MyProc.StartInfo = MyStartInfo
        MyProc.Start()
    End Sub

    ''' <summary>
    ''' Unlike the plain archive, the executable is checked first, and a message is shown instead of
    ''' starting. The arguments are key=value pairs separated by spaces, such as "FirmenNr=1
    ''' BenutzerNr=5 AdresseNr=K1001". BenutzerNr comes from the call log, and AdresseNr may be
    ''' empty.
    ''' </summary>
    Private Sub StartWinArchivDMSApplication(ByVal pstrAdresse As String)
        If Not File.Exists(IO.Path.Combine(Me._AppSettings.WinArchivDMSPath, "WinArchivDMS.exe")) Then
            Common.VB.Dialogs.CdMsgBox.ShowMsg("Das Programm WinArchivDMS konnte auf Ihrem PC nicht gefunden werden." & vbNewLine & _
                               "Dateipfad: " & Me._AppSettings.WinArchivDMSPath, _
                               "WinArchivDMS starten", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.None, Windows.MessageBoxResult.None)
        Else
            Dim MyProc As Process = Nothing
            Dim MyStartInfo As ProcessStartInfo = Nothing

            MyStartInfo = New ProcessStartInfo
            MyStartInfo.FileName = IO.Path.Combine(Me._AppSettings.WinArchivDMSPath, _
                                                   "WinArchivDMS.exe")
            MyStartInfo.Arguments = "FirmenNr=" & Me._AppSettings.FirmenNr & _
                " " & "BenutzerNr=" & Me._CallLog.BenutzerNummer & _
                " " & "AdresseNr=" & pstrAdresse

            MyProc = New Process
            MyProc.StartInfo = MyStartInfo
            MyProc.Start()
        End If
    End Sub

    ''' <summary>
    ''' The executable name is VelvelorClientName from the settings with ".exe" appended, inside
    ''' VelvelorPathClient. There is no existence check, so start errors reach the calling click
    ''' handler.
    ''' </summary>
    Private Sub StartVelvelorApplication(ByVal pArguments As String)
        Dim MyProc As Process = Nothing
        Dim MyStartInfo As ProcessStartInfo = Nothing

        MyStartInfo = New ProcessStartInfo
        MyStartInfo.FileName = IO.Path.Combine(Me._AppSettings.VelvelorPathClient, Me._AppSettings.VelvelorClientName & ".exe")
        MyStartInfo.Arguments = pArguments

        MyProc = New Process
        MyProc.StartInfo = MyStartInfo
        MyProc.Start()
    End Sub

#End Region

End Class
End Namespace
