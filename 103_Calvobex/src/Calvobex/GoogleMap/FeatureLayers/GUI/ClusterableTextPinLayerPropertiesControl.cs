/*
 * Shows and edits the settings of a clusterable text pin layer in a WinForms panel. Assigning
 * Layer runs SetData, which copies the layer's flags, z-index text and four display settings into
 * the child controls. Change events from those controls all go to Control_Changed, which appends
 * "*" to the Apply button caption, except while SetData is filling the controls and isContentSet
 * is true. Reset reloads everything from the layer. Two ContentControl toggles show or hide the
 * cluster and legend tab controls and grow or shrink this control's height to match.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	public partial class ClusterableTextPinLayerPropertiesControl : UserControl
	{
		#region Public events

		public event EventHandler LayerPropertiesChanged;

		#endregion

		#region Private fields

		/// <summary>
		/// Base caption of the Apply button; Control_Changed appends "*" to it to flag unapplied
		/// edits, and SetData restores it plain.
		/// </summary>
		private const string applyString = "Apply";

		private ClusterableTextPinLayer layer;
		/// <summary>
		/// True only while SetData copies layer values into the controls, so that the change events
		/// those assignments raise are not mistaken for user edits.
		/// </summary>
		private bool isContentSet;

		private IContainer components = null;
		private GroupBox groupBoxMain;
		private TableLayoutPanel tableLayoutPanelMain;
		private TabControl tabControlCluster;
		private TabPage tabPageCluster;
		private ClusterDisplaySettingsControl displaySettingsControlCluster;
		private TabPage tabPageClusterHighlight;
		private ClusterDisplaySettingsControl displaySettingsControlClusterHighlight;
		private Label labelZIndex;
		private CheckBox checkBoxDraggable;
		private Label labelDraggable;
		private CheckBox checkBoxVisible;
		private Label labelVisible;
		private Label labelShowDescription;
		private CheckBox checkBoxShowDescription;
		private Label labelInspectable;
		private CheckBox checkBoxInspectable;
		private Label labelClickable;
		private CheckBox checkBoxClickable;
		private Label labelDoubleClickable;
		private CheckBox checkBoxDoubleClickable;
		private Button buttonApplyZIndex;
		private Label labelError;
		private TabControl tabControlLegend;
		private TabPage tabPageMarker;
		private TabPage tabPageHighlightMarker;
		private TextBox textBoxZIndex;
		private Button buttonReset;
		private Label labelClusterInspectable;
		private Label labelClusterClickable;
		private CheckBox checkBoxClusterInspectable;
		private CheckBox checkBoxClusterClickable;
		private ContentControl contentControlCluster;
		private ContentControl contentControlLegend;
		private TextPinDisplaySettingsControl displaySettingsControlMarker;
		private TextPinDisplaySettingsControl displaySettingsControlHighlightMarker;

		#endregion

		#region Public fields

		/// <summary>
		/// Setting this refills every control at once; a null value clears labelError and leaves
		/// the controls showing their previous values.
		/// </summary>
		public ClusterableTextPinLayer Layer
		{
			get
			{
				return this.layer;
			}
			set
			{
				this.layer = value;

				this.SetData();
			}
		}

		public string Title
		{
			get
			{
				return this.groupBoxMain.Text;
			}
		}

		#endregion

		#region Constructors

		public ClusterableTextPinLayerPropertiesControl()
		{
			InitializeComponent();

			// Each ContentControl toggles its tab control; the handlers also resize this control,
			// so the tab controls and this control's height must stay in step.
			this.contentControlLegend.ContentChanged += this.contentControlLegend_ContentChanged;

			this.contentControlCluster.ContentChanged += this.contentControlCluster_ContentChanged;
			// The cluster tabs start hidden, so contentControlCluster_ContentChanged adds their
			// height only when content is added.
			this.tabControlCluster.Visible = false;
			this.displaySettingsControlMarker.DisplaySettingsChanged += this.Control_Changed;
			this.checkBoxDraggable.CheckedChanged += this.Control_Changed;
			this.checkBoxClickable.CheckedChanged += this.Control_Changed;
			this.isContentSet = false;
			this.checkBoxVisible.CheckedChanged += this.Control_Changed;
			this.checkBoxShowDescription.CheckedChanged += this.Control_Changed;
			this.displaySettingsControlHighlightMarker.DisplaySettingsChanged += this.Control_Changed;
			this.buttonApplyZIndex.Click += this.buttonApplyZIndex_Click;
			this.buttonReset.Click += this.buttonReset_Click;
			this.checkBoxInspectable.CheckedChanged += this.Control_Changed;
			this.displaySettingsControlCluster.DisplaySettingsChanged += this.Control_Changed;
			this.displaySettingsControlClusterHighlight.DisplaySettingsChanged += this.Control_Changed;
			this.checkBoxDoubleClickable.CheckedChanged += this.Control_Changed;
			this.textBoxZIndex.TextChanged += this.Control_Changed;
			this.checkBoxClusterClickable.CheckedChanged += this.Control_Changed;
			// Called after the legend handler is subscribed, so any ContentChanged event this
			// raises reaches contentControlLegend_ContentChanged and adjusts the height.
			this.contentControlLegend.SetContent(false);
			this.checkBoxClusterInspectable.CheckedChanged += this.Control_Changed;

			return;
		}

		#endregion

		#region Protected methods

		protected override void Dispose(bool disposing)
		{
			if ((disposing == true) && (this.components != null))
			{
				this.components.Dispose();
			}

			base.Dispose(disposing);

			return;
		}

		#endregion

		#region Private methods

		private void SetData()
		{
			this.labelError.Text = "";

			// With no layer there is nothing to copy, and the Apply caption is left as it was.
			if (this.layer == null)
			{
				this.labelError.Text = "";
				return;
			}

			// Must be set before the assignments below, because each Checked, Text or
			// DisplaySettings assignment can raise an event that Control_Changed would otherwise
			// count as an edit.
			this.isContentSet = true;

			this.checkBoxDraggable.Checked = this.layer.Draggable;
			this.checkBoxClickable.Checked = this.layer.Clickable;
			this.checkBoxInspectable.Checked = this.layer.Inspectable;
			this.checkBoxVisible.Checked = this.layer.Visible;
			this.checkBoxDoubleClickable.Checked = this.layer.DoubleClickable;
			this.textBoxZIndex.Text = this.layer.ZIndex.ToString();
			this.checkBoxShowDescription.Checked = this.layer.ShowDescription;
			this.displaySettingsControlMarker.DisplaySettings = this.layer.DisplaySettings;
			this.displaySettingsControlHighlightMarker.DisplaySettings = this.layer.HighlightDisplaySettings;
			this.checkBoxClusterInspectable.Checked = this.layer.ClusterInspectable;
			this.checkBoxClusterClickable.Checked = this.layer.ClusterClickable;
			this.displaySettingsControlCluster.DisplaySettings = this.layer.ClusterDisplaySettings;
			this.displaySettingsControlClusterHighlight.DisplaySettings = this.layer.ClusterHighlightDisplaySettings;
			// Drops any "*" left from earlier edits, since the controls now match the layer again.
			this.buttonApplyZIndex.Text = ClusterableTextPinLayerPropertiesControl.applyString;

			this.isContentSet = false;

			return;
		}
		private void contentControlLegend_ContentChanged(object sender, ContentChangedEventArgs e)
		{
			if (e.Added == true)
			{
				// The height is read before the tab control is shown and subtracted before it is
				// hidden, so the same amount is added and removed; with the designer's 240 pixels,
				// 1120 becomes 1360 and then returns to 1120.
				int Diff = this.tabControlLegend.Height;
				this.tabControlLegend.Visible = true;
				this.Height += Diff;
			}
			else
			{
				this.Height -= this.tabControlLegend.Height;
				this.tabControlLegend.Visible = false;
			}

			return;
		}
		private void contentControlCluster_ContentChanged(object sender, ContentChangedEventArgs e)
		{
			if (e.Added == true)
			{
				// Same sizing as the legend handler; with the designer's 300-pixel cluster tabs,
				// 1120 becomes 1420 when shown.
				int Diff = this.tabControlCluster.Height;
				this.tabControlCluster.Visible = true;
				this.Height += Diff;
			}
			else
			{
				this.Height -= this.tabControlCluster.Height;
				this.tabControlCluster.Visible = false;
			}

			return;
		}
		private void Control_Changed(object sender, EventArgs e)
		{
			// Skips events raised by SetData's own assignments.
			if (this.isContentSet == true)
			{
				return;
			}

			// The star stays until SetData runs again, so repeated edits leave a single "*".
			this.buttonApplyZIndex.Text = ClusterableTextPinLayerPropertiesControl.applyString + "*";
		}
		private void buttonReset_Click(object sender, EventArgs e)
		{
			// Discards edits by copying the layer's values back; with a null layer SetData returns
			// early and any "*" remains.
			this.SetData();
		}

		/// <summary>
		/// Lays out an 18-row table: rows 0 to 3 hold the cluster and legend toggles with their tab
		/// controls, rows 4 to 12 the flags and z-index, row 13 absorbs spare height, row 14 is an
		/// 8-pixel gap, row 16 the two buttons and row 17 the error label.
		/// </summary>
		private void InitializeComponent()
		{
			ClusterDisplaySettings clusterDisplaySettings1 = new ClusterDisplaySettings();
			ClusterDisplaySettings clusterDisplaySettings2 = new ClusterDisplaySettings();
			TextPinDisplaySettings textPinDisplaySettings1 = new TextPinDisplaySettings();
			TextPinDisplaySettings textPinDisplaySettings2 = new TextPinDisplaySettings();
			this.groupBoxMain = new GroupBox();
			this.tableLayoutPanelMain = new TableLayoutPanel();
			this.tabControlCluster = new TabControl();
			this.tabPageCluster = new TabPage();
			this.displaySettingsControlCluster = new ClusterDisplaySettingsControl();
			this.tabPageClusterHighlight = new TabPage();
			this.displaySettingsControlClusterHighlight = new ClusterDisplaySettingsControl();
			this.labelZIndex = new Label();
			this.checkBoxDraggable = new CheckBox();
			this.labelDraggable = new Label();
			this.checkBoxVisible = new CheckBox();
			this.labelVisible = new Label();
			this.labelShowDescription = new Label();
			this.checkBoxShowDescription = new CheckBox();
			this.labelInspectable = new Label();
			this.checkBoxInspectable = new CheckBox();
			this.labelClickable = new Label();
			this.checkBoxClickable = new CheckBox();
			this.labelDoubleClickable = new Label();
			this.checkBoxDoubleClickable = new CheckBox();
			this.buttonApplyZIndex = new Button();
			this.labelError = new Label();
			this.tabControlLegend = new TabControl();
			this.tabPageMarker = new TabPage();
			this.displaySettingsControlMarker = new TextPinDisplaySettingsControl();
			this.tabPageHighlightMarker = new TabPage();
			this.displaySettingsControlHighlightMarker = new TextPinDisplaySettingsControl();
			this.textBoxZIndex = new TextBox();
			this.buttonReset = new Button();
			this.labelClusterInspectable = new Label();
			this.labelClusterClickable = new Label();
			this.checkBoxClusterInspectable = new CheckBox();
			this.checkBoxClusterClickable = new CheckBox();
			this.contentControlCluster = new ContentControl();
			this.contentControlLegend = new ContentControl();
			this.groupBoxMain.SuspendLayout();
			this.tableLayoutPanelMain.SuspendLayout();
			this.tabControlCluster.SuspendLayout();
			this.tabPageCluster.SuspendLayout();
			this.tabPageClusterHighlight.SuspendLayout();
			this.tabControlLegend.SuspendLayout();
			this.tabPageMarker.SuspendLayout();
			this.tabPageHighlightMarker.SuspendLayout();
			this.SuspendLayout();
			//
			// groupBoxMain
			//
			this.groupBoxMain.Controls.Add(this.tableLayoutPanelMain);
			this.groupBoxMain.Dock = DockStyle.Fill;
			this.groupBoxMain.Location = new Point(0, 0);
			this.groupBoxMain.Margin = new Padding(4);
			this.groupBoxMain.Name = "";
			this.groupBoxMain.Padding = new Padding(4);
			this.groupBoxMain.Size = new Size(360, 1120);
			this.groupBoxMain.TabIndex = 0;
			this.groupBoxMain.TabStop = false;
			this.groupBoxMain.Text = "";
			//
			// tableLayoutPanelMain
			//
			this.tableLayoutPanelMain.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.tableLayoutPanelMain.ColumnCount = 3;
			this.tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanelMain.Controls.Add(this.tabControlCluster, 0, 1);
			this.tableLayoutPanelMain.Controls.Add(this.labelZIndex, 0, 12);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxDraggable, 1, 11);
			this.tableLayoutPanelMain.Controls.Add(this.labelDraggable, 0, 11);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxVisible, 1, 7);
			this.tableLayoutPanelMain.Controls.Add(this.labelVisible, 0, 7);
			this.tableLayoutPanelMain.Controls.Add(this.labelShowDescription, 0, 6);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxShowDescription, 1, 6);
			this.tableLayoutPanelMain.Controls.Add(this.labelInspectable, 0, 8);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxInspectable, 1, 8);
			this.tableLayoutPanelMain.Controls.Add(this.labelClickable, 0, 9);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxClickable, 1, 9);
			this.tableLayoutPanelMain.Controls.Add(this.labelDoubleClickable, 0, 10);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxDoubleClickable, 1, 10);
			this.tableLayoutPanelMain.Controls.Add(this.buttonApplyZIndex, 1, 16);
			this.tableLayoutPanelMain.Controls.Add(this.labelError, 0, 17);
			this.tableLayoutPanelMain.Controls.Add(this.tabControlLegend, 0, 3);
			this.tableLayoutPanelMain.Controls.Add(this.textBoxZIndex, 1, 12);
			this.tableLayoutPanelMain.Controls.Add(this.buttonReset, 2, 16);
			this.tableLayoutPanelMain.Controls.Add(this.labelClusterInspectable, 0, 5);
			this.tableLayoutPanelMain.Controls.Add(this.labelClusterClickable, 0, 4);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxClusterInspectable, 1, 5);
			this.tableLayoutPanelMain.Controls.Add(this.checkBoxClusterClickable, 1, 4);
			this.tableLayoutPanelMain.Controls.Add(this.contentControlCluster, 0, 0);
			this.tableLayoutPanelMain.Controls.Add(this.contentControlLegend, 0, 2);
			this.tableLayoutPanelMain.Dock = DockStyle.Fill;
			this.tableLayoutPanelMain.Location = new Point(4, 19);
			this.tableLayoutPanelMain.Margin = new Padding(4);
			this.tableLayoutPanelMain.Name = "";
			this.tableLayoutPanelMain.RowCount = 18;
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle(SizeType.Absolute, 8F));
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.RowStyles.Add(new RowStyle());
			this.tableLayoutPanelMain.Size = new Size(352, 1097);
			this.tableLayoutPanelMain.TabIndex = 0;
			//
			// tabControlCluster
			//
			this.tableLayoutPanelMain.SetColumnSpan(this.tabControlCluster, 3);
			this.tabControlCluster.Controls.Add(this.tabPageCluster);
			this.tabControlCluster.Controls.Add(this.tabPageClusterHighlight);
			this.tabControlCluster.Dock = DockStyle.Fill;
			this.tabControlCluster.Location = new Point(4, 62);
			this.tabControlCluster.Margin = new Padding(4);
			this.tabControlCluster.Name = "";
			this.tabControlCluster.SelectedIndex = 0;
			this.tabControlCluster.ShowToolTips = true;
			this.tabControlCluster.Size = new Size(344, 300);
			this.tabControlCluster.TabIndex = 1;
			//
			// tabPageCluster
			//
			this.tabPageCluster.BackColor = SystemColors.Control;
			this.tabPageCluster.Controls.Add(this.displaySettingsControlCluster);
			this.tabPageCluster.Location = new Point(4, 25);
			this.tabPageCluster.Margin = new Padding(4);
			this.tabPageCluster.Name = "";
			this.tabPageCluster.Padding = new Padding(4);
			this.tabPageCluster.Size = new Size(336, 271);
			this.tabPageCluster.TabIndex = 0;
			this.tabPageCluster.Text = "";
			//
			// displaySettingsControlCluster
			//
			this.displaySettingsControlCluster.DisplaySettings = clusterDisplaySettings1;
			this.displaySettingsControlCluster.Dock = DockStyle.Fill;
			this.displaySettingsControlCluster.Location = new Point(4, 4);
			this.displaySettingsControlCluster.Margin = new Padding(4);
			this.displaySettingsControlCluster.Name = "";
			this.displaySettingsControlCluster.Size = new Size(328, 263);
			this.displaySettingsControlCluster.TabIndex = 0;
			this.displaySettingsControlCluster.Title = "";
			//
			// tabPageClusterHighlight
			//
			this.tabPageClusterHighlight.BackColor = SystemColors.Control;
			this.tabPageClusterHighlight.Controls.Add(this.displaySettingsControlClusterHighlight);
			this.tabPageClusterHighlight.Location = new Point(4, 25);
			this.tabPageClusterHighlight.Margin = new Padding(4);
			this.tabPageClusterHighlight.Name = "";
			this.tabPageClusterHighlight.Padding = new Padding(4);
			this.tabPageClusterHighlight.Size = new Size(336, 271);
			this.tabPageClusterHighlight.TabIndex = 1;
			this.tabPageClusterHighlight.Text = "";
			//
			// displaySettingsControlClusterHighlight
			//
			this.displaySettingsControlClusterHighlight.DisplaySettings = clusterDisplaySettings2;
			this.displaySettingsControlClusterHighlight.Dock = DockStyle.Fill;
			this.displaySettingsControlClusterHighlight.Location = new Point(4, 4);
			this.displaySettingsControlClusterHighlight.Margin = new Padding(4);
			this.displaySettingsControlClusterHighlight.Name = "";
			this.displaySettingsControlClusterHighlight.Size = new Size(328, 263);
			this.displaySettingsControlClusterHighlight.TabIndex = 0;
			this.displaySettingsControlClusterHighlight.Title = "";
			//
			// labelZIndex
			//
			this.labelZIndex.AutoSize = true;
			this.labelZIndex.Dock = DockStyle.Fill;
			this.labelZIndex.Location = new Point(8, 964);
			this.labelZIndex.Margin = new Padding(8, 4, 8, 4);
			this.labelZIndex.Name = "";
			this.labelZIndex.Size = new Size(120, 22);
			this.labelZIndex.TabIndex = 21;
			this.labelZIndex.Text = "";
			this.labelZIndex.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxDraggable
			//
			this.checkBoxDraggable.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxDraggable, 2);
			this.checkBoxDraggable.Dock = DockStyle.Fill;
			this.checkBoxDraggable.Location = new Point(140, 928);
			this.checkBoxDraggable.Margin = new Padding(4);
			this.checkBoxDraggable.Name = "";
			this.checkBoxDraggable.Size = new Size(208, 28);
			this.checkBoxDraggable.TabIndex = 20;
			this.checkBoxDraggable.Text = "";
			this.checkBoxDraggable.UseVisualStyleBackColor = true;
			//
			// labelDraggable
			//
			this.labelDraggable.AutoSize = true;
			this.labelDraggable.Dock = DockStyle.Fill;
			this.labelDraggable.Location = new Point(8, 928);
			this.labelDraggable.Margin = new Padding(8, 4, 8, 4);
			this.labelDraggable.Name = "";
			this.labelDraggable.Size = new Size(120, 28);
			this.labelDraggable.TabIndex = 19;
			this.labelDraggable.Text = "";
			this.labelDraggable.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxVisible
			//
			this.checkBoxVisible.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxVisible, 2);
			this.checkBoxVisible.Dock = DockStyle.Fill;
			this.checkBoxVisible.Location = new Point(140, 784);
			this.checkBoxVisible.Margin = new Padding(4);
			this.checkBoxVisible.Name = "";
			this.checkBoxVisible.Size = new Size(208, 28);
			this.checkBoxVisible.TabIndex = 12;
			this.checkBoxVisible.Text = "";
			this.checkBoxVisible.UseVisualStyleBackColor = true;
			//
			// labelVisible
			//
			this.labelVisible.AutoSize = true;
			this.labelVisible.Dock = DockStyle.Fill;
			this.labelVisible.Location = new Point(8, 784);
			this.labelVisible.Margin = new Padding(8, 4, 8, 4);
			this.labelVisible.Name = "";
			this.labelVisible.Size = new Size(120, 28);
			this.labelVisible.TabIndex = 11;
			this.labelVisible.Text = "";
			this.labelVisible.TextAlign = ContentAlignment.MiddleLeft;
			//
			// labelShowDescription
			//
			this.labelShowDescription.AutoSize = true;
			this.labelShowDescription.Dock = DockStyle.Fill;
			this.labelShowDescription.Location = new Point(8, 748);
			this.labelShowDescription.Margin = new Padding(8, 4, 8, 4);
			this.labelShowDescription.Name = "";
			this.labelShowDescription.Size = new Size(120, 28);
			this.labelShowDescription.TabIndex = 9;
			this.labelShowDescription.Text = "";
			this.labelShowDescription.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxShowDescription
			//
			this.checkBoxShowDescription.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxShowDescription, 2);
			this.checkBoxShowDescription.Dock = DockStyle.Fill;
			this.checkBoxShowDescription.Location = new Point(140, 748);
			this.checkBoxShowDescription.Margin = new Padding(4);
			this.checkBoxShowDescription.Name = "";
			this.checkBoxShowDescription.Size = new Size(208, 28);
			this.checkBoxShowDescription.TabIndex = 10;
			this.checkBoxShowDescription.Text = "";
			this.checkBoxShowDescription.UseVisualStyleBackColor = true;
			//
			// labelInspectable
			//
			this.labelInspectable.AutoSize = true;
			this.labelInspectable.Dock = DockStyle.Fill;
			this.labelInspectable.Location = new Point(8, 820);
			this.labelInspectable.Margin = new Padding(8, 4, 8, 4);
			this.labelInspectable.Name = "";
			this.labelInspectable.Size = new Size(120, 28);
			this.labelInspectable.TabIndex = 13;
			this.labelInspectable.Text = "";
			this.labelInspectable.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxInspectable
			//
			this.checkBoxInspectable.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxInspectable, 2);
			this.checkBoxInspectable.Dock = DockStyle.Fill;
			this.checkBoxInspectable.Location = new Point(140, 820);
			this.checkBoxInspectable.Margin = new Padding(4);
			this.checkBoxInspectable.Name = "";
			this.checkBoxInspectable.Size = new Size(208, 28);
			this.checkBoxInspectable.TabIndex = 14;
			this.checkBoxInspectable.Text = "";
			this.checkBoxInspectable.UseVisualStyleBackColor = true;
			//
			// labelClickable
			//
			this.labelClickable.AutoSize = true;
			this.labelClickable.Dock = DockStyle.Fill;
			this.labelClickable.Location = new Point(8, 856);
			this.labelClickable.Margin = new Padding(8, 4, 8, 4);
			this.labelClickable.Name = "";
			this.labelClickable.Size = new Size(120, 28);
			this.labelClickable.TabIndex = 15;
			this.labelClickable.Text = "";
			this.labelClickable.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxClickable
			//
			this.checkBoxClickable.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxClickable, 2);
			this.checkBoxClickable.Dock = DockStyle.Fill;
			this.checkBoxClickable.Location = new Point(140, 856);
			this.checkBoxClickable.Margin = new Padding(4);
			this.checkBoxClickable.Name = "";
			this.checkBoxClickable.Size = new Size(208, 28);
			this.checkBoxClickable.TabIndex = 16;
			this.checkBoxClickable.Text = "";
			this.checkBoxClickable.UseVisualStyleBackColor = true;
			//
			// labelDoubleClickable
			//
			this.labelDoubleClickable.AutoSize = true;
			this.labelDoubleClickable.Dock = DockStyle.Fill;
			this.labelDoubleClickable.Location = new Point(8, 892);
			this.labelDoubleClickable.Margin = new Padding(8, 4, 8, 4);
			this.labelDoubleClickable.Name = "";
			this.labelDoubleClickable.Size = new Size(120, 28);
			this.labelDoubleClickable.TabIndex = 17;
			this.labelDoubleClickable.Text = "";
			this.labelDoubleClickable.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxDoubleClickable
			//
			this.checkBoxDoubleClickable.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxDoubleClickable, 2);
			this.checkBoxDoubleClickable.Dock = DockStyle.Fill;
			this.checkBoxDoubleClickable.Location = new Point(140, 892);
			this.checkBoxDoubleClickable.Margin = new Padding(4);
			this.checkBoxDoubleClickable.Name = "";
			this.checkBoxDoubleClickable.Size = new Size(208, 28);
			this.checkBoxDoubleClickable.TabIndex = 18;
			this.checkBoxDoubleClickable.Text = "";
			this.checkBoxDoubleClickable.UseVisualStyleBackColor = true;
			//
			// buttonApplyZIndex
			//
			this.buttonApplyZIndex.Dock = DockStyle.Right;
			this.buttonApplyZIndex.Image = Properties.Resources.BitmapResourceTwo;
			this.buttonApplyZIndex.Location = new Point(120, 1010);
			this.buttonApplyZIndex.Margin = new Padding(4);
			this.buttonApplyZIndex.Name = "";
			this.buttonApplyZIndex.RightToLeft = RightToLeft.No;
			this.buttonApplyZIndex.Size = new Size(110, 36);
			this.buttonApplyZIndex.TabIndex = 23;
			this.buttonApplyZIndex.Text = "";
			this.buttonApplyZIndex.TextAlign = ContentAlignment.MiddleRight;
			this.buttonApplyZIndex.TextImageRelation = TextImageRelation.ImageBeforeText;
			this.buttonApplyZIndex.UseVisualStyleBackColor = true;
			//
			// labelError
			//
			this.labelError.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.labelError, 3);
			this.labelError.Dock = DockStyle.Fill;
			this.labelError.ForeColor = Color.Red;
			this.labelError.Location = new Point(8, 1054);
			this.labelError.Margin = new Padding(8, 4, 12, 4);
			this.labelError.Name = "";
			this.labelError.Size = new Size(332, 28);
			this.labelError.TabIndex = 25;
			this.labelError.Text = "";
			this.labelError.TextAlign = ContentAlignment.MiddleLeft;
			//
			// tabControlLegend
			//
			this.tableLayoutPanelMain.SetColumnSpan(this.tabControlLegend, 3);
			this.tabControlLegend.Controls.Add(this.tabPageMarker);
			this.tabControlLegend.Controls.Add(this.tabPageHighlightMarker);
			this.tabControlLegend.Dock = DockStyle.Fill;
			this.tabControlLegend.Location = new Point(4, 428);
			this.tabControlLegend.Margin = new Padding(4);
			this.tabControlLegend.Name = "";
			this.tabControlLegend.SelectedIndex = 0;
			this.tabControlLegend.Size = new Size(344, 240);
			this.tabControlLegend.TabIndex = 3;
			//
			// tabPageMarker
			//
			this.tabPageMarker.BackColor = SystemColors.Control;
			this.tabPageMarker.Controls.Add(this.displaySettingsControlMarker);
			this.tabPageMarker.Location = new Point(4, 25);
			this.tabPageMarker.Margin = new Padding(4);
			this.tabPageMarker.Name = "";
			this.tabPageMarker.Padding = new Padding(4);
			this.tabPageMarker.Size = new Size(336, 211);
			this.tabPageMarker.TabIndex = 0;
			this.tabPageMarker.Text = "";
			//
			// displaySettingsControlMarker
			//
			textPinDisplaySettings1.FontBold = false;
			textPinDisplaySettings1.FontSize = 11;
			textPinDisplaySettings1.RotationDegree = 0;
			textPinDisplaySettings1.ScaleFactor = 1D;
			this.displaySettingsControlMarker.DisplaySettings = textPinDisplaySettings1;
			this.displaySettingsControlMarker.Dock = DockStyle.Fill;
			this.displaySettingsControlMarker.Location = new Point(4, 4);
			this.displaySettingsControlMarker.Margin = new Padding(4);
			this.displaySettingsControlMarker.Name = "";
			this.displaySettingsControlMarker.Size = new Size(328, 203);
			this.displaySettingsControlMarker.TabIndex = 0;
			this.displaySettingsControlMarker.Title = "";
			//
			// tabPageHighlightMarker
			//
			this.tabPageHighlightMarker.BackColor = SystemColors.Control;
			this.tabPageHighlightMarker.Controls.Add(this.displaySettingsControlHighlightMarker);
			this.tabPageHighlightMarker.Location = new Point(4, 25);
			this.tabPageHighlightMarker.Margin = new Padding(4);
			this.tabPageHighlightMarker.Name = "";
			this.tabPageHighlightMarker.Padding = new Padding(4);
			this.tabPageHighlightMarker.Size = new Size(336, 211);
			this.tabPageHighlightMarker.TabIndex = 1;
			this.tabPageHighlightMarker.Text = "";
			//
			// displaySettingsControlHighlightMarker
			//
			textPinDisplaySettings2.FontBold = false;
			textPinDisplaySettings2.FontSize = 11;
			textPinDisplaySettings2.RotationDegree = 0;
			textPinDisplaySettings2.ScaleFactor = 1D;
			this.displaySettingsControlHighlightMarker.DisplaySettings = textPinDisplaySettings2;
			this.displaySettingsControlHighlightMarker.Dock = DockStyle.Fill;
			this.displaySettingsControlHighlightMarker.Location = new Point(4, 4);
			this.displaySettingsControlHighlightMarker.Margin = new Padding(4);
			this.displaySettingsControlHighlightMarker.Name = "";
			this.displaySettingsControlHighlightMarker.Size = new Size(328, 203);
			this.displaySettingsControlHighlightMarker.TabIndex = 0;
			this.displaySettingsControlHighlightMarker.Title = "";
			//
			// textBoxZIndex
			//
			this.tableLayoutPanelMain.SetColumnSpan(this.textBoxZIndex, 2);
			this.textBoxZIndex.Dock = DockStyle.Fill;
			this.textBoxZIndex.Location = new Point(140, 964);
			this.textBoxZIndex.Margin = new Padding(4);
			this.textBoxZIndex.Name = "";
			this.textBoxZIndex.Size = new Size(208, 22);
			this.textBoxZIndex.TabIndex = 22;
			this.textBoxZIndex.Text = "";
			//
			// buttonReset
			//
			this.buttonReset.Image = Properties.Resources.BitmapResourceFive;
			this.buttonReset.Location = new Point(238, 1010);
			this.buttonReset.Margin = new Padding(4);
			this.buttonReset.Name = "";
			this.buttonReset.Size = new Size(110, 36);
			this.buttonReset.TabIndex = 24;
			this.buttonReset.Text = "";
			this.buttonReset.TextAlign = ContentAlignment.MiddleRight;
			this.buttonReset.TextImageRelation = TextImageRelation.ImageBeforeText;
			this.buttonReset.UseVisualStyleBackColor = true;
			//
			// labelClusterInspectable
			//
			this.labelClusterInspectable.AutoSize = true;
			this.labelClusterInspectable.Dock = DockStyle.Fill;
			this.labelClusterInspectable.Location = new Point(8, 712);
			this.labelClusterInspectable.Margin = new Padding(8, 4, 8, 4);
			this.labelClusterInspectable.Name = "";
			this.labelClusterInspectable.Size = new Size(120, 28);
			this.labelClusterInspectable.TabIndex = 7;
			this.labelClusterInspectable.Text = "";
			this.labelClusterInspectable.TextAlign = ContentAlignment.MiddleLeft;
			//
			// labelClusterClickable
			//
			this.labelClusterClickable.AutoSize = true;
			this.labelClusterClickable.Dock = DockStyle.Fill;
			this.labelClusterClickable.Location = new Point(8, 676);
			this.labelClusterClickable.Margin = new Padding(8, 4, 8, 4);
			this.labelClusterClickable.Name = "";
			this.labelClusterClickable.Size = new Size(120, 28);
			this.labelClusterClickable.TabIndex = 5;
			this.labelClusterClickable.Text = "";
			this.labelClusterClickable.TextAlign = ContentAlignment.MiddleLeft;
			//
			// checkBoxClusterInspectable
			//
			this.checkBoxClusterInspectable.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxClusterInspectable, 2);
			this.checkBoxClusterInspectable.Dock = DockStyle.Fill;
			this.checkBoxClusterInspectable.Location = new Point(140, 712);
			this.checkBoxClusterInspectable.Margin = new Padding(4);
			this.checkBoxClusterInspectable.Name = "";
			this.checkBoxClusterInspectable.Size = new Size(208, 28);
			this.checkBoxClusterInspectable.TabIndex = 8;
			this.checkBoxClusterInspectable.Text = "";
			this.checkBoxClusterInspectable.UseVisualStyleBackColor = true;
			//
			// checkBoxClusterClickable
			//
			this.checkBoxClusterClickable.AutoSize = true;
			this.tableLayoutPanelMain.SetColumnSpan(this.checkBoxClusterClickable, 2);
			this.checkBoxClusterClickable.Dock = DockStyle.Fill;
			this.checkBoxClusterClickable.Location = new Point(140, 676);
			this.checkBoxClusterClickable.Margin = new Padding(4);
			this.checkBoxClusterClickable.Name = "";
			this.checkBoxClusterClickable.Size = new Size(208, 28);
			this.checkBoxClusterClickable.TabIndex = 6;
			this.checkBoxClusterClickable.Text = "";
			this.checkBoxClusterClickable.UseVisualStyleBackColor = true;
			//
			// contentControlCluster
			//
			this.tableLayoutPanelMain.SetColumnSpan(this.contentControlCluster, 3);
			this.contentControlCluster.Dock = DockStyle.Fill;
			this.contentControlCluster.Location = new Point(4, 4);
			this.contentControlCluster.Margin = new Padding(4);
			this.contentControlCluster.Name = "";
			this.contentControlCluster.Size = new Size(344, 50);
			this.contentControlCluster.TabIndex = 0;
			this.contentControlCluster.Title = "";
			//
			// contentControlLegend
			//
			this.tableLayoutPanelMain.SetColumnSpan(this.contentControlLegend, 3);
			this.contentControlLegend.Dock = DockStyle.Fill;
			this.contentControlLegend.Location = new Point(4, 370);
			this.contentControlLegend.Margin = new Padding(4);
			this.contentControlLegend.Name = "";
			this.contentControlLegend.Size = new Size(344, 50);
			this.contentControlLegend.TabIndex = 2;
			this.contentControlLegend.Title = "";
			//
			// ClusterableTextPinLayerPropertiesControl
			//
			this.AutoScaleDimensions = new SizeF(8F, 16F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.groupBoxMain);
			this.Name = "";
			this.Size = new Size(360, 1120);
			this.groupBoxMain.ResumeLayout(false);
			this.tableLayoutPanelMain.ResumeLayout(false);
			this.tableLayoutPanelMain.PerformLayout();
			this.tabControlCluster.ResumeLayout(false);
			this.tabPageCluster.ResumeLayout(false);
			this.tabPageClusterHighlight.ResumeLayout(false);
			this.tabControlLegend.ResumeLayout(false);
			this.tabPageMarker.ResumeLayout(false);
			this.tabPageHighlightMarker.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion
	}
}
