Namespace UI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.tsmiSchliessen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAnmeldung = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTapi = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAnrufliste = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLetzte10Anzeigen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLetzte20Anzeigen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiLetzte30Anzeigen = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAnrufeinstellungenSep = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiEntgangeneNichtAnzeigen = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblTelephoneNumber = New System.Windows.Forms.Label()
        Me.panAnrufliste = New System.Windows.Forms.Panel()
        Me.cmbFilterAnrufliste = New System.Windows.Forms.ComboBox()
        Me.btnAnrufliste = New System.Windows.Forms.Button()
        Me.btnDetails = New System.Windows.Forms.Button()
        Me.gridAnrufliste = New System.Windows.Forms.DataGridView()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.panAnmeldeInfo = New System.Windows.Forms.Panel()
        Me.cmbFirma = New System.Windows.Forms.ComboBox()
        Me.lblFirma = New System.Windows.Forms.Label()
        Me.lblUserBezeichnung = New System.Windows.Forms.Label()
        Me.lblUsername = New System.Windows.Forms.Label()
        Me.btnPhoneBook = New System.Windows.Forms.Button()
        Me.btnHangUpCall = New System.Windows.Forms.Button()
        Me.btnAcceptCall = New System.Windows.Forms.Button()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.cmbTelephoneNumber = New System.Windows.Forms.ComboBox()
        Me.mnuMain.SuspendLayout()
        Me.panAnrufliste.SuspendLayout()
        CType(Me.gridAnrufliste, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panAnmeldeInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.BackColor = System.Drawing.Color.Transparent
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiSchliessen, Me.tsmiSettings})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(484, 24)
        Me.mnuMain.TabIndex = 0
        Me.mnuMain.Text = "MenuStrip1"
        '
        'tsmiSchliessen
        '
        Me.tsmiSchliessen.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsmiSchliessen.Name = "tsmiSchliessen"
        Me.tsmiSchliessen.Size = New System.Drawing.Size(65, 20)
        Me.tsmiSchliessen.Text = "Beenden"
        '
        'tsmiSettings
        '
        Me.tsmiSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAnmeldung, Me.tsmiTapi, Me.tsmiAnrufliste})
        Me.tsmiSettings.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsmiSettings.Name = "tsmiSettings"
        Me.tsmiSettings.Size = New System.Drawing.Size(90, 20)
        Me.tsmiSettings.Text = "Einstellungen"
        '
        'tsmiAnmeldung
        '
        Me.tsmiAnmeldung.Name = "tsmiAnmeldung"
        Me.tsmiAnmeldung.Size = New System.Drawing.Size(134, 22)
        Me.tsmiAnmeldung.Text = "Anmeldung"
        '
        'tsmiTapi
        '
        Me.tsmiTapi.Name = "tsmiTapi"
        Me.tsmiTapi.Size = New System.Drawing.Size(134, 22)
        Me.tsmiTapi.Text = "Tapi"
        '
        'tsmiAnrufliste
        '
        Me.tsmiAnrufliste.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiLetzte10Anzeigen, Me.tsmiLetzte20Anzeigen, Me.tsmiLetzte30Anzeigen, Me.tsmiAnrufeinstellungenSep, Me.tsmiEntgangeneNichtAnzeigen})
        Me.tsmiAnrufliste.Name = "tsmiAnrufliste"
        Me.tsmiAnrufliste.Size = New System.Drawing.Size(134, 22)
        Me.tsmiAnrufliste.Text = "Anrufliste"
        '
        'tsmiLetzte10Anzeigen
        '
        Me.tsmiLetzte10Anzeigen.CheckOnClick = True
        Me.tsmiLetzte10Anzeigen.Name = "tsmiLetzte10Anzeigen"
        Me.tsmiLetzte10Anzeigen.Size = New System.Drawing.Size(216, 22)
        Me.tsmiLetzte10Anzeigen.Text = "Letzte 10 anzeigen"
        '
        'tsmiLetzte20Anzeigen
        '
        Me.tsmiLetzte20Anzeigen.CheckOnClick = True
        Me.tsmiLetzte20Anzeigen.Name = "tsmiLetzte20Anzeigen"
        Me.tsmiLetzte20Anzeigen.Size = New System.Drawing.Size(216, 22)
        Me.tsmiLetzte20Anzeigen.Text = "Letzte 20 anzeigen"
        '
        'tsmiLetzte30Anzeigen
        '
        Me.tsmiLetzte30Anzeigen.CheckOnClick = True
        Me.tsmiLetzte30Anzeigen.Name = "tsmiLetzte30Anzeigen"
        Me.tsmiLetzte30Anzeigen.Size = New System.Drawing.Size(216, 22)
        Me.tsmiLetzte30Anzeigen.Text = "Letzte 30 anzeigen"
        '
        'tsmiAnrufeinstellungenSep
        '
        Me.tsmiAnrufeinstellungenSep.Name = "tsmiAnrufeinstellungenSep"
        Me.tsmiAnrufeinstellungenSep.Size = New System.Drawing.Size(213, 6)
        '
        'tsmiEntgangeneNichtAnzeigen
        '
        Me.tsmiEntgangeneNichtAnzeigen.CheckOnClick = True
        Me.tsmiEntgangeneNichtAnzeigen.Name = "tsmiEntgangeneNichtAnzeigen"
        Me.tsmiEntgangeneNichtAnzeigen.Size = New System.Drawing.Size(216, 22)
        Me.tsmiEntgangeneNichtAnzeigen.Text = "Entgangene nicht anzeigen"
        '
        'lblTelephoneNumber
        '
        Me.lblTelephoneNumber.AutoSize = True
        Me.lblTelephoneNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblTelephoneNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTelephoneNumber.Location = New System.Drawing.Point(18, 39)
        Me.lblTelephoneNumber.Name = "lblTelephoneNumber"
        Me.lblTelephoneNumber.Size = New System.Drawing.Size(61, 13)
        Me.lblTelephoneNumber.TabIndex = 1
        Me.lblTelephoneNumber.Text = "Rufnummer"
        '
        'panAnrufliste
        '
        Me.panAnrufliste.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panAnrufliste.BackColor = System.Drawing.Color.White
        Me.panAnrufliste.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panAnrufliste.Controls.Add(Me.cmbFilterAnrufliste)
        Me.panAnrufliste.Controls.Add(Me.btnAnrufliste)
        Me.panAnrufliste.Controls.Add(Me.btnDetails)
        Me.panAnrufliste.Location = New System.Drawing.Point(12, 360)
        Me.panAnrufliste.Name = "panAnrufliste"
        Me.panAnrufliste.Size = New System.Drawing.Size(460, 47)
        Me.panAnrufliste.TabIndex = 7
        '
        'cmbFilterAnrufliste
        '
        Me.cmbFilterAnrufliste.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFilterAnrufliste.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFilterAnrufliste.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFilterAnrufliste.FormattingEnabled = True
        Me.cmbFilterAnrufliste.Location = New System.Drawing.Point(235, 15)
        Me.cmbFilterAnrufliste.Name = "cmbFilterAnrufliste"
        Me.cmbFilterAnrufliste.Size = New System.Drawing.Size(189, 21)
        Me.cmbFilterAnrufliste.TabIndex = 5
        '
        'btnAnrufliste
        '
        Me.btnAnrufliste.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAnrufliste.Location = New System.Drawing.Point(8, 10)
        Me.btnAnrufliste.Name = "btnAnrufliste"
        Me.btnAnrufliste.Size = New System.Drawing.Size(100, 28)
        Me.btnAnrufliste.TabIndex = 4
        Me.btnAnrufliste.Text = "Anrufliste"
        Me.btnAnrufliste.UseVisualStyleBackColor = True
        '
        'btnDetails
        '
        Me.btnDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDetails.Location = New System.Drawing.Point(114, 10)
        Me.btnDetails.Name = "btnDetails"
        Me.btnDetails.Size = New System.Drawing.Size(75, 28)
        Me.btnDetails.TabIndex = 1
        Me.btnDetails.Text = "Details"
        Me.btnDetails.UseVisualStyleBackColor = True
        Me.btnDetails.Visible = False
        '
        'gridAnrufliste
        '
        Me.gridAnrufliste.AllowUserToAddRows = False
        Me.gridAnrufliste.AllowUserToDeleteRows = False
        Me.gridAnrufliste.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridAnrufliste.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridAnrufliste.Location = New System.Drawing.Point(12, 415)
        Me.gridAnrufliste.Name = "gridAnrufliste"
        Me.gridAnrufliste.RowHeadersWidth = 15
        Me.gridAnrufliste.Size = New System.Drawing.Size(460, 103)
        Me.gridAnrufliste.TabIndex = 8
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "WinTelefoniePlus"
        Me.NotifyIcon1.Visible = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Location = New System.Drawing.Point(12, 79)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(460, 270)
        Me.TabControl1.TabIndex = 9
        '
        'panAnmeldeInfo
        '
        Me.panAnmeldeInfo.Controls.Add(Me.cmbFirma)
        Me.panAnmeldeInfo.Controls.Add(Me.lblFirma)
        Me.panAnmeldeInfo.Controls.Add(Me.lblUserBezeichnung)
        Me.panAnmeldeInfo.Controls.Add(Me.lblUsername)
        Me.panAnmeldeInfo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panAnmeldeInfo.Location = New System.Drawing.Point(0, 524)
        Me.panAnmeldeInfo.Name = "panAnmeldeInfo"
        Me.panAnmeldeInfo.Size = New System.Drawing.Size(484, 47)
        Me.panAnmeldeInfo.TabIndex = 16
        '
        'cmbFirma
        '
        Me.cmbFirma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFirma.BackColor = System.Drawing.SystemColors.Window
        Me.cmbFirma.DisplayMember = "Firmenname"
        Me.cmbFirma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFirma.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFirma.FormattingEnabled = True
        Me.cmbFirma.Location = New System.Drawing.Point(253, 14)
        Me.cmbFirma.Name = "cmbFirma"
        Me.cmbFirma.Size = New System.Drawing.Size(184, 21)
        Me.cmbFirma.TabIndex = 20
        '
        'lblFirma
        '
        Me.lblFirma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFirma.AutoSize = True
        Me.lblFirma.BackColor = System.Drawing.Color.Transparent
        Me.lblFirma.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFirma.Location = New System.Drawing.Point(202, 17)
        Me.lblFirma.Name = "lblFirma"
        Me.lblFirma.Size = New System.Drawing.Size(35, 13)
        Me.lblFirma.TabIndex = 19
        Me.lblFirma.Text = "Firma:"
        '
        'lblUserBezeichnung
        '
        Me.lblUserBezeichnung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUserBezeichnung.AutoSize = True
        Me.lblUserBezeichnung.BackColor = System.Drawing.Color.Transparent
        Me.lblUserBezeichnung.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserBezeichnung.Location = New System.Drawing.Point(18, 17)
        Me.lblUserBezeichnung.Name = "lblUserBezeichnung"
        Me.lblUserBezeichnung.Size = New System.Drawing.Size(52, 13)
        Me.lblUserBezeichnung.TabIndex = 18
        Me.lblUserBezeichnung.Text = "Benutzer:"
        '
        'lblUsername
        '
        Me.lblUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUsername.AutoSize = True
        Me.lblUsername.BackColor = System.Drawing.Color.Transparent
        Me.lblUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsername.Location = New System.Drawing.Point(91, 17)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(75, 13)
        Me.lblUsername.TabIndex = 16
        Me.lblUsername.Text = "Benutzername"
        '
        'btnPhoneBook
        '
        Me.btnPhoneBook.Image = Global.My.Resources.Resources.TelekomCD_32
        Me.btnPhoneBook.Location = New System.Drawing.Point(391, 27)
        Me.btnPhoneBook.Name = "btnPhoneBook"
        Me.btnPhoneBook.Size = New System.Drawing.Size(36, 36)
        Me.btnPhoneBook.TabIndex = 6
        Me.btnPhoneBook.UseVisualStyleBackColor = True
        '
        'btnHangUpCall
        '
        Me.btnHangUpCall.Image = Global.My.Resources.Resources.HangUp_32
        Me.btnHangUpCall.Location = New System.Drawing.Point(349, 27)
        Me.btnHangUpCall.Name = "btnHangUpCall"
        Me.btnHangUpCall.Size = New System.Drawing.Size(36, 36)
        Me.btnHangUpCall.TabIndex = 5
        Me.btnHangUpCall.UseVisualStyleBackColor = True
        '
        'btnAcceptCall
        '
        Me.btnAcceptCall.Image = Global.My.Resources.Resources.Phone_32
        Me.btnAcceptCall.Location = New System.Drawing.Point(307, 27)
        Me.btnAcceptCall.Name = "btnAcceptCall"
        Me.btnAcceptCall.Size = New System.Drawing.Size(36, 36)
        Me.btnAcceptCall.TabIndex = 4
        Me.btnAcceptCall.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.Image = Global.My.Resources.Resources.suche_32
        Me.btnSearch.Location = New System.Drawing.Point(265, 27)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(36, 36)
        Me.btnSearch.TabIndex = 3
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'cmbTelephoneNumber
        '
        Me.cmbTelephoneNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTelephoneNumber.FormattingEnabled = True
        Me.cmbTelephoneNumber.Location = New System.Drawing.Point(94, 36)
        Me.cmbTelephoneNumber.Name = "cmbTelephoneNumber"
        Me.cmbTelephoneNumber.Size = New System.Drawing.Size(165, 21)
        Me.cmbTelephoneNumber.TabIndex = 17
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 571)
        Me.Controls.Add(Me.cmbTelephoneNumber)
        Me.Controls.Add(Me.btnPhoneBook)
        Me.Controls.Add(Me.btnHangUpCall)
        Me.Controls.Add(Me.btnAcceptCall)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.panAnmeldeInfo)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.gridAnrufliste)
        Me.Controls.Add(Me.panAnrufliste)
        Me.Controls.Add(Me.lblTelephoneNumber)
        Me.Controls.Add(Me.mnuMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuMain
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 500)
        Me.Name = "frmMain"
        Me.Text = "WinTelefonie"
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.panAnrufliste.ResumeLayout(False)
        CType(Me.gridAnrufliste, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panAnmeldeInfo.ResumeLayout(False)
        Me.panAnmeldeInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents tsmiSchliessen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblTelephoneNumber As System.Windows.Forms.Label
    Friend WithEvents panAnrufliste As System.Windows.Forms.Panel
    Friend WithEvents btnDetails As System.Windows.Forms.Button
    Friend WithEvents gridAnrufliste As System.Windows.Forms.DataGridView
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents PhoneCallInfoControl1 As Controls.PhoneCallInfoControl
    Friend WithEvents tsmiAnmeldung As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTapi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents panAnmeldeInfo As System.Windows.Forms.Panel
    Friend WithEvents lblFirma As System.Windows.Forms.Label
    Friend WithEvents lblUserBezeichnung As System.Windows.Forms.Label
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnAcceptCall As System.Windows.Forms.Button
    Friend WithEvents btnHangUpCall As System.Windows.Forms.Button
    Friend WithEvents btnPhoneBook As System.Windows.Forms.Button
    Friend WithEvents cmbFirma As System.Windows.Forms.ComboBox
    Friend WithEvents btnAnrufliste As System.Windows.Forms.Button
    Friend WithEvents cmbTelephoneNumber As System.Windows.Forms.ComboBox
    Friend WithEvents tsmiAnrufliste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLetzte10Anzeigen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLetzte20Anzeigen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiLetzte30Anzeigen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAnrufeinstellungenSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiEntgangeneNichtAnzeigen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbFilterAnrufliste As System.Windows.Forms.ComboBox

End Class
End Namespace
