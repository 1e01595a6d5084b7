<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStart
	Inherits System.Windows.Forms.Form
#Region "Vom Windows Form-Designer generierter Code "
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
        MyBase.Dispose(Disposing)
	End Sub
	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdUpdate As System.Windows.Forms.Button
    Public WithEvents cmdAbbrechen As System.Windows.Forms.Button
    Public WithEvents cmdNeu As System.Windows.Forms.Button
    Public WithEvents lblHinweis As System.Windows.Forms.Label
    Public WithEvents lblTitel As System.Windows.Forms.Label
    Public WithEvents imgBackground As System.Windows.Forms.PictureBox
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Sie kann mit dem Windows Form-Designer modifiziert werden.
    'Die Prozedur darf nicht mit dem Code-Editor modifiziert werden.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStart))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdAbbrechen = New System.Windows.Forms.Button()
        Me.cmdNeu = New System.Windows.Forms.Button()
        Me.lblHinweis = New System.Windows.Forms.Label()
        Me.lblTitel = New System.Windows.Forms.Label()
        Me.imgBackground = New System.Windows.Forms.PictureBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblSupportCode = New System.Windows.Forms.Label()
        Me.txtSupportCode = New System.Windows.Forms.TextBox()
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdUpdate
        '
        Me.cmdUpdate.AutoSize = True
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUpdate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUpdate.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUpdate.Location = New System.Drawing.Point(136, 208)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUpdate.Size = New System.Drawing.Size(180, 40)
        Me.cmdUpdate.TabIndex = 5
        Me.cmdUpdate.Text = "Aktuelle Version prüfen"
        Me.cmdUpdate.UseVisualStyleBackColor = False
        Me.cmdUpdate.Visible = False
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.AutoSize = True
        Me.cmdAbbrechen.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAbbrechen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAbbrechen.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdAbbrechen.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdAbbrechen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAbbrechen.Location = New System.Drawing.Point(136, 324)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAbbrechen.Size = New System.Drawing.Size(180, 23)
        Me.cmdAbbrechen.TabIndex = 7
        Me.cmdAbbrechen.Text = "Beenden"
        Me.cmdAbbrechen.UseVisualStyleBackColor = False
        '
        'cmdNeu
        '
        Me.cmdNeu.AutoSize = True
        Me.cmdNeu.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNeu.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNeu.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonHighlight
        Me.cmdNeu.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdNeu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNeu.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNeu.Location = New System.Drawing.Point(136, 151)
        Me.cmdNeu.Name = "cmdNeu"
        Me.cmdNeu.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNeu.Size = New System.Drawing.Size(180, 40)
        Me.cmdNeu.TabIndex = 2
        Me.cmdNeu.Text = "Installation"
        Me.cmdNeu.UseVisualStyleBackColor = False
        '
        'lblHinweis
        '
        Me.lblHinweis.BackColor = System.Drawing.Color.Transparent
        Me.lblHinweis.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHinweis.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHinweis.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblHinweis.Location = New System.Drawing.Point(39, 85)
        Me.lblHinweis.Name = "lblHinweis"
        Me.lblHinweis.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHinweis.Size = New System.Drawing.Size(377, 25)
        Me.lblHinweis.TabIndex = 1
        Me.lblHinweis.Text = "Bitte wählen Sie eine Installationsart:"
        Me.lblHinweis.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTitel
        '
        Me.lblTitel.BackColor = System.Drawing.Color.Transparent
        Me.lblTitel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitel.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitel.ForeColor = System.Drawing.Color.Black
        Me.lblTitel.Location = New System.Drawing.Point(8, 8)
        Me.lblTitel.Name = "lblTitel"
        Me.lblTitel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitel.Size = New System.Drawing.Size(432, 57)
        Me.lblTitel.TabIndex = 0
        Me.lblTitel.Text = "Calvario Software 20xx"
        Me.lblTitel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'imgBackground
        '
        Me.imgBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgBackground.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgBackground.Image = Global.My.Resources.Resources.Calvario_Hintergrundbild
        Me.imgBackground.Location = New System.Drawing.Point(0, 0)
        Me.imgBackground.Name = "imgBackground"
        Me.imgBackground.Size = New System.Drawing.Size(449, 450)
        Me.imgBackground.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgBackground.TabIndex = 8
        Me.imgBackground.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.Red
        Me.lblInfo.Location = New System.Drawing.Point(42, 120)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(374, 173)
        Me.lblInfo.TabIndex = 9
        Me.lblInfo.Text = "Setup nicht möglich"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblInfo.Visible = False
        '
        'lblSupportCode
        '
        Me.lblSupportCode.AutoSize = True
        Me.lblSupportCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSupportCode.Location = New System.Drawing.Point(39, 299)
        Me.lblSupportCode.Name = "lblSupportCode"
        Me.lblSupportCode.Size = New System.Drawing.Size(93, 16)
        Me.lblSupportCode.TabIndex = 10
        Me.lblSupportCode.Text = "Support Code:"
        Me.lblSupportCode.Visible = False
        '
        'txtSupportCode
        '
        Me.txtSupportCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSupportCode.Location = New System.Drawing.Point(136, 296)
        Me.txtSupportCode.Name = "txtSupportCode"
        Me.txtSupportCode.Size = New System.Drawing.Size(180, 22)
        Me.txtSupportCode.TabIndex = 11
        Me.txtSupportCode.Visible = False
        '
        'frmStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(449, 456)
        Me.Controls.Add(Me.txtSupportCode)
        Me.Controls.Add(Me.lblSupportCode)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.cmdNeu)
        Me.Controls.Add(Me.lblHinweis)
        Me.Controls.Add(Me.lblTitel)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.imgBackground)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(449, 456)
        Me.Name = "frmStart"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Start"
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblSupportCode As System.Windows.Forms.Label
    Friend WithEvents txtSupportCode As System.Windows.Forms.TextBox
#End Region 
End Class
