Namespace UI.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PhoneCallInfoControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblInfo = New System.Windows.Forms.Label
        Me.lblPhoneNumber = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtNotice = New System.Windows.Forms.TextBox
        Me.btnOpenAddress = New System.Windows.Forms.Button
        Me.btnCreateProject = New System.Windows.Forms.Button
        Me.btnCreateReparation = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.lblDatum = New System.Windows.Forms.Label
        Me.lblRueckrufVon = New System.Windows.Forms.Label
        Me.cmbRueckrufVon = New System.Windows.Forms.ComboBox
        Me.btnArchiv = New System.Windows.Forms.Button
        Me.dtpRueckrufDatum = New System.Windows.Forms.DateTimePicker
        Me.SuspendLayout()
        '
        'lblInfo
        '
        Me.lblInfo.AutoEllipsis = True
        Me.lblInfo.AutoSize = True
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(10, 30)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(0, 13)
        Me.lblInfo.TabIndex = 1
        '
        'lblPhoneNumber
        '
        Me.lblPhoneNumber.AutoSize = True
        Me.lblPhoneNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblPhoneNumber.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPhoneNumber.Location = New System.Drawing.Point(10, 10)
        Me.lblPhoneNumber.Name = "lblPhoneNumber"
        Me.lblPhoneNumber.Size = New System.Drawing.Size(0, 13)
        Me.lblPhoneNumber.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(10, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 10
        '
        'txtNotice
        '
        Me.txtNotice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotice.Location = New System.Drawing.Point(10, 70)
        Me.txtNotice.Multiline = True
        Me.txtNotice.Name = "txtNotice"
        Me.txtNotice.Size = New System.Drawing.Size(342, 130)
        Me.txtNotice.TabIndex = 11
        '
        'btnOpenAddress
        '
        Me.btnOpenAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpenAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenAddress.Location = New System.Drawing.Point(358, 104)
        Me.btnOpenAddress.Name = "btnOpenAddress"
        Me.btnOpenAddress.Size = New System.Drawing.Size(109, 28)
        Me.btnOpenAddress.TabIndex = 12
        Me.btnOpenAddress.Text = "Adresse öffnen"
        Me.btnOpenAddress.UseVisualStyleBackColor = True
        '
        'btnCreateProject
        '
        Me.btnCreateProject.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateProject.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateProject.Location = New System.Drawing.Point(358, 138)
        Me.btnCreateProject.Name = "btnCreateProject"
        Me.btnCreateProject.Size = New System.Drawing.Size(109, 28)
        Me.btnCreateProject.TabIndex = 13
        Me.btnCreateProject.Text = "Projekt anlegen"
        Me.btnCreateProject.UseVisualStyleBackColor = True
        '
        'btnCreateReparation
        '
        Me.btnCreateReparation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCreateReparation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateReparation.Location = New System.Drawing.Point(358, 172)
        Me.btnCreateReparation.Name = "btnCreateReparation"
        Me.btnCreateReparation.Size = New System.Drawing.Size(109, 28)
        Me.btnCreateReparation.TabIndex = 14
        Me.btnCreateReparation.Text = "Auftrag anlegen"
        Me.btnCreateReparation.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(358, 208)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(109, 28)
        Me.btnSave.TabIndex = 15
        Me.btnSave.Text = "Schließen"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'lblDatum
        '
        Me.lblDatum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDatum.AutoSize = True
        Me.lblDatum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatum.Location = New System.Drawing.Point(229, 213)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.lblDatum.Size = New System.Drawing.Size(23, 13)
        Me.lblDatum.TabIndex = 21
        Me.lblDatum.Text = "am"
        '
        'lblRueckrufVon
        '
        Me.lblRueckrufVon.AutoSize = True
        Me.lblRueckrufVon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRueckrufVon.Location = New System.Drawing.Point(10, 213)
        Me.lblRueckrufVon.Name = "lblRueckrufVon"
        Me.lblRueckrufVon.Size = New System.Drawing.Size(66, 13)
        Me.lblRueckrufVon.TabIndex = 19
        Me.lblRueckrufVon.Text = "Rückruf von"
        '
        'cmbRueckrufVon
        '
        Me.cmbRueckrufVon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRueckrufVon.FormattingEnabled = True
        Me.cmbRueckrufVon.Location = New System.Drawing.Point(75, 210)
        Me.cmbRueckrufVon.Name = "cmbRueckrufVon"
        Me.cmbRueckrufVon.Size = New System.Drawing.Size(136, 21)
        Me.cmbRueckrufVon.TabIndex = 23
        '
        'btnArchiv
        '
        Me.btnArchiv.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnArchiv.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnArchiv.Location = New System.Drawing.Point(358, 70)
        Me.btnArchiv.Name = "btnArchiv"
        Me.btnArchiv.Size = New System.Drawing.Size(109, 28)
        Me.btnArchiv.TabIndex = 25
        Me.btnArchiv.Text = "Archiv öffnen"
        Me.btnArchiv.UseVisualStyleBackColor = True
        '
        'dtpRueckrufDatum
        '
        Me.dtpRueckrufDatum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpRueckrufDatum.CustomFormat = ""
        Me.dtpRueckrufDatum.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpRueckrufDatum.Location = New System.Drawing.Point(258, 210)
        Me.dtpRueckrufDatum.Name = "dtpRueckrufDatum"
        Me.dtpRueckrufDatum.Size = New System.Drawing.Size(94, 20)
        Me.dtpRueckrufDatum.TabIndex = 26
        Me.dtpRueckrufDatum.Value = New Date(2018, 3, 22, 13, 56, 57, 872)
        '
        'PhoneCallInfoControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dtpRueckrufDatum)
        Me.Controls.Add(Me.btnArchiv)
        Me.Controls.Add(Me.cmbRueckrufVon)
        Me.Controls.Add(Me.lblDatum)
        Me.Controls.Add(Me.lblRueckrufVon)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCreateReparation)
        Me.Controls.Add(Me.btnCreateProject)
        Me.Controls.Add(Me.btnOpenAddress)
        Me.Controls.Add(Me.txtNotice)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblPhoneNumber)
        Me.Controls.Add(Me.lblInfo)
        Me.Name = "PhoneCallInfoControl"
        Me.Size = New System.Drawing.Size(470, 240)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblPhoneNumber As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNotice As System.Windows.Forms.TextBox
    Friend WithEvents btnOpenAddress As System.Windows.Forms.Button
    Friend WithEvents btnCreateProject As System.Windows.Forms.Button
    Friend WithEvents btnCreateReparation As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lblDatum As System.Windows.Forms.Label
    Friend WithEvents lblRueckrufVon As System.Windows.Forms.Label
    Friend WithEvents cmbRueckrufVon As System.Windows.Forms.ComboBox
    Friend WithEvents btnArchiv As System.Windows.Forms.Button
    Friend WithEvents dtpRueckrufDatum As System.Windows.Forms.DateTimePicker

End Class
End Namespace
