' Implements the setup's start window, where the user picks which of 13 programs to install. On
' load it sets a linked-connections registry policy, then builds the checkbox, label and logo
' lists and presets them from AppSettings. The Start button writes the selection back into
' AppSettings.ProgrammeInstallieren and opens the path selection dialog. Whether the window then
' closes or reappears depends on AppSettings.Status after that dialog returns.
Imports System.IO
Imports Microsoft.Win32
Imports Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs
Imports Common.VB.UserControls.WinFormsControls

Partial Class frmMain
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Events"

    Private Sub Evt_cmdAbbrechen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbbrechen.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the program list from the 13 checkboxes (indices 0 to 12). A checked program that
    ''' already has an entry in AppSettings.ProgrammeInstallieren reuses that entry, so its stored
    ''' path and installation type carry over. Any other checked program gets a new entry marked
    ''' Neu. Unchecked programs drop out because the shared list is replaced as a whole. The
    ''' existing list must be set, since FirstOrDefault is called on it.
    ''' </summary>
    Private Sub Evt_cmdStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStart.Click
        Try
            Dim programmInstallieren As New List(Of Classes.ProgramInfo)

            ' In Update mode these boxes are hidden but still read, so LokalArbeiten keeps the
            ' Checked state set in InitControls and becomes True.
            AppSettings.LokalArbeiten = chkLokalArbeiten.Checked
            AppSettings.SqlServerInstallieren = chkSqlServerInstallieren.Checked
            For i = 0 To 12
                If chkProgrammInstall.Item(i).Checked Then
                    Dim programmName = HelperFunctionsSetup.GetProgramNameByIndex(i)
                    Dim pi = AppSettings.ProgrammeInstallieren.FirstOrDefault(Function(ProgramInfo) String.Equals(ProgramInfo.Name, programmName, StringComparison.InvariantCultureIgnoreCase))
                    If Not IsNothing(pi) Then
                        'Es existiert bereits ein Eintrag für das Programm
                        programmInstallieren.Add(pi)
                    Else
                        Dim installPath = HelperFunctionsSetup.GetInstallPath(programmName)
                        programmInstallieren.Add(New ProgramInfo() With {
                                                 .Name = programmName,
                                                 .InstallationsPfad = installPath,
                                                 .InstallationsArt = ProgramInfo.EnumInstallationsArt.Neu
                                         })
                    End If
                End If
            Next
            AppSettings.ProgrammeInstallieren = programmInstallieren

            ' Only runs once the new list is stored, because the following dialogs read
            ' AppSettings.ProgrammeInstallieren.
            ShowPfadAuswahlForm()

        Catch ex As Exception
            ' Every handler uses the same pattern: it shows the error to the user and writes it to
            ' the log instead of letting it escape the event.
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Registry setup runs before the controls are initialised. The control lists created in
    ''' InitControls must exist before the click handlers or the Start button use them.
    ''' </summary>
    Private Sub Evt_frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Initialisieren()
            InitControls()


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Clicking a logo acts like clicking its checkbox. The index GetIndex reports for the clicked
    ''' picture box selects the checkbox with the same index, and focus moves there before the
    ''' toggle.
    ''' </summary>
    Private Sub Evt_imgLogo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles imgLogo.Click
        Try
            Dim Index As Integer = imgLogo.GetIndex(CType(eventSender, PictureBox))
            chkProgrammInstall.Item(Index).Focus()
            chkProgrammInstall.Item(Index).Checked = Not chkProgrammInstall.Item(Index).Checked
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same toggle as the logo click, keyed by the label's index in lblProgrammInstall.
    ''' </summary>
    Private Sub Evt_lblProgrammInstall_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblProgrammInstall.Click
        Try
            Dim Index As Integer = lblProgrammInstall.GetIndex(CType(eventSender, Label))
            With chkProgrammInstall.Item(Index)
                .Focus()
                .Checked = Not .Checked
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Evt_lblWinBZPDatenbank_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' Builds the index-addressed control lists, presets the checkboxes and places the controls on
    ''' the background image. In Update mode it also locks the selection.
    ''' </summary>
    Private Sub InitControls()
        Try
            lblTitel_Foreground.Text = "Spezialsoftware für Dachdecker Setup " & AppSettings.AktuellesJahr.ToString()

            imgLogo = New PictureBoxList(Me, "imgLogo")
            lblProgrammInstall = New LabelList(Me, "lblProgrammInstall")
            chkProgrammInstall = New CheckBoxList(Me, "chkProgrammInstall")
            ' Checked by default, so a hidden box in Update mode still reports True to the Start
            ' button.
            chkLokalArbeiten.CheckState = CheckState.Checked

            'Bei Updateinstallation soll nicht die Möglichkeit gegeben sein LokalArbeiten abzuwählen
            If AppSettings.InstallationsModus <> AppSettings.EnumInstallModus.Update Then
                chkLokalArbeiten.Visible = True
                chkSqlServerInstallieren.Visible = True
            Else
                chkLokalArbeiten.Visible = False
                chkSqlServerInstallieren.Visible = False
            End If


            lblVelvelorPfad.Text = AppSettings.VelvelorPfad

            ' Without the Velvelor path only these products are cleared. Boxes 4, 6, 7 and 12 keep
            ' their state.
            If Not Directory.Exists(AppSettings.VelvelorPfad) Then
                chkProgrammInstall.Item(0).Checked = False
                chkProgrammInstall.Item(1).Checked = False ' WinOP
                chkProgrammInstall.Item(8).Checked = False ' WinBZP
                chkProgrammInstall.Item(2).Checked = False ' WinPlaner
                chkProgrammInstall.Item(3).Checked = False ' WinArchiv
                chkProgrammInstall.Item(5).Checked = False ' WinBarcode
                chkProgrammInstall.Item(9).Checked = False ' WinControl
                chkProgrammInstall.Item(10).Checked = False
                chkProgrammInstall.Item(11).Checked = False
            Else
                ' Each known program name checks its box, compared in upper case, so "winbzp" in
                ' the settings checks box 8. Names not listed are ignored, and boxes without a
                ' matching entry keep their designer state. No name maps to box 12.
                Dim pi As New ProgramInfo
                For Each pi In AppSettings.ProgrammeInstallieren

                    Select Case UCase(pi.Name)

                        Case UCase("Velvelor")
                            chkProgrammInstall.Item(0).Checked = True
                        Case UCase("WinOP")
                            chkProgrammInstall.Item(1).Checked = True
                        Case UCase("WinBZP")
                            chkProgrammInstall.Item(8).Checked = True
                        Case UCase("WinPlaner")
                            chkProgrammInstall.Item(2).Checked = True
                        Case UCase("WinArchiv")
                            chkProgrammInstall.Item(3).Checked = True
                        Case UCase("WinBarcode")
                            chkProgrammInstall.Item(5).Checked = True
                        Case UCase("WinControl")
                            chkProgrammInstall.Item(9).Checked = True
                        Case UCase("WinTelefonie")
                            chkProgrammInstall.Item(10).Checked = True
                        Case UCase("OneNoteAddIn")
                            chkProgrammInstall.Item(4).Checked = True
                        Case UCase("WordAddIn")
                            chkProgrammInstall.Item(7).Checked = True
                        Case UCase("WinTelefoniePlus")
                            chkProgrammInstall.Item(11).Checked = True
                        Case UCase("WinGALLENEX")
                            chkProgrammInstall.Item(6).Checked = True
                    End Select
                Next

            End If

            ' All 13 checkboxes get a fixed 12 by 12 size regardless of their designer size.
            For i = 0 To 12
                chkProgrammInstall.Item(i).Width = 12
                chkProgrammInstall.Item(i).Height = 12
            Next

            ' Reparenting to imgBackground makes these controls children of the background picture
            ' box rather than of the form.
            chkLokalArbeiten.Parent = imgBackground
            chkSqlServerInstallieren.Parent = imgBackground
            lblPfadServerSetups.Parent = imgBackground
            lblVelvelorPfad.Parent = imgBackground
            For i = 0 To 12
                ' Labels are found by the names _lblProgrammInstall_0 to _lblProgrammInstall_12.
                ' If a name is missing, CType fails and the catch below reports the error.
                CType(Me.Controls("_lblProgrammInstall_" & i.ToString()), Label).Parent = imgBackground
            Next
            lblTitel_Foreground.Parent = imgBackground

            ' During an update the selection comes only from AppSettings. Disabling all three
            ' control sets stops the user from changing it, including through the logo and label
            ' click handlers.
            If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update Then
                For i = 0 To 12
                    chkProgrammInstall.Item(i).Enabled = False
                    lblProgrammInstall.Item(i).Enabled = False
                    imgLogo.Item(i).Enabled = False
                Next i
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub


    ''' <summary>
    ''' Sets EnableLinkedConnections to 1 under the machine-wide System policies key via the 32-bit
    ''' registry helper. This Windows policy makes mapped network drives visible to elevated
    ''' processes as well.
    ''' </summary>
    Private Sub Initialisieren()
        Try
            RegistryHelper.SetRegValue32(
                RegistryHive.LocalMachine, "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System",
                "EnableLinkedConnections", 1, True)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

#End Region

#Region "Ereignisbehandlung"

    ''' <summary>
    ''' Hides this window while the path dialog runs modally. The Using block disposes the dialog
    ''' once ShowDialog returns.
    ''' </summary>
    Private Sub ShowPfadAuswahlForm()
        Try
            FormHide(Me)
            ''Neue Form erzeugen
            Using fPA As New frmPfadAuswahl
                ''und anzeigen
                fPA.ShowDialog(Me)
            End Using
            ''Wenn aktuelle Form komplett ausgeführt, dann gleich das Fenster schliessen, ansonsten zurück zu aktueller Form
            If AppSettings.Status = AppSettings.EnumSetupStatus.Fertig Then
                ''Aktuelle Form schliessen
                Me.Close()
            Else
                ' Any status other than Fertig, for example after cancelling, shows this window
                ' again so the program selection can be changed and started anew.
                FormAnzeigenNachHide(Me)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

#End Region

End Class
