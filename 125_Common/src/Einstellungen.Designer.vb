<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Einstellungen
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Einstellungen))
    Me.GroupBox1 = New System.Windows.Forms.GroupBox()
    Me.lstLines = New System.Windows.Forms.ComboBox()
    Me.btnUebernehmen = New System.Windows.Forms.Button()
    Me.btnKonfig = New System.Windows.Forms.Button()
    Me.lblErrorInfo = New System.Windows.Forms.Label()
    Me.lblTimer = New System.Windows.Forms.Label()
    Me.msktxtTimer = New System.Windows.Forms.MaskedTextBox()
    Me.chkAutoClose = New System.Windows.Forms.CheckBox()
    Me.lblAmt = New System.Windows.Forms.Label()
    Me.msktxtAmt = New System.Windows.Forms.MaskedTextBox()
    Me.GroupBox1.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.lstLines)
    Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(270, 65)
    Me.GroupBox1.TabIndex = 1
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Leitung wählen"
    '
    'lstLines
    '
    Me.lstLines.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.lstLines.FormattingEnabled = True
    Me.lstLines.Location = New System.Drawing.Point(9, 26)
    Me.lstLines.Name = "lstLines"
    Me.lstLines.Size = New System.Drawing.Size(250, 21)
    Me.lstLines.TabIndex = 0
    '
    'btnUebernehmen
    '
    Me.btnUebernehmen.Location = New System.Drawing.Point(145, 177)
    Me.btnUebernehmen.Name = "btnUebernehmen"
    Me.btnUebernehmen.Size = New System.Drawing.Size(121, 26)
    Me.btnUebernehmen.TabIndex = 2
    Me.btnUebernehmen.Text = "Übernehmen"
    Me.btnUebernehmen.UseVisualStyleBackColor = True
    '
    'btnKonfig
    '
    Me.btnKonfig.Location = New System.Drawing.Point(19, 177)
    Me.btnKonfig.Name = "btnKonfig"
    Me.btnKonfig.Size = New System.Drawing.Size(120, 26)
    Me.btnKonfig.TabIndex = 3
    Me.btnKonfig.Text = "Tapi Konfig"
    Me.btnKonfig.UseVisualStyleBackColor = True
    '
    'lblErrorInfo
    '
    Me.lblErrorInfo.Location = New System.Drawing.Point(18, 217)
    Me.lblErrorInfo.Name = "lblErrorInfo"
    Me.lblErrorInfo.Size = New System.Drawing.Size(253, 22)
    Me.lblErrorInfo.TabIndex = 4
    '
    'lblTimer
    '
    Me.lblTimer.Location = New System.Drawing.Point(18, 92)
    Me.lblTimer.Name = "lblTimer"
    Me.lblTimer.Size = New System.Drawing.Size(121, 20)
    Me.lblTimer.TabIndex = 5
    Me.lblTimer.Text = "Fenster schließen nach:"
    Me.lblTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'msktxtTimer
    '
    Me.msktxtTimer.Location = New System.Drawing.Point(147, 92)
    Me.msktxtTimer.Mask = "#### sec"
    Me.msktxtTimer.Name = "msktxtTimer"
    Me.msktxtTimer.Size = New System.Drawing.Size(121, 20)
    Me.msktxtTimer.TabIndex = 6
    '
    'chkAutoClose
    '
    Me.chkAutoClose.Location = New System.Drawing.Point(21, 118)
    Me.chkAutoClose.Name = "chkAutoClose"
    Me.chkAutoClose.Size = New System.Drawing.Size(247, 20)
    Me.chkAutoClose.TabIndex = 7
    Me.chkAutoClose.Text = "Telefonie-Fenster nie schließen"
    Me.chkAutoClose.UseVisualStyleBackColor = True
    '
    'lblAmt
    '
    Me.lblAmt.Location = New System.Drawing.Point(18, 148)
    Me.lblAmt.Name = "lblAmt"
    Me.lblAmt.Size = New System.Drawing.Size(121, 17)
    Me.lblAmt.TabIndex = 8
    Me.lblAmt.Text = "Amtskennziffer:"
    '
    'msktxtAmt
    '
    Me.msktxtAmt.Location = New System.Drawing.Point(147, 144)
    Me.msktxtAmt.Mask = "##"
    Me.msktxtAmt.Name = "msktxtAmt"
    Me.msktxtAmt.Size = New System.Drawing.Size(31, 20)
    Me.msktxtAmt.TabIndex = 9
    '
    'Einstellungen
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(293, 248)
    Me.Controls.Add(Me.msktxtAmt)
    Me.Controls.Add(Me.lblAmt)
    Me.Controls.Add(Me.chkAutoClose)
    Me.Controls.Add(Me.msktxtTimer)
    Me.Controls.Add(Me.lblTimer)
    Me.Controls.Add(Me.lblErrorInfo)
    Me.Controls.Add(Me.btnKonfig)
    Me.Controls.Add(Me.btnUebernehmen)
    Me.Controls.Add(Me.GroupBox1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "Einstellungen"
    Me.Text = "Einstellungen"
    Me.GroupBox1.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents lstLines As System.Windows.Forms.ComboBox
  Friend WithEvents btnUebernehmen As System.Windows.Forms.Button
  Friend WithEvents btnKonfig As System.Windows.Forms.Button
  Friend WithEvents lblErrorInfo As System.Windows.Forms.Label
  Friend WithEvents lblTimer As System.Windows.Forms.Label
  Friend WithEvents msktxtTimer As System.Windows.Forms.MaskedTextBox
  Friend WithEvents chkAutoClose As System.Windows.Forms.CheckBox
  Friend WithEvents lblAmt As System.Windows.Forms.Label
  Friend WithEvents msktxtAmt As System.Windows.Forms.MaskedTextBox
End Class
