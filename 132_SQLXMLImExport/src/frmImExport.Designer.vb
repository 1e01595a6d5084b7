<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImExport
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImExport))
        Me.txtSQLServer = New System.Windows.Forms.Label()
        Me.cmbSQLServer = New System.Windows.Forms.ComboBox()
        Me.txtUser = New System.Windows.Forms.Label()
        Me.txtbUser = New System.Windows.Forms.TextBox()
        Me.txtPasswort = New System.Windows.Forms.Label()
        Me.txtbPasswort = New System.Windows.Forms.TextBox()
        Me.btnVerbindungtesten = New System.Windows.Forms.Button()
        Me.txtDatenbank = New System.Windows.Forms.Label()
        Me.cmbDatenbank = New System.Windows.Forms.ComboBox()
        Me.txtTabellen = New System.Windows.Forms.Label()
        Me.txtZielordner = New System.Windows.Forms.Label()
        Me.TxtBZielordner = New System.Windows.Forms.TextBox()
        Me.btnZielordner = New System.Windows.Forms.Button()
        Me.btnExportieren = New System.Windows.Forms.Button()
        Me.btnSchließen = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fbdZielordner = New System.Windows.Forms.FolderBrowserDialog()
        Me.clsTabellen = New System.Windows.Forms.CheckedListBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnImportieren = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtSQLServer
        '
        Me.txtSQLServer.AutoSize = True
        Me.txtSQLServer.Location = New System.Drawing.Point(12, 9)
        Me.txtSQLServer.Name = "txtSQLServer"
        Me.txtSQLServer.Size = New System.Drawing.Size(65, 13)
        Me.txtSQLServer.TabIndex = 0
        Me.txtSQLServer.Text = "SQL Server:"
        '
        'cmbSQLServer
        '
        Me.cmbSQLServer.FormattingEnabled = True
        Me.cmbSQLServer.Location = New System.Drawing.Point(127, 6)
        Me.cmbSQLServer.Name = "cmbSQLServer"
        Me.cmbSQLServer.Size = New System.Drawing.Size(191, 21)
        Me.cmbSQLServer.TabIndex = 0
        '
        'txtUser
        '
        Me.txtUser.AutoSize = True
        Me.txtUser.Location = New System.Drawing.Point(12, 44)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(32, 13)
        Me.txtUser.TabIndex = 2
        Me.txtUser.Text = "User:"
        '
        'txtbUser
        '
        Me.txtbUser.Location = New System.Drawing.Point(63, 41)
        Me.txtbUser.Name = "txtbUser"
        Me.txtbUser.Size = New System.Drawing.Size(111, 20)
        Me.txtbUser.TabIndex = 1
        '
        'txtPasswort
        '
        Me.txtPasswort.AutoSize = True
        Me.txtPasswort.Location = New System.Drawing.Point(222, 44)
        Me.txtPasswort.Name = "txtPasswort"
        Me.txtPasswort.Size = New System.Drawing.Size(53, 13)
        Me.txtPasswort.TabIndex = 4
        Me.txtPasswort.Text = "Passwort:"
        '
        'txtbPasswort
        '
        Me.txtbPasswort.Location = New System.Drawing.Point(300, 41)
        Me.txtbPasswort.Name = "txtbPasswort"
        Me.txtbPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtbPasswort.Size = New System.Drawing.Size(111, 20)
        Me.txtbPasswort.TabIndex = 2
        '
        'btnVerbindungtesten
        '
        Me.btnVerbindungtesten.Location = New System.Drawing.Point(138, 109)
        Me.btnVerbindungtesten.Name = "btnVerbindungtesten"
        Me.btnVerbindungtesten.Size = New System.Drawing.Size(160, 32)
        Me.btnVerbindungtesten.TabIndex = 3
        Me.btnVerbindungtesten.Text = "Verbindung testen"
        Me.btnVerbindungtesten.UseVisualStyleBackColor = True
        '
        'txtDatenbank
        '
        Me.txtDatenbank.AutoSize = True
        Me.txtDatenbank.Enabled = False
        Me.txtDatenbank.Location = New System.Drawing.Point(12, 163)
        Me.txtDatenbank.Name = "txtDatenbank"
        Me.txtDatenbank.Size = New System.Drawing.Size(63, 13)
        Me.txtDatenbank.TabIndex = 7
        Me.txtDatenbank.Text = "Datenbank:"
        '
        'cmbDatenbank
        '
        Me.cmbDatenbank.AllowDrop = True
        Me.cmbDatenbank.CausesValidation = False
        Me.cmbDatenbank.Enabled = False
        Me.cmbDatenbank.FormattingEnabled = True
        Me.cmbDatenbank.Location = New System.Drawing.Point(99, 160)
        Me.cmbDatenbank.Name = "cmbDatenbank"
        Me.cmbDatenbank.Size = New System.Drawing.Size(219, 21)
        Me.cmbDatenbank.TabIndex = 4
        '
        'txtTabellen
        '
        Me.txtTabellen.AutoSize = True
        Me.txtTabellen.Enabled = False
        Me.txtTabellen.Location = New System.Drawing.Point(12, 187)
        Me.txtTabellen.Name = "txtTabellen"
        Me.txtTabellen.Size = New System.Drawing.Size(51, 13)
        Me.txtTabellen.TabIndex = 9
        Me.txtTabellen.Text = "Tabellen:"
        '
        'txtZielordner
        '
        Me.txtZielordner.AutoSize = True
        Me.txtZielordner.Enabled = False
        Me.txtZielordner.Location = New System.Drawing.Point(7, 406)
        Me.txtZielordner.Name = "txtZielordner"
        Me.txtZielordner.Size = New System.Drawing.Size(57, 13)
        Me.txtZielordner.TabIndex = 11
        Me.txtZielordner.Text = "Zielordner:"
        '
        'TxtBZielordner
        '
        Me.TxtBZielordner.Enabled = False
        Me.TxtBZielordner.Location = New System.Drawing.Point(97, 403)
        Me.TxtBZielordner.Name = "TxtBZielordner"
        Me.TxtBZielordner.Size = New System.Drawing.Size(238, 20)
        Me.TxtBZielordner.TabIndex = 6
        '
        'btnZielordner
        '
        Me.btnZielordner.Enabled = False
        Me.btnZielordner.Location = New System.Drawing.Point(355, 404)
        Me.btnZielordner.Name = "btnZielordner"
        Me.btnZielordner.Size = New System.Drawing.Size(30, 19)
        Me.btnZielordner.TabIndex = 7
        Me.btnZielordner.Text = "..."
        Me.btnZielordner.UseVisualStyleBackColor = True
        '
        'btnExportieren
        '
        Me.btnExportieren.Enabled = False
        Me.btnExportieren.Location = New System.Drawing.Point(226, 445)
        Me.btnExportieren.Name = "btnExportieren"
        Me.btnExportieren.Size = New System.Drawing.Size(96, 23)
        Me.btnExportieren.TabIndex = 8
        Me.btnExportieren.Text = "Exportieren"
        Me.btnExportieren.UseVisualStyleBackColor = True
        '
        'btnSchließen
        '
        Me.btnSchließen.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSchließen.Location = New System.Drawing.Point(328, 445)
        Me.btnSchließen.Name = "btnSchließen"
        Me.btnSchließen.Size = New System.Drawing.Size(88, 23)
        Me.btnSchließen.TabIndex = 9
        Me.btnSchließen.Text = "Schließen"
        Me.btnSchließen.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 79)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Bitte beachten Sie Groß- und Kleinschreibung."
        '
        'clsTabellen
        '
        Me.clsTabellen.FormattingEnabled = True
        Me.clsTabellen.Location = New System.Drawing.Point(99, 187)
        Me.clsTabellen.Name = "clsTabellen"
        Me.clsTabellen.Size = New System.Drawing.Size(238, 199)
        Me.clsTabellen.Sorted = True
        Me.clsTabellen.TabIndex = 17
        '
        'btnImportieren
        '
        Me.btnImportieren.Enabled = False
        Me.btnImportieren.Location = New System.Drawing.Point(124, 445)
        Me.btnImportieren.Name = "btnImportieren"
        Me.btnImportieren.Size = New System.Drawing.Size(96, 23)
        Me.btnImportieren.TabIndex = 18
        Me.btnImportieren.Text = "Importieren"
        Me.btnImportieren.UseVisualStyleBackColor = True
        '
        'frmImExport
        '
        Me.AcceptButton = Me.btnVerbindungtesten
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnSchließen
        Me.ClientSize = New System.Drawing.Size(420, 478)
        Me.Controls.Add(Me.btnImportieren)
        Me.Controls.Add(Me.clsTabellen)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSchließen)
        Me.Controls.Add(Me.btnExportieren)
        Me.Controls.Add(Me.btnZielordner)
        Me.Controls.Add(Me.TxtBZielordner)
        Me.Controls.Add(Me.txtZielordner)
        Me.Controls.Add(Me.txtTabellen)
        Me.Controls.Add(Me.cmbDatenbank)
        Me.Controls.Add(Me.txtDatenbank)
        Me.Controls.Add(Me.btnVerbindungtesten)
        Me.Controls.Add(Me.txtbPasswort)
        Me.Controls.Add(Me.txtPasswort)
        Me.Controls.Add(Me.txtbUser)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.cmbSQLServer)
        Me.Controls.Add(Me.txtSQLServer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(436, 514)
        Me.MinimumSize = New System.Drawing.Size(436, 514)
        Me.Name = "frmImExport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Im- und Export über XML"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSQLServer As System.Windows.Forms.Label
    Friend WithEvents cmbSQLServer As System.Windows.Forms.ComboBox
    Friend WithEvents txtUser As System.Windows.Forms.Label
    Friend WithEvents txtbUser As System.Windows.Forms.TextBox
    Friend WithEvents txtPasswort As System.Windows.Forms.Label
    Friend WithEvents txtbPasswort As System.Windows.Forms.TextBox
    Friend WithEvents btnVerbindungtesten As System.Windows.Forms.Button
    Friend WithEvents txtDatenbank As System.Windows.Forms.Label
    Friend WithEvents cmbDatenbank As System.Windows.Forms.ComboBox
    Friend WithEvents txtTabellen As System.Windows.Forms.Label
    Friend WithEvents txtZielordner As System.Windows.Forms.Label
    Friend WithEvents TxtBZielordner As System.Windows.Forms.TextBox
    Friend WithEvents btnZielordner As System.Windows.Forms.Button
    Friend WithEvents btnExportieren As System.Windows.Forms.Button
    Friend WithEvents btnSchließen As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fbdZielordner As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents clsTabellen As System.Windows.Forms.CheckedListBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnImportieren As System.Windows.Forms.Button

End Class
