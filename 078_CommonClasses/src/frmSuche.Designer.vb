<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSuche
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSuche))
        Me.panStandard = New System.Windows.Forms.Panel()
        Me.grpUmkreis = New System.Windows.Forms.GroupBox()
        Me.btnUmkreis = New System.Windows.Forms.Button()
        Me.txtUmkreisKM = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtUmkreisPLZ = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtUmkreisStrasse = New System.Windows.Forms.TextBox()
        Me.btnStandard = New System.Windows.Forms.Button()
        Me.btnExpand = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTelNr = New System.Windows.Forms.TextBox()
        Me.btnRufnummer = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblPLZ = New System.Windows.Forms.Label()
        Me.txtPLZ = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtOrt = New System.Windows.Forms.TextBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.panErweitert = New System.Windows.Forms.Panel()
        Me.btnErweitertSearch = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtStrasse = New System.Windows.Forms.TextBox()
        Me.cmbPLZ = New System.Windows.Forms.ComboBox()
        Me.txtPLZ2 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtVorname = New System.Windows.Forms.TextBox()
        Me.cmbNummer = New System.Windows.Forms.ComboBox()
        Me.txtNummer = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtBeruf = New System.Windows.Forms.TextBox()
        Me.panStandard2 = New System.Windows.Forms.Panel()
        Me.lblFehler = New System.Windows.Forms.Label()
        Me.grdAdressen = New System.Windows.Forms.DataGridView()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ClsAnschlussBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
        Me.panStandard.SuspendLayout()
        Me.grpUmkreis.SuspendLayout()
        Me.panErweitert.SuspendLayout()
        Me.panStandard2.SuspendLayout()
        CType(Me.grdAdressen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClsAnschlussBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panStandard
        '
        Me.panStandard.Controls.Add(Me.grpUmkreis)
        Me.panStandard.Controls.Add(Me.btnStandard)
        Me.panStandard.Controls.Add(Me.btnExpand)
        Me.panStandard.Controls.Add(Me.Label4)
        Me.panStandard.Controls.Add(Me.txtTelNr)
        Me.panStandard.Controls.Add(Me.btnRufnummer)
        Me.panStandard.Controls.Add(Me.lblInfo)
        Me.panStandard.Controls.Add(Me.lblPLZ)
        Me.panStandard.Controls.Add(Me.txtPLZ)
        Me.panStandard.Controls.Add(Me.Label2)
        Me.panStandard.Controls.Add(Me.Label1)
        Me.panStandard.Controls.Add(Me.txtName)
        Me.panStandard.Controls.Add(Me.txtOrt)
        Me.panStandard.Controls.Add(Me.btnSearch)
        Me.panStandard.Dock = System.Windows.Forms.DockStyle.Top
        Me.panStandard.Location = New System.Drawing.Point(0, 0)
        Me.panStandard.Name = "panStandard"
        Me.panStandard.Size = New System.Drawing.Size(584, 201)
        Me.panStandard.TabIndex = 2
        '
        'grpUmkreis
        '
        Me.grpUmkreis.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpUmkreis.Controls.Add(Me.btnUmkreis)
        Me.grpUmkreis.Controls.Add(Me.txtUmkreisKM)
        Me.grpUmkreis.Controls.Add(Me.Label5)
        Me.grpUmkreis.Controls.Add(Me.Label8)
        Me.grpUmkreis.Controls.Add(Me.txtUmkreisPLZ)
        Me.grpUmkreis.Controls.Add(Me.Label6)
        Me.grpUmkreis.Controls.Add(Me.Label7)
        Me.grpUmkreis.Controls.Add(Me.txtUmkreisStrasse)
        Me.grpUmkreis.Location = New System.Drawing.Point(293, 80)
        Me.grpUmkreis.Name = "grpUmkreis"
        Me.grpUmkreis.Size = New System.Drawing.Size(279, 107)
        Me.grpUmkreis.TabIndex = 56
        Me.grpUmkreis.TabStop = False
        Me.grpUmkreis.Text = "Suche im Umkreis"
        '
        'btnUmkreis
        '
        Me.btnUmkreis.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUmkreis.Location = New System.Drawing.Point(187, 75)
        Me.btnUmkreis.Name = "btnUmkreis"
        Me.btnUmkreis.Size = New System.Drawing.Size(86, 23)
        Me.btnUmkreis.TabIndex = 52
        Me.btnUmkreis.Text = "Umkreissuche"
        Me.btnUmkreis.UseVisualStyleBackColor = True
        '
        'txtUmkreisKM
        '
        Me.txtUmkreisKM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUmkreisKM.Location = New System.Drawing.Point(57, 20)
        Me.txtUmkreisKM.Name = "txtUmkreisKM"
        Me.txtUmkreisKM.Size = New System.Drawing.Size(44, 20)
        Me.txtUmkreisKM.TabIndex = 49
        Me.txtUmkreisKM.Text = "10"
        Me.txtUmkreisKM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 13)
        Me.Label5.TabIndex = 55
        Me.Label5.Text = "Standort-PLZ:"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(111, 23)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(21, 13)
        Me.Label8.TabIndex = 56
        Me.Label8.Text = "km"
        '
        'txtUmkreisPLZ
        '
        Me.txtUmkreisPLZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUmkreisPLZ.Location = New System.Drawing.Point(100, 77)
        Me.txtUmkreisPLZ.Name = "txtUmkreisPLZ"
        Me.txtUmkreisPLZ.Size = New System.Drawing.Size(75, 20)
        Me.txtUmkreisPLZ.TabIndex = 51
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 13)
        Me.Label6.TabIndex = 54
        Me.Label6.Text = "Standort-Strasse:"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 23)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(45, 13)
        Me.Label7.TabIndex = 53
        Me.Label7.Text = "Umkreis"
        '
        'txtUmkreisStrasse
        '
        Me.txtUmkreisStrasse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUmkreisStrasse.Location = New System.Drawing.Point(100, 49)
        Me.txtUmkreisStrasse.Name = "txtUmkreisStrasse"
        Me.txtUmkreisStrasse.Size = New System.Drawing.Size(173, 20)
        Me.txtUmkreisStrasse.TabIndex = 50
        '
        'btnStandard
        '
        Me.btnStandard.Location = New System.Drawing.Point(73, 144)
        Me.btnStandard.Name = "btnStandard"
        Me.btnStandard.Size = New System.Drawing.Size(199, 23)
        Me.btnStandard.TabIndex = 51
        Me.btnStandard.Text = "<< Standard-Suche"
        Me.btnStandard.UseVisualStyleBackColor = True
        Me.btnStandard.Visible = False
        '
        'btnExpand
        '
        Me.btnExpand.Location = New System.Drawing.Point(73, 170)
        Me.btnExpand.Name = "btnExpand"
        Me.btnExpand.Size = New System.Drawing.Size(199, 23)
        Me.btnExpand.TabIndex = 49
        Me.btnExpand.Text = "Erweiterte Suche >>"
        Me.btnExpand.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 42
        Me.Label4.Text = "Nummer:"
        '
        'txtTelNr
        '
        Me.txtTelNr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTelNr.Location = New System.Drawing.Point(73, 18)
        Me.txtTelNr.Name = "txtTelNr"
        Me.txtTelNr.Size = New System.Drawing.Size(199, 20)
        Me.txtTelNr.TabIndex = 25
        '
        'btnRufnummer
        '
        Me.btnRufnummer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRufnummer.Location = New System.Drawing.Point(171, 44)
        Me.btnRufnummer.Name = "btnRufnummer"
        Me.btnRufnummer.Size = New System.Drawing.Size(101, 23)
        Me.btnRufnummer.TabIndex = 26
        Me.btnRufnummer.Text = "Rückwärtssuche"
        Me.btnRufnummer.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(291, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(280, 68)
        Me.lblInfo.TabIndex = 38
        '
        'lblPLZ
        '
        Me.lblPLZ.AutoSize = True
        Me.lblPLZ.Location = New System.Drawing.Point(13, 147)
        Me.lblPLZ.Name = "lblPLZ"
        Me.lblPLZ.Size = New System.Drawing.Size(54, 13)
        Me.lblPLZ.TabIndex = 36
        Me.lblPLZ.Text = "oder PLZ:"
        '
        'txtPLZ
        '
        Me.txtPLZ.Location = New System.Drawing.Point(73, 144)
        Me.txtPLZ.Name = "txtPLZ"
        Me.txtPLZ.Size = New System.Drawing.Size(75, 20)
        Me.txtPLZ.TabIndex = 29
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 118)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 13)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Ort:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(73, 86)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(199, 20)
        Me.txtName.TabIndex = 27
        '
        'txtOrt
        '
        Me.txtOrt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOrt.Location = New System.Drawing.Point(73, 115)
        Me.txtOrt.Name = "txtOrt"
        Me.txtOrt.Size = New System.Drawing.Size(199, 20)
        Me.txtOrt.TabIndex = 28
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Location = New System.Drawing.Point(171, 144)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(101, 23)
        Me.btnSearch.TabIndex = 32
        Me.btnSearch.Text = "Namen suchen"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'panErweitert
        '
        Me.panErweitert.Controls.Add(Me.btnErweitertSearch)
        Me.panErweitert.Controls.Add(Me.Label11)
        Me.panErweitert.Controls.Add(Me.txtStrasse)
        Me.panErweitert.Controls.Add(Me.cmbPLZ)
        Me.panErweitert.Controls.Add(Me.txtPLZ2)
        Me.panErweitert.Controls.Add(Me.Label10)
        Me.panErweitert.Controls.Add(Me.txtVorname)
        Me.panErweitert.Controls.Add(Me.cmbNummer)
        Me.panErweitert.Controls.Add(Me.txtNummer)
        Me.panErweitert.Controls.Add(Me.Label9)
        Me.panErweitert.Controls.Add(Me.txtBeruf)
        Me.panErweitert.Dock = System.Windows.Forms.DockStyle.Top
        Me.panErweitert.Location = New System.Drawing.Point(0, 201)
        Me.panErweitert.Name = "panErweitert"
        Me.panErweitert.Size = New System.Drawing.Size(584, 102)
        Me.panErweitert.TabIndex = 52
        Me.panErweitert.Visible = False
        '
        'btnErweitertSearch
        '
        Me.btnErweitertSearch.Location = New System.Drawing.Point(455, 23)
        Me.btnErweitertSearch.Name = "btnErweitertSearch"
        Me.btnErweitertSearch.Size = New System.Drawing.Size(115, 23)
        Me.btnErweitertSearch.TabIndex = 51
        Me.btnErweitertSearch.Text = "Suchen"
        Me.btnErweitertSearch.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(301, 10)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(45, 13)
        Me.Label11.TabIndex = 41
        Me.Label11.Text = "Strasse:"
        '
        'txtStrasse
        '
        Me.txtStrasse.Location = New System.Drawing.Point(304, 26)
        Me.txtStrasse.Name = "txtStrasse"
        Me.txtStrasse.Size = New System.Drawing.Size(134, 20)
        Me.txtStrasse.TabIndex = 40
        '
        'cmbPLZ
        '
        Me.cmbPLZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPLZ.FormattingEnabled = True
        Me.cmbPLZ.Items.AddRange(New Object() {"PLZ", "Bundesland", "Reg-Bezirk", "Landkreis", "Kfz Kennzeichen", "ACNielsen Gebiet"})
        Me.cmbPLZ.Location = New System.Drawing.Point(155, 54)
        Me.cmbPLZ.Name = "cmbPLZ"
        Me.cmbPLZ.Size = New System.Drawing.Size(133, 21)
        Me.cmbPLZ.TabIndex = 39
        '
        'txtPLZ2
        '
        Me.txtPLZ2.Location = New System.Drawing.Point(155, 77)
        Me.txtPLZ2.Name = "txtPLZ2"
        Me.txtPLZ2.Size = New System.Drawing.Size(134, 20)
        Me.txtPLZ2.TabIndex = 38
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(152, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 13)
        Me.Label10.TabIndex = 37
        Me.Label10.Text = "Vorname:"
        '
        'txtVorname
        '
        Me.txtVorname.Location = New System.Drawing.Point(155, 25)
        Me.txtVorname.Name = "txtVorname"
        Me.txtVorname.Size = New System.Drawing.Size(134, 20)
        Me.txtVorname.TabIndex = 36
        '
        'cmbNummer
        '
        Me.cmbNummer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNummer.FormattingEnabled = True
        Me.cmbNummer.Items.AddRange(New Object() {"Vorwahl:", "Fax-Vorwahl:", "Mobilfunk:", "Service-Nr:", "Rufnummer:"})
        Me.cmbNummer.Location = New System.Drawing.Point(9, 55)
        Me.cmbNummer.Name = "cmbNummer"
        Me.cmbNummer.Size = New System.Drawing.Size(133, 21)
        Me.cmbNummer.TabIndex = 35
        '
        'txtNummer
        '
        Me.txtNummer.Location = New System.Drawing.Point(9, 78)
        Me.txtNummer.Name = "txtNummer"
        Me.txtNummer.Size = New System.Drawing.Size(134, 20)
        Me.txtNummer.TabIndex = 33
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 10)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "Beruf:"
        '
        'txtBeruf
        '
        Me.txtBeruf.Location = New System.Drawing.Point(9, 26)
        Me.txtBeruf.Name = "txtBeruf"
        Me.txtBeruf.Size = New System.Drawing.Size(134, 20)
        Me.txtBeruf.TabIndex = 31
        '
        'panStandard2
        '
        Me.panStandard2.Controls.Add(Me.lblFehler)
        Me.panStandard2.Controls.Add(Me.grdAdressen)
        Me.panStandard2.Controls.Add(Me.btnClear)
        Me.panStandard2.Controls.Add(Me.btnCancel)
        Me.panStandard2.Controls.Add(Me.btnOK)
        Me.panStandard2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panStandard2.Location = New System.Drawing.Point(0, 303)
        Me.panStandard2.Name = "panStandard2"
        Me.panStandard2.Size = New System.Drawing.Size(584, 146)
        Me.panStandard2.TabIndex = 53
        '
        'lblFehler
        '
        Me.lblFehler.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFehler.Location = New System.Drawing.Point(120, 102)
        Me.lblFehler.Name = "lblFehler"
        Me.lblFehler.Size = New System.Drawing.Size(257, 35)
        Me.lblFehler.TabIndex = 44
        Me.lblFehler.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grdAdressen
        '
        Me.grdAdressen.AllowUserToAddRows = False
        Me.grdAdressen.AllowUserToDeleteRows = False
        Me.grdAdressen.AllowUserToResizeColumns = False
        Me.grdAdressen.AllowUserToResizeRows = False
        Me.grdAdressen.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdAdressen.AutoGenerateColumns = False
        Me.grdAdressen.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdAdressen.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.grdAdressen.BackgroundColor = System.Drawing.SystemColors.Control
        Me.grdAdressen.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Sunken
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdAdressen.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdAdressen.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdAdressen.ColumnHeadersVisible = False
        Me.grdAdressen.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4})
        Me.grdAdressen.DataSource = Me.ClsAnschlussBindingSource
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdAdressen.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdAdressen.Location = New System.Drawing.Point(13, 7)
        Me.grdAdressen.MultiSelect = False
        Me.grdAdressen.Name = "grdAdressen"
        Me.grdAdressen.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdAdressen.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdAdressen.RowHeadersVisible = False
        Me.grdAdressen.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdAdressen.ShowCellToolTips = False
        Me.grdAdressen.ShowEditingIcon = False
        Me.grdAdressen.Size = New System.Drawing.Size(558, 92)
        Me.grdAdressen.TabIndex = 43
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(13, 114)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(101, 23)
        Me.btnClear.TabIndex = 39
        Me.btnClear.Text = "Felder leeren"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(480, 114)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(91, 23)
        Me.btnCancel.TabIndex = 41
        Me.btnCancel.Text = "Schließen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(383, 114)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(91, 23)
        Me.btnOK.TabIndex = 40
        Me.btnOK.Text = "Übernehmen"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "NameKomplett"
        Me.DataGridViewTextBoxColumn1.HeaderText = "NameKomplett"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "StrasseHausnummer"
        Me.DataGridViewTextBoxColumn2.HeaderText = "StrasseHausnummer"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "PLZOrt"
        Me.DataGridViewTextBoxColumn3.HeaderText = "PLZOrt"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "TelnummernKomplett"
        Me.DataGridViewTextBoxColumn4.HeaderText = "RufnummerKomplett"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        '
        'ClsAnschlussBindingSource
        '
        Me.ClsAnschlussBindingSource.DataSource = GetType(clsAnschluss)
        '
        'TimerStart
        '
        Me.TimerStart.Interval = 10
        '
        'frmSuche
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 449)
        Me.Controls.Add(Me.panStandard2)
        Me.Controls.Add(Me.panErweitert)
        Me.Controls.Add(Me.panStandard)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(600, 485)
        Me.Name = "frmSuche"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Adresse in Telefonbuch suchen"
        Me.panStandard.ResumeLayout(False)
        Me.panStandard.PerformLayout()
        Me.grpUmkreis.ResumeLayout(False)
        Me.grpUmkreis.PerformLayout()
        Me.panErweitert.ResumeLayout(False)
        Me.panErweitert.PerformLayout()
        Me.panStandard2.ResumeLayout(False)
        CType(Me.grdAdressen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClsAnschlussBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ClsAnschlussBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents panStandard As System.Windows.Forms.Panel
    Friend WithEvents btnExpand As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTelNr As System.Windows.Forms.TextBox
    Friend WithEvents btnRufnummer As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblPLZ As System.Windows.Forms.Label
    Friend WithEvents txtPLZ As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtOrt As System.Windows.Forms.TextBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents panErweitert As System.Windows.Forms.Panel
    Friend WithEvents btnErweitertSearch As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtStrasse As System.Windows.Forms.TextBox
    Friend WithEvents cmbPLZ As System.Windows.Forms.ComboBox
    Friend WithEvents txtPLZ2 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtVorname As System.Windows.Forms.TextBox
    Friend WithEvents cmbNummer As System.Windows.Forms.ComboBox
    Friend WithEvents txtNummer As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtBeruf As System.Windows.Forms.TextBox
    Friend WithEvents panStandard2 As System.Windows.Forms.Panel
    Friend WithEvents lblFehler As System.Windows.Forms.Label
    Friend WithEvents grdAdressen As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnStandard As System.Windows.Forms.Button
    Friend WithEvents grpUmkreis As System.Windows.Forms.GroupBox
    Friend WithEvents btnUmkreis As System.Windows.Forms.Button
    Friend WithEvents txtUmkreisKM As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtUmkreisPLZ As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtUmkreisStrasse As System.Windows.Forms.TextBox
    Friend WithEvents TimerStart As System.Windows.Forms.Timer
End Class
