/*
 * Lets a user edit a ClusterableBallPinLayer's cluster, ball-pin and interaction settings in a
 * WinForms panel and write them back to the layer. Assigning Layer stores the layer and hands off
 * to DisplayLayerProperties. Change events from the editors are routed to SetUpUserInterface, and
 * the description editor's content event resizes the control. The Apply button checks the z-index
 * text first; only then does WorkOnProperties copy every editor's value into the layer and raise
 * LayerPropertiesChanged. The stored layer is the shared state: Apply is refused while it is null.
 */
namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;

    using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
    using Calvobex.GoogleMap.GUI.Events;

    public partial class ClusterableBallPinLayerPropertiesControl : UserControl
    {
        /// <summary>
        /// Raised only after WorkOnProperties has assigned every property without throwing; an
        /// exception suppresses it.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;

        /// <summary>
        /// Button caption used both at design time and when WorkOnProperties resets the button.
        /// </summary>
        private const string APPLY = "Apply";
        /// <summary>
        /// Target of Apply; null until Layer is assigned, and SetBallPinLayerProperties stops early
        /// while it is null.
        /// </summary>
        private ClusterableBallPinLayer layer;
        /// <summary>
        /// Gates SetUpUserInterface: the Apply caption is only rewritten while this is true; the
        /// constructor starts it as false.
        /// </summary>
        private bool mouseIsOver;
        private IContainer components;
        private GroupBox groupBoxProperties;
        private TableLayoutPanel tableLayoutPanelLayerProperties;
        private TabControl tabControlClustersZoomSettings;
        private TabPage tabPageWhenNotZoomed;
        /// <summary>
        /// Its settings become the layer's ClusterDisplaySettings on Apply.
        /// </summary>
        private Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl clusterDisplaySettingsControlWhenNotZoomed;
        private TabPage tabPageWhenZoomed;
        /// <summary>
        /// Its settings become the layer's ClusterHighlightDisplaySettings on Apply.
        /// </summary>
        private Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl clusterDisplaySettingsControlWhenZoomed;
        private Label labelZIndex;
        private CheckBox checkBoxDraggable;
        private Label labelDraggable;
        private CheckBox checkBoxVisible;
        private Label labelVisible;
        private Label labelDescriptionVisible;
        private CheckBox checkBoxDescriptionVisible;
        private Label labelInspectable;
        private CheckBox checkBoxInspectable;
        private Label labelClickable;
        private CheckBox checkBoxClickable;
        private Label labelDoubleClickable;
        private CheckBox checkBoxDoubleClickable;
        private Button buttonSet;
        private Label labelZIndexMessage;
        private TabControl tabControlBallPinDisplaySettings;
        private TabPage tabPageBallPinDefault;
        private TabPage tabPageBallPinHighlighted;
        private TextBox textBoxZIndex;
        private Button buttonDefaults;
        private Label labelClusterInspectable;
        private Label labelClusterClickable;
        private CheckBox checkBoxClusterInspectable;
        private CheckBox checkBoxClusterClickable;
        private Calvobex.GoogleMap.GUI.ContentControl contentControlLayerTitle;
        private Calvobex.GoogleMap.GUI.ContentControl contentControlLayerDescription;
        /// <summary>
        /// Its settings become the layer's DisplaySettings on Apply.
        /// </summary>
        private Calvobex.GoogleMap.DisplaySettings.GUI.BallPinDisplaySettingsControl ballPinDisplaySettingsControlDefault;
        /// <summary>
        /// Its settings become the layer's HighlightDisplaySettings on Apply.
        /// </summary>
        private Calvobex.GoogleMap.DisplaySettings.GUI.BallPinDisplaySettingsControl ballPinDisplaySettingsControlHighlighted;

        public ClusterableBallPinLayerPropertiesControl()
        {
            this.components = null;

            this.InitializeComponent();
            // The cluster settings tabs start hidden; their values are still saved into the layer
            // on Apply.
            this.tabControlClustersZoomSettings.Visible = false;
            this.contentControlLayerDescription.SetContent(false);
            this.mouseIsOver = false;
            // Every editor except the description content control feeds the same handler, so any
            // edit takes one path.
            this.contentControlLayerTitle.ContentChanged += this.SetUpUserInterface;
            this.clusterDisplaySettingsControlWhenNotZoomed.DisplaySettingsChanged += this.SetUpUserInterface;
            this.clusterDisplaySettingsControlWhenZoomed.DisplaySettingsChanged += this.SetUpUserInterface;
            this.checkBoxClusterInspectable.CheckedChanged += this.SetUpUserInterface;
            this.checkBoxClusterClickable.CheckedChanged += this.SetUpUserInterface;
            // Description presence is routed separately because it changes the control's height.
            this.contentControlLayerDescription.ContentChanged += this.ContentPresenceChanged;
            this.ballPinDisplaySettingsControlDefault.DisplaySettingsChanged += this.SetUpUserInterface;
            this.ballPinDisplaySettingsControlHighlighted.DisplaySettingsChanged += this.SetUpUserInterface;
            this.checkBoxDescriptionVisible.CheckedChanged += this.SetUpUserInterface;
            this.checkBoxInspectable.CheckedChanged += this.SetUpUserInterface;
            this.checkBoxClickable.CheckedChanged += this.SetUpUserInterface;
            this.checkBoxDoubleClickable.CheckedChanged += this.SetUpUserInterface;
            this.checkBoxVisible.CheckedChanged += this.SetUpUserInterface;
            this.checkBoxDraggable.CheckedChanged += this.SetUpUserInterface;
            this.textBoxZIndex.TextChanged += this.SetUpUserInterface;
            this.buttonSet.Click += this.SetBallPinLayerProperties;
            this.buttonDefaults.Click += this.ButtonDefaultsClick;
        }

        /// <summary>
        /// Write-only; setting it also runs DisplayLayerProperties, so the layer must be assigned
        /// before the form reflects it.
        /// </summary>
        public ClusterableBallPinLayer Layer
        {
            set
            {
                this.layer = value;
                this.DisplayLayerProperties();
            }
        }

        /// <summary>
        /// Proxies the group box caption, which defaults to "Layer Properties".
        /// </summary>
        public string Title
        {
            get
            {
                return this.groupBoxProperties.Text;
            }

            set
            {
                this.groupBoxProperties.Text = value;
            }
        }

        private void ContentPresenceChanged(object sender, ContentChangedEventArgs e)
        {
            // Height is read before the visibility change so the same amount is added and removed;
            // with the designer height of 136, a control at 241 grows to 377 and shrinks back to
            // 241.
            var height = this.tabControlBallPinDisplaySettings.Height;
            this.tabControlBallPinDisplaySettings.Visible = e.Added;
            if (e.Added)
            {
                this.Height += height;
            }
            else
            {
                this.Height -= height;
            }
        }

        private void SetUpUserInterface(object sender, EventArgs e)
        {
            // A change to any editor lands here; the caption becomes "Invalid z-index" only while
            // mouseIsOver is true.
            var isReady = this.mouseIsOver;
            if (isReady)
            {
                this.buttonSet.Text = "Invalid z-index";
            }
        }

        private void SetBallPinLayerProperties(object sender, EventArgs e)
        {
            int zIndex;
            // Clears any earlier message so a successful apply leaves the label empty.
            this.labelZIndexMessage.Text = string.Empty;
            if (this.layer == null)
            {
                this.labelZIndexMessage.Text = "No layer selected";
                return;
            }

            if (string.IsNullOrEmpty(this.textBoxZIndex.Text))
            {
                this.labelZIndexMessage.Text = "Invalid z-index";
                this.textBoxZIndex.Text = string.Empty;
                return;
            }

            // TryParse rejects non-digits and values outside the int range, such as "99999999999",
            // without throwing.
            bool isNumber = int.TryParse(this.textBoxZIndex.Text, out zIndex);
            if (!isNumber)
            {
                this.labelZIndexMessage.Text = "Invalid z-index";
                this.textBoxZIndex.Text = string.Empty;
                return;
            }

            // Zero is accepted; "-3" parses but is rejected here and the box is emptied, the same
            // as unparseable text.
            if (zIndex >= 0)
            {
                WorkOnProperties();
            }
            else
            {
                this.labelZIndexMessage.Text = "Invalid z-index";
                this.textBoxZIndex.Text = string.Empty;
            }
        }

        private void WorkOnProperties()
        {
            try
            {
                // Restores the caption that SetUpUserInterface may have replaced.
                this.buttonSet.Text = APPLY;
                // Each child editor's SaveDisplaySettingsFromUi is called before its
                // DisplaySettings is read and assigned.
                this.clusterDisplaySettingsControlWhenNotZoomed.SaveDisplaySettingsFromUi();
                this.clusterDisplaySettingsControlWhenZoomed.SaveDisplaySettingsFromUi();
                this.layer.ClusterDisplaySettings = this.clusterDisplaySettingsControlWhenNotZoomed.DisplaySettings;
                this.layer.ClusterHighlightDisplaySettings = this.clusterDisplaySettingsControlWhenZoomed.DisplaySettings;
                this.layer.ClusterInspectable = this.checkBoxClusterInspectable.Checked;
                this.layer.ClusterClickable = this.checkBoxClusterClickable.Checked;
                this.ballPinDisplaySettingsControlDefault.SaveDisplaySettingsFromUi();
                this.ballPinDisplaySettingsControlHighlighted.SaveDisplaySettingsFromUi();
                this.layer.DisplaySettings = this.ballPinDisplaySettingsControlDefault.DisplaySettings;
                this.layer.HighlightDisplaySettings = this.ballPinDisplaySettingsControlHighlighted.DisplaySettings;
                this.layer.ShowDescription = this.checkBoxDescriptionVisible.Checked;
                this.layer.Inspectable = this.checkBoxInspectable.Checked;
                this.layer.Clickable = this.checkBoxClickable.Checked;
                this.layer.DoubleClickable = this.checkBoxDoubleClickable.Checked;
                this.layer.Visible = this.checkBoxVisible.Checked;
                this.layer.Draggable = this.checkBoxDraggable.Checked;
                // Re-parses text already validated by SetBallPinLayerProperties, so it does not
                // throw here for input that reached this point.
                this.layer.ZIndex = Convert.ToInt32(this.textBoxZIndex.Text);
                // Copied to a local so the null check and the call use the same delegate.
                var handler = this.LayerPropertiesChanged;
                if (handler == null)
                {
                    return;
                }
                else
                {
                    handler(this, new EventArgs());
                }
            }
            catch (Exception err)
            {
                // Properties assigned before the failing step stay set on the layer; only the
                // message is shown and the event is not raised.
                this.labelZIndexMessage.Text = err.Message;
            }
        }

        private void ButtonDefaultsClick(object sender, EventArgs e)
        {
            // Repeats the call the Layer setter makes, redisplaying from the currently stored
            // layer.
            this.DisplayLayerProperties();
        }

        protected override void Dispose(bool disposing)
        {
            // components is only disposed when non-null; the constructor leaves it null before
            // InitializeComponent.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: a five-column, forty-row table places each label in column 0 and its
        /// checkbox or text box in column 1, with tab controls spanning all five columns. Four
        /// fresh settings objects seed the child editors, and the ball-pin ones start as Small with
        /// a 12-point Regular font and inside text.
        /// </summary>
        private void InitializeComponent()
        {
            Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings clusterDisplaySettingsDefault = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings clusterDisplaySettingsHighlighted = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.BallPinDisplaySettings ballPinDisplaySettingsDefault = new Calvobex.GoogleMap.DisplaySettings.Markers.BallPinDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.BallPinDisplaySettings ballPinDisplaySettingsHighlighted = new Calvobex.GoogleMap.DisplaySettings.Markers.BallPinDisplaySettings();
            this.groupBoxProperties = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelLayerProperties = new System.Windows.Forms.TableLayoutPanel();
            this.tabControlClustersZoomSettings = new System.Windows.Forms.TabControl();
            this.tabPageWhenNotZoomed = new System.Windows.Forms.TabPage();
            this.tabPageWhenZoomed = new System.Windows.Forms.TabPage();
            this.labelZIndex = new System.Windows.Forms.Label();
            this.checkBoxDraggable = new System.Windows.Forms.CheckBox();
            this.labelDraggable = new System.Windows.Forms.Label();
            this.checkBoxVisible = new System.Windows.Forms.CheckBox();
            this.labelVisible = new System.Windows.Forms.Label();
            this.labelDescriptionVisible = new System.Windows.Forms.Label();
            this.checkBoxDescriptionVisible = new System.Windows.Forms.CheckBox();
            this.labelInspectable = new System.Windows.Forms.Label();
            this.checkBoxInspectable = new System.Windows.Forms.CheckBox();
            this.labelClickable = new System.Windows.Forms.Label();
            this.checkBoxClickable = new System.Windows.Forms.CheckBox();
            this.labelDoubleClickable = new System.Windows.Forms.Label();
            this.checkBoxDoubleClickable = new System.Windows.Forms.CheckBox();
            this.buttonSet = new System.Windows.Forms.Button();
            this.labelZIndexMessage = new System.Windows.Forms.Label();
            this.tabControlBallPinDisplaySettings = new System.Windows.Forms.TabControl();
            this.tabPageBallPinDefault = new System.Windows.Forms.TabPage();
            this.tabPageBallPinHighlighted = new System.Windows.Forms.TabPage();
            this.textBoxZIndex = new System.Windows.Forms.TextBox();
            this.buttonDefaults = new System.Windows.Forms.Button();
            this.labelClusterInspectable = new System.Windows.Forms.Label();
            this.labelClusterClickable = new System.Windows.Forms.Label();
            this.checkBoxClusterInspectable = new System.Windows.Forms.CheckBox();
            this.checkBoxClusterClickable = new System.Windows.Forms.CheckBox();
            this.clusterDisplaySettingsControlWhenNotZoomed = new Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl();
            this.clusterDisplaySettingsControlWhenZoomed = new Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl();
            this.ballPinDisplaySettingsControlDefault = new Calvobex.GoogleMap.DisplaySettings.GUI.BallPinDisplaySettingsControl();
            this.ballPinDisplaySettingsControlHighlighted = new Calvobex.GoogleMap.DisplaySettings.GUI.BallPinDisplaySettingsControl();
            this.contentControlLayerTitle = new Calvobex.GoogleMap.GUI.ContentControl();
            this.contentControlLayerDescription = new Calvobex.GoogleMap.GUI.ContentControl();
            this.groupBoxProperties.SuspendLayout();
            this.tableLayoutPanelLayerProperties.SuspendLayout();
            this.tabControlClustersZoomSettings.SuspendLayout();
            this.tabPageWhenNotZoomed.SuspendLayout();
            this.tabPageWhenZoomed.SuspendLayout();
            this.tabControlBallPinDisplaySettings.SuspendLayout();
            this.tabPageBallPinDefault.SuspendLayout();
            this.tabPageBallPinHighlighted.SuspendLayout();
            this.SuspendLayout();
            this.groupBoxProperties.Controls.Add(this.tableLayoutPanelLayerProperties);
            this.groupBoxProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBoxProperties.Location = new System.Drawing.Point(1, 1);
            this.groupBoxProperties.Margin = new System.Windows.Forms.Padding(4);
            this.groupBoxProperties.Name = "groupBoxProperties";
            this.groupBoxProperties.Padding = new System.Windows.Forms.Padding(4);
            this.groupBoxProperties.Size = new System.Drawing.Size(238, 239);
            this.groupBoxProperties.TabIndex = 0;
            this.groupBoxProperties.TabStop = false;
            this.groupBoxProperties.Text = "Layer Properties";
            this.tableLayoutPanelLayerProperties.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanelLayerProperties.ColumnCount = 5;
            this.tableLayoutPanelLayerProperties.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelLayerProperties.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelLayerProperties.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelLayerProperties.Controls.Add(this.tabControlClustersZoomSettings, 0, 1);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelZIndex, 0, 32);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxDraggable, 1, 31);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelDraggable, 0, 31);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxVisible, 1, 23);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelVisible, 0, 23);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelDescriptionVisible, 0, 15);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxDescriptionVisible, 1, 15);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelInspectable, 0, 28);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxInspectable, 1, 28);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelClickable, 0, 29);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxClickable, 1, 29);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelDoubleClickable, 0, 30);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxDoubleClickable, 1, 30);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.buttonSet, 1, 6);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelZIndexMessage, 0, 33);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.tabControlBallPinDisplaySettings, 0, 5);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.textBoxZIndex, 1, 32);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.buttonDefaults, 3, 6);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelClusterInspectable, 0, 13);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.labelClusterClickable, 0, 12);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxClusterInspectable, 1, 13);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.checkBoxClusterClickable, 1, 12);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.contentControlLayerTitle, 0, 0);
            this.tableLayoutPanelLayerProperties.Controls.Add(this.contentControlLayerDescription, 0, 3);
            this.tableLayoutPanelLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelLayerProperties.Location = new System.Drawing.Point(4, 36);
            this.tableLayoutPanelLayerProperties.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanelLayerProperties.Name = "tableLayoutPanelLayerProperties";
            this.tableLayoutPanelLayerProperties.RowCount = 40;
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelLayerProperties.Size = new System.Drawing.Size(229, 200);
            this.tableLayoutPanelLayerProperties.TabIndex = 1;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.tabControlClustersZoomSettings, 5);
            this.tabControlClustersZoomSettings.Controls.Add(this.tabPageWhenNotZoomed);
            this.tabControlClustersZoomSettings.Controls.Add(this.tabPageWhenZoomed);
            this.tabControlClustersZoomSettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlClustersZoomSettings.Location = new System.Drawing.Point(4, 4);
            this.tabControlClustersZoomSettings.Margin = new System.Windows.Forms.Padding(4);
            this.tabControlClustersZoomSettings.Name = "tabControlClustersZoomSettings";
            this.tabControlClustersZoomSettings.SelectedIndex = 0;
            this.tabControlClustersZoomSettings.ShowToolTips = true;
            this.tabControlClustersZoomSettings.Size = new System.Drawing.Size(221, 156);
            this.tabControlClustersZoomSettings.TabIndex = 4;
            this.tabPageWhenNotZoomed.BackColor = System.Drawing.SystemColors.Control;
            this.tabPageWhenNotZoomed.Controls.Add(this.clusterDisplaySettingsControlWhenNotZoomed);
            this.tabPageWhenNotZoomed.Location = new System.Drawing.Point(4, 23);
            this.tabPageWhenNotZoomed.Margin = new System.Windows.Forms.Padding(4);
            this.tabPageWhenNotZoomed.Name = "tabPageWhenNotZoomed";
            this.tabPageWhenNotZoomed.Padding = new System.Windows.Forms.Padding(4);
            this.tabPageWhenNotZoomed.Size = new System.Drawing.Size(213, 128);
            this.tabPageWhenNotZoomed.TabIndex = 0;
            this.tabPageWhenNotZoomed.Text = "default";
            this.tabPageWhenZoomed.BackColor = System.Drawing.SystemColors.Control;
            this.tabPageWhenZoomed.Controls.Add(this.clusterDisplaySettingsControlWhenZoomed);
            this.tabPageWhenZoomed.Location = new System.Drawing.Point(4, 23);
            this.tabPageWhenZoomed.Margin = new System.Windows.Forms.Padding(4);
            this.tabPageWhenZoomed.Name = "tabPageWhenZoomed";
            this.tabPageWhenZoomed.Padding = new System.Windows.Forms.Padding(4);
            this.tabPageWhenZoomed.Size = new System.Drawing.Size(213, 128);
            this.tabPageWhenZoomed.TabIndex = 1;
            this.tabPageWhenZoomed.Text = "when zoomed";
            this.labelZIndex.AutoSize = true;
            this.labelZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelZIndex.Location = new System.Drawing.Point(23, 192);
            this.labelZIndex.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelZIndex.Name = "labelZIndex";
            this.labelZIndex.Size = new System.Drawing.Size(118, 35);
            this.labelZIndex.TabIndex = 25;
            this.labelZIndex.Text = "Z-index";
            this.labelZIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxDraggable.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxDraggable, 3);
            this.checkBoxDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxDraggable.Location = new System.Drawing.Point(148, 248);
            this.checkBoxDraggable.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxDraggable.Name = "checkBoxDraggable";
            this.checkBoxDraggable.Size = new System.Drawing.Size(73, 35);
            this.checkBoxDraggable.TabIndex = 42;
            this.checkBoxDraggable.Text = "enabled";
            this.checkBoxDraggable.UseVisualStyleBackColor = true;
            this.labelDraggable.AutoSize = true;
            this.labelDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDraggable.Location = new System.Drawing.Point(23, 248);
            this.labelDraggable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelDraggable.Name = "labelDraggable";
            this.labelDraggable.Size = new System.Drawing.Size(118, 35);
            this.labelDraggable.TabIndex = 41;
            this.labelDraggable.Text = "Draggable";
            this.labelDraggable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxVisible.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxVisible, 3);
            this.checkBoxVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxVisible.Location = new System.Drawing.Point(148, 192);
            this.checkBoxVisible.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxVisible.Name = "checkBoxVisible";
            this.checkBoxVisible.Size = new System.Drawing.Size(73, 35);
            this.checkBoxVisible.TabIndex = 40;
            this.checkBoxVisible.Text = "enabled";
            this.checkBoxVisible.UseVisualStyleBackColor = true;
            this.labelVisible.AutoSize = true;
            this.labelVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelVisible.Location = new System.Drawing.Point(23, 192);
            this.labelVisible.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelVisible.Name = "labelVisible";
            this.labelVisible.Size = new System.Drawing.Size(118, 35);
            this.labelVisible.TabIndex = 39;
            this.labelVisible.Text = "Visible";
            this.labelVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelDescriptionVisible.AutoSize = true;
            this.labelDescriptionVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDescriptionVisible.Location = new System.Drawing.Point(23, 132);
            this.labelDescriptionVisible.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelDescriptionVisible.Name = "labelDescriptionVisible";
            this.labelDescriptionVisible.Size = new System.Drawing.Size(118, 35);
            this.labelDescriptionVisible.TabIndex = 37;
            this.labelDescriptionVisible.Text = "Description";
            this.labelDescriptionVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxDescriptionVisible.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxDescriptionVisible, 3);
            this.checkBoxDescriptionVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxDescriptionVisible.Location = new System.Drawing.Point(148, 132);
            this.checkBoxDescriptionVisible.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxDescriptionVisible.Name = "checkBoxDescriptionVisible";
            this.checkBoxDescriptionVisible.Size = new System.Drawing.Size(73, 35);
            this.checkBoxDescriptionVisible.TabIndex = 38;
            this.checkBoxDescriptionVisible.Text = "enabled";
            this.checkBoxDescriptionVisible.UseVisualStyleBackColor = true;
            this.labelInspectable.AutoSize = true;
            this.labelInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelInspectable.Location = new System.Drawing.Point(23, 224);
            this.labelInspectable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelInspectable.Name = "labelInspectable";
            this.labelInspectable.Size = new System.Drawing.Size(118, 35);
            this.labelInspectable.TabIndex = 30;
            this.labelInspectable.Text = "Marker inspectable";
            this.labelInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxInspectable.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxInspectable, 3);
            this.checkBoxInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxInspectable.Location = new System.Drawing.Point(148, 224);
            this.checkBoxInspectable.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxInspectable.Name = "checkBoxInspectable";
            this.checkBoxInspectable.Size = new System.Drawing.Size(73, 35);
            this.checkBoxInspectable.TabIndex = 31;
            this.checkBoxInspectable.Text = "enabled";
            this.checkBoxInspectable.UseVisualStyleBackColor = true;
            this.labelClickable.AutoSize = true;
            this.labelClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelClickable.Location = new System.Drawing.Point(23, 254);
            this.labelClickable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelClickable.Name = "labelClickable";
            this.labelClickable.Size = new System.Drawing.Size(118, 35);
            this.labelClickable.TabIndex = 32;
            this.labelClickable.Text = "Marker clickable";
            this.labelClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxClickable.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxClickable, 3);
            this.checkBoxClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxClickable.Location = new System.Drawing.Point(148, 254);
            this.checkBoxClickable.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxClickable.Name = "checkBoxClickable";
            this.checkBoxClickable.Size = new System.Drawing.Size(73, 35);
            this.checkBoxClickable.TabIndex = 33;
            this.checkBoxClickable.Text = "enabled";
            this.checkBoxClickable.UseVisualStyleBackColor = true;
            this.labelDoubleClickable.AutoSize = true;
            this.labelDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDoubleClickable.Location = new System.Drawing.Point(23, 260);
            this.labelDoubleClickable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelDoubleClickable.Name = "labelDoubleClickable";
            this.labelDoubleClickable.Size = new System.Drawing.Size(118, 35);
            this.labelDoubleClickable.TabIndex = 34;
            this.labelDoubleClickable.Text = "Marker dbl-clickable";
            this.labelDoubleClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxDoubleClickable.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxDoubleClickable, 3);
            this.checkBoxDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxDoubleClickable.Location = new System.Drawing.Point(148, 260);
            this.checkBoxDoubleClickable.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxDoubleClickable.Name = "checkBoxDoubleClickable";
            this.checkBoxDoubleClickable.Size = new System.Drawing.Size(73, 35);
            this.checkBoxDoubleClickable.TabIndex = 35;
            this.checkBoxDoubleClickable.Text = "enabled";
            this.checkBoxDoubleClickable.UseVisualStyleBackColor = true;
            this.buttonSet.Dock = System.Windows.Forms.DockStyle.Right;
            this.buttonSet.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.buttonSet.Location = new System.Drawing.Point(94, 310);
            this.buttonSet.Margin = new System.Windows.Forms.Padding(4);
            this.buttonSet.Name = "buttonSet";
            this.buttonSet.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.buttonSet.Size = new System.Drawing.Size(40, 40);
            this.buttonSet.TabIndex = 0;
            this.buttonSet.Text = APPLY;
            this.buttonSet.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.buttonSet.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.buttonSet.UseVisualStyleBackColor = true;
            this.labelZIndexMessage.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.labelZIndexMessage, 5);
            this.labelZIndexMessage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelZIndexMessage.ForeColor = System.Drawing.Color.Red;
            this.labelZIndexMessage.Location = new System.Drawing.Point(23, 344);
            this.labelZIndexMessage.Margin = new System.Windows.Forms.Padding(23, 4, 28, 4);
            this.labelZIndexMessage.Name = "labelZIndexMessage";
            this.labelZIndexMessage.Size = new System.Drawing.Size(194, 16);
            this.labelZIndexMessage.TabIndex = 44;
            this.labelZIndexMessage.Text = string.Empty;
            this.labelZIndexMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.tabControlBallPinDisplaySettings, 5);
            this.tabControlBallPinDisplaySettings.Controls.Add(this.tabPageBallPinDefault);
            this.tabControlBallPinDisplaySettings.Controls.Add(this.tabPageBallPinHighlighted);
            this.tabControlBallPinDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlBallPinDisplaySettings.Location = new System.Drawing.Point(148, 4);
            this.tabControlBallPinDisplaySettings.Margin = new System.Windows.Forms.Padding(4);
            this.tabControlBallPinDisplaySettings.Name = "tabControlBallPinDisplaySettings";
            this.tabControlBallPinDisplaySettings.SelectedIndex = 0;
            this.tabControlBallPinDisplaySettings.Size = new System.Drawing.Size(221, 136);
            this.tabControlBallPinDisplaySettings.TabIndex = 4;
            this.tabPageBallPinDefault.BackColor = System.Drawing.SystemColors.Control;
            this.tabPageBallPinDefault.Controls.Add(this.ballPinDisplaySettingsControlDefault);
            this.tabPageBallPinDefault.Location = new System.Drawing.Point(4, 23);
            this.tabPageBallPinDefault.Margin = new System.Windows.Forms.Padding(4);
            this.tabPageBallPinDefault.Name = "tabPageBallPinDefault";
            this.tabPageBallPinDefault.Padding = new System.Windows.Forms.Padding(4);
            this.tabPageBallPinDefault.Size = new System.Drawing.Size(213, 109);
            this.tabPageBallPinDefault.TabIndex = 0;
            this.tabPageBallPinDefault.Text = "default";
            this.tabPageBallPinHighlighted.BackColor = System.Drawing.SystemColors.Control;
            this.tabPageBallPinHighlighted.Controls.Add(this.ballPinDisplaySettingsControlHighlighted);
            this.tabPageBallPinHighlighted.Location = new System.Drawing.Point(4, 23);
            this.tabPageBallPinHighlighted.Margin = new System.Windows.Forms.Padding(4);
            this.tabPageBallPinHighlighted.Name = "tabPageBallPinHighlighted";
            this.tabPageBallPinHighlighted.Padding = new System.Windows.Forms.Padding(4);
            this.tabPageBallPinHighlighted.Size = new System.Drawing.Size(243, 171);
            this.tabPageBallPinHighlighted.TabIndex = 1;
            this.tabPageBallPinHighlighted.Text = "mouse over";
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.textBoxZIndex, 3);
            this.textBoxZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxZIndex.Location = new System.Drawing.Point(148, 256);
            this.textBoxZIndex.Margin = new System.Windows.Forms.Padding(4);
            this.textBoxZIndex.Name = "textBoxZIndex";
            this.textBoxZIndex.Size = new System.Drawing.Size(73, 22);
            this.textBoxZIndex.TabIndex = 43;
            this.textBoxZIndex.Text = "0";
            this.buttonDefaults.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.buttonDefaults.Location = new System.Drawing.Point(38, 310);
            this.buttonDefaults.Margin = new System.Windows.Forms.Padding(4);
            this.buttonDefaults.Name = "buttonDefaults";
            this.buttonDefaults.Size = new System.Drawing.Size(40, 40);
            this.buttonDefaults.TabIndex = 45;
            this.buttonDefaults.Text = "Defaults";
            this.buttonDefaults.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.buttonDefaults.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.buttonDefaults.UseVisualStyleBackColor = true;
            this.labelClusterInspectable.AutoSize = true;
            this.labelClusterInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelClusterInspectable.Location = new System.Drawing.Point(23, 259);
            this.labelClusterInspectable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelClusterInspectable.Name = "labelClusterInspectable";
            this.labelClusterInspectable.Size = new System.Drawing.Size(118, 35);
            this.labelClusterInspectable.TabIndex = 23;
            this.labelClusterInspectable.Text = "Cluster inspectable";
            this.labelClusterInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelClusterClickable.AutoSize = true;
            this.labelClusterClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelClusterClickable.Location = new System.Drawing.Point(23, 260);
            this.labelClusterClickable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.labelClusterClickable.Name = "labelClusterClickable";
            this.labelClusterClickable.Size = new System.Drawing.Size(118, 35);
            this.labelClusterClickable.TabIndex = 32;
            this.labelClusterClickable.Text = "Cluster clickable";
            this.labelClusterClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.checkBoxClusterInspectable.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxClusterInspectable, 3);
            this.checkBoxClusterInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxClusterInspectable.Location = new System.Drawing.Point(148, 259);
            this.checkBoxClusterInspectable.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxClusterInspectable.Name = "checkBoxClusterInspectable";
            this.checkBoxClusterInspectable.Size = new System.Drawing.Size(73, 35);
            this.checkBoxClusterInspectable.TabIndex = 31;
            this.checkBoxClusterInspectable.Text = "enabled";
            this.checkBoxClusterInspectable.UseVisualStyleBackColor = true;
            this.checkBoxClusterClickable.AutoSize = true;
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.checkBoxClusterClickable, 3);
            this.checkBoxClusterClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxClusterClickable.Location = new System.Drawing.Point(148, 260);
            this.checkBoxClusterClickable.Margin = new System.Windows.Forms.Padding(4);
            this.checkBoxClusterClickable.Name = "checkBoxClusterClickable";
            this.checkBoxClusterClickable.Size = new System.Drawing.Size(73, 35);
            this.checkBoxClusterClickable.TabIndex = 33;
            this.checkBoxClusterClickable.Text = "enabled";
            this.checkBoxClusterClickable.UseVisualStyleBackColor = true;
            this.clusterDisplaySettingsControlWhenNotZoomed.DisplaySettings = clusterDisplaySettingsDefault;
            this.clusterDisplaySettingsControlWhenNotZoomed.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterDisplaySettingsControlWhenNotZoomed.Location = new System.Drawing.Point(4, 4);
            this.clusterDisplaySettingsControlWhenNotZoomed.Margin = new System.Windows.Forms.Padding(4);
            this.clusterDisplaySettingsControlWhenNotZoomed.Name = "clusterDisplaySettingsControlWhenNotZoomed";
            this.clusterDisplaySettingsControlWhenNotZoomed.Size = new System.Drawing.Size(205, 120);
            this.clusterDisplaySettingsControlWhenNotZoomed.TabIndex = 11;
            this.clusterDisplaySettingsControlWhenNotZoomed.Title = "Display Settings";
            this.clusterDisplaySettingsControlWhenZoomed.DisplaySettings = clusterDisplaySettingsHighlighted;
            this.clusterDisplaySettingsControlWhenZoomed.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterDisplaySettingsControlWhenZoomed.Location = new System.Drawing.Point(4, 4);
            this.clusterDisplaySettingsControlWhenZoomed.Margin = new System.Windows.Forms.Padding(4);
            this.clusterDisplaySettingsControlWhenZoomed.Name = "clusterDisplaySettingsControlWhenZoomed";
            this.clusterDisplaySettingsControlWhenZoomed.Size = new System.Drawing.Size(205, 120);
            this.clusterDisplaySettingsControlWhenZoomed.TabIndex = 12;
            this.clusterDisplaySettingsControlWhenZoomed.Title = "Display Settings";
            ballPinDisplaySettingsDefault.Size = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerSizeOption.Small;
            ballPinDisplaySettingsDefault.TextFontFamily = "Microsoft Sans Serif";
            ballPinDisplaySettingsDefault.TextFontSize = 12;
            ballPinDisplaySettingsDefault.TextFontStyle = System.Drawing.FontStyle.Regular;
            ballPinDisplaySettingsDefault.TextPosition = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerTextPositionOption.Inside;
            this.ballPinDisplaySettingsControlDefault.DisplaySettings = ballPinDisplaySettingsDefault;
            this.ballPinDisplaySettingsControlDefault.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ballPinDisplaySettingsControlDefault.Location = new System.Drawing.Point(4, 4);
            this.ballPinDisplaySettingsControlDefault.Margin = new System.Windows.Forms.Padding(4);
            this.ballPinDisplaySettingsControlDefault.Name = "ballPinDisplaySettingsControlDefault";
            this.ballPinDisplaySettingsControlDefault.Size = new System.Drawing.Size(205, 151);
            this.ballPinDisplaySettingsControlDefault.TabIndex = 29;
            this.ballPinDisplaySettingsControlDefault.Title = "";
            ballPinDisplaySettingsHighlighted.Size = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerSizeOption.Small;
            ballPinDisplaySettingsHighlighted.TextFontFamily = "Microsoft Sans Serif";
            ballPinDisplaySettingsHighlighted.TextFontSize = 12;
            ballPinDisplaySettingsHighlighted.TextFontStyle = System.Drawing.FontStyle.Regular;
            ballPinDisplaySettingsHighlighted.TextPosition = Calvobex.GoogleMap.DisplaySettings.Markers.MarkerTextPositionOption.Inside;
            this.ballPinDisplaySettingsControlHighlighted.DisplaySettings = ballPinDisplaySettingsHighlighted;
            this.ballPinDisplaySettingsControlHighlighted.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ballPinDisplaySettingsControlHighlighted.Location = new System.Drawing.Point(4, 4);
            this.ballPinDisplaySettingsControlHighlighted.Margin = new System.Windows.Forms.Padding(4);
            this.ballPinDisplaySettingsControlHighlighted.Name = "ballPinDisplaySettingsControlHighlighted";
            this.ballPinDisplaySettingsControlHighlighted.Size = new System.Drawing.Size(235, 163);
            this.ballPinDisplaySettingsControlHighlighted.TabIndex = 30;
            this.ballPinDisplaySettingsControlHighlighted.Title = "";
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.contentControlLayerTitle, 5);
            this.contentControlLayerTitle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.contentControlLayerTitle.Location = new System.Drawing.Point(4, 4);
            this.contentControlLayerTitle.Margin = new System.Windows.Forms.Padding(4);
            this.contentControlLayerTitle.Name = "contentControlLayerTitle";
            this.contentControlLayerTitle.Size = new System.Drawing.Size(221, 28);
            this.contentControlLayerTitle.TabIndex = 15;
            this.contentControlLayerTitle.Title = "Layer description";
            this.tableLayoutPanelLayerProperties.SetColumnSpan(this.contentControlLayerDescription, 5);
            this.contentControlLayerDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.contentControlLayerDescription.Location = new System.Drawing.Point(4, 172);
            this.contentControlLayerDescription.Margin = new System.Windows.Forms.Padding(4);
            this.contentControlLayerDescription.Name = "contentControlLayerDescription";
            this.contentControlLayerDescription.Size = new System.Drawing.Size(221, 28);
            this.contentControlLayerDescription.TabIndex = 4;
            this.contentControlLayerDescription.Title = "Layer description";
            this.AutoScaleDimensions = new System.Drawing.SizeF(4F, 8F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBoxProperties);
            this.Name = "FeatureCollectionPropertiesControl";
            this.Size = new System.Drawing.Size(240, 241);
            this.groupBoxProperties.ResumeLayout(false);
            this.tableLayoutPanelLayerProperties.ResumeLayout(false);
            this.tableLayoutPanelLayerProperties.PerformLayout();
            this.tabControlClustersZoomSettings.ResumeLayout(false);
            this.tabPageWhenNotZoomed.ResumeLayout(false);
            this.tabPageWhenZoomed.ResumeLayout(false);
            this.tabControlBallPinDisplaySettings.ResumeLayout(false);
            this.tabPageBallPinDefault.ResumeLayout(false);
            this.tabPageBallPinHighlighted.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
