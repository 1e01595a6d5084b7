<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplikation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplikation))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTabellen = New System.Windows.Forms.Label()
        Me.cmbDatenbank = New System.Windows.Forms.ComboBox()
        Me.txtDatenbank = New System.Windows.Forms.Label()
        Me.btnVerbindungtesten = New System.Windows.Forms.Button()
        Me.txtbPasswort = New System.Windows.Forms.TextBox()
        Me.txtPasswort = New System.Windows.Forms.Label()
        Me.txtbUser = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.Label()
        Me.cmbSQLServer = New System.Windows.Forms.ComboBox()
        Me.txtSQLServer = New System.Windows.Forms.Label()
        Me.btnReplikation = New System.Windows.Forms.Button()
        Me.treTabellen = New System.Windows.Forms.TreeView()
        Me.btnReplikationLoeschen = New System.Windows.Forms.Button()
        Me.lstFehler = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(225, 13)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Bitte beachten Sie Groß- und Kleinschreibung."
        '
        'txtTabellen
        '
        Me.txtTabellen.AutoSize = True
        Me.txtTabellen.Enabled = False
        Me.txtTabellen.Location = New System.Drawing.Point(16, 193)
        Me.txtTabellen.Name = "txtTabellen"
        Me.txtTabellen.Size = New System.Drawing.Size(51, 13)
        Me.txtTabellen.TabIndex = 27
        Me.txtTabellen.Text = "Tabellen:"
        '
        'cmbDatenbank
        '
        Me.cmbDatenbank.AllowDrop = True
        Me.cmbDatenbank.CausesValidation = False
        Me.cmbDatenbank.Enabled = False
        Me.cmbDatenbank.FormattingEnabled = True
        Me.cmbDatenbank.Location = New System.Drawing.Point(103, 166)
        Me.cmbDatenbank.Name = "cmbDatenbank"
        Me.cmbDatenbank.Size = New System.Drawing.Size(269, 21)
        Me.cmbDatenbank.TabIndex = 24
        '
        'txtDatenbank
        '
        Me.txtDatenbank.AutoSize = True
        Me.txtDatenbank.Enabled = False
        Me.txtDatenbank.Location = New System.Drawing.Point(16, 169)
        Me.txtDatenbank.Name = "txtDatenbank"
        Me.txtDatenbank.Size = New System.Drawing.Size(63, 13)
        Me.txtDatenbank.TabIndex = 26
        Me.txtDatenbank.Text = "Datenbank:"
        '
        'btnVerbindungtesten
        '
        Me.btnVerbindungtesten.Location = New System.Drawing.Point(142, 115)
        Me.btnVerbindungtesten.Name = "btnVerbindungtesten"
        Me.btnVerbindungtesten.Size = New System.Drawing.Size(160, 32)
        Me.btnVerbindungtesten.TabIndex = 23
        Me.btnVerbindungtesten.Text = "Verbindung testen"
        Me.btnVerbindungtesten.UseVisualStyleBackColor = True
        '
        'txtbPasswort
        '
        Me.txtbPasswort.Location = New System.Drawing.Point(304, 47)
        Me.txtbPasswort.Name = "txtbPasswort"
        Me.txtbPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtbPasswort.Size = New System.Drawing.Size(111, 20)
        Me.txtbPasswort.TabIndex = 21
        '
        'txtPasswort
        '
        Me.txtPasswort.AutoSize = True
        Me.txtPasswort.Location = New System.Drawing.Point(226, 50)
        Me.txtPasswort.Name = "txtPasswort"
        Me.txtPasswort.Size = New System.Drawing.Size(53, 13)
        Me.txtPasswort.TabIndex = 25
        Me.txtPasswort.Text = "Passwort:"
        '
        'txtbUser
        '
        Me.txtbUser.Location = New System.Drawing.Point(67, 47)
        Me.txtbUser.Name = "txtbUser"
        Me.txtbUser.Size = New System.Drawing.Size(111, 20)
        Me.txtbUser.TabIndex = 20
        '
        'txtUser
        '
        Me.txtUser.AutoSize = True
        Me.txtUser.Location = New System.Drawing.Point(16, 50)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(32, 13)
        Me.txtUser.TabIndex = 22
        Me.txtUser.Text = "User:"
        '
        'cmbSQLServer
        '
        Me.cmbSQLServer.FormattingEnabled = True
        Me.cmbSQLServer.Location = New System.Drawing.Point(131, 12)
        Me.cmbSQLServer.Name = "cmbSQLServer"
        Me.cmbSQLServer.Size = New System.Drawing.Size(191, 21)
        Me.cmbSQLServer.TabIndex = 18
        '
        'txtSQLServer
        '
        Me.txtSQLServer.AutoSize = True
        Me.txtSQLServer.Location = New System.Drawing.Point(16, 15)
        Me.txtSQLServer.Name = "txtSQLServer"
        Me.txtSQLServer.Size = New System.Drawing.Size(65, 13)
        Me.txtSQLServer.TabIndex = 19
        Me.txtSQLServer.Text = "SQL Server:"
        '
        'btnReplikation
        '
        Me.btnReplikation.Location = New System.Drawing.Point(103, 451)
        Me.btnReplikation.Name = "btnReplikation"
        Me.btnReplikation.Size = New System.Drawing.Size(128, 31)
        Me.btnReplikation.TabIndex = 31
        Me.btnReplikation.Text = "Replikation erneuern"
        Me.btnReplikation.UseVisualStyleBackColor = True
        '
        'treTabellen
        '
        Me.treTabellen.CheckBoxes = True
        Me.treTabellen.Enabled = False
        Me.treTabellen.Location = New System.Drawing.Point(103, 193)
        Me.treTabellen.Name = "treTabellen"
        Me.treTabellen.Size = New System.Drawing.Size(269, 252)
        Me.treTabellen.TabIndex = 32
        '
        'btnReplikationLoeschen
        '
        Me.btnReplikationLoeschen.Location = New System.Drawing.Point(244, 451)
        Me.btnReplikationLoeschen.Name = "btnReplikationLoeschen"
        Me.btnReplikationLoeschen.Size = New System.Drawing.Size(128, 31)
        Me.btnReplikationLoeschen.TabIndex = 33
        Me.btnReplikationLoeschen.Text = "Replikation entfernen"
        Me.btnReplikationLoeschen.UseVisualStyleBackColor = True
        '
        'lstFehler
        '
        Me.lstFehler.FormattingEnabled = True
        Me.lstFehler.HorizontalScrollbar = True
        Me.lstFehler.Location = New System.Drawing.Point(19, 502)
        Me.lstFehler.Name = "lstFehler"
        Me.lstFehler.ScrollAlwaysVisible = True
        Me.lstFehler.Size = New System.Drawing.Size(396, 69)
        Me.lstFehler.TabIndex = 34
        '
        'frmReplikation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(429, 590)
        Me.Controls.Add(Me.lstFehler)
        Me.Controls.Add(Me.btnReplikationLoeschen)
        Me.Controls.Add(Me.treTabellen)
        Me.Controls.Add(Me.btnReplikation)
        Me.Controls.Add(Me.Label1)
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
        Me.Name = "frmReplikation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Replikationstool"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTabellen As System.Windows.Forms.Label
    Friend WithEvents cmbDatenbank As System.Windows.Forms.ComboBox
    Friend WithEvents txtDatenbank As System.Windows.Forms.Label
    Friend WithEvents btnVerbindungtesten As System.Windows.Forms.Button
    Friend WithEvents txtbPasswort As System.Windows.Forms.TextBox
    Friend WithEvents txtPasswort As System.Windows.Forms.Label
    Friend WithEvents txtbUser As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.Label
    Friend WithEvents cmbSQLServer As System.Windows.Forms.ComboBox
    Friend WithEvents txtSQLServer As System.Windows.Forms.Label
    Friend WithEvents btnReplikation As System.Windows.Forms.Button
    Friend WithEvents treTabellen As System.Windows.Forms.TreeView
    Friend WithEvents btnReplikationLoeschen As System.Windows.Forms.Button
    Friend WithEvents lstFehler As System.Windows.Forms.ListBox
End Class
