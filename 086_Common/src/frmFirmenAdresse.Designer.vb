<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmFirmenAdresse
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFirmenAdresse))
        Me.errProv = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtEMail = New System.Windows.Forms.TextBox()
        Me.txtOrt = New System.Windows.Forms.TextBox()
        Me.txtPLZ = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.txtStrasse = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdPruefen = New System.Windows.Forms.Button()
        Me.cmdFertig = New System.Windows.Forms.Button()
        Me.lblHinweis = New System.Windows.Forms.Label()
        Me.lblName1 = New System.Windows.Forms.Label()
        Me.lblStrasse = New System.Windows.Forms.Label()
        Me.lblMail = New System.Windows.Forms.Label()
        Me.lblPLZ = New System.Windows.Forms.Label()
        Me.lblOrt = New System.Windows.Forms.Label()
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'errProv
        '
        Me.errProv.BlinkRate = 0
        Me.errProv.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.errProv.ContainerControl = Me
        Me.errProv.SetError(Me.txtEMail, "Bitte geben Sie Ihre Mailadresse ein")
        '
        'txtEMail
        '
        Me.txtEMail.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMail.Location = New System.Drawing.Point(179, 220)
        Me.txtEMail.MaxLength = 150
        Me.txtEMail.Name = "txtEMail"
        Me.txtEMail.Size = New System.Drawing.Size(280, 23)
        Me.txtEMail.TabIndex = 10
        '
        'txtOrt
        '
        Me.errProv.SetError(Me.txtOrt, "Bitte geben Sie den Ort ein")
        Me.txtOrt.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOrt.Location = New System.Drawing.Point(179, 191)
        Me.txtOrt.MaxLength = 50
        Me.txtOrt.Name = "txtOrt"
        Me.txtOrt.Size = New System.Drawing.Size(280, 23)
        Me.txtOrt.TabIndex = 5
        '
        'txtPLZ
        '
        Me.errProv.SetError(Me.txtPLZ, "Bitte geben Sie die Postleitzahl ein")
        Me.txtPLZ.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPLZ.Location = New System.Drawing.Point(179, 162)
        Me.txtPLZ.MaxLength = 5
        Me.txtPLZ.Name = "txtPLZ"
        Me.txtPLZ.Size = New System.Drawing.Size(280, 23)
        Me.txtPLZ.TabIndex = 4
        '
        'txtName
        '
        Me.errProv.SetError(Me.txtName, "Bitte geben Sie einen Namen ein")
        Me.txtName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtName.Location = New System.Drawing.Point(179, 104)
        Me.txtName.MaxLength = 50
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(280, 23)
        Me.txtName.TabIndex = 1
        '
        'txtStrasse
        '
        Me.errProv.SetError(Me.txtStrasse, "Bitte geben Sie die Straße ein")
        Me.txtStrasse.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStrasse.Location = New System.Drawing.Point(179, 133)
        Me.txtStrasse.MaxLength = 50
        Me.txtStrasse.Name = "txtStrasse"
        Me.txtStrasse.Size = New System.Drawing.Size(280, 23)
        Me.txtStrasse.TabIndex = 3
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 2, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.lblHinweis, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblName1, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtEMail, 2, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lblStrasse, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtOrt, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lblMail, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPLZ, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPLZ, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lblOrt, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtName, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtStrasse, 2, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(650, 418)
        Me.TableLayoutPanel1.TabIndex = 14
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdPruefen)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdFertig)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(178, 248)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(167, 31)
        Me.FlowLayoutPanel1.TabIndex = 14
        '
        'cmdPruefen
        '
        Me.cmdPruefen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPruefen.AutoSize = True
        Me.cmdPruefen.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdPruefen.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPruefen.Location = New System.Drawing.Point(3, 3)
        Me.cmdPruefen.Name = "cmdPruefen"
        Me.cmdPruefen.Size = New System.Drawing.Size(104, 25)
        Me.cmdPruefen.TabIndex = 12
        Me.cmdPruefen.Text = "Eingaben prüfen"
        Me.cmdPruefen.UseVisualStyleBackColor = True
        '
        'cmdFertig
        '
        Me.cmdFertig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFertig.AutoSize = True
        Me.cmdFertig.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdFertig.Enabled = False
        Me.cmdFertig.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFertig.Location = New System.Drawing.Point(113, 3)
        Me.cmdFertig.Name = "cmdFertig"
        Me.cmdFertig.Size = New System.Drawing.Size(51, 25)
        Me.cmdFertig.TabIndex = 2
        Me.cmdFertig.Text = "Weiter"
        Me.cmdFertig.UseVisualStyleBackColor = True
        '
        'lblHinweis
        '
        Me.lblHinweis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHinweis.AutoSize = True
        Me.lblHinweis.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHinweis.ForeColor = System.Drawing.Color.Red
        Me.lblHinweis.Location = New System.Drawing.Point(179, 80)
        Me.lblHinweis.Name = "lblHinweis"
        Me.lblHinweis.Size = New System.Drawing.Size(468, 21)
        Me.lblHinweis.TabIndex = 11
        Me.lblHinweis.Text = "Bitte geben Sie Ihre Firmenadresse ein:"
        '
        'lblName1
        '
        Me.lblName1.AutoSize = True
        Me.lblName1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblName1.Location = New System.Drawing.Point(83, 101)
        Me.lblName1.Name = "lblName1"
        Me.lblName1.Size = New System.Drawing.Size(47, 15)
        Me.lblName1.TabIndex = 0
        Me.lblName1.Text = "Name*:"
        Me.lblName1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblStrasse
        '
        Me.lblStrasse.AutoSize = True
        Me.lblStrasse.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStrasse.Location = New System.Drawing.Point(83, 130)
        Me.lblStrasse.Name = "lblStrasse"
        Me.lblStrasse.Size = New System.Drawing.Size(48, 15)
        Me.lblStrasse.TabIndex = 6
        Me.lblStrasse.Text = "Straße*:"
        Me.lblStrasse.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMail
        '
        Me.lblMail.AutoSize = True
        Me.lblMail.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMail.Location = New System.Drawing.Point(83, 217)
        Me.lblMail.Name = "lblMail"
        Me.lblMail.Size = New System.Drawing.Size(90, 15)
        Me.lblMail.TabIndex = 9
        Me.lblMail.Text = "EMail-Adresse*:"
        Me.lblMail.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPLZ
        '
        Me.lblPLZ.AutoSize = True
        Me.lblPLZ.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPLZ.Location = New System.Drawing.Point(83, 159)
        Me.lblPLZ.Name = "lblPLZ"
        Me.lblPLZ.Size = New System.Drawing.Size(75, 15)
        Me.lblPLZ.TabIndex = 7
        Me.lblPLZ.Text = "Postleitzahl*:"
        Me.lblPLZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOrt
        '
        Me.lblOrt.AutoSize = True
        Me.lblOrt.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrt.Location = New System.Drawing.Point(83, 188)
        Me.lblOrt.Name = "lblOrt"
        Me.lblOrt.Size = New System.Drawing.Size(32, 15)
        Me.lblOrt.TabIndex = 8
        Me.lblOrt.Text = "Ort*:"
        Me.lblOrt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmFirmenAdresse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = Global.My.Resources.Resources.Codex_Hintergrundbild
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(650, 418)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(666, 457)
        Me.Name = "frmFirmenAdresse"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Firmen Adresse"
        CType(Me.errProv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents errProv As ErrorProvider
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents cmdPruefen As Button
    Friend WithEvents cmdFertig As Button
    Friend WithEvents lblHinweis As Label
    Friend WithEvents lblName1 As Label
    Friend WithEvents txtEMail As TextBox
    Friend WithEvents lblStrasse As Label
    Friend WithEvents txtOrt As TextBox
    Friend WithEvents lblMail As Label
    Friend WithEvents txtPLZ As TextBox
    Friend WithEvents lblPLZ As Label
    Friend WithEvents lblOrt As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents txtStrasse As TextBox
End Class
