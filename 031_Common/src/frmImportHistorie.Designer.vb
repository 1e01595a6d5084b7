<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportHistorie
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
        Me.dgvImportHistorie = New System.Windows.Forms.DataGridView()
        CType(Me.dgvImportHistorie, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvImportHistorie
        '
        Me.dgvImportHistorie.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvImportHistorie.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvImportHistorie.Location = New System.Drawing.Point(0, 0)
        Me.dgvImportHistorie.Name = "dgvImportHistorie"
        Me.dgvImportHistorie.Size = New System.Drawing.Size(1227, 450)
        Me.dgvImportHistorie.TabIndex = 0
        '
        'frmImportHistorie
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1227, 450)
        Me.Controls.Add(Me.dgvImportHistorie)
        Me.Name = "frmImportHistorie"
        Me.Text = "Import-Historie"
        CType(Me.dgvImportHistorie, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dgvImportHistorie As DataGridView
End Class
