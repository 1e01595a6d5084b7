Namespace UI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.cmbCompany = New System.Windows.Forms.ComboBox()
        Me.lblDateFrom = New System.Windows.Forms.Label()
        Me.dtDateFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblDateTo = New System.Windows.Forms.Label()
        Me.dtDateTo = New System.Windows.Forms.DateTimePicker()
        Me.lblExportPath = New System.Windows.Forms.Label()
        Me.txtExportPath = New System.Windows.Forms.TextBox()
        Me.btnExportPath = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.lblFirmenName = New System.Windows.Forms.Label()
        Me.txtFirmenName = New System.Windows.Forms.TextBox()
        Me.txtOrt = New System.Windows.Forms.TextBox()
        Me.lblOrt = New System.Windows.Forms.Label()
        Me.lblKommentar = New System.Windows.Forms.Label()
        Me.txtKommentar = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.Location = New System.Drawing.Point(16, 329)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(51, 16)
        Me.lblCompany.TabIndex = 0
        Me.lblCompany.Text = "Firma:"
        Me.lblCompany.Visible = False
        '
        'cmbCompany
        '
        Me.cmbCompany.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCompany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCompany.FormattingEnabled = True
        Me.cmbCompany.Location = New System.Drawing.Point(145, 326)
        Me.cmbCompany.Name = "cmbCompany"
        Me.cmbCompany.Size = New System.Drawing.Size(250, 24)
        Me.cmbCompany.TabIndex = 1
        Me.cmbCompany.Visible = False
        '
        'lblDateFrom
        '
        Me.lblDateFrom.AutoSize = True
        Me.lblDateFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateFrom.Location = New System.Drawing.Point(16, 107)
        Me.lblDateFrom.Name = "lblDateFrom"
        Me.lblDateFrom.Size = New System.Drawing.Size(85, 16)
        Me.lblDateFrom.TabIndex = 2
        Me.lblDateFrom.Text = "Datum von:"
        '
        'dtDateFrom
        '
        Me.dtDateFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtDateFrom.Location = New System.Drawing.Point(146, 101)
        Me.dtDateFrom.Name = "dtDateFrom"
        Me.dtDateFrom.Size = New System.Drawing.Size(250, 22)
        Me.dtDateFrom.TabIndex = 3
        '
        'lblDateTo
        '
        Me.lblDateTo.AutoSize = True
        Me.lblDateTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDateTo.Location = New System.Drawing.Point(16, 145)
        Me.lblDateTo.Name = "lblDateTo"
        Me.lblDateTo.Size = New System.Drawing.Size(81, 16)
        Me.lblDateTo.TabIndex = 4
        Me.lblDateTo.Text = "Datum bis:"
        '
        'dtDateTo
        '
        Me.dtDateTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtDateTo.Location = New System.Drawing.Point(146, 140)
        Me.dtDateTo.Name = "dtDateTo"
        Me.dtDateTo.Size = New System.Drawing.Size(250, 22)
        Me.dtDateTo.TabIndex = 5
        '
        'lblExportPath
        '
        Me.lblExportPath.AutoSize = True
        Me.lblExportPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExportPath.Location = New System.Drawing.Point(16, 181)
        Me.lblExportPath.Name = "lblExportPath"
        Me.lblExportPath.Size = New System.Drawing.Size(93, 16)
        Me.lblExportPath.TabIndex = 6
        Me.lblExportPath.Text = "Export-Pfad:"
        '
        'txtExportPath
        '
        Me.txtExportPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExportPath.Location = New System.Drawing.Point(146, 178)
        Me.txtExportPath.Name = "txtExportPath"
        Me.txtExportPath.Size = New System.Drawing.Size(250, 22)
        Me.txtExportPath.TabIndex = 7
        '
        'btnExportPath
        '
        Me.btnExportPath.Location = New System.Drawing.Point(402, 178)
        Me.btnExportPath.Name = "btnExportPath"
        Me.btnExportPath.Size = New System.Drawing.Size(25, 23)
        Me.btnExportPath.TabIndex = 8
        Me.btnExportPath.Text = "..."
        Me.btnExportPath.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.btnExport)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 356)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(447, 70)
        Me.Panel1.TabIndex = 9
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(307, 20)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(125, 30)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Schließen"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        Me.btnExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(24, 20)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(125, 30)
        Me.btnExport.TabIndex = 0
        Me.btnExport.Text = "Exportieren"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'lblFirmenName
        '
        Me.lblFirmenName.AutoSize = True
        Me.lblFirmenName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFirmenName.Location = New System.Drawing.Point(16, 26)
        Me.lblFirmenName.Name = "lblFirmenName"
        Me.lblFirmenName.Size = New System.Drawing.Size(97, 16)
        Me.lblFirmenName.TabIndex = 10
        Me.lblFirmenName.Text = "Firmenname:"
        '
        'txtFirmenName
        '
        Me.txtFirmenName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFirmenName.Location = New System.Drawing.Point(146, 23)
        Me.txtFirmenName.Name = "txtFirmenName"
        Me.txtFirmenName.Size = New System.Drawing.Size(250, 22)
        Me.txtFirmenName.TabIndex = 11
        '
        'txtOrt
        '
        Me.txtOrt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOrt.Location = New System.Drawing.Point(145, 62)
        Me.txtOrt.Name = "txtOrt"
        Me.txtOrt.Size = New System.Drawing.Size(250, 22)
        Me.txtOrt.TabIndex = 12
        '
        'lblOrt
        '
        Me.lblOrt.AutoSize = True
        Me.lblOrt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrt.Location = New System.Drawing.Point(16, 65)
        Me.lblOrt.Name = "lblOrt"
        Me.lblOrt.Size = New System.Drawing.Size(32, 16)
        Me.lblOrt.TabIndex = 13
        Me.lblOrt.Text = "Ort:"
        '
        'lblKommentar
        '
        Me.lblKommentar.AutoSize = True
        Me.lblKommentar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKommentar.Location = New System.Drawing.Point(16, 213)
        Me.lblKommentar.Name = "lblKommentar"
        Me.lblKommentar.Size = New System.Drawing.Size(89, 16)
        Me.lblKommentar.TabIndex = 14
        Me.lblKommentar.Text = "Kommentar:"
        '
        'txtKommentar
        '
        Me.txtKommentar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKommentar.Location = New System.Drawing.Point(19, 232)
        Me.txtKommentar.Multiline = True
        Me.txtKommentar.Name = "txtKommentar"
        Me.txtKommentar.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtKommentar.Size = New System.Drawing.Size(408, 75)
        Me.txtKommentar.TabIndex = 15
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(447, 426)
        Me.Controls.Add(Me.txtKommentar)
        Me.Controls.Add(Me.lblKommentar)
        Me.Controls.Add(Me.lblOrt)
        Me.Controls.Add(Me.txtOrt)
        Me.Controls.Add(Me.txtFirmenName)
        Me.Controls.Add(Me.lblFirmenName)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnExportPath)
        Me.Controls.Add(Me.txtExportPath)
        Me.Controls.Add(Me.lblExportPath)
        Me.Controls.Add(Me.dtDateTo)
        Me.Controls.Add(Me.lblDateTo)
        Me.Controls.Add(Me.dtDateFrom)
        Me.Controls.Add(Me.lblDateFrom)
        Me.Controls.Add(Me.cmbCompany)
        Me.Controls.Add(Me.lblCompany)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmMain"
        Me.Text = "GoBD"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents cmbCompany As System.Windows.Forms.ComboBox
    Friend WithEvents lblDateFrom As System.Windows.Forms.Label
    Friend WithEvents dtDateFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDateTo As System.Windows.Forms.Label
    Friend WithEvents dtDateTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblExportPath As System.Windows.Forms.Label
    Friend WithEvents txtExportPath As System.Windows.Forms.TextBox
    Friend WithEvents btnExportPath As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents lblFirmenName As System.Windows.Forms.Label
    Friend WithEvents txtFirmenName As System.Windows.Forms.TextBox
    Friend WithEvents txtOrt As System.Windows.Forms.TextBox
    Friend WithEvents lblOrt As System.Windows.Forms.Label
    Friend WithEvents lblKommentar As System.Windows.Forms.Label
    Friend WithEvents txtKommentar As System.Windows.Forms.TextBox

End Class
End Namespace
