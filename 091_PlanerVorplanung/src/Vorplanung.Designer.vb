<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Vorplanung
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Timer As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Vorplanung))
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.zedGraph = New ZedGraph.ZedGraphControl
        Me.schedVorplan = New AxSCHEDOCX2Lib.AxSchedOCX
        CType(Me.schedVorplan, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer
        '
        Me.Timer.Enabled = True
        '
        'zedGraph
        '
        Me.zedGraph.Dock = System.Windows.Forms.DockStyle.Top
        Me.zedGraph.IsEnableHPan = False
        Me.zedGraph.IsEnableHZoom = False
        Me.zedGraph.IsEnableVPan = False
        Me.zedGraph.IsEnableVZoom = False
        Me.zedGraph.IsEnableWheelZoom = False
        Me.zedGraph.IsPrintFillPage = False
        Me.zedGraph.IsPrintKeepAspectRatio = False
        Me.zedGraph.IsPrintScaleAll = False
        Me.zedGraph.IsShowContextMenu = False
        Me.zedGraph.IsShowCopyMessage = False
        Me.zedGraph.Location = New System.Drawing.Point(0, 0)
        Me.zedGraph.Name = "zedGraph"
        Me.zedGraph.ScrollGrace = 0
        Me.zedGraph.ScrollMaxX = 0
        Me.zedGraph.ScrollMaxY = 0
        Me.zedGraph.ScrollMaxY2 = 0
        Me.zedGraph.ScrollMinX = 0
        Me.zedGraph.ScrollMinY = 0
        Me.zedGraph.ScrollMinY2 = 0
        Me.zedGraph.Size = New System.Drawing.Size(768, 144)
        Me.zedGraph.TabIndex = 6
        Me.zedGraph.Visible = False
        '
        'schedVorplan
        '
        Me.schedVorplan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.schedVorplan.Enabled = True
        Me.schedVorplan.Location = New System.Drawing.Point(0, 144)
        Me.schedVorplan.Name = "schedVorplan"
        Me.schedVorplan.OcxState = CType(resources.GetObject("schedVorplan.OcxState"), System.Windows.Forms.AxHost.State)
        Me.schedVorplan.Size = New System.Drawing.Size(768, 236)
        Me.schedVorplan.TabIndex = 8
        '
        'Vorplanung
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(768, 380)
        Me.Controls.Add(Me.schedVorplan)
        Me.Controls.Add(Me.zedGraph)
        Me.Name = "Vorplanung"
        Me.Text = "Vorplanung"
        CType(Me.schedVorplan, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents zedGraph As ZedGraph.ZedGraphControl
    Friend WithEvents schedVorplan As AxSCHEDOCX2Lib.AxSchedOCX
End Class
