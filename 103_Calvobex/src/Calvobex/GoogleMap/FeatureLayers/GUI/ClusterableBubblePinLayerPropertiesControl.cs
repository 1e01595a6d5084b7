/*
 * Lets the user view and edit the settings of a ClusterableBubblePinLayer: cluster and pin display
 * settings, interaction flags, visibility, dragging and a z-index. Assigning Layer pushes the
 * layer's current values into the child controls. The image button validates the inputs and writes
 * them back to the layer, then raises LayerPropertiesChanged. The Apply button reloads the inputs
 * from the layer, discarding unsaved edits. Every input change resets the image button's caption
 * through one shared handler. Two ContentControl headers collapse or expand their tab controls and
 * grow or shrink this control's height to match.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.Properties;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	public class ClusterableBubblePinLayerPropertiesControl : UserControl
	{
		/// <summary>
		/// Caption put back on buttonLoadImage after a reload or an input edit, replacing the
		/// "Loading image" text set by PerformLayerChange.
		/// </summary>
		private const string LOAD_IMAGE = "Apply";
		private ClusterableBubblePinLayer layer;

		/// <summary>
		/// True only while DisplayLayerValues is writing layer values into the inputs, so the
		/// change events those writes fire are ignored by cb_CheckChanged.
		/// </summary>
		private bool loadImage;
		private IContainer components = null;
		private TabControl tabFeatures;
		private TableLayoutPanel tableLayout;
		private Label LabelZ;
		private CheckBox cbEditable;
		private Label LabelEditable;
		private CheckBox cbVisible;
		private Label LabelVisible;
		private Label LabelShowDescription;
		private CheckBox cbShowDescription;
		private Label LabelInspectable;
		private CheckBox cbInspectable;
		private Label LabelClickable;
		private CheckBox cbClickable;
		private Label LabelDoubleClickable;
		private CheckBox cbDoubleClickable;
		private Button buttonLoadImage;
		private Label labelErrorMessage;
		private TabControl tabControl1;
		private TabPage tabPageLayer;
		private BubblePinDisplaySettingsControl bubblePinDisplaySettingsControl;
		private TabPage tabPageHighlight;
		private TextBox tbZIndex;
		private Button buttonApply;
		private Label LabelInspectableCluster;
		private Label LabelClickableCluster;
		private CheckBox cbInspectableCluster;
		private CheckBox cbClickableCluster;
		private ContentControl contentControl2;
		private ContentControl contentControl1;
		private TabPage tabPageCluster;
		private ClusterDisplaySettingsControl clusterDisplaySettingsControl;
		private TabPage tabPageHighlightCluster;
		private ClusterDisplaySettingsControl displaySettingsControlCluster;
		private GroupBox groupBoxLayer;
		private BubblePinDisplaySettingsControl displaySettingsControlHighlight;

		/// <summary>
		/// Occurs when the property of the layer was changed.
		/// </summary>
		public event EventHandler LayerPropertiesChanged;

		/// <summary>
		/// Gets or sets the feature layer on which the properties are display.
		/// </summary>
		public ClusterableBubblePinLayer Layer
		{
			get
			{
				return this.layer;
			}

			set
			{
				// Setting the layer refreshes the inputs at once; a null value leaves them as they
				// were and shows "Layer not set".
				this.layer = value;
				this.DisplayLayerValues();
			}
		}

		/// <summary>
		/// Gets or sets the title of the control.
		/// </summary>
		public string Title
		{
			get
			{
				return this.groupBoxLayer.Text;
			}

			set
			{
				this.groupBoxLayer.Text = value;
			}
		}

		/// <summary>
		/// Create a new ClusterableBubblePinLayerPropertiesControl
		/// </summary>
		public ClusterableBubblePinLayerPropertiesControl()
		{
			this.InitializeComponent();

			// The cluster tab control starts hidden and the layer content starts collapsed. These
			// calls run before the ContentChanged handlers are attached, so this initial state
			// does not go through the height-adjusting handlers.
			this.tabFeatures.Visible = false;
			this.contentControl1.SetContent(false);
			this.loadImage = false;

			this.contentControl2.ContentChanged +=
			   new EventHandler<ContentChangedEventArgs>(contentControl2_ContentChanged);

			// Every editable input, including the nested display-settings controls and the z-index
			// text, goes to the same handler, which only touches the image button's caption.
			this.clusterDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(cb_CheckChanged);
			this.displaySettingsControlCluster.DisplaySettingsChanged += new EventHandler(cb_CheckChanged);
			this.cbInspectableCluster.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.cbClickableCluster.CheckedChanged += new EventHandler(cb_CheckChanged);

			this.contentControl1.ContentChanged +=
			   new EventHandler<ContentChangedEventArgs>(contentControl_ContentChanged);

			this.bubblePinDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(cb_CheckChanged);
			this.displaySettingsControlHighlight.DisplaySettingsChanged += new EventHandler(cb_CheckChanged);

			this.cbShowDescription.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.cbInspectable.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.cbClickable.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.cbDoubleClickable.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.cbVisible.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.cbEditable.CheckedChanged += new EventHandler(cb_CheckChanged);
			this.tbZIndex.TextChanged += new EventHandler(cb_CheckChanged);

			this.buttonLoadImage.Click += new EventHandler(buttonLoadImage_Click);
			this.buttonApply.Click += new EventHandler(buttonApply_Click);
		}

		/// <summary>
		/// Suppressed while loadImage is set, so reloading values from the layer does not count as
		/// a user edit.
		/// </summary>
		private void cb_CheckChanged(object sender, EventArgs e)
		{
			if (this.loadImage == false)
			{
				this.buttonLoadImage.Text = ClusterableBubblePinLayerPropertiesControl.LOAD_IMAGE;
			}
		}

		private void contentControl_ContentChanged(object sender, ContentChangedEventArgs e)
		{
			// The height is read before the visibility changes and is used both to grow and to
			// shrink. With tabControl1 at 250 px, expanding adds 250 to this control's Height and
			// collapsing removes 250.
			var tabControlHeight = this.tabControl1.Height;

			this.tabControl1.Visible = e.Added;

			if (e.Added)
			{
				this.Height += tabControlHeight;
			}
			else
			{
				this.Height -= tabControlHeight;
			}
		}

		private void contentControl2_ContentChanged(object sender, ContentChangedEventArgs e)
		{
			// Same pattern for the cluster tabs: at 300 px tall, expanding adds 300 to Height and
			// collapsing subtracts 300.
			var addingHeight = this.tabFeatures.Height;

			this.tabFeatures.Visible = e.Added;

			if (e.Added)
			{
				this.Height += addingHeight;
			}
			else
			{
				this.Height -= addingHeight;
			}
		}

		private void buttonLoadImage_Click(object sender, EventArgs e)
		{
			// The image button is the one that saves edits to the layer.
			this.PerformLayerChange();
		}

		private void buttonApply_Click(object sender, EventArgs e)
		{
			// This Apply button only re-reads the layer into the inputs; edits not yet saved are
			// lost.
			this.DisplayLayerValues();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}

			base.Dispose(disposing);
		}

		private void DisplayLayerValues()
		{
			// Clears any message left by an earlier save attempt before the inputs are refilled.
			this.labelErrorMessage.Text = "";

			if (this.layer == null)
			{
				this.labelErrorMessage.Text = "Layer not set";
				return;
			}

			// The flag brackets all the writes below; it must be cleared at the end or later user
			// edits would no longer reset the caption.
			this.loadImage = true;

			this.buttonLoadImage.Text = ClusterableBubblePinLayerPropertiesControl.LOAD_IMAGE;

			this.clusterDisplaySettingsControl.DisplaySettings = this.layer.ClusterDisplaySettings;
			this.displaySettingsControlCluster.DisplaySettings = this.layer.ClusterHighlightDisplaySettings;
			this.cbInspectableCluster.Checked = this.layer.ClusterInspectable;
			this.cbClickableCluster.Checked = this.layer.ClusterClickable;

			this.bubblePinDisplaySettingsControl.DisplaySettings = this.layer.DisplaySettings;
			this.displaySettingsControlHighlight.DisplaySettings = this.layer.HighlightDisplaySettings;

			this.cbShowDescription.Checked = this.layer.ShowDescription;
			this.cbInspectable.Checked = this.layer.Inspectable;
			this.cbClickable.Checked = this.layer.Clickable;
			this.cbDoubleClickable.Checked = this.layer.DoubleClickable;
			this.cbVisible.Checked = this.layer.Visible;
			this.cbEditable.Checked = this.layer.Draggable;
			this.tbZIndex.Text = this.layer.ZIndex.ToString();

			this.loadImage = false;
		}

		private void PerformLayerChange()
		{
			// Any earlier error text is cleared first, so a successful save leaves the label
			// empty.
			this.labelErrorMessage.Text = "";

			if (this.layer == null)
			{
				this.labelErrorMessage.Text = "Layer not set";
				return;
			}

			// Validation runs before anything is written to the layer. "" reports "Enter a
			// ZIndex", "abc" and "-5" report "Invalid value for ZIndex", and "7" passes. On
			// failure the box is reset to "0". That change fires TextChanged, which restores the
			// caption.
			if (string.IsNullOrEmpty(this.tbZIndex.Text))
			{
				this.labelErrorMessage.Text = "Enter a ZIndex";
				this.tbZIndex.Text = "0";
				return;
			}

			int zIndex;
			if (int.TryParse(this.tbZIndex.Text, out zIndex) != true)
			{
				this.labelErrorMessage.Text = "Invalid value for ZIndex";
				this.tbZIndex.Text = "0";
				return;
			}

			if (zIndex < 0)
			{
				this.labelErrorMessage.Text = "Invalid value for ZIndex";
				this.tbZIndex.Text = "0";
				return;
			}

			try
			{
				// This caption stays until an input changes or the values are redisplayed; a
				// successful save does not reset it.
				this.buttonLoadImage.Text = "Loading image";

				// Each settings control must copy its UI state into its DisplaySettings object
				// before that object is read and assigned to the layer; otherwise the layer gets
				// the values from before the edits.
				this.clusterDisplaySettingsControl.SaveDisplaySettingsFromUi();
				this.displaySettingsControlCluster.SaveDisplaySettingsFromUi();
				this.layer.ClusterDisplaySettings = this.clusterDisplaySettingsControl.DisplaySettings;
				this.layer.ClusterHighlightDisplaySettings = this.displaySettingsControlCluster.DisplaySettings;
				this.layer.ClusterInspectable = this.cbInspectableCluster.Checked;
				this.layer.ClusterClickable = this.cbClickableCluster.Checked;

				this.bubblePinDisplaySettingsControl.SaveDisplaySettingsFromUi();
				this.displaySettingsControlHighlight.SaveDisplaySettingsFromUi();
				this.layer.DisplaySettings = this.bubblePinDisplaySettingsControl.DisplaySettings;
				this.layer.HighlightDisplaySettings = this.displaySettingsControlHighlight.DisplaySettings;

				// Writes go to the layer one at a time. If a setter throws, the properties already
				// assigned stay changed and the event is not raised.
				this.layer.ShowDescription = this.cbShowDescription.Checked;
				this.layer.Inspectable = this.cbInspectable.Checked;
				this.layer.Clickable = this.cbClickable.Checked;
				this.layer.DoubleClickable = this.cbDoubleClickable.Checked;
				this.layer.Visible = this.cbVisible.Checked;
				this.layer.Draggable = this.cbEditable.Checked;
				this.layer.ZIndex = zIndex;

				// trigger event
				var handler = this.LayerPropertiesChanged;
				// The delegate is copied to a local so the null check and the call use the same
				// subscriber list. With no subscribers the save still counts as done.
				if (handler == null)
				{
					return;
				}

				handler(this, new EventArgs());
			}
			catch (Exception ex)
			{
				// Exceptions from the layer setters or from event subscribers end up here and are
				// shown as the message text, not passed to the caller.
				this.labelErrorMessage.Text = ex.Message;
			}
		}

		#region Component Designer generated code

		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		///  not be able to load this method if it was changed manually.
		///  </summary>
		private void InitializeComponent()
		{
			Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings clusterDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
			Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings clusterDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
			Calvobex.GoogleMap.DisplaySettings.Markers.BubblePinDisplaySettings bubblePinDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.Markers.BubblePinDisplaySettings();
			Calvobex.GoogleMap.DisplaySettings.Markers.BubblePinDisplaySettings bubblePinDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.Markers.BubblePinDisplaySettings();
			this.tabFeatures = new System.Windows.Forms.TabControl();
			this.tabPageCluster = new System.Windows.Forms.TabPage();
			this.clusterDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl();
			this.tabPageHighlightCluster = new System.Windows.Forms.TabPage();
			this.displaySettingsControlCluster = new Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl();
			this.LabelZ = new System.Windows.Forms.Label();
			this.cbEditable = new System.Windows.Forms.CheckBox();
			this.LabelEditable = new System.Windows.Forms.Label();
			this.cbVisible = new System.Windows.Forms.CheckBox();
			this.LabelVisible = new System.Windows.Forms.Label();
			this.LabelShowDescription = new System.Windows.Forms.Label();
			this.cbShowDescription = new System.Windows.Forms.CheckBox();
			this.LabelInspectable = new System.Windows.Forms.Label();
			this.cbInspectable = new System.Windows.Forms.CheckBox();
			this.LabelClickable = new System.Windows.Forms.Label();
			this.cbClickable = new System.Windows.Forms.CheckBox();
			this.LabelDoubleClickable = new System.Windows.Forms.Label();
			this.cbDoubleClickable = new System.Windows.Forms.CheckBox();
			this.buttonLoadImage = new System.Windows.Forms.Button();
			this.labelErrorMessage = new System.Windows.Forms.Label();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPageLayer = new System.Windows.Forms.TabPage();
			this.bubblePinDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.BubblePinDisplaySettingsControl();
			this.tabPageHighlight = new System.Windows.Forms.TabPage();
			this.displaySettingsControlHighlight = new Calvobex.GoogleMap.DisplaySettings.GUI.BubblePinDisplaySettingsControl();
			this.tbZIndex = new System.Windows.Forms.TextBox();
			this.buttonApply = new System.Windows.Forms.Button();
			this.LabelInspectableCluster = new System.Windows.Forms.Label();
			this.LabelClickableCluster = new System.Windows.Forms.Label();
			this.cbInspectableCluster = new System.Windows.Forms.CheckBox();
			this.cbClickableCluster = new System.Windows.Forms.CheckBox();
			this.contentControl2 = new Calvobex.GoogleMap.GUI.ContentControl();
			this.contentControl1 = new Calvobex.GoogleMap.GUI.ContentControl();
			this.tableLayout = new System.Windows.Forms.TableLayoutPanel();
			this.groupBoxLayer = new System.Windows.Forms.GroupBox();
			this.tabFeatures.SuspendLayout();
			this.tabPageCluster.SuspendLayout();
			this.tabPageHighlightCluster.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPageLayer.SuspendLayout();
			this.tabPageHighlight.SuspendLayout();
			this.tableLayout.SuspendLayout();
			this.groupBoxLayer.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabFeatures
			// 
			this.tableLayout.SetColumnSpan(this.tabFeatures, 3);
			this.tabFeatures.Controls.Add(this.tabPageCluster);
			this.tabFeatures.Controls.Add(this.tabPageHighlightCluster);
			this.tabFeatures.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabFeatures.Location = new System.Drawing.Point(4, 52);
			this.tabFeatures.Margin = new System.Windows.Forms.Padding(4);
			this.tabFeatures.Name = "tabFeatures";
			this.tabFeatures.SelectedIndex = 0;
			this.tabFeatures.ShowToolTips = true;
			this.tabFeatures.Size = new System.Drawing.Size(280, 300);
			this.tabFeatures.TabIndex = 4;
			// 
			// tabPageCluster
			// 
			this.tabPageCluster.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageCluster.Controls.Add(this.clusterDisplaySettingsControl);
			this.tabPageCluster.Location = new System.Drawing.Point(4, 25);
			this.tabPageCluster.Margin = new System.Windows.Forms.Padding(4);
			this.tabPageCluster.Name = "tabPageCluster";
			this.tabPageCluster.Padding = new System.Windows.Forms.Padding(4);
			this.tabPageCluster.Size = new System.Drawing.Size(272, 271);
			this.tabPageCluster.TabIndex = 0;
			this.tabPageCluster.Text = "Cluster";
			// 
			// clusterDisplaySettingsControl
			// 
			this.clusterDisplaySettingsControl.DisplaySettings = clusterDisplaySettings1;
			this.clusterDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.clusterDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
			this.clusterDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
			this.clusterDisplaySettingsControl.Name = "clusterDisplaySettingsControl";
			this.clusterDisplaySettingsControl.Size = new System.Drawing.Size(264, 263);
			this.clusterDisplaySettingsControl.TabIndex = 5;
			this.clusterDisplaySettingsControl.Title = "";
			// 
			// tabPageHighlightCluster
			// 
			this.tabPageHighlightCluster.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageHighlightCluster.Controls.Add(this.displaySettingsControlCluster);
			this.tabPageHighlightCluster.Location = new System.Drawing.Point(4, 25);
			this.tabPageHighlightCluster.Margin = new System.Windows.Forms.Padding(4);
			this.tabPageHighlightCluster.Name = "tabPageHighlightCluster";
			this.tabPageHighlightCluster.Padding = new System.Windows.Forms.Padding(4);
			this.tabPageHighlightCluster.Size = new System.Drawing.Size(272, 271);
			this.tabPageHighlightCluster.TabIndex = 1;
			this.tabPageHighlightCluster.Text = "Highlight Cluster";
			// 
			// displaySettingsControlCluster
			// 
			this.displaySettingsControlCluster.DisplaySettings = clusterDisplaySettings2;
			this.displaySettingsControlCluster.Dock = System.Windows.Forms.DockStyle.Fill;
			this.displaySettingsControlCluster.Location = new System.Drawing.Point(4, 4);
			this.displaySettingsControlCluster.Margin = new System.Windows.Forms.Padding(4);
			this.displaySettingsControlCluster.Name = "displaySettingsControlCluster";
			this.displaySettingsControlCluster.Size = new System.Drawing.Size(264, 263);
			this.displaySettingsControlCluster.TabIndex = 6;
			this.displaySettingsControlCluster.Title = "";
			// 
			// LabelZ
			// 
			this.LabelZ.AutoSize = true;
			this.LabelZ.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelZ.Location = new System.Drawing.Point(11, 970);
			this.LabelZ.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelZ.Name = "LabelZ";
			this.LabelZ.Size = new System.Drawing.Size(110, 22);
			this.LabelZ.TabIndex = 18;
			this.LabelZ.Text = "Z index";
			this.LabelZ.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbEditable
			// 
			this.cbEditable.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbEditable, 2);
			this.cbEditable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbEditable.Location = new System.Drawing.Point(136, 932);
			this.cbEditable.Margin = new System.Windows.Forms.Padding(4);
			this.cbEditable.Name = "cbEditable";
			this.cbEditable.Size = new System.Drawing.Size(148, 30);
			this.cbEditable.TabIndex = 27;
			this.cbEditable.Text = "";
			this.cbEditable.UseVisualStyleBackColor = true;
			// 
			// LabelEditable
			// 
			this.LabelEditable.AutoSize = true;
			this.LabelEditable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelEditable.Location = new System.Drawing.Point(11, 932);
			this.LabelEditable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelEditable.Name = "LabelEditable";
			this.LabelEditable.Size = new System.Drawing.Size(110, 30);
			this.LabelEditable.TabIndex = 26;
			this.LabelEditable.Text = "Editable";
			this.LabelEditable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbVisible
			// 
			this.cbVisible.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbVisible, 2);
			this.cbVisible.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbVisible.Location = new System.Drawing.Point(136, 894);
			this.cbVisible.Margin = new System.Windows.Forms.Padding(4);
			this.cbVisible.Name = "cbVisible";
			this.cbVisible.Size = new System.Drawing.Size(148, 30);
			this.cbVisible.TabIndex = 25;
			this.cbVisible.Text = "";
			this.cbVisible.UseVisualStyleBackColor = true;
			// 
			// LabelVisible
			// 
			this.LabelVisible.AutoSize = true;
			this.LabelVisible.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelVisible.Location = new System.Drawing.Point(11, 894);
			this.LabelVisible.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelVisible.Name = "LabelVisible";
			this.LabelVisible.Size = new System.Drawing.Size(110, 30);
			this.LabelVisible.TabIndex = 24;
			this.LabelVisible.Text = "Visible";
			this.LabelVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// LabelShowDescription
			// 
			this.LabelShowDescription.AutoSize = true;
			this.LabelShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelShowDescription.Location = new System.Drawing.Point(11, 742);
			this.LabelShowDescription.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelShowDescription.Name = "LabelShowDescription";
			this.LabelShowDescription.Size = new System.Drawing.Size(110, 30);
			this.LabelShowDescription.TabIndex = 14;
			this.LabelShowDescription.Text = "Show description";
			this.LabelShowDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbShowDescription
			// 
			this.cbShowDescription.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbShowDescription, 2);
			this.cbShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbShowDescription.Location = new System.Drawing.Point(136, 742);
			this.cbShowDescription.Margin = new System.Windows.Forms.Padding(4);
			this.cbShowDescription.Name = "cbShowDescription";
			this.cbShowDescription.Size = new System.Drawing.Size(148, 30);
			this.cbShowDescription.TabIndex = 16;
			this.cbShowDescription.Text = "";
			this.cbShowDescription.UseVisualStyleBackColor = true;
			// 
			// LabelInspectable
			// 
			this.LabelInspectable.AutoSize = true;
			this.LabelInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelInspectable.Location = new System.Drawing.Point(11, 780);
			this.LabelInspectable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelInspectable.Name = "LabelInspectable";
			this.LabelInspectable.Size = new System.Drawing.Size(110, 30);
			this.LabelInspectable.TabIndex = 20;
			this.LabelInspectable.Text = "Inspectable";
			this.LabelInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbInspectable
			// 
			this.cbInspectable.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbInspectable, 2);
			this.cbInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbInspectable.Location = new System.Drawing.Point(136, 780);
			this.cbInspectable.Margin = new System.Windows.Forms.Padding(4);
			this.cbInspectable.Name = "cbInspectable";
			this.cbInspectable.Size = new System.Drawing.Size(148, 30);
			this.cbInspectable.TabIndex = 17;
			this.cbInspectable.Text = "Inspectable";
			this.cbInspectable.UseVisualStyleBackColor = true;
			// 
			// LabelClickable
			// 
			this.LabelClickable.AutoSize = true;
			this.LabelClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelClickable.Location = new System.Drawing.Point(11, 818);
			this.LabelClickable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelClickable.Name = "LabelClickable";
			this.LabelClickable.Size = new System.Drawing.Size(110, 30);
			this.LabelClickable.TabIndex = 21;
			this.LabelClickable.Text = "Clickable";
			this.LabelClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbClickable
			// 
			this.cbClickable.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbClickable, 2);
			this.cbClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbClickable.Location = new System.Drawing.Point(136, 818);
			this.cbClickable.Margin = new System.Windows.Forms.Padding(4);
			this.cbClickable.Name = "cbClickable";
			this.cbClickable.Size = new System.Drawing.Size(148, 30);
			this.cbClickable.TabIndex = 23;
			this.cbClickable.Text = "Clickable";
			this.cbClickable.UseVisualStyleBackColor = true;
			// 
			// LabelDoubleClickable
			// 
			this.LabelDoubleClickable.AutoSize = true;
			this.LabelDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelDoubleClickable.Location = new System.Drawing.Point(11, 856);
			this.LabelDoubleClickable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelDoubleClickable.Name = "LabelDoubleClickable";
			this.LabelDoubleClickable.Size = new System.Drawing.Size(110, 30);
			this.LabelDoubleClickable.TabIndex = 30;
			this.LabelDoubleClickable.Text = "Double clickable";
			this.LabelDoubleClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbDoubleClickable
			// 
			this.cbDoubleClickable.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbDoubleClickable, 2);
			this.cbDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbDoubleClickable.Location = new System.Drawing.Point(136, 856);
			this.cbDoubleClickable.Margin = new System.Windows.Forms.Padding(4);
			this.cbDoubleClickable.Name = "cbDoubleClickable";
			this.cbDoubleClickable.Size = new System.Drawing.Size(148, 30);
			this.cbDoubleClickable.TabIndex = 22;
			this.cbDoubleClickable.Text = "Double Clickable";
			this.cbDoubleClickable.UseVisualStyleBackColor = true;
			// 
			// buttonLoadImage
			// 
			this.buttonLoadImage.Dock = System.Windows.Forms.DockStyle.Right;
			this.buttonLoadImage.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
			this.buttonLoadImage.Location = new System.Drawing.Point(136, 1028);
			this.buttonLoadImage.Margin = new System.Windows.Forms.Padding(4);
			this.buttonLoadImage.Name = "buttonLoadImage";
			this.buttonLoadImage.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.buttonLoadImage.Size = new System.Drawing.Size(44, 40);
			this.buttonLoadImage.TabIndex = 31;
			this.buttonLoadImage.Text = "Apply";
			this.buttonLoadImage.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.buttonLoadImage.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.buttonLoadImage.UseVisualStyleBackColor = true;
			// 
			// labelErrorMessage
			// 
			this.labelErrorMessage.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.labelErrorMessage, 3);
			this.labelErrorMessage.Dock = System.Windows.Forms.DockStyle.Fill;
			this.labelErrorMessage.ForeColor = System.Drawing.Color.Red;
			this.labelErrorMessage.Location = new System.Drawing.Point(11, 1000);
			this.labelErrorMessage.Margin = new System.Windows.Forms.Padding(11, 4, 8, 4);
			this.labelErrorMessage.Name = "labelErrorMessage";
			this.labelErrorMessage.Size = new System.Drawing.Size(269, 20);
			this.labelErrorMessage.TabIndex = 29;
			this.labelErrorMessage.Text = "Error message";
			this.labelErrorMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabControl1
			// 
			this.tableLayout.SetColumnSpan(this.tabControl1, 3);
			this.tabControl1.Controls.Add(this.tabPageLayer);
			this.tabControl1.Controls.Add(this.tabPageHighlight);
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.Location = new System.Drawing.Point(4, 408);
			this.tabControl1.Margin = new System.Windows.Forms.Padding(4);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(280, 250);
			this.tabControl1.TabIndex = 8;
			// 
			// tabPageLayer
			// 
			this.tabPageLayer.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageLayer.Controls.Add(this.bubblePinDisplaySettingsControl);
			this.tabPageLayer.Location = new System.Drawing.Point(4, 25);
			this.tabPageLayer.Margin = new System.Windows.Forms.Padding(4);
			this.tabPageLayer.Name = "tabPageLayer";
			this.tabPageLayer.Padding = new System.Windows.Forms.Padding(4);
			this.tabPageLayer.Size = new System.Drawing.Size(272, 221);
			this.tabPageLayer.TabIndex = 0;
			this.tabPageLayer.Text = "Layer";
			// 
			// bubblePinDisplaySettingsControl
			// 
			bubblePinDisplaySettings1.Size = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerSizeOption.Small;
			bubblePinDisplaySettings1.TextFontFamily = "Arial";
			bubblePinDisplaySettings1.TextFontSize = 12;
			bubblePinDisplaySettings1.TextFontStyle = System.Drawing.FontStyle.Regular;
			bubblePinDisplaySettings1.TextPosition = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerTextPositionOption.Bottom;
			this.bubblePinDisplaySettingsControl.DisplaySettings = bubblePinDisplaySettings1;
			this.bubblePinDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.bubblePinDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
			this.bubblePinDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
			this.bubblePinDisplaySettingsControl.Name = "bubblePinDisplaySettingsControl";
			this.bubblePinDisplaySettingsControl.Size = new System.Drawing.Size(264, 213);
			this.bubblePinDisplaySettingsControl.TabIndex = 9;
			this.bubblePinDisplaySettingsControl.Title = "";
			// 
			// tabPageHighlight
			// 
			this.tabPageHighlight.BackColor = System.Drawing.SystemColors.Control;
			this.tabPageHighlight.Controls.Add(this.displaySettingsControlHighlight);
			this.tabPageHighlight.Location = new System.Drawing.Point(4, 25);
			this.tabPageHighlight.Margin = new System.Windows.Forms.Padding(4);
			this.tabPageHighlight.Name = "tabPageHighlight";
			this.tabPageHighlight.Padding = new System.Windows.Forms.Padding(4);
			this.tabPageHighlight.Size = new System.Drawing.Size(272, 221);
			this.tabPageHighlight.TabIndex = 1;
			this.tabPageHighlight.Text = "Highlight";
			// 
			// displaySettingsControlHighlight
			// 
			bubblePinDisplaySettings2.Size = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerSizeOption.Small;
			bubblePinDisplaySettings2.TextFontFamily = "Arial";
			bubblePinDisplaySettings2.TextFontSize = 12;
			bubblePinDisplaySettings2.TextFontStyle = System.Drawing.FontStyle.Regular;
			bubblePinDisplaySettings2.TextPosition = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerTextPositionOption.Bottom;
			this.displaySettingsControlHighlight.DisplaySettings = bubblePinDisplaySettings2;
			this.displaySettingsControlHighlight.Dock = System.Windows.Forms.DockStyle.Fill;
			this.displaySettingsControlHighlight.Location = new System.Drawing.Point(4, 4);
			this.displaySettingsControlHighlight.Margin = new System.Windows.Forms.Padding(4);
			this.displaySettingsControlHighlight.Name = "displaySettingsControlHighlight";
			this.displaySettingsControlHighlight.Size = new System.Drawing.Size(264, 213);
			this.displaySettingsControlHighlight.TabIndex = 10;
			this.displaySettingsControlHighlight.Title = "";
			// 
			// tbZIndex
			// 
			this.tableLayout.SetColumnSpan(this.tbZIndex, 2);
			this.tbZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tbZIndex.Location = new System.Drawing.Point(136, 970);
			this.tbZIndex.Margin = new System.Windows.Forms.Padding(4);
			this.tbZIndex.Name = "tbZIndex";
			this.tbZIndex.Size = new System.Drawing.Size(148, 22);
			this.tbZIndex.TabIndex = 28;
			this.tbZIndex.Text = "";
			// 
			// buttonApply
			// 
			this.buttonApply.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
			this.buttonApply.Location = new System.Drawing.Point(188, 1028);
			this.buttonApply.Margin = new System.Windows.Forms.Padding(4);
			this.buttonApply.Name = "buttonApply";
			this.buttonApply.Size = new System.Drawing.Size(96, 40);
			this.buttonApply.TabIndex = 32;
			this.buttonApply.Text = "Apply";
			this.buttonApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.buttonApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.buttonApply.UseVisualStyleBackColor = true;
			// 
			// LabelInspectableCluster
			// 
			this.LabelInspectableCluster.AutoSize = true;
			this.LabelInspectableCluster.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelInspectableCluster.Location = new System.Drawing.Point(11, 666);
			this.LabelInspectableCluster.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelInspectableCluster.Name = "LabelInspectableCluster";
			this.LabelInspectableCluster.Size = new System.Drawing.Size(110, 30);
			this.LabelInspectableCluster.TabIndex = 11;
			this.LabelInspectableCluster.Text = "Inspectable";
			this.LabelInspectableCluster.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// LabelClickableCluster
			// 
			this.LabelClickableCluster.AutoSize = true;
			this.LabelClickableCluster.Dock = System.Windows.Forms.DockStyle.Fill;
			this.LabelClickableCluster.Location = new System.Drawing.Point(11, 704);
			this.LabelClickableCluster.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			this.LabelClickableCluster.Name = "LabelClickableCluster";
			this.LabelClickableCluster.Size = new System.Drawing.Size(110, 30);
			this.LabelClickableCluster.TabIndex = 13;
			this.LabelClickableCluster.Text = "Clickable";
			this.LabelClickableCluster.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbInspectableCluster
			// 
			this.cbInspectableCluster.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbInspectableCluster, 2);
			this.cbInspectableCluster.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbInspectableCluster.Location = new System.Drawing.Point(136, 666);
			this.cbInspectableCluster.Margin = new System.Windows.Forms.Padding(4);
			this.cbInspectableCluster.Name = "cbInspectableCluster";
			this.cbInspectableCluster.Size = new System.Drawing.Size(148, 30);
			this.cbInspectableCluster.TabIndex = 12;
			this.cbInspectableCluster.Text = "";
			this.cbInspectableCluster.UseVisualStyleBackColor = true;
			// 
			// cbClickableCluster
			// 
			this.cbClickableCluster.AutoSize = true;
			this.tableLayout.SetColumnSpan(this.cbClickableCluster, 2);
			this.cbClickableCluster.Dock = System.Windows.Forms.DockStyle.Fill;
			this.cbClickableCluster.Location = new System.Drawing.Point(136, 704);
			this.cbClickableCluster.Margin = new System.Windows.Forms.Padding(4);
			this.cbClickableCluster.Name = "cbClickableCluster";
			this.cbClickableCluster.Size = new System.Drawing.Size(148, 30);
			this.cbClickableCluster.TabIndex = 19;
			this.cbClickableCluster.Text = "";
			this.cbClickableCluster.UseVisualStyleBackColor = true;
			// 
			// contentControl2
			// 
			this.tableLayout.SetColumnSpan(this.contentControl2, 3);
			this.contentControl2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.contentControl2.Location = new System.Drawing.Point(4, 4);
			this.contentControl2.Margin = new System.Windows.Forms.Padding(4);
			this.contentControl2.Name = "contentControl2";
			this.contentControl2.Size = new System.Drawing.Size(280, 40);
			this.contentControl2.TabIndex = 3;
			this.contentControl2.Title = "Highlight Cluster";
			// 
			// contentControl1
			// 
			this.tableLayout.SetColumnSpan(this.contentControl1, 3);
			this.contentControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.contentControl1.Location = new System.Drawing.Point(4, 360);
			this.contentControl1.Margin = new System.Windows.Forms.Padding(4);
			this.contentControl1.Name = "contentControl1";
			this.contentControl1.Size = new System.Drawing.Size(280, 40);
			this.contentControl1.TabIndex = 7;
			this.contentControl1.Title = "Cluster";
			// 
			// tableLayout
			// 
			this.tableLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tableLayout.ColumnCount = 3;
			this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayout.Controls.Add(this.tabFeatures, 0, 1);
			this.tableLayout.Controls.Add(this.LabelZ, 0, 12);
			this.tableLayout.Controls.Add(this.cbEditable, 1, 11);
			this.tableLayout.Controls.Add(this.LabelEditable, 0, 11);
			this.tableLayout.Controls.Add(this.cbVisible, 1, 10);
			this.tableLayout.Controls.Add(this.LabelVisible, 0, 10);
			this.tableLayout.Controls.Add(this.LabelShowDescription, 0, 6);
			this.tableLayout.Controls.Add(this.cbShowDescription, 1, 6);
			this.tableLayout.Controls.Add(this.LabelInspectable, 0, 7);
			this.tableLayout.Controls.Add(this.cbInspectable, 1, 7);
			this.tableLayout.Controls.Add(this.LabelClickable, 0, 8);
			this.tableLayout.Controls.Add(this.cbClickable, 1, 8);
			this.tableLayout.Controls.Add(this.LabelDoubleClickable, 0, 9);
			this.tableLayout.Controls.Add(this.cbDoubleClickable, 1, 9);
			this.tableLayout.Controls.Add(this.buttonLoadImage, 1, 14);
			this.tableLayout.Controls.Add(this.labelErrorMessage, 0, 13);
			this.tableLayout.Controls.Add(this.tabControl1, 0, 3);
			this.tableLayout.Controls.Add(this.tbZIndex, 1, 12);
			this.tableLayout.Controls.Add(this.buttonApply, 2, 14);
			this.tableLayout.Controls.Add(this.LabelInspectableCluster, 0, 4);
			this.tableLayout.Controls.Add(this.LabelClickableCluster, 0, 5);
			this.tableLayout.Controls.Add(this.cbInspectableCluster, 1, 4);
			this.tableLayout.Controls.Add(this.cbClickableCluster, 1, 5);
			this.tableLayout.Controls.Add(this.contentControl2, 0, 0);
			this.tableLayout.Controls.Add(this.contentControl1, 0, 2);
			this.tableLayout.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayout.Location = new System.Drawing.Point(4, 21);
			this.tableLayout.Margin = new System.Windows.Forms.Padding(4);
			this.tableLayout.Name = "tableLayout";
			this.tableLayout.RowCount = 16;
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.tableLayout.Size = new System.Drawing.Size(288, 1100);
			this.tableLayout.TabIndex = 2;
			// 
			// groupBoxLayer
			// 
			this.groupBoxLayer.Controls.Add(this.tableLayout);
			this.groupBoxLayer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupBoxLayer.Location = new System.Drawing.Point(0, 0);
			this.groupBoxLayer.Margin = new System.Windows.Forms.Padding(4);
			this.groupBoxLayer.Name = "groupBoxLayer";
			this.groupBoxLayer.Padding = new System.Windows.Forms.Padding(4);
			this.groupBoxLayer.Size = new System.Drawing.Size(296, 1125);
			this.groupBoxLayer.TabIndex = 1;
			this.groupBoxLayer.TabStop = false;
			this.groupBoxLayer.Text = "ClusterableBubblePin layer";
			// 
			// ClusterableBubblePinLayerPropertiesControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.groupBoxLayer);
			this.Name = "ClusterableBubblePinLayerPropertiesControl";
			this.Size = new System.Drawing.Size(296, 1125);
			this.tabFeatures.ResumeLayout(false);
			this.tabPageCluster.ResumeLayout(false);
			this.tabPageHighlightCluster.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPageLayer.ResumeLayout(false);
			this.tabPageHighlight.ResumeLayout(false);
			this.tableLayout.ResumeLayout(false);
			this.tableLayout.PerformLayout();
			this.groupBoxLayer.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
