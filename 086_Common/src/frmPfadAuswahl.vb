' Lets the user review and adjust the installation folder of each program queued in
' AppSettings.ProgrammeInstallieren, showing one row of label, text box and optional browse button
' per entry. On load, InitControls fills the rows from the stored paths. Browsing, or leaving a
' text box, runs PfadeNachAuswahlAendern, which either rebuilds the suite rows from a chosen
' Velvelor folder or restores the stored paths. The start button checks for missing folders and
' running programs, writes the edited paths back to AppSettings, then hides this form and shows
' frmStatusMessage modally. Every method relies on row i of each control list belonging to entry i
' of ProgrammeInstallieren.
#Region "Imports"
Imports Common.VB.UserControls.WinFormsControls
Imports Classes

#End Region

Partial Friend Class frmPfadAuswahl

#Region "Constants"
    Const MODUL As String = "frmPfadAuswahl"
#End Region
    ''' <summary>
    ''' These four lists are assigned in InitControls, not by InitializeComponent. Because they are
    ''' WithEvents, the Handles clauses below receive events only after that assignment at load.
    ''' </summary>
    Private WithEvents cmdSuchePfad As ButtonList
    Private WithEvents lblBezeichnung As LabelList
    Private WithEvents optWinZeit As RadioButtonList
    Private WithEvents txtProgrammPfad As TextBoxList


    ''' <summary>
    ''' The checks run in a fixed order and the handler exits at the first refusal or failure.
    ''' Missing folders are confirmed first, then open Office programs block the start, then running
    ''' suite programs must be closed. AppSettings is written only after all of these have passed.
    ''' </summary>
    Private Sub Evt_cmdStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStart.Click
        Try
            Dim PfadeNichtImSystem As List(Of String) = GetPathsNotExists()
            Dim OfficeProgrammeOffen As String = String.Empty
            Dim blnPfadeAnlegen As Boolean
            Dim ListeBekannterCalvarioProgramme As List(Of String)
            Dim ListeCalvarioProgrammeOffen As List(Of String)

            ' Cancel aborts before anything is changed. OK only sets the flag, and the folder list
            ' is handed over later through AppSettings.PfadeAnlegen.
            If Not IsNothing(PfadeNichtImSystem) AndAlso PfadeNichtImSystem.Count > 0 Then
                '' fehlende Pfade anlegen
                Dim strPfadeOut As String = String.Join(vbNewLine, PfadeNichtImSystem.ToArray)
                If MsgBox("Folgende Pfade werden angelegt: " & vbNewLine & strPfadeOut, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                    blnPfadeAnlegen = True
                Else
                    Exit Sub
                End If
            End If

            '' Schauen ob Calvario-Outlook Infos eingerichtet sind und laufen
            HelperFunctionsSetup.PruefeOfficeProgrammeOffen(OfficeProgrammeOffen)
            ' If the Office check left a message in OfficeProgrammeOffen, the message is shown and
            ' the start stops here.
            If Not String.IsNullOrEmpty(OfficeProgrammeOffen) Then
                MsgBox(OfficeProgrammeOffen)
                Exit Sub
            Else
                ' Liste über alle Calvario-Programme ermitteln
                AppSettings.ListeAllerCalvarioProgramme = HelperFunctionsSetup.GetListeAllerCalvarioProgramme()

                ' laufende Calvario Programme ermitteln
                ListeBekannterCalvarioProgramme = AppSettings.ListeAllerCalvarioProgramme
                ' Keeps only those names from the full program list that ProcessHelper reports as
                ' running.
                ListeCalvarioProgrammeOffen = ListeBekannterCalvarioProgramme.Where(Function(prog) Common.VB.Classes.ProcessHelper.IsProcessRunning(prog)).ToList

                If ListeCalvarioProgrammeOffen.Count > 0 Then
                    '' Meldung, dass Programme geschlossen werden müssen

                    Dim Meldung As String = String.Join(",", ListeCalvarioProgrammeOffen)
                    ' No aborts the start. Yes asks HelperFunctionsSetup to close the listed
                    ' programs.
                    If MsgBox("Sollen folgende Programme automatisch geschlossen werden, damit alle von Calvario-Software benötigten Dateien umkopiert werden können?" & vbNewLine & Meldung, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    Else
                        Dim MeldungGeschlossen As String = String.Empty
                        Dim ListeCalvarioProgrammeNichtGeschlossen As List(Of String) = HelperFunctionsSetup.AlleProgrammeSchliessen(ListeCalvarioProgrammeOffen, Nothing, MeldungGeschlossen)
                        ' AlleProgrammeSchliessen returns the programs it could not close. If any
                        ' remain, they are listed and the start stops.
                        If ListeCalvarioProgrammeNichtGeschlossen.Count > 0 Then
                            Dim MeldungNichtGeschlossen As String = String.Join(vbNewLine, ListeCalvarioProgrammeNichtGeschlossen)
                            MsgBox("Folgende Programme konnten nicht geschlossen werden: " & vbNewLine & MeldungNichtGeschlossen)
                            Exit Sub
                        End If

                    End If
                End If
            End If

            ' PfadeAnlegen is only assigned when missing folders were found and confirmed.
            ' Otherwise it keeps its previous value.
            If blnPfadeAnlegen Then
                '' fehlende Pfade anlegen
                AppSettings.PfadeAnlegen = PfadeNichtImSystem
            End If

            '' ausgewählte Pfade übergeben
            For Index As Integer = 0 To AppSettings.ProgrammeInstallieren.Count - 1
                ' Text box i is copied to program i. Add-in rows therefore store their placeholder
                ' "INSTALLATION" as InstallationsPfad.
                AppSettings.ProgrammeInstallieren(Index).InstallationsPfad = txtProgrammPfad.Item(Index).Text
            Next

            '' Velvelor-Pfad ermitteln und zuweisen
            Dim VelveLor As ProgramInfo = AppSettings.ProgrammeInstallieren.FirstOrDefault(Function(pi As ProgramInfo) String.Equals(pi.Name, "Velvelor", StringComparison.InvariantCultureIgnoreCase))
            ' Velvelor is matched case-insensitively. TrimEnd plus "\" leaves exactly one trailing
            ' backslash. For example, "D:\Suite\Velvelor" gives VelvelorPfad "D:\Suite\Velvelor\",
            ' Setup "D:\Suite\Velvelor\Setups\", Clients "D:\Suite\Velvelor\Setups\Clients\" and
            ' Restore "D:\Suite\Velvelor\Setups\Restore\". Without a Velvelor entry, these four
            ' settings are left unchanged.
            If Not IsNothing(VelveLor) Then
                '' Pfad bereits festgelegt, nur übernehmen
                AppSettings.VelvelorPfadRestore = System.IO.Path.Combine(VelveLor.InstallationsPfad.TrimEnd("\"c) & "\", "Setups\Restore\")
                AppSettings.VelvelorPfadClient = System.IO.Path.Combine(VelveLor.InstallationsPfad.TrimEnd("\"c) & "\", "Setups\Clients\")
                AppSettings.VelvelorPfadSetup = System.IO.Path.Combine(VelveLor.InstallationsPfad.TrimEnd("\"c) & "\", "Setups\")
                AppSettings.VelvelorPfad = VelveLor.InstallationsPfad.TrimEnd("\"c) & "\"
            End If

            ' This form is hidden while the status dialog runs modally with it as owner. It closes
            ' only after that dialog returns.
            modHelperViews.FormHide(Me)
            Dim objStatus As New frmStatusMessage
            objStatus.ShowDialog(Me)
            Me.Close()
        Catch ex As Exception
            ' Any exception is shown and logged, and the form stays open so the user can retry.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Evt_cmdSuchePfad_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdSuchePfad.Click
        Try
            Dim strPfad As String = ""
            ' GetIndex maps the clicked button back to its row number, which selects the matching
            ' text box.
            Dim intIndex As Integer = cmdSuchePfad.GetIndex(CType(eventSender, Button))

            strPfad = Common.VB.Classes.PathHelper.OpenFolderBrowser("", True, "Suche Pfad für: ")
            If Not String.IsNullOrEmpty(strPfad) Then
                txtProgrammPfad.Item(intIndex).Text = strPfad
            End If

            ' This runs even when the dialog returns nothing, so cancelling resets the suite
            ' fields to their stored paths. A chosen folder is rewritten to the derived Velvelor
            ' path.
            PfadeNachAuswahlAendern(strPfad)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Closes without writing anything to AppSettings, so edits made in this form are discarded.
    ''' </summary>
    Private Sub Evt_cmdZurück_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZurück.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' If building the control lists fails, the form is closed, because every other handler indexes
    ''' into those lists.
    ''' </summary>
    Private Sub Evt_frmPfadAuswahl_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A simulated Tab moves focus to the next control, which also fires the Leave handler of this
    ''' box. Marking the key handled keeps the Return out of the text box.
    ''' </summary>
    Private Sub Evt_txtProgrammPfad_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtProgrammPfad.KeyPress
        '' Enter für einen Sprung auf den nächsten Controlwert nutzen
        If e.KeyChar = ChrW(Keys.Return) Then
            System.Windows.Forms.SendKeys.Send("{Tab}")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' This runs for every text box, not only the Velvelor one. For example, leaving the WinArchiv
    ''' box with "D:\Suite\WinArchiv" rebuilds the rows so that Velvelor becomes
    ''' "D:\Suite\Velvelor\" and WinArchiv "D:\Suite\WinArchiv\". Leaving an empty box restores all
    ''' stored paths.
    ''' </summary>
    Private Sub Evt_txtProgrammPfad_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtProgrammPfad.Leave
        Try
            Dim Index As Integer = txtProgrammPfad.GetIndex(CType(eventSender, TextBox))
            If String.IsNullOrEmpty(txtProgrammPfad.Item(Index).Text) Then
                Dim strError As String = "Ungültiger Pfad für " & lblBezeichnung.Item(Index).Text.Substring(10) & ":" & txtProgrammPfad.Item(Index).Text
            End If

            PfadeNachAuswahlAendern(txtProgrammPfad.Item(Index).Text)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' InitializeComponent creates the designer controls. The control lists are built later, in the
    ''' Load handler.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Collects the text of each row whose folder does not exist, skipping the "INSTALLATION"
    ''' placeholder of the add-in rows. Directory.Exists is false for empty text, so an empty field
    ''' is reported as missing.
    ''' </summary>
    Private Function GetPathsNotExists() As List(Of String)
        Dim result As New List(Of String)
        Try
            Dim lstPfadeNichtVorhanden As New List(Of String)
            For i As Integer = 0 To AppSettings.ProgrammeInstallieren.Count - 1
                If txtProgrammPfad.Item(i).Text <> "INSTALLATION" AndAlso Not IO.Directory.Exists(txtProgrammPfad.Item(i).Text) Then
                    lstPfadeNichtVorhanden.Add(txtProgrammPfad.Item(i).Text)
                End If
            Next
            ' The list is assigned only after the loop completes. If an exception occurs, the
            ' empty list from the declaration is returned instead.
            result = lstPfadeNichtVorhanden
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds the control lists, then sets up one row per program in list order. Visibility,
    ''' enabled state, label text and starting path all depend on the program name and the install
    ''' mode.
    ''' </summary>
    Private Sub InitControls()
        Try
            cmdSuchePfad = New ButtonList(Me, "cmdSuchePfad")
            lblBezeichnung = New LabelList(Me, "lblBezeichnung")
            txtProgrammPfad = New TextBoxList(Me, "txtProgrammPfad")
            Dim Index As Integer = 0
            Dim Program As New ProgramInfo
            For Each Program In AppSettings.ProgrammeInstallieren
                ' Only the Velvelor row gets a browse button. The other folders are typed in or
                ' derived from the Velvelor choice.
                If UCase(Program.Name) = UCase("VELVELOR") Then
                    lblBezeichnung.Item(Index).Visible = True
                    txtProgrammPfad.Item(Index).Visible = True
                    cmdSuchePfad.Item(Index).Visible = True
                Else
                    lblBezeichnung.Item(Index).Visible = True
                    txtProgrammPfad.Item(Index).Visible = True
                    cmdSuchePfad.Item(Index).Visible = False

                End If
                ' In update mode the paths are fixed. Text fields are disabled, and the Velvelor
                ' button is disabled because the other buttons are already hidden.
                If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update Then
                    '' bei Update wird der Pfad vom Installationstool ermittelt
                    txtProgrammPfad.Item(Index).Enabled = False
                    If UCase(Program.Name) = UCase("VELVELOR") Then
                        cmdSuchePfad.Item(Index).Enabled = False
                    End If
                End If
                ' The label keeps its designer text as a prefix, and the program name is appended
                ' to it.
                lblBezeichnung.Item(Index).Text &= " " & Program.Name
                txtProgrammPfad.Item(Index).Text = Program.InstallationsPfad
                '' OneNote- und Word-AddIn-Fälle
                Select Case UCase(Program.Name)
                    ' The OneNote and Word add-in rows are replaced by a fixed placeholder that
                    ' cannot be edited or browsed. GetPathsNotExists recognises this placeholder
                    ' and skips the row.
                    Case UCase("OneNoteAddIn")
                        txtProgrammPfad.Item(Index).Text = "INSTALLATION"
                        txtProgrammPfad.Item(Index).Enabled = False
                        cmdSuchePfad.Item(Index).Visible = False
                    Case UCase("WordAddIn")
                        txtProgrammPfad.Item(Index).Text = "INSTALLATION"
                        txtProgrammPfad.Item(Index).Enabled = False
                        cmdSuchePfad.Item(Index).Visible = False
                End Select
                Index += 1
            Next

            'Makes the required control transparent in the picture box
            lblBezSQL.Parent = imgBackground
            ' The labels are moved onto the background picture, so they are drawn over it rather
            ' than over the form. The row labels are looked up by their control name
            ' "_lblBezeichnung_" plus the row number.
            lblPfade.Parent = imgBackground
            For z As Integer = 0 To Index
                CType(Me.Controls("_lblBezeichnung_" & z.ToString), Label).Parent = imgBackground
            Next
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites the text boxes of the nine named suite programs. Rows with other names, such as the
    ''' add-ins, keep their text. A non-empty path is treated as the Velvelor choice and the sibling
    ''' folders are derived from it. An empty path restores each named program's stored
    ''' InstallationsPfad.
    ''' </summary>
    Private Sub PfadeNachAuswahlAendern(strPfadGewaehlt As String)
        Try

            Dim Index As Integer
            Dim program As New ProgramInfo
            Dim strPfad As String = ""
            Dim strInstallationsPath As String = ""
            If Not String.IsNullOrEmpty(strPfadGewaehlt) Then
                '' es wurde ein Pfad angegeben
                '' diesen Pfad für Velvelor vermerken
                ' Backslashes am Ende raus
                strPfad = strPfadGewaehlt.TrimEnd("\"c)

                ' If the chosen folder is not itself named Velvelor, its last segment is replaced
                ' by a sibling "Velvelor" folder. For example, "D:\Suite\Tools\" becomes
                ' "D:\Suite\Velvelor", while "D:\Suite\Velvelor\" stays. A path with no backslash
                ' left after trimming, such as a bare drive root "C:\", throws here and leaves all
                ' fields unchanged.
                If UCase(strPfad.Substring(strPfad.LastIndexOf("\") + 1)) <> "VELVELOR" Then
                    strPfad = strPfad.Substring(0, strPfad.LastIndexOf("\")) & "\" & "Velvelor"
                End If

                ' This is the parent of the Velvelor folder, with a trailing backslash, for example
                ' "D:\Suite\". The other suite programs are placed beside Velvelor under it, so
                ' WinPlaner becomes "D:\Suite\WinPlaner\".
                strInstallationsPath = strPfad.Substring(0, strPfad.LastIndexOf("\")) & "\"
                ' einen Backslash wieder anhängen
                strPfad &= "\"

                ' The counter advances for every program, including unmatched ones, so it stays
                ' aligned with the row order set up in InitControls.
                Index = 0
                For Each program In AppSettings.ProgrammeInstallieren
                    Select Case UCase(program.Name)
                        Case UCase("Velvelor")
                            txtProgrammPfad.Item(Index).Text = strPfad.TrimEnd("\"c) & "\"
                        ' WinOP shares the Velvelor folder instead of getting its own subfolder.
                        Case UCase("WinOP")
                            txtProgrammPfad.Item(Index).Text = strPfad.TrimEnd("\"c) & "\"
                        Case UCase("WinPlaner")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinPlaner\"
                        Case UCase("WinArchiv")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinArchiv\"
                        Case UCase("WinBarcode")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinBarcode\"
                        Case UCase("WinBZP")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinBZP\"
                        Case UCase("WinControl")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinControl\"
                        Case UCase("WinTelefonie")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinTelefonie\"
                        Case UCase("WinTelefoniePlus")
                            txtProgrammPfad.Item(Index).Text = strInstallationsPath & "WinTelefoniePlus\"
                    End Select
                    Index += 1
                Next
            Else
                ' Stored paths replace whatever was typed in these rows, so manual edits to any of
                ' the nine programs are lost.
                Index = 0
                For Each program In AppSettings.ProgrammeInstallieren
                    Select Case UCase(program.Name)
                        Case UCase("Velvelor")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinOP")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinPlaner")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinArchiv")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinBarcode")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinBZP")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinControl")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinTelefonie")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                        Case UCase("WinTelefoniePlus")
                            txtProgrammPfad.Item(Index).Text = program.InstallationsPfad
                    End Select
                    Index += 1
                Next
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

End Class
