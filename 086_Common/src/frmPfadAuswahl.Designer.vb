<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPfadAuswahl
    Inherits System.Windows.Forms.Form
#Region "Windows-Form-Designer generierter Code"
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdSuchePfadSQL As System.Windows.Forms.Button
    Public WithEvents txtPfadSQL As System.Windows.Forms.TextBox
    Public WithEvents _txtProgrammPfad_12 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_12 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_11 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_11 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_10 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_10 As System.Windows.Forms.Button
    Public WithEvents _cmdSuchePfad_9 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_9 As System.Windows.Forms.TextBox
    Public WithEvents _txtProgrammPfad_8 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_8 As System.Windows.Forms.Button
    Public WithEvents _cmdSuchePfad_7 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_7 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_6 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_6 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_5 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_5 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_4 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_4 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_3 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_3 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_2 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_2 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_1 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_1 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_0 As System.Windows.Forms.Button
    Public WithEvents _txtProgrammPfad_0 As System.Windows.Forms.TextBox
    Public WithEvents cmdZurück As System.Windows.Forms.Button
    Public WithEvents cmdStart As System.Windows.Forms.Button
    Public WithEvents lblBezSQL As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_12 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_11 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_10 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_9 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_8 As System.Windows.Forms.Label
    Public WithEvents lblPfade As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_7 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_6 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_5 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_4 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_3 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_2 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_1 As System.Windows.Forms.Label
    Public WithEvents _lblBezeichnung_0 As System.Windows.Forms.Label
    Public WithEvents imgBackground As System.Windows.Forms.PictureBox
    Friend WithEvents foBrowseForFolder As System.Windows.Forms.FolderBrowserDialog
    Public WithEvents _txtProgrammPfad_13 As System.Windows.Forms.TextBox
    Public WithEvents _cmdSuchePfad_13 As System.Windows.Forms.Button
    Public WithEvents _lblBezeichnung_13 As System.Windows.Forms.Label
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Kann mit dem Windows Form-Designer bearbeitet werden.
    'Dabei nicht mit dem Code-Editor bearbeiten.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPfadAuswahl))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSuchePfadSQL = New System.Windows.Forms.Button()
        Me.txtPfadSQL = New System.Windows.Forms.TextBox()
        Me._txtProgrammPfad_12 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_12 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_11 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_11 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_10 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_10 = New System.Windows.Forms.Button()
        Me._cmdSuchePfad_9 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_9 = New System.Windows.Forms.TextBox()
        Me._txtProgrammPfad_8 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_8 = New System.Windows.Forms.Button()
        Me._cmdSuchePfad_7 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_7 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_6 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_6 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_5 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_5 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_4 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_4 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_3 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_3 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_2 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_2 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_1 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_1 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_0 = New System.Windows.Forms.Button()
        Me._txtProgrammPfad_0 = New System.Windows.Forms.TextBox()
        Me.cmdZurück = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.lblBezSQL = New System.Windows.Forms.Label()
        Me._lblBezeichnung_12 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_11 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_10 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_9 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_8 = New System.Windows.Forms.Label()
        Me.lblPfade = New System.Windows.Forms.Label()
        Me._lblBezeichnung_7 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_6 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_5 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_4 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_3 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_2 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_1 = New System.Windows.Forms.Label()
        Me._lblBezeichnung_0 = New System.Windows.Forms.Label()
        Me.foBrowseForFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.imgBackground = New System.Windows.Forms.PictureBox()
        Me._txtProgrammPfad_13 = New System.Windows.Forms.TextBox()
        Me._cmdSuchePfad_13 = New System.Windows.Forms.Button()
        Me._lblBezeichnung_13 = New System.Windows.Forms.Label()
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdSuchePfadSQL
        '
        Me.cmdSuchePfadSQL.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSuchePfadSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSuchePfadSQL.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSuchePfadSQL.Location = New System.Drawing.Point(440, 504)
        Me.cmdSuchePfadSQL.Name = "cmdSuchePfadSQL"
        Me.cmdSuchePfadSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSuchePfadSQL.Size = New System.Drawing.Size(25, 20)
        Me.cmdSuchePfadSQL.TabIndex = 48
        Me.cmdSuchePfadSQL.TabStop = False
        Me.cmdSuchePfadSQL.Text = "..."
        Me.cmdSuchePfadSQL.UseVisualStyleBackColor = False
        Me.cmdSuchePfadSQL.Visible = False
        '
        'txtPfadSQL
        '
        Me.txtPfadSQL.AcceptsReturn = True
        Me.txtPfadSQL.BackColor = System.Drawing.SystemColors.Window
        Me.txtPfadSQL.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPfadSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPfadSQL.Location = New System.Drawing.Point(171, 504)
        Me.txtPfadSQL.MaxLength = 0
        Me.txtPfadSQL.Name = "txtPfadSQL"
        Me.txtPfadSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPfadSQL.Size = New System.Drawing.Size(265, 20)
        Me.txtPfadSQL.TabIndex = 47
        Me.txtPfadSQL.Visible = False
        '
        '_txtProgrammPfad_12
        '
        Me._txtProgrammPfad_12.AcceptsReturn = True
        Me._txtProgrammPfad_12.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_12.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_12.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_12.Location = New System.Drawing.Point(171, 440)
        Me._txtProgrammPfad_12.MaxLength = 0
        Me._txtProgrammPfad_12.Name = "_txtProgrammPfad_12"
        Me._txtProgrammPfad_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_12.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_12.TabIndex = 41
        Me._txtProgrammPfad_12.Visible = False
        '
        '_cmdSuchePfad_12
        '
        Me._cmdSuchePfad_12.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_12.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_12.Location = New System.Drawing.Point(440, 440)
        Me._cmdSuchePfad_12.Name = "_cmdSuchePfad_12"
        Me._cmdSuchePfad_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_12.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_12.TabIndex = 40
        Me._cmdSuchePfad_12.TabStop = False
        Me._cmdSuchePfad_12.Text = "..."
        Me._cmdSuchePfad_12.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_12.Visible = False
        '
        '_txtProgrammPfad_11
        '
        Me._txtProgrammPfad_11.AcceptsReturn = True
        Me._txtProgrammPfad_11.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_11.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_11.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_11.Location = New System.Drawing.Point(171, 408)
        Me._txtProgrammPfad_11.MaxLength = 0
        Me._txtProgrammPfad_11.Name = "_txtProgrammPfad_11"
        Me._txtProgrammPfad_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_11.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_11.TabIndex = 38
        Me._txtProgrammPfad_11.Visible = False
        '
        '_cmdSuchePfad_11
        '
        Me._cmdSuchePfad_11.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_11.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_11.Location = New System.Drawing.Point(440, 408)
        Me._cmdSuchePfad_11.Name = "_cmdSuchePfad_11"
        Me._cmdSuchePfad_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_11.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_11.TabIndex = 37
        Me._cmdSuchePfad_11.TabStop = False
        Me._cmdSuchePfad_11.Text = "..."
        Me._cmdSuchePfad_11.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_11.Visible = False
        '
        '_txtProgrammPfad_10
        '
        Me._txtProgrammPfad_10.AcceptsReturn = True
        Me._txtProgrammPfad_10.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_10.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_10.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_10.Location = New System.Drawing.Point(171, 376)
        Me._txtProgrammPfad_10.MaxLength = 0
        Me._txtProgrammPfad_10.Name = "_txtProgrammPfad_10"
        Me._txtProgrammPfad_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_10.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_10.TabIndex = 35
        Me._txtProgrammPfad_10.Visible = False
        '
        '_cmdSuchePfad_10
        '
        Me._cmdSuchePfad_10.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_10.Location = New System.Drawing.Point(440, 376)
        Me._cmdSuchePfad_10.Name = "_cmdSuchePfad_10"
        Me._cmdSuchePfad_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_10.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_10.TabIndex = 34
        Me._cmdSuchePfad_10.TabStop = False
        Me._cmdSuchePfad_10.Text = "..."
        Me._cmdSuchePfad_10.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_10.Visible = False
        '
        '_cmdSuchePfad_9
        '
        Me._cmdSuchePfad_9.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_9.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_9.Location = New System.Drawing.Point(440, 344)
        Me._cmdSuchePfad_9.Name = "_cmdSuchePfad_9"
        Me._cmdSuchePfad_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_9.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_9.TabIndex = 32
        Me._cmdSuchePfad_9.TabStop = False
        Me._cmdSuchePfad_9.Text = "..."
        Me._cmdSuchePfad_9.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_9.Visible = False
        '
        '_txtProgrammPfad_9
        '
        Me._txtProgrammPfad_9.AcceptsReturn = True
        Me._txtProgrammPfad_9.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_9.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_9.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_9.Location = New System.Drawing.Point(171, 344)
        Me._txtProgrammPfad_9.MaxLength = 0
        Me._txtProgrammPfad_9.Name = "_txtProgrammPfad_9"
        Me._txtProgrammPfad_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_9.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_9.TabIndex = 31
        Me._txtProgrammPfad_9.Visible = False
        '
        '_txtProgrammPfad_8
        '
        Me._txtProgrammPfad_8.AcceptsReturn = True
        Me._txtProgrammPfad_8.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_8.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_8.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_8.Location = New System.Drawing.Point(171, 312)
        Me._txtProgrammPfad_8.MaxLength = 0
        Me._txtProgrammPfad_8.Name = "_txtProgrammPfad_8"
        Me._txtProgrammPfad_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_8.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_8.TabIndex = 29
        Me._txtProgrammPfad_8.Visible = False
        '
        '_cmdSuchePfad_8
        '
        Me._cmdSuchePfad_8.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_8.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_8.Location = New System.Drawing.Point(440, 312)
        Me._cmdSuchePfad_8.Name = "_cmdSuchePfad_8"
        Me._cmdSuchePfad_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_8.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_8.TabIndex = 28
        Me._cmdSuchePfad_8.TabStop = False
        Me._cmdSuchePfad_8.Text = "..."
        Me._cmdSuchePfad_8.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_8.Visible = False
        '
        '_cmdSuchePfad_7
        '
        Me._cmdSuchePfad_7.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_7.Location = New System.Drawing.Point(440, 280)
        Me._cmdSuchePfad_7.Name = "_cmdSuchePfad_7"
        Me._cmdSuchePfad_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_7.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_7.TabIndex = 25
        Me._cmdSuchePfad_7.TabStop = False
        Me._cmdSuchePfad_7.Text = "..."
        Me._cmdSuchePfad_7.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_7.Visible = False
        '
        '_txtProgrammPfad_7
        '
        Me._txtProgrammPfad_7.AcceptsReturn = True
        Me._txtProgrammPfad_7.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_7.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_7.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_7.Location = New System.Drawing.Point(171, 280)
        Me._txtProgrammPfad_7.MaxLength = 0
        Me._txtProgrammPfad_7.Name = "_txtProgrammPfad_7"
        Me._txtProgrammPfad_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_7.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_7.TabIndex = 24
        Me._txtProgrammPfad_7.Visible = False
        '
        '_cmdSuchePfad_6
        '
        Me._cmdSuchePfad_6.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_6.Location = New System.Drawing.Point(440, 248)
        Me._cmdSuchePfad_6.Name = "_cmdSuchePfad_6"
        Me._cmdSuchePfad_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_6.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_6.TabIndex = 22
        Me._cmdSuchePfad_6.TabStop = False
        Me._cmdSuchePfad_6.Text = "..."
        Me._cmdSuchePfad_6.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_6.Visible = False
        '
        '_txtProgrammPfad_6
        '
        Me._txtProgrammPfad_6.AcceptsReturn = True
        Me._txtProgrammPfad_6.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_6.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_6.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_6.Location = New System.Drawing.Point(171, 248)
        Me._txtProgrammPfad_6.MaxLength = 0
        Me._txtProgrammPfad_6.Name = "_txtProgrammPfad_6"
        Me._txtProgrammPfad_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_6.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_6.TabIndex = 21
        Me._txtProgrammPfad_6.Visible = False
        '
        '_cmdSuchePfad_5
        '
        Me._cmdSuchePfad_5.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_5.Location = New System.Drawing.Point(440, 216)
        Me._cmdSuchePfad_5.Name = "_cmdSuchePfad_5"
        Me._cmdSuchePfad_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_5.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_5.TabIndex = 19
        Me._cmdSuchePfad_5.TabStop = False
        Me._cmdSuchePfad_5.Text = "..."
        Me._cmdSuchePfad_5.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_5.Visible = False
        '
        '_txtProgrammPfad_5
        '
        Me._txtProgrammPfad_5.AcceptsReturn = True
        Me._txtProgrammPfad_5.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_5.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_5.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_5.Location = New System.Drawing.Point(171, 216)
        Me._txtProgrammPfad_5.MaxLength = 0
        Me._txtProgrammPfad_5.Name = "_txtProgrammPfad_5"
        Me._txtProgrammPfad_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_5.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_5.TabIndex = 18
        Me._txtProgrammPfad_5.Visible = False
        '
        '_cmdSuchePfad_4
        '
        Me._cmdSuchePfad_4.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_4.Location = New System.Drawing.Point(440, 184)
        Me._cmdSuchePfad_4.Name = "_cmdSuchePfad_4"
        Me._cmdSuchePfad_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_4.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_4.TabIndex = 16
        Me._cmdSuchePfad_4.TabStop = False
        Me._cmdSuchePfad_4.Text = "..."
        Me._cmdSuchePfad_4.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_4.Visible = False
        '
        '_txtProgrammPfad_4
        '
        Me._txtProgrammPfad_4.AcceptsReturn = True
        Me._txtProgrammPfad_4.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_4.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_4.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_4.Location = New System.Drawing.Point(171, 184)
        Me._txtProgrammPfad_4.MaxLength = 0
        Me._txtProgrammPfad_4.Name = "_txtProgrammPfad_4"
        Me._txtProgrammPfad_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_4.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_4.TabIndex = 15
        Me._txtProgrammPfad_4.Visible = False
        '
        '_cmdSuchePfad_3
        '
        Me._cmdSuchePfad_3.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_3.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_3.Location = New System.Drawing.Point(440, 152)
        Me._cmdSuchePfad_3.Name = "_cmdSuchePfad_3"
        Me._cmdSuchePfad_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_3.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_3.TabIndex = 13
        Me._cmdSuchePfad_3.TabStop = False
        Me._cmdSuchePfad_3.Text = "..."
        Me._cmdSuchePfad_3.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_3.Visible = False
        '
        '_txtProgrammPfad_3
        '
        Me._txtProgrammPfad_3.AcceptsReturn = True
        Me._txtProgrammPfad_3.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_3.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_3.Location = New System.Drawing.Point(171, 152)
        Me._txtProgrammPfad_3.MaxLength = 0
        Me._txtProgrammPfad_3.Name = "_txtProgrammPfad_3"
        Me._txtProgrammPfad_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_3.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_3.TabIndex = 12
        Me._txtProgrammPfad_3.Visible = False
        '
        '_cmdSuchePfad_2
        '
        Me._cmdSuchePfad_2.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_2.Location = New System.Drawing.Point(440, 120)
        Me._cmdSuchePfad_2.Name = "_cmdSuchePfad_2"
        Me._cmdSuchePfad_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_2.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_2.TabIndex = 10
        Me._cmdSuchePfad_2.TabStop = False
        Me._cmdSuchePfad_2.Text = "..."
        Me._cmdSuchePfad_2.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_2.Visible = False
        '
        '_txtProgrammPfad_2
        '
        Me._txtProgrammPfad_2.AcceptsReturn = True
        Me._txtProgrammPfad_2.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_2.Location = New System.Drawing.Point(171, 120)
        Me._txtProgrammPfad_2.MaxLength = 0
        Me._txtProgrammPfad_2.Name = "_txtProgrammPfad_2"
        Me._txtProgrammPfad_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_2.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_2.TabIndex = 9
        Me._txtProgrammPfad_2.Visible = False
        '
        '_cmdSuchePfad_1
        '
        Me._cmdSuchePfad_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_1.Location = New System.Drawing.Point(440, 88)
        Me._cmdSuchePfad_1.Name = "_cmdSuchePfad_1"
        Me._cmdSuchePfad_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_1.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_1.TabIndex = 7
        Me._cmdSuchePfad_1.TabStop = False
        Me._cmdSuchePfad_1.Text = "..."
        Me._cmdSuchePfad_1.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_1.Visible = False
        '
        '_txtProgrammPfad_1
        '
        Me._txtProgrammPfad_1.AcceptsReturn = True
        Me._txtProgrammPfad_1.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_1.Location = New System.Drawing.Point(171, 88)
        Me._txtProgrammPfad_1.MaxLength = 0
        Me._txtProgrammPfad_1.Name = "_txtProgrammPfad_1"
        Me._txtProgrammPfad_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_1.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_1.TabIndex = 6
        Me._txtProgrammPfad_1.Visible = False
        '
        '_cmdSuchePfad_0
        '
        Me._cmdSuchePfad_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_0.Location = New System.Drawing.Point(440, 56)
        Me._cmdSuchePfad_0.Name = "_cmdSuchePfad_0"
        Me._cmdSuchePfad_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_0.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_0.TabIndex = 4
        Me._cmdSuchePfad_0.TabStop = False
        Me._cmdSuchePfad_0.Text = "..."
        Me._cmdSuchePfad_0.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_0.Visible = False
        '
        '_txtProgrammPfad_0
        '
        Me._txtProgrammPfad_0.AcceptsReturn = True
        Me._txtProgrammPfad_0.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_0.Location = New System.Drawing.Point(171, 56)
        Me._txtProgrammPfad_0.MaxLength = 0
        Me._txtProgrammPfad_0.Name = "_txtProgrammPfad_0"
        Me._txtProgrammPfad_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_0.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_0.TabIndex = 3
        Me._txtProgrammPfad_0.Visible = False
        '
        'cmdZurück
        '
        Me.cmdZurück.BackColor = System.Drawing.SystemColors.Control
        Me.cmdZurück.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdZurück.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdZurück.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdZurück.Location = New System.Drawing.Point(368, 574)
        Me.cmdZurück.Name = "cmdZurück"
        Me.cmdZurück.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdZurück.Size = New System.Drawing.Size(81, 25)
        Me.cmdZurück.TabIndex = 1
        Me.cmdZurück.Text = "Zurück"
        Me.cmdZurück.UseVisualStyleBackColor = False
        '
        'cmdStart
        '
        Me.cmdStart.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStart.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStart.Location = New System.Drawing.Point(264, 574)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStart.Size = New System.Drawing.Size(89, 25)
        Me.cmdStart.TabIndex = 0
        Me.cmdStart.Text = "Starten"
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        'lblBezSQL
        '
        Me.lblBezSQL.BackColor = System.Drawing.Color.Transparent
        Me.lblBezSQL.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBezSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBezSQL.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblBezSQL.Location = New System.Drawing.Point(16, 508)
        Me.lblBezSQL.Name = "lblBezSQL"
        Me.lblBezSQL.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBezSQL.Size = New System.Drawing.Size(147, 25)
        Me.lblBezSQL.TabIndex = 49
        Me.lblBezSQL.Text = "SQL-Server Pfad:"
        Me.lblBezSQL.Visible = False
        '
        '_lblBezeichnung_12
        '
        Me._lblBezeichnung_12.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_12.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_12.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_12.Location = New System.Drawing.Point(16, 444)
        Me._lblBezeichnung_12.Name = "_lblBezeichnung_12"
        Me._lblBezeichnung_12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_12.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_12.TabIndex = 42
        Me._lblBezeichnung_12.Text = "Pfad für:"
        Me._lblBezeichnung_12.Visible = False
        '
        '_lblBezeichnung_11
        '
        Me._lblBezeichnung_11.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_11.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_11.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_11.Location = New System.Drawing.Point(16, 412)
        Me._lblBezeichnung_11.Name = "_lblBezeichnung_11"
        Me._lblBezeichnung_11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_11.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_11.TabIndex = 39
        Me._lblBezeichnung_11.Text = "Pfad für:"
        Me._lblBezeichnung_11.Visible = False
        '
        '_lblBezeichnung_10
        '
        Me._lblBezeichnung_10.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_10.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_10.Location = New System.Drawing.Point(16, 380)
        Me._lblBezeichnung_10.Name = "_lblBezeichnung_10"
        Me._lblBezeichnung_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_10.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_10.TabIndex = 36
        Me._lblBezeichnung_10.Text = "Pfad für:"
        Me._lblBezeichnung_10.Visible = False
        '
        '_lblBezeichnung_9
        '
        Me._lblBezeichnung_9.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_9.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_9.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_9.Location = New System.Drawing.Point(16, 348)
        Me._lblBezeichnung_9.Name = "_lblBezeichnung_9"
        Me._lblBezeichnung_9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_9.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_9.TabIndex = 33
        Me._lblBezeichnung_9.Text = "Pfad für:"
        Me._lblBezeichnung_9.Visible = False
        '
        '_lblBezeichnung_8
        '
        Me._lblBezeichnung_8.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_8.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_8.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_8.Location = New System.Drawing.Point(16, 316)
        Me._lblBezeichnung_8.Name = "_lblBezeichnung_8"
        Me._lblBezeichnung_8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_8.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_8.TabIndex = 30
        Me._lblBezeichnung_8.Text = "Pfad für:"
        Me._lblBezeichnung_8.Visible = False
        '
        'lblPfade
        '
        Me.lblPfade.BackColor = System.Drawing.Color.Transparent
        Me.lblPfade.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPfade.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPfade.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblPfade.Location = New System.Drawing.Point(16, 16)
        Me.lblPfade.Name = "lblPfade"
        Me.lblPfade.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPfade.Size = New System.Drawing.Size(465, 37)
        Me.lblPfade.TabIndex = 27
        Me.lblPfade.Text = "Programmpfade für die Installation wählen"
        Me.lblPfade.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '_lblBezeichnung_7
        '
        Me._lblBezeichnung_7.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_7.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_7.Location = New System.Drawing.Point(16, 284)
        Me._lblBezeichnung_7.Name = "_lblBezeichnung_7"
        Me._lblBezeichnung_7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_7.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_7.TabIndex = 23
        Me._lblBezeichnung_7.Text = "Pfad für:"
        Me._lblBezeichnung_7.Visible = False
        '
        '_lblBezeichnung_6
        '
        Me._lblBezeichnung_6.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_6.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_6.Location = New System.Drawing.Point(16, 253)
        Me._lblBezeichnung_6.Name = "_lblBezeichnung_6"
        Me._lblBezeichnung_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_6.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_6.TabIndex = 20
        Me._lblBezeichnung_6.Text = "Pfad für:"
        Me._lblBezeichnung_6.Visible = False
        '
        '_lblBezeichnung_5
        '
        Me._lblBezeichnung_5.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_5.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_5.Location = New System.Drawing.Point(16, 220)
        Me._lblBezeichnung_5.Name = "_lblBezeichnung_5"
        Me._lblBezeichnung_5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_5.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_5.TabIndex = 17
        Me._lblBezeichnung_5.Text = "Pfad für:"
        Me._lblBezeichnung_5.Visible = False
        '
        '_lblBezeichnung_4
        '
        Me._lblBezeichnung_4.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_4.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_4.Location = New System.Drawing.Point(16, 188)
        Me._lblBezeichnung_4.Name = "_lblBezeichnung_4"
        Me._lblBezeichnung_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_4.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_4.TabIndex = 14
        Me._lblBezeichnung_4.Text = "Pfad für:"
        Me._lblBezeichnung_4.Visible = False
        '
        '_lblBezeichnung_3
        '
        Me._lblBezeichnung_3.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_3.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_3.Location = New System.Drawing.Point(16, 156)
        Me._lblBezeichnung_3.Name = "_lblBezeichnung_3"
        Me._lblBezeichnung_3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_3.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_3.TabIndex = 11
        Me._lblBezeichnung_3.Text = "Pfad für:"
        Me._lblBezeichnung_3.Visible = False
        '
        '_lblBezeichnung_2
        '
        Me._lblBezeichnung_2.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_2.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_2.Location = New System.Drawing.Point(16, 124)
        Me._lblBezeichnung_2.Name = "_lblBezeichnung_2"
        Me._lblBezeichnung_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_2.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_2.TabIndex = 8
        Me._lblBezeichnung_2.Text = "Pfad für:"
        Me._lblBezeichnung_2.Visible = False
        '
        '_lblBezeichnung_1
        '
        Me._lblBezeichnung_1.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_1.Location = New System.Drawing.Point(16, 92)
        Me._lblBezeichnung_1.Name = "_lblBezeichnung_1"
        Me._lblBezeichnung_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_1.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_1.TabIndex = 5
        Me._lblBezeichnung_1.Text = "Pfad für:"
        Me._lblBezeichnung_1.Visible = False
        '
        '_lblBezeichnung_0
        '
        Me._lblBezeichnung_0.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_0.Location = New System.Drawing.Point(16, 60)
        Me._lblBezeichnung_0.Name = "_lblBezeichnung_0"
        Me._lblBezeichnung_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_0.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_0.TabIndex = 2
        Me._lblBezeichnung_0.Text = "Pfad für:"
        Me._lblBezeichnung_0.Visible = False
        '
        'imgBackground
        '
        Me.imgBackground.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgBackground.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgBackground.Image = Global.My.Resources.Resources.Calvario_Hintergrundbild
        Me.imgBackground.Location = New System.Drawing.Point(0, 0)
        Me.imgBackground.Name = "imgBackground"
        Me.imgBackground.Size = New System.Drawing.Size(492, 635)
        Me.imgBackground.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgBackground.TabIndex = 50
        Me.imgBackground.TabStop = False
        '
        '_txtProgrammPfad_13
        '
        Me._txtProgrammPfad_13.AcceptsReturn = True
        Me._txtProgrammPfad_13.BackColor = System.Drawing.SystemColors.Window
        Me._txtProgrammPfad_13.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtProgrammPfad_13.ForeColor = System.Drawing.SystemColors.WindowText
        Me._txtProgrammPfad_13.Location = New System.Drawing.Point(171, 472)
        Me._txtProgrammPfad_13.MaxLength = 0
        Me._txtProgrammPfad_13.Name = "_txtProgrammPfad_13"
        Me._txtProgrammPfad_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtProgrammPfad_13.Size = New System.Drawing.Size(265, 20)
        Me._txtProgrammPfad_13.TabIndex = 52
        Me._txtProgrammPfad_13.Visible = False
        '
        '_cmdSuchePfad_13
        '
        Me._cmdSuchePfad_13.BackColor = System.Drawing.SystemColors.Control
        Me._cmdSuchePfad_13.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdSuchePfad_13.ForeColor = System.Drawing.SystemColors.ControlText
        Me._cmdSuchePfad_13.Location = New System.Drawing.Point(440, 472)
        Me._cmdSuchePfad_13.Name = "_cmdSuchePfad_13"
        Me._cmdSuchePfad_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdSuchePfad_13.Size = New System.Drawing.Size(25, 20)
        Me._cmdSuchePfad_13.TabIndex = 51
        Me._cmdSuchePfad_13.TabStop = False
        Me._cmdSuchePfad_13.Text = "..."
        Me._cmdSuchePfad_13.UseVisualStyleBackColor = False
        Me._cmdSuchePfad_13.Visible = False
        '
        '_lblBezeichnung_13
        '
        Me._lblBezeichnung_13.BackColor = System.Drawing.Color.Transparent
        Me._lblBezeichnung_13.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblBezeichnung_13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblBezeichnung_13.ForeColor = System.Drawing.SystemColors.WindowText
        Me._lblBezeichnung_13.Location = New System.Drawing.Point(16, 476)
        Me._lblBezeichnung_13.Name = "_lblBezeichnung_13"
        Me._lblBezeichnung_13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblBezeichnung_13.Size = New System.Drawing.Size(147, 25)
        Me._lblBezeichnung_13.TabIndex = 53
        Me._lblBezeichnung_13.Text = "Pfad für:"
        Me._lblBezeichnung_13.Visible = False
        '
        'frmPfadAuswahl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(492, 635)
        Me.Controls.Add(Me._txtProgrammPfad_13)
        Me.Controls.Add(Me._cmdSuchePfad_13)
        Me.Controls.Add(Me._lblBezeichnung_13)
        Me.Controls.Add(Me.cmdSuchePfadSQL)
        Me.Controls.Add(Me.txtPfadSQL)
        Me.Controls.Add(Me._txtProgrammPfad_12)
        Me.Controls.Add(Me._cmdSuchePfad_12)
        Me.Controls.Add(Me._txtProgrammPfad_11)
        Me.Controls.Add(Me._cmdSuchePfad_11)
        Me.Controls.Add(Me._txtProgrammPfad_10)
        Me.Controls.Add(Me._cmdSuchePfad_10)
        Me.Controls.Add(Me._cmdSuchePfad_9)
        Me.Controls.Add(Me._txtProgrammPfad_9)
        Me.Controls.Add(Me._txtProgrammPfad_8)
        Me.Controls.Add(Me._cmdSuchePfad_8)
        Me.Controls.Add(Me._cmdSuchePfad_7)
        Me.Controls.Add(Me._txtProgrammPfad_7)
        Me.Controls.Add(Me._cmdSuchePfad_6)
        Me.Controls.Add(Me._txtProgrammPfad_6)
        Me.Controls.Add(Me._cmdSuchePfad_5)
        Me.Controls.Add(Me._txtProgrammPfad_5)
        Me.Controls.Add(Me._cmdSuchePfad_4)
        Me.Controls.Add(Me._txtProgrammPfad_4)
        Me.Controls.Add(Me._cmdSuchePfad_3)
        Me.Controls.Add(Me._txtProgrammPfad_3)
        Me.Controls.Add(Me._cmdSuchePfad_2)
        Me.Controls.Add(Me._txtProgrammPfad_2)
        Me.Controls.Add(Me._cmdSuchePfad_1)
        Me.Controls.Add(Me._txtProgrammPfad_1)
        Me.Controls.Add(Me._cmdSuchePfad_0)
        Me.Controls.Add(Me._txtProgrammPfad_0)
        Me.Controls.Add(Me.cmdZurück)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.lblBezSQL)
        Me.Controls.Add(Me._lblBezeichnung_12)
        Me.Controls.Add(Me._lblBezeichnung_11)
        Me.Controls.Add(Me._lblBezeichnung_10)
        Me.Controls.Add(Me._lblBezeichnung_9)
        Me.Controls.Add(Me._lblBezeichnung_8)
        Me.Controls.Add(Me.lblPfade)
        Me.Controls.Add(Me._lblBezeichnung_7)
        Me.Controls.Add(Me._lblBezeichnung_6)
        Me.Controls.Add(Me._lblBezeichnung_5)
        Me.Controls.Add(Me._lblBezeichnung_4)
        Me.Controls.Add(Me._lblBezeichnung_3)
        Me.Controls.Add(Me._lblBezeichnung_2)
        Me.Controls.Add(Me._lblBezeichnung_1)
        Me.Controls.Add(Me._lblBezeichnung_0)
        Me.Controls.Add(Me.imgBackground)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(492, 635)
        Me.Name = "frmPfadAuswahl"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.imgBackground, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
