Namespace Setup
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatusMessage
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
    Private components As System.ComponentModel.IContainer
    Public WithEvents cmdBeenden As System.Windows.Forms.Button
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents lblGeduld As System.Windows.Forms.Label
    Public WithEvents lblWasWirdGetan As System.Windows.Forms.Label
    Public WithEvents imgBackground As System.Windows.Forms.PictureBox
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Kann mit dem Windows Form-Designer modifiziert werden.  Verwenden Sie nicht den Code-Editor zur Bearbeitung.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatusMessage))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdBeenden = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblGeduld = New System.Windows.Forms.Label()
        Me.lblWasWirdGetan = New System.Windows.Forms.Label()
        Me.imgBackground = New System.Windows.Forms.PictureBox()
        Me.progBarMessage = New System.Windows.Forms.ProgressBar()
        Me.txtFehler = New System.Windows.Forms.TextBox()
        Me.lblFehler = New System.Windows.Forms.Label()
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdBeenden
        '
        Me.cmdBeenden.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBeenden.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBeenden.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdBeenden.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBeenden.Location = New System.Drawing.Point(138, 414)
        Me.cmdBeenden.Name = "cmdBeenden"
        Me.cmdBeenden.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBeenden.Size = New System.Drawing.Size(217, 33)
        Me.cmdBeenden.TabIndex = 3
        Me.cmdBeenden.Text = "Beenden"
        Me.cmdBeenden.UseVisualStyleBackColor = False
        Me.cmdBeenden.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.Red
        Me.lblInfo.Location = New System.Drawing.Point(40, 240)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(417, 63)
        Me.lblInfo.TabIndex = 2
        Me.lblInfo.Text = "Kopiervorgang in Arbeit"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblGeduld
        '
        Me.lblGeduld.BackColor = System.Drawing.Color.Transparent
        Me.lblGeduld.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGeduld.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGeduld.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblGeduld.Location = New System.Drawing.Point(8, 40)
        Me.lblGeduld.Name = "lblGeduld"
        Me.lblGeduld.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblGeduld.Size = New System.Drawing.Size(481, 49)
        Me.lblGeduld.TabIndex = 1
        Me.lblGeduld.Text = "Bitte haben Sie einen Moment Geduld!"
        Me.lblGeduld.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblWasWirdGetan
        '
        Me.lblWasWirdGetan.BackColor = System.Drawing.Color.Transparent
        Me.lblWasWirdGetan.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWasWirdGetan.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWasWirdGetan.ForeColor = System.Drawing.Color.Red
        Me.lblWasWirdGetan.Location = New System.Drawing.Point(40, 103)
        Me.lblWasWirdGetan.Name = "lblWasWirdGetan"
        Me.lblWasWirdGetan.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblWasWirdGetan.Size = New System.Drawing.Size(417, 92)
        Me.lblWasWirdGetan.TabIndex = 0
        Me.lblWasWirdGetan.Text = "Kopiervorgang in Arbeit"
        Me.lblWasWirdGetan.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'imgBackground
        '
        Me.imgBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgBackground.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgBackground.Image = Global.My.Resources.Resources.Codex_Hintergrundbild
        Me.imgBackground.Location = New System.Drawing.Point(0, 0)
        Me.imgBackground.Name = "imgBackground"
        Me.imgBackground.Size = New System.Drawing.Size(492, 478)
        Me.imgBackground.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgBackground.TabIndex = 4
        Me.imgBackground.TabStop = False
        '
        'progBarMessage
        '
        Me.progBarMessage.BackColor = System.Drawing.SystemColors.Control
        Me.progBarMessage.ForeColor = System.Drawing.Color.Red
        Me.progBarMessage.Location = New System.Drawing.Point(88, 352)
        Me.progBarMessage.Name = "progBarMessage"
        Me.progBarMessage.Size = New System.Drawing.Size(327, 21)
        Me.progBarMessage.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.progBarMessage.TabIndex = 5
        Me.progBarMessage.Visible = False
        '
        'txtFehler
        '
        Me.txtFehler.Location = New System.Drawing.Point(43, 222)
        Me.txtFehler.Multiline = True
        Me.txtFehler.Name = "txtFehler"
        Me.txtFehler.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFehler.Size = New System.Drawing.Size(414, 175)
        Me.txtFehler.TabIndex = 6
        Me.txtFehler.Visible = False
        '
        'lblFehler
        '
        Me.lblFehler.AutoSize = True
        Me.lblFehler.Location = New System.Drawing.Point(40, 206)
        Me.lblFehler.Name = "lblFehler"
        Me.lblFehler.Size = New System.Drawing.Size(79, 13)
        Me.lblFehler.TabIndex = 7
        Me.lblFehler.Text = "Fehlerprotokoll:"
        Me.lblFehler.Visible = False
        '
        'frmStatusMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(492, 482)
        Me.Controls.Add(Me.lblFehler)
        Me.Controls.Add(Me.progBarMessage)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.txtFehler)
        Me.Controls.Add(Me.cmdBeenden)
        Me.Controls.Add(Me.lblGeduld)
        Me.Controls.Add(Me.lblWasWirdGetan)
        Me.Controls.Add(Me.imgBackground)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(492, 482)
        Me.Name = "frmStatusMessage"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Codex Installer"
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents progBarMessage As ProgressBar
    Friend WithEvents txtFehler As TextBox
    Friend WithEvents lblFehler As Label
#End Region
End Class
End Namespace
