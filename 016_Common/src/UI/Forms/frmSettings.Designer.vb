Namespace UI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.lblLine = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAmtskennziffer = New System.Windows.Forms.TextBox()
        Me.lblAmtskennzifferWahl = New System.Windows.Forms.Label()
        Me.txtAmtskennzifferWennTelNrZeichen = New System.Windows.Forms.TextBox()
        Me.chkAmtskennzifferFilter = New System.Windows.Forms.CheckBox()
        Me.chkMediaModeInteractiveVoice = New System.Windows.Forms.CheckBox()
        Me.chkFensterImVordergrund = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'lblLine
        '
        Me.lblLine.AutoSize = True
        Me.lblLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLine.Location = New System.Drawing.Point(22, 23)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(30, 13)
        Me.lblLine.TabIndex = 0
        Me.lblLine.Text = "Line:"
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(125, 20)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(160, 21)
        Me.ComboBox1.TabIndex = 1
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(132, 234)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(76, 29)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Speichern"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(213, 234)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(71, 29)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Abbrechen"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(22, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Amtskennziffer:"
        '
        'txtAmtskennziffer
        '
        Me.txtAmtskennziffer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAmtskennziffer.Location = New System.Drawing.Point(214, 64)
        Me.txtAmtskennziffer.Name = "txtAmtskennziffer"
        Me.txtAmtskennziffer.Size = New System.Drawing.Size(71, 20)
        Me.txtAmtskennziffer.TabIndex = 5
        '
        'lblAmtskennzifferWahl
        '
        Me.lblAmtskennzifferWahl.Location = New System.Drawing.Point(21, 103)
        Me.lblAmtskennzifferWahl.Name = "lblAmtskennzifferWahl"
        Me.lblAmtskennzifferWahl.Size = New System.Drawing.Size(147, 29)
        Me.lblAmtskennzifferWahl.TabIndex = 6
        Me.lblAmtskennzifferWahl.Text = "Amtskennziffer vorwählen bei Telefonnummern länger als:"
        '
        'txtAmtskennzifferWennTelNrZeichen
        '
        Me.txtAmtskennzifferWennTelNrZeichen.Location = New System.Drawing.Point(213, 97)
        Me.txtAmtskennzifferWennTelNrZeichen.Name = "txtAmtskennzifferWennTelNrZeichen"
        Me.txtAmtskennzifferWennTelNrZeichen.Size = New System.Drawing.Size(71, 20)
        Me.txtAmtskennzifferWennTelNrZeichen.TabIndex = 7
        '
        'chkAmtskennzifferFilter
        '
        Me.chkAmtskennzifferFilter.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAmtskennzifferFilter.Location = New System.Drawing.Point(24, 144)
        Me.chkAmtskennzifferFilter.Name = "chkAmtskennzifferFilter"
        Me.chkAmtskennzifferFilter.Size = New System.Drawing.Size(260, 17)
        Me.chkAmtskennzifferFilter.TabIndex = 9
        Me.chkAmtskennzifferFilter.Text = "Telefonanlage filtert Amtskennziffer"
        Me.chkAmtskennzifferFilter.UseVisualStyleBackColor = True
        '
        'chkMediaModeInteractiveVoice
        '
        Me.chkMediaModeInteractiveVoice.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkMediaModeInteractiveVoice.Location = New System.Drawing.Point(24, 167)
        Me.chkMediaModeInteractiveVoice.Name = "chkMediaModeInteractiveVoice"
        Me.chkMediaModeInteractiveVoice.Size = New System.Drawing.Size(260, 17)
        Me.chkMediaModeInteractiveVoice.TabIndex = 10
        Me.chkMediaModeInteractiveVoice.Text = "IVR verwenden (MediaMode: Interactive Voice)"
        Me.chkMediaModeInteractiveVoice.UseVisualStyleBackColor = True
        '
        'chkFensterImVordergrund
        '
        Me.chkFensterImVordergrund.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkFensterImVordergrund.Location = New System.Drawing.Point(24, 190)
        Me.chkFensterImVordergrund.Name = "chkFensterImVordergrund"
        Me.chkFensterImVordergrund.Size = New System.Drawing.Size(260, 17)
        Me.chkFensterImVordergrund.TabIndex = 11
        Me.chkFensterImVordergrund.Text = "Telefonie anzeigen bei eingehenden Anrufen"
        Me.chkFensterImVordergrund.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(312, 275)
        Me.Controls.Add(Me.chkFensterImVordergrund)
        Me.Controls.Add(Me.chkMediaModeInteractiveVoice)
        Me.Controls.Add(Me.chkAmtskennzifferFilter)
        Me.Controls.Add(Me.txtAmtskennzifferWennTelNrZeichen)
        Me.Controls.Add(Me.lblAmtskennzifferWahl)
        Me.Controls.Add(Me.txtAmtskennziffer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.lblLine)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Einstellungen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAmtskennziffer As System.Windows.Forms.TextBox
    Friend WithEvents lblAmtskennzifferWahl As System.Windows.Forms.Label
    Friend WithEvents txtAmtskennzifferWennTelNrZeichen As System.Windows.Forms.TextBox
    Friend WithEvents chkAmtskennzifferFilter As System.Windows.Forms.CheckBox
    Friend WithEvents chkMediaModeInteractiveVoice As System.Windows.Forms.CheckBox
    Friend WithEvents chkFensterImVordergrund As System.Windows.Forms.CheckBox
End Class
End Namespace
