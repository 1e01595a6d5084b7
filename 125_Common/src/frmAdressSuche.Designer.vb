<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdressSuche
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdressSuche))
        Me.optSonstige = New System.Windows.Forms.RadioButton()
        Me.optArchitekt = New System.Windows.Forms.RadioButton()
        Me.optInteressenten = New System.Windows.Forms.RadioButton()
        Me.optLieferanten = New System.Windows.Forms.RadioButton()
        Me.optKunden = New System.Windows.Forms.RadioButton()
        Me.txtSuchbegriff = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnShow = New System.Windows.Forms.Button()
        Me.dgvAdressen = New System.Windows.Forms.DataGridView()
        CType(Me.dgvAdressen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'optSonstige
        '
        Me.optSonstige.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optSonstige.Location = New System.Drawing.Point(357, 280)
        Me.optSonstige.Name = "optSonstige"
        Me.optSonstige.Size = New System.Drawing.Size(72, 24)
        Me.optSonstige.TabIndex = 8
        Me.optSonstige.Text = "Sonstige"
        '
        'optArchitekt
        '
        Me.optArchitekt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optArchitekt.Location = New System.Drawing.Point(277, 280)
        Me.optArchitekt.Name = "optArchitekt"
        Me.optArchitekt.Size = New System.Drawing.Size(80, 24)
        Me.optArchitekt.TabIndex = 7
        Me.optArchitekt.Text = "Architekten"
        '
        'optInteressenten
        '
        Me.optInteressenten.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optInteressenten.Location = New System.Drawing.Point(181, 280)
        Me.optInteressenten.Name = "optInteressenten"
        Me.optInteressenten.Size = New System.Drawing.Size(96, 24)
        Me.optInteressenten.TabIndex = 6
        Me.optInteressenten.Text = "Interessenten"
        '
        'optLieferanten
        '
        Me.optLieferanten.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optLieferanten.Location = New System.Drawing.Point(101, 280)
        Me.optLieferanten.Name = "optLieferanten"
        Me.optLieferanten.Size = New System.Drawing.Size(80, 24)
        Me.optLieferanten.TabIndex = 5
        Me.optLieferanten.Text = "Lieferanten"
        '
        'optKunden
        '
        Me.optKunden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.optKunden.Checked = True
        Me.optKunden.Location = New System.Drawing.Point(31, 280)
        Me.optKunden.Name = "optKunden"
        Me.optKunden.Size = New System.Drawing.Size(64, 24)
        Me.optKunden.TabIndex = 4
        Me.optKunden.TabStop = True
        Me.optKunden.Text = "Kunden"
        '
        'txtSuchbegriff
        '
        Me.txtSuchbegriff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSuchbegriff.Location = New System.Drawing.Point(69, 9)
        Me.txtSuchbegriff.Name = "txtSuchbegriff"
        Me.txtSuchbegriff.Size = New System.Drawing.Size(482, 20)
        Me.txtSuchbegriff.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.Location = New System.Drawing.Point(1, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Suchbegriff:"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(546, 281)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Abbrechen"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(460, 281)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 23)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "Übernehmen"
        '
        'btnShow
        '
        Me.btnShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnShow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnShow.Location = New System.Drawing.Point(557, 7)
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Size = New System.Drawing.Size(75, 23)
        Me.btnShow.TabIndex = 2
        Me.btnShow.Text = "Anzeigen"
        '
        'dgvAdressen
        '
        Me.dgvAdressen.AllowUserToAddRows = False
        Me.dgvAdressen.AllowUserToDeleteRows = False
        Me.dgvAdressen.AllowUserToOrderColumns = True
        Me.dgvAdressen.AllowUserToResizeRows = False
        Me.dgvAdressen.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvAdressen.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAdressen.Location = New System.Drawing.Point(4, 35)
        Me.dgvAdressen.MultiSelect = False
        Me.dgvAdressen.Name = "dgvAdressen"
        Me.dgvAdressen.ReadOnly = True
        Me.dgvAdressen.RowHeadersVisible = False
        Me.dgvAdressen.Size = New System.Drawing.Size(628, 239)
        Me.dgvAdressen.TabIndex = 3
        '
        'frmAdressSuche
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(638, 316)
        Me.Controls.Add(Me.dgvAdressen)
        Me.Controls.Add(Me.btnShow)
        Me.Controls.Add(Me.optSonstige)
        Me.Controls.Add(Me.optArchitekt)
        Me.Controls.Add(Me.optInteressenten)
        Me.Controls.Add(Me.optLieferanten)
        Me.Controls.Add(Me.optKunden)
        Me.Controls.Add(Me.txtSuchbegriff)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAdressSuche"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Suche Adressen"
        CType(Me.dgvAdressen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optSonstige As System.Windows.Forms.RadioButton
    Friend WithEvents optArchitekt As System.Windows.Forms.RadioButton
    Friend WithEvents optInteressenten As System.Windows.Forms.RadioButton
    Friend WithEvents optLieferanten As System.Windows.Forms.RadioButton
    Friend WithEvents optKunden As System.Windows.Forms.RadioButton
    Friend WithEvents txtSuchbegriff As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnShow As System.Windows.Forms.Button
    Friend WithEvents dgvAdressen As System.Windows.Forms.DataGridView
End Class
