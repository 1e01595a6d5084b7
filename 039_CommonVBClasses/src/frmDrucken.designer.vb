<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDrucken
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDrucken))
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btndesign = New System.Windows.Forms.Button()
        Me.cmbWasDrucken = New System.Windows.Forms.ComboBox()
        Me.cmbListe = New System.Windows.Forms.ComboBox()
        Me.LL = New evrilix.Reporting.ListLabel(Me.components)
        Me.LLPreviewControl = New evrilix.Reporting.ListLabelPreviewControl(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbSortierung = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(1049, 10)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(98, 22)
        Me.btnPrint.TabIndex = 0
        Me.btnPrint.Text = "Druck"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btndesign
        '
        Me.btndesign.Location = New System.Drawing.Point(1153, 9)
        Me.btndesign.Name = "btndesign"
        Me.btndesign.Size = New System.Drawing.Size(87, 22)
        Me.btndesign.TabIndex = 1
        Me.btndesign.Text = "Design"
        Me.btndesign.UseVisualStyleBackColor = True
        '
        'cmbWasDrucken
        '
        Me.cmbWasDrucken.FormattingEnabled = True
        Me.cmbWasDrucken.Location = New System.Drawing.Point(80, 10)
        Me.cmbWasDrucken.Name = "cmbWasDrucken"
        Me.cmbWasDrucken.Size = New System.Drawing.Size(298, 21)
        Me.cmbWasDrucken.TabIndex = 2
        '
        'cmbListe
        '
        Me.cmbListe.FormattingEnabled = True
        Me.cmbListe.Location = New System.Drawing.Point(451, 11)
        Me.cmbListe.Name = "cmbListe"
        Me.cmbListe.Size = New System.Drawing.Size(270, 21)
        Me.cmbListe.TabIndex = 3
        '
        'LL
        '
        Me.LL.AutoPrinterSettingsStream = Nothing
        Me.LL.AutoProjectStream = Nothing
        Me.LL.DataBindingMode = evrilix.Reporting.DataBindingMode.DataTable
        Me.LL.DrilldownAvailable = True
        Me.LL.EMFResolution = 100
        Me.LL.FileRepository = Nothing
        Me.LL.GenericMaximumRecordCount = -1
        Me.LL.LicensingInfo = "<LICENSING_INFO>"
        Me.LL.LockNextChar = ChrW(8288)
        Me.LL.MaxRTFVersion = 65280
        Me.LL.PhantomSpace = ChrW(8203)
        Me.LL.PreviewControl = Nothing
        Me.LL.Unit = evrilix.Reporting.LlUnits.Milimeter
        Me.LL.UseHardwareCopiesForLabels = False
        Me.LL.UseTableSchemaForDesignMode = False
        '
        'LLPreviewControl
        '
        Me.LLPreviewControl.AllowRbuttonUsage = True
        Me.LLPreviewControl.BackColor = System.Drawing.SystemColors.Control
        Me.LLPreviewControl.CurrentPage = 0
        Me.LLPreviewControl.ForceReadOnly = False
        Me.LLPreviewControl.Location = New System.Drawing.Point(12, 39)
        Me.LLPreviewControl.Name = "LLPreviewControl"
        Me.LLPreviewControl.Size = New System.Drawing.Size(1580, 945)
        Me.LLPreviewControl.SlideshowMode = False
        Me.LLPreviewControl.TabIndex = 4
        Me.LLPreviewControl.Text = "ListLabelPreviewControl1"
        Me.LLPreviewControl.ToolbarButtons.Exit = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.GotoFirst = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.GotoLast = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.GotoNext = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.GotoPrev = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.MouseModeMove = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.MouseModeZoom = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.NextFile = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.PageRange = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.PreviousFile = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.PrintAllPages = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.PrintCurrentPage = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.PrintToFax = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SaveAs = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SearchNext = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SearchOptions = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SearchStart = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SearchText = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SendTo = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.SlideshowMode = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.ZoomCombo = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.ZoomReset = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.ZoomRevert = evrilix.Reporting.LlButtonState.Enabled
        Me.LLPreviewControl.ToolbarButtons.ZoomTimes2 = evrilix.Reporting.LlButtonState.Enabled
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Druckgruppe:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(401, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Liste:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(744, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Sortierung:"
        '
        'cmbSortierung
        '
        Me.cmbSortierung.FormattingEnabled = True
        Me.cmbSortierung.Location = New System.Drawing.Point(805, 12)
        Me.cmbSortierung.Name = "cmbSortierung"
        Me.cmbSortierung.Size = New System.Drawing.Size(189, 21)
        Me.cmbSortierung.TabIndex = 8
        '
        'frmDrucken
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1352, 730)
        Me.Controls.Add(Me.cmbSortierung)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LLPreviewControl)
        Me.Controls.Add(Me.cmbListe)
        Me.Controls.Add(Me.cmbWasDrucken)
        Me.Controls.Add(Me.btndesign)
        Me.Controls.Add(Me.btnPrint)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "frmDrucken"
        Me.Text = "Drucken"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btndesign As System.Windows.Forms.Button
    Friend WithEvents cmbWasDrucken As System.Windows.Forms.ComboBox
    Friend WithEvents cmbListe As System.Windows.Forms.ComboBox
    Friend WithEvents LL As evrilix.Reporting.ListLabel
    Friend WithEvents LLPreviewControl As evrilix.Reporting.ListLabelPreviewControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbSortierung As System.Windows.Forms.ComboBox
End Class
