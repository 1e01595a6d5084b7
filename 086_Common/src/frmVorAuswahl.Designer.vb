<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVorAuswahl
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.radInstallation = New System.Windows.Forms.RadioButton()
        Me.radArbeitplatz = New System.Windows.Forms.RadioButton()
        Me.radNotebook = New System.Windows.Forms.RadioButton()
        Me.cmdWeiter = New System.Windows.Forms.Button()
        Me.lblTitel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(62, 93)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(329, 25)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Bitte wählen Sie eine Installationsart:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'radInstallation
        '
        Me.radInstallation.AutoSize = True
        Me.radInstallation.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radInstallation.Location = New System.Drawing.Point(141, 151)
        Me.radInstallation.Name = "radInstallation"
        Me.radInstallation.Size = New System.Drawing.Size(118, 19)
        Me.radInstallation.TabIndex = 4
        Me.radInstallation.TabStop = True
        Me.radInstallation.Text = "Grundinstallation"
        Me.radInstallation.UseVisualStyleBackColor = True
        '
        'radArbeitplatz
        '
        Me.radArbeitplatz.AutoSize = True
        Me.radArbeitplatz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radArbeitplatz.Location = New System.Drawing.Point(141, 196)
        Me.radArbeitplatz.Name = "radArbeitplatz"
        Me.radArbeitplatz.Size = New System.Drawing.Size(137, 19)
        Me.radArbeitplatz.TabIndex = 5
        Me.radArbeitplatz.TabStop = True
        Me.radArbeitplatz.Text = "Weiterer Arbeitsplatz"
        Me.radArbeitplatz.UseVisualStyleBackColor = True
        '
        'radNotebook
        '
        Me.radNotebook.AutoSize = True
        Me.radNotebook.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radNotebook.Location = New System.Drawing.Point(141, 241)
        Me.radNotebook.Name = "radNotebook"
        Me.radNotebook.Size = New System.Drawing.Size(134, 19)
        Me.radNotebook.TabIndex = 6
        Me.radNotebook.TabStop = True
        Me.radNotebook.Text = "Notebook / Lifebook"
        Me.radNotebook.UseVisualStyleBackColor = True
        '
        'cmdWeiter
        '
        Me.cmdWeiter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdWeiter.Location = New System.Drawing.Point(141, 298)
        Me.cmdWeiter.Name = "cmdWeiter"
        Me.cmdWeiter.Size = New System.Drawing.Size(126, 26)
        Me.cmdWeiter.TabIndex = 7
        Me.cmdWeiter.Text = "Weiter"
        Me.cmdWeiter.UseVisualStyleBackColor = True
        '
        'lblTitel
        '
        Me.lblTitel.BackColor = System.Drawing.Color.Transparent
        Me.lblTitel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitel.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitel.ForeColor = System.Drawing.Color.Black
        Me.lblTitel.Location = New System.Drawing.Point(12, 9)
        Me.lblTitel.Name = "lblTitel"
        Me.lblTitel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitel.Size = New System.Drawing.Size(432, 57)
        Me.lblTitel.TabIndex = 8
        Me.lblTitel.Text = "Codex Software 20xx"
        Me.lblTitel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmVorAuswahl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Global.My.Resources.Resources.Codex_Hintergrundbild
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(453, 391)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTitel)
        Me.Controls.Add(Me.cmdWeiter)
        Me.Controls.Add(Me.radNotebook)
        Me.Controls.Add(Me.radArbeitplatz)
        Me.Controls.Add(Me.radInstallation)
        Me.Controls.Add(Me.Label1)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(469, 407)
        Me.Name = "frmVorAuswahl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Installationsmodus wählen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents radInstallation As RadioButton
    Friend WithEvents radArbeitplatz As RadioButton
    Friend WithEvents radNotebook As RadioButton
    Friend WithEvents cmdWeiter As Button
    Public WithEvents lblTitel As Label
End Class
