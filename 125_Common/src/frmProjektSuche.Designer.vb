<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProjektSuche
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProjektSuche))
        Me.btnShow = New System.Windows.Forms.Button()
        Me.txtSuchbegriff = New System.Windows.Forms.TextBox()
        Me.lblSuchbegriff = New System.Windows.Forms.Label()
        Me.dgvProjekte = New System.Windows.Forms.DataGridView()
        Me.chklbSucheNach = New System.Windows.Forms.CheckedListBox()
        Me.lblSucheNach = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        CType(Me.dgvProjekte, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnShow
        '
        Me.btnShow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnShow.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnShow.Location = New System.Drawing.Point(597, 13)
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Size = New System.Drawing.Size(70, 23)
        Me.btnShow.TabIndex = 2
        Me.btnShow.Text = "Anzeigen"
        '
        'txtSuchbegriff
        '
        Me.txtSuchbegriff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSuchbegriff.Location = New System.Drawing.Point(114, 15)
        Me.txtSuchbegriff.Name = "txtSuchbegriff"
        Me.txtSuchbegriff.Size = New System.Drawing.Size(477, 20)
        Me.txtSuchbegriff.TabIndex = 1
        '
        'lblSuchbegriff
        '
        Me.lblSuchbegriff.Location = New System.Drawing.Point(41, 18)
        Me.lblSuchbegriff.Name = "lblSuchbegriff"
        Me.lblSuchbegriff.Size = New System.Drawing.Size(67, 20)
        Me.lblSuchbegriff.TabIndex = 0
        Me.lblSuchbegriff.Text = "Suchbegriff:"
        '
        'dgvProjekte
        '
        Me.dgvProjekte.AllowUserToAddRows = False
        Me.dgvProjekte.AllowUserToDeleteRows = False
        Me.dgvProjekte.AllowUserToOrderColumns = True
        Me.dgvProjekte.AllowUserToResizeRows = False
        Me.dgvProjekte.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProjekte.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProjekte.Location = New System.Drawing.Point(15, 50)
        Me.dgvProjekte.MultiSelect = False
        Me.dgvProjekte.Name = "dgvProjekte"
        Me.dgvProjekte.RowHeadersVisible = False
        Me.dgvProjekte.Size = New System.Drawing.Size(835, 377)
        Me.dgvProjekte.TabIndex = 3
        '
        'chklbSucheNach
        '
        Me.chklbSucheNach.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chklbSucheNach.CheckOnClick = True
        Me.chklbSucheNach.FormattingEnabled = True
        Me.chklbSucheNach.Location = New System.Drawing.Point(44, 458)
        Me.chklbSucheNach.MultiColumn = True
        Me.chklbSucheNach.Name = "chklbSucheNach"
        Me.chklbSucheNach.Size = New System.Drawing.Size(389, 64)
        Me.chklbSucheNach.TabIndex = 5
        '
        'lblSucheNach
        '
        Me.lblSucheNach.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSucheNach.AutoSize = True
        Me.lblSucheNach.Location = New System.Drawing.Point(41, 440)
        Me.lblSucheNach.Name = "lblSucheNach"
        Me.lblSucheNach.Size = New System.Drawing.Size(68, 13)
        Me.lblSucheNach.TabIndex = 4
        Me.lblSucheNach.Text = "Suche nach:"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(758, 499)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(92, 29)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Abbrechen"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(660, 499)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(92, 29)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "Übernehmen"
        '
        'frmProjektSuche
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(859, 544)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblSucheNach)
        Me.Controls.Add(Me.chklbSucheNach)
        Me.Controls.Add(Me.dgvProjekte)
        Me.Controls.Add(Me.btnShow)
        Me.Controls.Add(Me.txtSuchbegriff)
        Me.Controls.Add(Me.lblSuchbegriff)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmProjektSuche"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Suche Projekte"
        CType(Me.dgvProjekte, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnShow As System.Windows.Forms.Button
    Friend WithEvents txtSuchbegriff As System.Windows.Forms.TextBox
    Friend WithEvents lblSuchbegriff As System.Windows.Forms.Label
    Friend WithEvents dgvProjekte As System.Windows.Forms.DataGridView
    Friend WithEvents chklbSucheNach As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblSucheNach As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
