<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents _chkProgrammInstall_14 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_10 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_9 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_8 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_7 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_12 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_5 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_4 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_3 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_2 As System.Windows.Forms.CheckBox
    Public WithEvents cmdAbbrechen As System.Windows.Forms.Button
    Public WithEvents cmdStart As System.Windows.Forms.Button
    Public WithEvents _chkProgrammInstall_1 As System.Windows.Forms.CheckBox
    Public WithEvents _chkProgrammInstall_0 As System.Windows.Forms.CheckBox
    Public WithEvents chkLokalArbeiten As System.Windows.Forms.CheckBox
    Public WithEvents _imgLogo_14 As System.Windows.Forms.PictureBox
    Public WithEvents _lblProgrammInstall_14 As System.Windows.Forms.Label
    Public WithEvents _imgLogo_10 As System.Windows.Forms.PictureBox
    Public WithEvents _lblProgrammInstall_10 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_9 As System.Windows.Forms.Label
    Public WithEvents _imgLogo_9 As System.Windows.Forms.PictureBox
    Public WithEvents _imgLogo_8 As System.Windows.Forms.PictureBox
    Public WithEvents _imgLogo_7 As System.Windows.Forms.PictureBox
    Public WithEvents _lblProgrammInstall_8 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_7 As System.Windows.Forms.Label
    Public WithEvents lblVelvelorPfad As System.Windows.Forms.Label
    Public WithEvents _imgLogo_12 As System.Windows.Forms.PictureBox
    Public WithEvents _lblProgrammInstall_12 As System.Windows.Forms.Label
    Public WithEvents lblTitel_Foreground As System.Windows.Forms.Label
    Public WithEvents _imgLogo_4 As System.Windows.Forms.PictureBox
    Public WithEvents _imgLogo_3 As System.Windows.Forms.PictureBox
    Public WithEvents _lblProgrammInstall_4 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_3 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_5 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_2 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_1 As System.Windows.Forms.Label
    Public WithEvents _lblProgrammInstall_0 As System.Windows.Forms.Label
    Public WithEvents _imgLogo_5 As System.Windows.Forms.PictureBox
    Public WithEvents _imgLogo_2 As System.Windows.Forms.PictureBox
    Public WithEvents _imgLogo_1 As System.Windows.Forms.PictureBox
    Public WithEvents _imgLogo_0 As System.Windows.Forms.PictureBox
    Public WithEvents lblPfadServerSetups As System.Windows.Forms.Label
    Public WithEvents imgBackground As System.Windows.Forms.PictureBox
    Public WithEvents _lblProgrammInstall_6 As System.Windows.Forms.Label
    Public WithEvents _imgLogo_6 As System.Windows.Forms.PictureBox
    Public WithEvents _chkProgrammInstall_6 As System.Windows.Forms.CheckBox
    Friend WithEvents imgCodexLogo As PictureBox
    Public WithEvents _chkProgrammInstall_11 As CheckBox
    Public WithEvents _imgLogo_11 As PictureBox
    Public WithEvents _lblProgrammInstall_11 As Label
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me._chkProgrammInstall_14 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_10 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_9 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_8 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_7 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_12 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_5 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_4 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_3 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_2 = New System.Windows.Forms.CheckBox()
        Me.cmdAbbrechen = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me._chkProgrammInstall_1 = New System.Windows.Forms.CheckBox()
        Me._chkProgrammInstall_0 = New System.Windows.Forms.CheckBox()
        Me.chkLokalArbeiten = New System.Windows.Forms.CheckBox()
        Me._lblProgrammInstall_14 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_10 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_9 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_8 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_7 = New System.Windows.Forms.Label()
        Me.lblVelvelorPfad = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_12 = New System.Windows.Forms.Label()
        Me.lblTitel_Foreground = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_4 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_3 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_5 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_2 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_1 = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_0 = New System.Windows.Forms.Label()
        Me.lblPfadServerSetups = New System.Windows.Forms.Label()
        Me._lblProgrammInstall_6 = New System.Windows.Forms.Label()
        Me._chkProgrammInstall_6 = New System.Windows.Forms.CheckBox()
        Me.imgCodexLogo = New System.Windows.Forms.PictureBox()
        Me._imgLogo_6 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_14 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_10 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_9 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_8 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_7 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_12 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_4 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_3 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_5 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_2 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_1 = New System.Windows.Forms.PictureBox()
        Me._imgLogo_0 = New System.Windows.Forms.PictureBox()
        Me.imgBackground = New System.Windows.Forms.PictureBox()
        Me._chkProgrammInstall_11 = New System.Windows.Forms.CheckBox()
        Me._imgLogo_11 = New System.Windows.Forms.PictureBox()
        Me._lblProgrammInstall_11 = New System.Windows.Forms.Label()
        Me.chkSqlServerInstallieren = New System.Windows.Forms.CheckBox()
        CType(Me.imgCodexLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._imgLogo_11, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_chkProgrammInstall_14
        '
        Me._chkProgrammInstall_14.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_14.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_14.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_14.Location = New System.Drawing.Point(22, 896)
        Me._chkProgrammInstall_14.Name = "_chkProgrammInstall_14"
        Me._chkProgrammInstall_14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_14.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_14.TabIndex = 32
        Me._chkProgrammInstall_14.Text = "Installation Planer"
        Me._chkProgrammInstall_14.UseVisualStyleBackColor = False
        Me._chkProgrammInstall_14.Visible = False
        '
        '_chkProgrammInstall_10
        '
        Me._chkProgrammInstall_10.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_10.Location = New System.Drawing.Point(22, 691)
        Me._chkProgrammInstall_10.Name = "_chkProgrammInstall_10"
        Me._chkProgrammInstall_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_10.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_10.TabIndex = 30
        Me._chkProgrammInstall_10.Text = "Installation Planer"
        Me._chkProgrammInstall_10.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_9
        '
        Me._chkProgrammInstall_9.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_9.Location = New System.Drawing.Point(822, 481)
        Me._chkProgrammInstall_9.Name = "_chkProgrammInstall_9"
        Me._chkProgrammInstall_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_9.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_9.TabIndex = 29
        Me._chkProgrammInstall_9.Text = "Installation Planer"
        Me._chkProgrammInstall_9.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_8
        '
        Me._chkProgrammInstall_8.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_8.Location = New System.Drawing.Point(622, 481)
        Me._chkProgrammInstall_8.Name = "_chkProgrammInstall_8"
        Me._chkProgrammInstall_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_8.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_8.TabIndex = 21
        Me._chkProgrammInstall_8.Text = "Installation Planer"
        Me._chkProgrammInstall_8.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_7
        '
        Me._chkProgrammInstall_7.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_7.Location = New System.Drawing.Point(22, 481)
        Me._chkProgrammInstall_7.Name = "_chkProgrammInstall_7"
        Me._chkProgrammInstall_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_7.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_7.TabIndex = 20
        Me._chkProgrammInstall_7.Text = "Installation WordAddIn"
        Me._chkProgrammInstall_7.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_12
        '
        Me._chkProgrammInstall_12.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_12.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_12.Location = New System.Drawing.Point(625, 694)
        Me._chkProgrammInstall_12.Name = "_chkProgrammInstall_12"
        Me._chkProgrammInstall_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_12.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_12.TabIndex = 17
        Me._chkProgrammInstall_12.Text = "Installation WinCAD"
        Me._chkProgrammInstall_12.UseVisualStyleBackColor = False
        Me._chkProgrammInstall_12.Visible = False
        '
        '_chkProgrammInstall_5
        '
        Me._chkProgrammInstall_5.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_5.Location = New System.Drawing.Point(422, 481)
        Me._chkProgrammInstall_5.Name = "_chkProgrammInstall_5"
        Me._chkProgrammInstall_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_5.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_5.TabIndex = 15
        Me._chkProgrammInstall_5.Text = "Installation WinCAD"
        Me._chkProgrammInstall_5.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_4
        '
        Me._chkProgrammInstall_4.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_4.Location = New System.Drawing.Point(622, 273)
        Me._chkProgrammInstall_4.Name = "_chkProgrammInstall_4"
        Me._chkProgrammInstall_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_4.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_4.TabIndex = 11
        Me._chkProgrammInstall_4.Text = "Installation OneNote Add-In"
        Me._chkProgrammInstall_4.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_3
        '
        Me._chkProgrammInstall_3.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_3.Location = New System.Drawing.Point(422, 273)
        Me._chkProgrammInstall_3.Name = "_chkProgrammInstall_3"
        Me._chkProgrammInstall_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_3.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_3.TabIndex = 9
        Me._chkProgrammInstall_3.Text = "Installation Win-Archiv"
        Me._chkProgrammInstall_3.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_2
        '
        Me._chkProgrammInstall_2.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_2.Location = New System.Drawing.Point(822, 273)
        Me._chkProgrammInstall_2.Name = "_chkProgrammInstall_2"
        Me._chkProgrammInstall_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_2.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_2.TabIndex = 13
        Me._chkProgrammInstall_2.Text = "Installation Planer"
        Me._chkProgrammInstall_2.UseVisualStyleBackColor = False
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAbbrechen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAbbrechen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAbbrechen.Location = New System.Drawing.Point(882, 712)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAbbrechen.Size = New System.Drawing.Size(116, 38)
        Me.cmdAbbrechen.TabIndex = 27
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.UseVisualStyleBackColor = False
        '
        'cmdStart
        '
        Me.cmdStart.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStart.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStart.Location = New System.Drawing.Point(753, 712)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStart.Size = New System.Drawing.Size(116, 38)
        Me.cmdStart.TabIndex = 26
        Me.cmdStart.Text = "Weiter"
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_1
        '
        Me._chkProgrammInstall_1.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_1.Location = New System.Drawing.Point(222, 273)
        Me._chkProgrammInstall_1.Name = "_chkProgrammInstall_1"
        Me._chkProgrammInstall_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_1.Size = New System.Drawing.Size(15, 15)
        Me._chkProgrammInstall_1.TabIndex = 7
        Me._chkProgrammInstall_1.Text = "Installation OP"
        Me._chkProgrammInstall_1.UseVisualStyleBackColor = False
        '
        '_chkProgrammInstall_0
        '
        Me._chkProgrammInstall_0.BackColor = System.Drawing.Color.Transparent
        Me._chkProgrammInstall_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_0.Location = New System.Drawing.Point(22, 273)
        Me._chkProgrammInstall_0.Name = "_chkProgrammInstall_0"
        Me._chkProgrammInstall_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_0.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_0.TabIndex = 5
        Me._chkProgrammInstall_0.Text = "Installation Velvelor"
        Me._chkProgrammInstall_0.UseVisualStyleBackColor = False
        '
        'chkLokalArbeiten
        '
        Me.chkLokalArbeiten.BackColor = System.Drawing.Color.Transparent
        Me.chkLokalArbeiten.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLokalArbeiten.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLokalArbeiten.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLokalArbeiten.Location = New System.Drawing.Point(222, 75)
        Me.chkLokalArbeiten.Name = "chkLokalArbeiten"
        Me.chkLokalArbeiten.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLokalArbeiten.Size = New System.Drawing.Size(390, 22)
        Me.chkLokalArbeiten.TabIndex = 3
        Me.chkLokalArbeiten.Text = "An diesem PC wird mit Codex-Programmen gearbeitet"
        Me.chkLokalArbeiten.UseVisualStyleBackColor = False
        '
        '_lblProgrammInstall_14
        '
        Me._lblProgrammInstall_14.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_14.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_14.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_14.Location = New System.Drawing.Point(40, 896)
        Me._lblProgrammInstall_14.Name = "_lblProgrammInstall_14"
        Me._lblProgrammInstall_14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_14.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_14.TabIndex = 33
        Me._lblProgrammInstall_14.Text = "Installiere WIN Memo"
        Me._lblProgrammInstall_14.Visible = False
        '
        '_lblProgrammInstall_10
        '
        Me._lblProgrammInstall_10.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_10.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_10.Location = New System.Drawing.Point(40, 689)
        Me._lblProgrammInstall_10.Name = "_lblProgrammInstall_10"
        Me._lblProgrammInstall_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_10.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_10.TabIndex = 31
        Me._lblProgrammInstall_10.Text = "Installiere WINTelefonie"
        '
        '_lblProgrammInstall_9
        '
        Me._lblProgrammInstall_9.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_9.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_9.Location = New System.Drawing.Point(840, 479)
        Me._lblProgrammInstall_9.Name = "_lblProgrammInstall_9"
        Me._lblProgrammInstall_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_9.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_9.TabIndex = 28
        Me._lblProgrammInstall_9.Text = "Installiere WINControl"
        '
        '_lblProgrammInstall_8
        '
        Me._lblProgrammInstall_8.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_8.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_8.Location = New System.Drawing.Point(640, 479)
        Me._lblProgrammInstall_8.Name = "_lblProgrammInstall_8"
        Me._lblProgrammInstall_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_8.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_8.TabIndex = 23
        Me._lblProgrammInstall_8.Text = "Installiere WINBZP"
        '
        '_lblProgrammInstall_7
        '
        Me._lblProgrammInstall_7.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_7.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_7.Location = New System.Drawing.Point(40, 479)
        Me._lblProgrammInstall_7.Name = "_lblProgrammInstall_7"
        Me._lblProgrammInstall_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_7.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_7.TabIndex = 22
        Me._lblProgrammInstall_7.Text = "Installiere Word Add-In"
        '
        'lblVelvelorPfad
        '
        Me.lblVelvelorPfad.BackColor = System.Drawing.Color.Transparent
        Me.lblVelvelorPfad.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVelvelorPfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVelvelorPfad.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblVelvelorPfad.Location = New System.Drawing.Point(802, 41)
        Me.lblVelvelorPfad.Name = "lblVelvelorPfad"
        Me.lblVelvelorPfad.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVelvelorPfad.Size = New System.Drawing.Size(181, 17)
        Me.lblVelvelorPfad.TabIndex = 2
        Me.lblVelvelorPfad.Text = "Velvelor Pfad"
        Me.lblVelvelorPfad.Visible = False
        '
        '_lblProgrammInstall_12
        '
        Me._lblProgrammInstall_12.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_12.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_12.Location = New System.Drawing.Point(643, 692)
        Me._lblProgrammInstall_12.Name = "_lblProgrammInstall_12"
        Me._lblProgrammInstall_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_12.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_12.TabIndex = 18
        Me._lblProgrammInstall_12.Text = "Installiere WINCAD"
        Me._lblProgrammInstall_12.Visible = False
        '
        'lblTitel_Foreground
        '
        Me.lblTitel_Foreground.BackColor = System.Drawing.Color.Transparent
        Me.lblTitel_Foreground.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitel_Foreground.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitel_Foreground.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblTitel_Foreground.Location = New System.Drawing.Point(200, 20)
        Me.lblTitel_Foreground.Name = "lblTitel_Foreground"
        Me.lblTitel_Foreground.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitel_Foreground.Size = New System.Drawing.Size(600, 33)
        Me.lblTitel_Foreground.TabIndex = 0
        Me.lblTitel_Foreground.Text = "Spezialsoftware für Dachdecker Setup 20xx"
        Me.lblTitel_Foreground.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lblProgrammInstall_4
        '
        Me._lblProgrammInstall_4.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_4.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_4.Location = New System.Drawing.Point(640, 271)
        Me._lblProgrammInstall_4.Name = "_lblProgrammInstall_4"
        Me._lblProgrammInstall_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_4.Size = New System.Drawing.Size(158, 37)
        Me._lblProgrammInstall_4.TabIndex = 12
        Me._lblProgrammInstall_4.Text = "Installiere OneNote Add-In"
        '
        '_lblProgrammInstall_3
        '
        Me._lblProgrammInstall_3.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_3.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_3.Location = New System.Drawing.Point(440, 271)
        Me._lblProgrammInstall_3.Name = "_lblProgrammInstall_3"
        Me._lblProgrammInstall_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_3.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_3.TabIndex = 10
        Me._lblProgrammInstall_3.Text = "Installiere WINArchiv"
        '
        '_lblProgrammInstall_5
        '
        Me._lblProgrammInstall_5.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_5.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_5.Location = New System.Drawing.Point(440, 479)
        Me._lblProgrammInstall_5.Name = "_lblProgrammInstall_5"
        Me._lblProgrammInstall_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_5.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_5.TabIndex = 16
        Me._lblProgrammInstall_5.Text = "Installiere WINBarcode"
        '
        '_lblProgrammInstall_2
        '
        Me._lblProgrammInstall_2.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_2.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_2.Location = New System.Drawing.Point(840, 271)
        Me._lblProgrammInstall_2.Name = "_lblProgrammInstall_2"
        Me._lblProgrammInstall_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_2.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_2.TabIndex = 14
        Me._lblProgrammInstall_2.Text = "Installiere WINPlaner"
        '
        '_lblProgrammInstall_1
        '
        Me._lblProgrammInstall_1.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_1.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_1.Location = New System.Drawing.Point(240, 271)
        Me._lblProgrammInstall_1.Name = "_lblProgrammInstall_1"
        Me._lblProgrammInstall_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_1.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_1.TabIndex = 8
        Me._lblProgrammInstall_1.Text = "Installiere WINOpos"
        '
        '_lblProgrammInstall_0
        '
        Me._lblProgrammInstall_0.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_0.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_0.Location = New System.Drawing.Point(40, 271)
        Me._lblProgrammInstall_0.Name = "_lblProgrammInstall_0"
        Me._lblProgrammInstall_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_0.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_0.TabIndex = 6
        Me._lblProgrammInstall_0.Text = "Installiere VelveLor"
        '
        'lblPfadServerSetups
        '
        Me.lblPfadServerSetups.BackColor = System.Drawing.Color.Transparent
        Me.lblPfadServerSetups.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPfadServerSetups.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPfadServerSetups.ForeColor = System.Drawing.Color.Black
        Me.lblPfadServerSetups.Location = New System.Drawing.Point(643, 41)
        Me.lblPfadServerSetups.Name = "lblPfadServerSetups"
        Me.lblPfadServerSetups.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPfadServerSetups.Size = New System.Drawing.Size(153, 17)
        Me.lblPfadServerSetups.TabIndex = 1
        Me.lblPfadServerSetups.Text = "Velvelor  Laufwerk:"
        Me.lblPfadServerSetups.Visible = False
        '
        '_lblProgrammInstall_6
        '
        Me._lblProgrammInstall_6.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_6.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_6.Location = New System.Drawing.Point(240, 481)
        Me._lblProgrammInstall_6.Name = "_lblProgrammInstall_6"
        Me._lblProgrammInstall_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_6.Size = New System.Drawing.Size(158, 17)
        Me._lblProgrammInstall_6.TabIndex = 33
        Me._lblProgrammInstall_6.Text = "Installiere WINAPM"
        '
        '_chkProgrammInstall_6
        '
        Me._chkProgrammInstall_6.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_6.Location = New System.Drawing.Point(222, 482)
        Me._chkProgrammInstall_6.Name = "_chkProgrammInstall_6"
        Me._chkProgrammInstall_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_6.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_6.TabIndex = 32
        Me._chkProgrammInstall_6.Text = "Installation Planer"
        Me._chkProgrammInstall_6.UseVisualStyleBackColor = False
        '
        'imgCodexLogo
        '
        Me.imgCodexLogo.Image = Global.My.Resources.Resources.Codex_Logo
        Me.imgCodexLogo.Location = New System.Drawing.Point(827, 8)
        Me.imgCodexLogo.Name = "imgCodexLogo"
        Me.imgCodexLogo.Size = New System.Drawing.Size(185, 46)
        Me.imgCodexLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgCodexLogo.TabIndex = 52
        Me.imgCodexLogo.TabStop = False
        '
        '_imgLogo_6
        '
        Me._imgLogo_6.BackColor = System.Drawing.SystemColors.Control
        Me._imgLogo_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_6.Image = Global.My.Resources.Resources.WinGALLENEX
        Me._imgLogo_6.Location = New System.Drawing.Point(240, 320)
        Me._imgLogo_6.Name = "_imgLogo_6"
        Me._imgLogo_6.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_6.TabIndex = 37
        Me._imgLogo_6.TabStop = False
        '
        '_imgLogo_14
        '
        Me._imgLogo_14.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_14.Image = Global.My.Resources.Resources.WinMemo
        Me._imgLogo_14.Location = New System.Drawing.Point(40, 737)
        Me._imgLogo_14.Name = "_imgLogo_14"
        Me._imgLogo_14.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_14.TabIndex = 37
        Me._imgLogo_14.TabStop = False
        Me._imgLogo_14.Visible = False
        '
        '_imgLogo_10
        '
        Me._imgLogo_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_10.Image = Global.My.Resources.Resources.WinTelefonie
        Me._imgLogo_10.Location = New System.Drawing.Point(40, 530)
        Me._imgLogo_10.Name = "_imgLogo_10"
        Me._imgLogo_10.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_10.TabIndex = 38
        Me._imgLogo_10.TabStop = False
        '
        '_imgLogo_9
        '
        Me._imgLogo_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_9.Image = Global.My.Resources.Resources.WinControl
        Me._imgLogo_9.Location = New System.Drawing.Point(840, 320)
        Me._imgLogo_9.Name = "_imgLogo_9"
        Me._imgLogo_9.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_9.TabIndex = 39
        Me._imgLogo_9.TabStop = False
        '
        '_imgLogo_8
        '
        Me._imgLogo_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_8.ErrorImage = Nothing
        Me._imgLogo_8.Image = Global.My.Resources.Resources.WinBZP
        Me._imgLogo_8.Location = New System.Drawing.Point(640, 320)
        Me._imgLogo_8.Name = "_imgLogo_8"
        Me._imgLogo_8.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_8.TabIndex = 42
        Me._imgLogo_8.TabStop = False
        '
        '_imgLogo_7
        '
        Me._imgLogo_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_7.Image = Global.My.Resources.Resources.WordAddIn
        Me._imgLogo_7.Location = New System.Drawing.Point(40, 320)
        Me._imgLogo_7.Name = "_imgLogo_7"
        Me._imgLogo_7.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_7.TabIndex = 43
        Me._imgLogo_7.TabStop = False
        '
        '_imgLogo_12
        '
        Me._imgLogo_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_12.Image = Global.My.Resources.Resources.WinCAD
        Me._imgLogo_12.Location = New System.Drawing.Point(646, 528)
        Me._imgLogo_12.Name = "_imgLogo_12"
        Me._imgLogo_12.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_12.TabIndex = 44
        Me._imgLogo_12.TabStop = False
        Me._imgLogo_12.Visible = False
        '
        '_imgLogo_4
        '
        Me._imgLogo_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_4.Image = Global.My.Resources.Resources.OneNoteAddIn
        Me._imgLogo_4.Location = New System.Drawing.Point(640, 110)
        Me._imgLogo_4.Name = "_imgLogo_4"
        Me._imgLogo_4.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_4.TabIndex = 45
        Me._imgLogo_4.TabStop = False
        '
        '_imgLogo_3
        '
        Me._imgLogo_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_3.Image = Global.My.Resources.Resources.WinArchiv
        Me._imgLogo_3.Location = New System.Drawing.Point(440, 110)
        Me._imgLogo_3.Name = "_imgLogo_3"
        Me._imgLogo_3.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_3.TabIndex = 46
        Me._imgLogo_3.TabStop = False
        '
        '_imgLogo_5
        '
        Me._imgLogo_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_5.Image = Global.My.Resources.Resources.WinBarcode
        Me._imgLogo_5.Location = New System.Drawing.Point(440, 320)
        Me._imgLogo_5.Name = "_imgLogo_5"
        Me._imgLogo_5.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_5.TabIndex = 47
        Me._imgLogo_5.TabStop = False
        '
        '_imgLogo_2
        '
        Me._imgLogo_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_2.Image = Global.My.Resources.Resources.WinPlaner
        Me._imgLogo_2.Location = New System.Drawing.Point(840, 110)
        Me._imgLogo_2.Name = "_imgLogo_2"
        Me._imgLogo_2.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_2.TabIndex = 48
        Me._imgLogo_2.TabStop = False
        '
        '_imgLogo_1
        '
        Me._imgLogo_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_1.ErrorImage = Global.My.Resources.Resources.WinOP
        Me._imgLogo_1.Image = Global.My.Resources.Resources.WinOP
        Me._imgLogo_1.Location = New System.Drawing.Point(240, 110)
        Me._imgLogo_1.Name = "_imgLogo_1"
        Me._imgLogo_1.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_1.TabIndex = 49
        Me._imgLogo_1.TabStop = False
        '
        '_imgLogo_0
        '
        Me._imgLogo_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_0.Image = Global.My.Resources.Resources.Velvelor
        Me._imgLogo_0.Location = New System.Drawing.Point(40, 110)
        Me._imgLogo_0.Name = "_imgLogo_0"
        Me._imgLogo_0.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_0.TabIndex = 50
        Me._imgLogo_0.TabStop = False
        '
        'imgBackground
        '
        Me.imgBackground.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgBackground.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me.imgBackground.Image = Global.My.Resources.Resources.Codex_Hintergrundbild
        Me.imgBackground.Location = New System.Drawing.Point(0, 0)
        Me.imgBackground.Margin = New System.Windows.Forms.Padding(1)
        Me.imgBackground.MinimumSize = New System.Drawing.Size(1024, 768)
        Me.imgBackground.Name = "imgBackground"
        Me.imgBackground.Size = New System.Drawing.Size(1024, 913)
        Me.imgBackground.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgBackground.TabIndex = 51
        Me.imgBackground.TabStop = False
        '
        '_chkProgrammInstall_11
        '
        Me._chkProgrammInstall_11.BackColor = System.Drawing.SystemColors.Control
        Me._chkProgrammInstall_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkProgrammInstall_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me._chkProgrammInstall_11.Location = New System.Drawing.Point(222, 691)
        Me._chkProgrammInstall_11.Name = "_chkProgrammInstall_11"
        Me._chkProgrammInstall_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkProgrammInstall_11.Size = New System.Drawing.Size(17, 17)
        Me._chkProgrammInstall_11.TabIndex = 53
        Me._chkProgrammInstall_11.Text = "Installation Planer"
        Me._chkProgrammInstall_11.UseVisualStyleBackColor = False
        '
        '_imgLogo_11
        '
        Me._imgLogo_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._imgLogo_11.Image = Global.My.Resources.Resources.WinTelefoniePlus
        Me._imgLogo_11.Location = New System.Drawing.Point(240, 530)
        Me._imgLogo_11.Name = "_imgLogo_11"
        Me._imgLogo_11.Size = New System.Drawing.Size(158, 158)
        Me._imgLogo_11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me._imgLogo_11.TabIndex = 55
        Me._imgLogo_11.TabStop = False
        '
        '_lblProgrammInstall_11
        '
        Me._lblProgrammInstall_11.BackColor = System.Drawing.Color.Transparent
        Me._lblProgrammInstall_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblProgrammInstall_11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblProgrammInstall_11.ForeColor = System.Drawing.Color.Black
        Me._lblProgrammInstall_11.Location = New System.Drawing.Point(240, 689)
        Me._lblProgrammInstall_11.Name = "_lblProgrammInstall_11"
        Me._lblProgrammInstall_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblProgrammInstall_11.Size = New System.Drawing.Size(158, 37)
        Me._lblProgrammInstall_11.TabIndex = 54
        Me._lblProgrammInstall_11.Text = "Installiere WINTelefoniePlus"
        '
        'chkSqlServerInstallieren
        '
        Me.chkSqlServerInstallieren.AutoSize = True
        Me.chkSqlServerInstallieren.BackColor = System.Drawing.Color.Transparent
        Me.chkSqlServerInstallieren.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSqlServerInstallieren.Location = New System.Drawing.Point(622, 75)
        Me.chkSqlServerInstallieren.Name = "chkSqlServerInstallieren"
        Me.chkSqlServerInstallieren.Size = New System.Drawing.Size(169, 22)
        Me.chkSqlServerInstallieren.TabIndex = 56
        Me.chkSqlServerInstallieren.Text = "Installiere SQL Server"
        Me.chkSqlServerInstallieren.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(1024, 768)
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1025, 746)
        Me.Controls.Add(Me.chkSqlServerInstallieren)
        Me.Controls.Add(Me._chkProgrammInstall_11)
        Me.Controls.Add(Me._imgLogo_11)
        Me.Controls.Add(Me._lblProgrammInstall_11)
        Me.Controls.Add(Me.imgCodexLogo)
        Me.Controls.Add(Me._chkProgrammInstall_6)
        Me.Controls.Add(Me._chkProgrammInstall_14)
        Me.Controls.Add(Me._chkProgrammInstall_10)
        Me.Controls.Add(Me._chkProgrammInstall_9)
        Me.Controls.Add(Me._chkProgrammInstall_8)
        Me.Controls.Add(Me._chkProgrammInstall_7)
        Me.Controls.Add(Me._chkProgrammInstall_12)
        Me.Controls.Add(Me._chkProgrammInstall_5)
        Me.Controls.Add(Me._chkProgrammInstall_4)
        Me.Controls.Add(Me._chkProgrammInstall_3)
        Me.Controls.Add(Me._chkProgrammInstall_2)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me._chkProgrammInstall_1)
        Me.Controls.Add(Me._chkProgrammInstall_0)
        Me.Controls.Add(Me.chkLokalArbeiten)
        Me.Controls.Add(Me._imgLogo_6)
        Me.Controls.Add(Me._lblProgrammInstall_6)
        Me.Controls.Add(Me._imgLogo_14)
        Me.Controls.Add(Me._lblProgrammInstall_14)
        Me.Controls.Add(Me._imgLogo_10)
        Me.Controls.Add(Me._lblProgrammInstall_10)
        Me.Controls.Add(Me._lblProgrammInstall_9)
        Me.Controls.Add(Me._imgLogo_9)
        Me.Controls.Add(Me._imgLogo_8)
        Me.Controls.Add(Me._imgLogo_7)
        Me.Controls.Add(Me._lblProgrammInstall_8)
        Me.Controls.Add(Me._lblProgrammInstall_7)
        Me.Controls.Add(Me._imgLogo_12)
        Me.Controls.Add(Me._lblProgrammInstall_12)
        Me.Controls.Add(Me._imgLogo_4)
        Me.Controls.Add(Me._imgLogo_3)
        Me.Controls.Add(Me._lblProgrammInstall_4)
        Me.Controls.Add(Me._lblProgrammInstall_3)
        Me.Controls.Add(Me._lblProgrammInstall_5)
        Me.Controls.Add(Me._lblProgrammInstall_2)
        Me.Controls.Add(Me._lblProgrammInstall_1)
        Me.Controls.Add(Me._lblProgrammInstall_0)
        Me.Controls.Add(Me._imgLogo_5)
        Me.Controls.Add(Me._imgLogo_2)
        Me.Controls.Add(Me._imgLogo_1)
        Me.Controls.Add(Me._imgLogo_0)
        Me.Controls.Add(Me.lblPfadServerSetups)
        Me.Controls.Add(Me.lblTitel_Foreground)
        Me.Controls.Add(Me.lblVelvelorPfad)
        Me.Controls.Add(Me.imgBackground)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1020, 603)
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup-Start"
        CType(Me.imgCodexLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._imgLogo_11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkSqlServerInstallieren As CheckBox
    Private WithEvents chkProgrammInstall As Common.VB.UserControls.WinFormsControls.CheckBoxList
    Private WithEvents imgLogo As Common.VB.UserControls.WinFormsControls.PictureBoxList
    Private WithEvents lblProgrammInstall As Common.VB.UserControls.WinFormsControls.LabelList
End Class
