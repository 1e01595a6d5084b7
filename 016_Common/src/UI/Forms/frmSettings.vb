' Settings form for the telephony line and dialing options, editing the AppSettings object passed
' to the constructor in place. After construction, Initialize must be called to fill ComboBox1
' from TapiApp.Lines and load the stored Einstellungen values into the controls. Save copies the
' control values back into that same object and closes the form. Closing without Save leaves the
' settings untouched.
Imports Common.VB.Dialogs
Imports Traysoft.AddTapi

Namespace UI.Forms
Public Class frmSettings

#Region "Klassen-Variablen"
    Private _AppSettings As Classes.AppSettings = Nothing
#End Region

#Region "Ereignisse"
    Private Sub Evt_btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Evt_btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            Dim TapiLineSelected As TapiLine = Nothing
            ' Save stops here when no line is chosen, because TapiLineSelected.Name is read below.
            If ComboBox1.SelectedItem Is Nothing Then
                MessageBox.Show("Bitte wählen Sie eine Line aus.")
                Exit Sub
            Else
                TapiLineSelected = CType(ComboBox1.SelectedItem, TapiLine)
            End If
            ' Only the line's name is kept. Initialize later finds the matching TapiLine by exact,
            ' case-sensitive name comparison.
            _AppSettings.Einstellungen.TapiLine = TapiLineSelected.Name
            _AppSettings.Einstellungen.Amtskennziffer = txtAmtskennziffer.Text
            _AppSettings.Einstellungen.AmtskennzifferWennTelNrZeichen = txtAmtskennzifferWennTelNrZeichen.Text
            _AppSettings.Einstellungen.TelefonanlageFiltertAmtskennziffer = chkAmtskennzifferFilter.Checked
            _AppSettings.Einstellungen.MediaModeInteractiveVoice = chkMediaModeInteractiveVoice.Checked
            _AppSettings.Einstellungen.FensterInVordergrundEingehendeAnrufe = chkFensterImVordergrund.Checked

            Me.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub
#End Region


#Region "Konstruktor"
    Sub New(ByVal pAppSettings As Classes.AppSettings)
        InitializeComponent()
        ' Both Save and Initialize dereference this object, so the caller must pass a non-null
        ' instance.
        _AppSettings = pAppSettings
    End Sub
#End Region

    Public Sub Initialize()
        Dim TapiLineSelected As TapiLine = Nothing
        'Alle Lines aus TapiApp anzeigen
        For Each LocTapiLine As TapiLine In TapiApp.Lines
            ComboBox1.Items.Add(LocTapiLine)
            ' If no line name matches, TapiLineSelected stays Nothing and the combo opens with no
            ' selection, so the user must pick a line before Save succeeds.
            If String.Equals(LocTapiLine.Name, _AppSettings.Einstellungen.TapiLine) Then
                TapiLineSelected = LocTapiLine
            End If
        Next

        'Zuletzt ausgewählte Einstellungen abrufen:
        ComboBox1.SelectedItem = TapiLineSelected
        txtAmtskennziffer.Text = _AppSettings.Einstellungen.Amtskennziffer.ToString
        txtAmtskennzifferWennTelNrZeichen.Text = _AppSettings.Einstellungen.AmtskennzifferWennTelNrZeichen.ToString
        chkAmtskennzifferFilter.Checked = _AppSettings.Einstellungen.TelefonanlageFiltertAmtskennziffer
        chkMediaModeInteractiveVoice.Checked = _AppSettings.Einstellungen.MediaModeInteractiveVoice
        chkFensterImVordergrund.Checked = _AppSettings.Einstellungen.FensterInVordergrundEingehendeAnrufe
    End Sub

End Class

End Namespace
