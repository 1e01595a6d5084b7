/*
 * Edits a clusterable icon pin layer through a WinForms panel of check boxes, a z-index text box,
 * and nested display-settings and content controls. Assigning Layer copies each layer value into
 * those controls. While that copy runs, the loadingLayer flag is raised so the change handlers
 * wired in the constructor ignore the events it triggers. Later user edits reach the two-argument
 * handler, which resets the apply button caption. Reset reloads the controls from the current
 * layer, and the cluster tabs appear or hide, resizing the control, when description content is
 * added or removed.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.Properties;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
  public partial class ClusterableIconPinLayerPropertiesControl : UserControl
  {
    private const string TextApply = "Apply";

    private ClusterableIconPinLayer layer;
    /// <summary>
    /// True only while OnLayerPropertiesChanged() writes layer values into the controls, so the
    /// event handler can tell programmatic updates from user edits.
    /// </summary>
    private bool loadingLayer;
    private System.ComponentModel.IContainer components = null;

    #region Properties

    public event EventHandler LayerPropertiesChanged;
    public ClusterableIconPinLayer Layer
    {
      get
      {
        return layer;
      }

      set
      {
        layer = value;
        // Assigning null does not clear the controls: the reload shows an error message and leaves
        // the previous values in place.
        OnLayerPropertiesChanged();
      }
    }

    public string Title
    {
      // Write-only; the value becomes the group box caption.
      set => groupBoxLayerProperties.Text = value;
    }

    #endregion

    #region Constructors & Destructors & Cleanup

    public ClusterableIconPinLayerPropertiesControl()
    {
      InitializeComponent();

      // The cluster tabs start hidden and are shown by OnDescriptionControl_ContentChanged when
      // content is added.
      tabControlCluster.Visible = false;
      descriptionControlHighlight.SetContent(false);

      iconDisplaySettingsControlHighlight.DisplaySettingsChanged += OnLayerPropertiesChanged;
      checkBoxFeatureVisible.CheckedChanged += OnLayerPropertiesChanged;
      buttonAdd.Click += OnButtonApply_Click;
      buttonReset.Click += OnButtonReset_Click;
      checkBoxClickable.CheckedChanged += OnLayerPropertiesChanged;
      textBoxZIndex.TextChanged += OnLayerPropertiesChanged;
      checkBoxClusterClickable.CheckedChanged += OnLayerPropertiesChanged;
      checkBoxClusterInspectable.CheckedChanged += OnLayerPropertiesChanged;
      checkBoxDoubleclickable.CheckedChanged += OnLayerPropertiesChanged;
      checkBoxDraggable.CheckedChanged += OnLayerPropertiesChanged;
      checkBoxInspectable.CheckedChanged += OnLayerPropertiesChanged;
      iconDisplaySettingsControl.DisplaySettingsChanged += OnLayerPropertiesChanged;
      clusterDisplaySettingsControl.DisplaySettingsChanged += OnLayerPropertiesChanged;
      descriptionControl.ContentChanged += OnDescriptionControl_ContentChanged;
      descriptionControlHighlight.ContentChanged += OnDescriptionControlHighlight_ContentChanged;
      clusterDisplaySettingsControlHighlight.DisplaySettingsChanged += OnLayerPropertiesChanged;
      checkBoxShowDescription.CheckedChanged += OnLayerPropertiesChanged;
      loadingLayer = false;
    }

    private void OnLayerPropertiesChanged()
    {
      // The label is cleared first so a message left by an earlier null layer does not remain
      // after a valid layer loads.
      labelErrorMessage.Text = "";
      if (layer == null)
      {
        labelErrorMessage.Text = "Layer is null";
        return;
      }
      // Each assignment below can fire CheckedChanged, TextChanged or DisplaySettingsChanged, so
      // the flag must stay set until the last one; new field loads belong before it is cleared.
      loadingLayer = true;
      checkBoxFeatureVisible.Checked = layer.Visible;
      checkBoxClickable.Checked = layer.Clickable;
      checkBoxClusterClickable.Checked = layer.ClusterClickable;
      checkBoxClusterInspectable.Checked = layer.ClusterInspectable;
      buttonAdd.Text = TextApply;
      checkBoxDoubleclickable.Checked = layer.DoubleClickable;
      checkBoxDraggable.Checked = layer.Draggable;
      checkBoxInspectable.Checked = layer.Inspectable;
      iconDisplaySettingsControlHighlight.DisplaySettings = layer.HighlightDisplaySettings;
      clusterDisplaySettingsControl.DisplaySettings = layer.ClusterDisplaySettings;
      clusterDisplaySettingsControlHighlight.DisplaySettings = layer.ClusterHighlightDisplaySettings;
      textBoxZIndex.Text = layer.ZIndex.ToString();
      iconDisplaySettingsControl.DisplaySettings = layer.DisplaySettings;
      checkBoxShowDescription.Checked = layer.ShowDescription;
      loadingLayer = false;
    }

    private void OnDescriptionControl_ContentChanged(object sender, ContentChangedEventArgs e)
    {
      tabControlCluster.Visible = e.Added;
      // The height change is relative, so it relies on added and removed events alternating. For
      // example, with the designer sizes an added event turns a 990-pixel control into 1190 by
      // adding the 200-pixel tab control.
      int delta = tabControlCluster.Height;
      if (e.Added)
      {
        this.Height += delta;
      }
      else
      {
        this.Height -= delta;
      }
    }

    private void OnLayerPropertiesChanged(object sender, EventArgs e)
    {
      // Events raised while the layer is being loaded are ignored so they are not treated as user
      // edits.
      if (loadingLayer)
        return;
      buttonAdd.Text = TextApply;
    }

    private void OnButtonReset_Click(object sender, EventArgs e)
    {
      // Unapplied edits are discarded by reloading every control from layer; with no layer, only
      // the null message appears.
      OnLayerPropertiesChanged();
    }

    protected override void Dispose(bool disposing)
    {
      if ((disposing) && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #endregion

    /// <summary>
    /// The layout is a three-column, seventeen-row table. Row 14 takes the percent height, which
    /// pushes the Apply and Reset buttons into the bottom row. The red-pin display settings created
    /// here remain until a layer's settings are assigned.
    /// </summary>
    private void InitializeComponent()
    {
      var clusterDisplaySettings = new ClusterDisplaySettings();
      var clusterHighlightDisplaySettings = new ClusterDisplaySettings();
      var pinDisplaySettings = new IconPinDisplaySettings();
      var iconPinHighlightDisplaySettings = new IconPinDisplaySettings();
      groupBoxLayerProperties = new GroupBox();
      tableLayoutPanel = new TableLayoutPanel();
      tabControlCluster = new TabControl();
      tabPageCluster = new TabPage();
      clusterDisplaySettingsControl = new ClusterDisplaySettingsControl();
      tabPageClusterHighlight = new TabPage();
      clusterDisplaySettingsControlHighlight = new ClusterDisplaySettingsControl();
      labelZIndex = new Label();
      checkBoxDraggable = new CheckBox();
      labelDraggable = new Label();
      checkBoxFeatureVisible = new CheckBox();
      labelFeatureVisible = new Label();
      labelShowDescription = new Label();
      checkBoxShowDescription = new CheckBox();
      labelInspectable = new Label();
      checkBoxInspectable = new CheckBox();
      labelClickable = new Label();
      checkBoxClickable = new CheckBox();
      labelDoubleclickable = new Label();
      checkBoxDoubleclickable = new CheckBox();
      buttonAdd = new Button();
      labelErrorMessage = new Label();
      tabControlIcon = new TabControl();
      tabPageIcon = new TabPage();
      iconDisplaySettingsControl = new IconPinDisplaySettingsControl();
      tabPageIconHighlight = new TabPage();
      iconDisplaySettingsControlHighlight = new IconPinDisplaySettingsControl();
      textBoxZIndex = new TextBox();
      buttonReset = new Button();
      labelClusterInspectable = new Label();
      labelClusterClickable = new Label();
      checkBoxClusterInspectable = new CheckBox();
      checkBoxClusterClickable = new CheckBox();
      descriptionControl = new ContentControl();
      descriptionControlHighlight = new ContentControl();
      groupBoxLayerProperties.SuspendLayout();
      tableLayoutPanel.SuspendLayout();
      tabControlCluster.SuspendLayout();
      tabPageCluster.SuspendLayout();
      tabPageClusterHighlight.SuspendLayout();
      tabControlIcon.SuspendLayout();
      tabPageIcon.SuspendLayout();
      tabPageIconHighlight.SuspendLayout();
      this.SuspendLayout();

      // groupBoxLayerProperties
      groupBoxLayerProperties.Controls.Add(tableLayoutPanel);
      groupBoxLayerProperties.Dock = DockStyle.Fill;
      groupBoxLayerProperties.Location = new Point(0, 0);
      groupBoxLayerProperties.Margin = new Padding(4);
      groupBoxLayerProperties.Name = "groupBoxLayerProperties";
      groupBoxLayerProperties.Padding = new Padding(4);
      groupBoxLayerProperties.Size = new Size(300, 990);
      groupBoxLayerProperties.TabIndex = 1;
      groupBoxLayerProperties.TabStop = false;
      groupBoxLayerProperties.Text = "";

      // tableLayoutPanel
      tableLayoutPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink;
      tableLayoutPanel.ColumnCount = 3;
      tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
      tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
      tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
      tableLayoutPanel.Controls.Add(tabControlCluster, 0, 1);
      tableLayoutPanel.Controls.Add(labelZIndex, 0, 12);
      tableLayoutPanel.Controls.Add(checkBoxDraggable, 1, 11);
      tableLayoutPanel.Controls.Add(labelDraggable, 0, 11);
      tableLayoutPanel.Controls.Add(checkBoxFeatureVisible, 1, 7);
      tableLayoutPanel.Controls.Add(labelFeatureVisible, 0, 7);
      tableLayoutPanel.Controls.Add(labelShowDescription, 0, 6);
      tableLayoutPanel.Controls.Add(checkBoxShowDescription, 1, 6);
      tableLayoutPanel.Controls.Add(descriptionControlHighlight, 0, 2);
      tableLayoutPanel.Controls.Add(checkBoxClusterClickable, 1, 4);
      tableLayoutPanel.Controls.Add(labelClickable, 0, 9);
      tableLayoutPanel.Controls.Add(checkBoxClickable, 1, 9);
      tableLayoutPanel.Controls.Add(labelClusterInspectable, 0, 5);
      tableLayoutPanel.Controls.Add(buttonAdd, 1, 16);
      tableLayoutPanel.Controls.Add(checkBoxDoubleclickable, 1, 10);
      tableLayoutPanel.Controls.Add(buttonReset, 2, 16);
      tableLayoutPanel.Controls.Add(labelClusterClickable, 0, 4);
      tableLayoutPanel.Controls.Add(labelInspectable, 0, 8);
      tableLayoutPanel.Controls.Add(labelDoubleclickable, 0, 10);
      tableLayoutPanel.Controls.Add(textBoxZIndex, 1, 12);
      tableLayoutPanel.Controls.Add(checkBoxClusterInspectable, 1, 5);
      tableLayoutPanel.Controls.Add(tabControlIcon, 0, 3);
      tableLayoutPanel.Controls.Add(labelErrorMessage, 0, 13);
      tableLayoutPanel.Controls.Add(descriptionControl, 0, 0);
      tableLayoutPanel.Controls.Add(checkBoxInspectable, 1, 8);
      tableLayoutPanel.Dock = DockStyle.Fill;
      tableLayoutPanel.Location = new Point(4, 19);
      tableLayoutPanel.Margin = new Padding(4);
      tableLayoutPanel.Name = "tableLayoutPanel";
      tableLayoutPanel.RowCount = 17;
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.RowStyles.Add(new RowStyle());
      tableLayoutPanel.Size = new Size(292, 967);
      tableLayoutPanel.TabIndex = 2;

      // tabControlCluster
      tableLayoutPanel.SetColumnSpan(tabControlCluster, 3);
      tabControlCluster.Controls.Add(tabPageCluster);
      tabControlCluster.Controls.Add(tabPageClusterHighlight);
      tabControlCluster.Dock = DockStyle.Fill;
      tabControlCluster.Location = new Point(4, 62);
      tabControlCluster.Margin = new Padding(4);
      tabControlCluster.Name = "tabControlCluster";
      tabControlCluster.SelectedIndex = 0;
      tabControlCluster.ShowToolTips = true;
      tabControlCluster.Size = new Size(284, 200);
      tabControlCluster.TabIndex = 4;

      // tabPageCluster
      tabPageCluster.BackColor = SystemColors.Control;
      tabPageCluster.Controls.Add(clusterDisplaySettingsControl);
      tabPageCluster.Location = new Point(4, 25);
      tabPageCluster.Margin = new Padding(4);
      tabPageCluster.Name = "tabPageCluster";
      tabPageCluster.Padding = new Padding(4);
      tabPageCluster.Size = new Size(276, 171);
      tabPageCluster.TabIndex = 0;
      tabPageCluster.Text = "";

      // clusterDisplaySettingsControl
      clusterDisplaySettingsControl.DisplaySettings = clusterDisplaySettings;
      clusterDisplaySettingsControl.Dock = DockStyle.Fill;
      clusterDisplaySettingsControl.Location = new Point(4, 4);
      clusterDisplaySettingsControl.Margin = new Padding(4);
      clusterDisplaySettingsControl.Name = "clusterDisplaySettingsControl";
      clusterDisplaySettingsControl.Size = new Size(268, 163);
      clusterDisplaySettingsControl.TabIndex = 5;
      clusterDisplaySettingsControl.Title = "";

      // tabPageClusterHighlight
      tabPageClusterHighlight.BackColor = SystemColors.Control;
      tabPageClusterHighlight.Controls.Add(clusterDisplaySettingsControlHighlight);
      tabPageClusterHighlight.Location = new Point(4, 25);
      tabPageClusterHighlight.Margin = new Padding(4);
      tabPageClusterHighlight.Name = "tabPageClusterHighlight";
      tabPageClusterHighlight.Padding = new Padding(4);
      tabPageClusterHighlight.Size = new Size(276, 171);
      tabPageClusterHighlight.TabIndex = 1;
      tabPageClusterHighlight.Text = "";

      // clusterDisplaySettingsControlHighlight
      clusterDisplaySettingsControlHighlight.DisplaySettings = clusterHighlightDisplaySettings;
      clusterDisplaySettingsControlHighlight.Dock = DockStyle.Fill;
      clusterDisplaySettingsControlHighlight.Location = new Point(4, 4);
      clusterDisplaySettingsControlHighlight.Margin = new Padding(4);
      clusterDisplaySettingsControlHighlight.Name = "clusterDisplaySettingsControlHighlight";
      clusterDisplaySettingsControlHighlight.Size = new Size(268, 163);
      clusterDisplaySettingsControlHighlight.TabIndex = 4;
      clusterDisplaySettingsControlHighlight.Title = "";

      // labelZIndex
      labelZIndex.AutoSize = true;
      labelZIndex.Dock = DockStyle.Fill;
      labelZIndex.Location = new Point(8, 856);
      labelZIndex.Margin = new Padding(8, 4, 8, 4);
      labelZIndex.Name = "labelZIndex";
      labelZIndex.Size = new Size(130, 22);
      labelZIndex.TabIndex = 25;
      labelZIndex.Text = "";
      labelZIndex.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxDraggable
      checkBoxDraggable.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxDraggable, 2);
      checkBoxDraggable.Dock = DockStyle.Fill;
      checkBoxDraggable.Location = new Point(150, 824);
      checkBoxDraggable.Margin = new Padding(4);
      checkBoxDraggable.Name = "checkBoxDraggable";
      checkBoxDraggable.Size = new Size(138, 24);
      checkBoxDraggable.TabIndex = 42;
      checkBoxDraggable.Text = "";
      checkBoxDraggable.UseVisualStyleBackColor = true;

      // labelDraggable
      labelDraggable.AutoSize = true;
      labelDraggable.Dock = DockStyle.Fill;
      labelDraggable.Location = new Point(8, 824);
      labelDraggable.Margin = new Padding(8, 4, 8, 4);
      labelDraggable.Name = "labelDraggable";
      labelDraggable.Size = new Size(130, 24);
      labelDraggable.TabIndex = 41;
      labelDraggable.Text = "";
      labelDraggable.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxFeatureVisible
      checkBoxFeatureVisible.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxFeatureVisible, 2);
      checkBoxFeatureVisible.Dock = DockStyle.Fill;
      checkBoxFeatureVisible.Location = new Point(150, 696);
      checkBoxFeatureVisible.Margin = new Padding(4);
      checkBoxFeatureVisible.Name = "checkBoxFeatureVisible";
      checkBoxFeatureVisible.Size = new Size(138, 24);
      checkBoxFeatureVisible.TabIndex = 40;
      checkBoxFeatureVisible.Text = "";
      checkBoxFeatureVisible.UseVisualStyleBackColor = true;

      // labelFeatureVisible
      labelFeatureVisible.AutoSize = true;
      labelFeatureVisible.Dock = DockStyle.Fill;
      labelFeatureVisible.Location = new Point(8, 696);
      labelFeatureVisible.Margin = new Padding(8, 4, 8, 4);
      labelFeatureVisible.Name = "labelFeatureVisible";
      labelFeatureVisible.Size = new Size(130, 24);
      labelFeatureVisible.TabIndex = 39;
      labelFeatureVisible.Text = "";
      labelFeatureVisible.TextAlign = ContentAlignment.MiddleLeft;

      // labelShowDescription
      labelShowDescription.AutoSize = true;
      labelShowDescription.Dock = DockStyle.Fill;
      labelShowDescription.Location = new Point(8, 664);
      labelShowDescription.Margin = new Padding(8, 4, 8, 4);
      labelShowDescription.Name = "labelShowDescription";
      labelShowDescription.Size = new Size(130, 24);
      labelShowDescription.TabIndex = 34;
      labelShowDescription.Text = "";
      labelShowDescription.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxShowDescription
      checkBoxShowDescription.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxShowDescription, 2);
      checkBoxShowDescription.Dock = DockStyle.Fill;
      checkBoxShowDescription.Location = new Point(150, 664);
      checkBoxShowDescription.Margin = new Padding(4);
      checkBoxShowDescription.Name = "checkBoxShowDescription";
      checkBoxShowDescription.Size = new Size(138, 24);
      checkBoxShowDescription.TabIndex = 16;
      checkBoxShowDescription.Text = "";
      checkBoxShowDescription.UseVisualStyleBackColor = true;

      // labelInspectable
      labelInspectable.AutoSize = true;
      labelInspectable.Dock = DockStyle.Fill;
      labelInspectable.Location = new Point(8, 728);
      labelInspectable.Margin = new Padding(8, 4, 8, 4);
      labelInspectable.Name = "labelInspectable";
      labelInspectable.Size = new Size(130, 24);
      labelInspectable.TabIndex = 35;
      labelInspectable.Text = "";
      labelInspectable.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxInspectable
      checkBoxInspectable.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxInspectable, 2);
      checkBoxInspectable.Dock = DockStyle.Fill;
      checkBoxInspectable.Location = new Point(150, 728);
      checkBoxInspectable.Margin = new Padding(4);
      checkBoxInspectable.Name = "checkBoxInspectable";
      checkBoxInspectable.Size = new Size(138, 24);
      checkBoxInspectable.TabIndex = 7;
      checkBoxInspectable.Text = "";
      checkBoxInspectable.UseVisualStyleBackColor = true;

      // labelClickable
      labelClickable.AutoSize = true;
      labelClickable.Dock = DockStyle.Fill;
      labelClickable.Location = new Point(8, 760);
      labelClickable.Margin = new Padding(8, 4, 8, 4);
      labelClickable.Name = "labelClickable";
      labelClickable.Size = new Size(130, 24);
      labelClickable.TabIndex = 36;
      labelClickable.Text = "";
      labelClickable.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxClickable
      checkBoxClickable.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxClickable, 2);
      checkBoxClickable.Dock = DockStyle.Fill;
      checkBoxClickable.Location = new Point(150, 760);
      checkBoxClickable.Margin = new Padding(4);
      checkBoxClickable.Name = "checkBoxClickable";
      checkBoxClickable.Size = new Size(138, 24);
      checkBoxClickable.TabIndex = 37;
      checkBoxClickable.Text = "";
      checkBoxClickable.UseVisualStyleBackColor = true;

      // labelDoubleclickable
      labelDoubleclickable.AutoSize = true;
      labelDoubleclickable.Dock = DockStyle.Fill;
      labelDoubleclickable.Location = new Point(8, 792);
      labelDoubleclickable.Margin = new Padding(8, 4, 8, 4);
      labelDoubleclickable.Name = "labelDoubleclickable";
      labelDoubleclickable.Size = new Size(130, 24);
      labelDoubleclickable.TabIndex = 38;
      labelDoubleclickable.Text = "";
      labelDoubleclickable.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxDoubleclickable
      checkBoxDoubleclickable.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxDoubleclickable, 2);
      checkBoxDoubleclickable.Dock = DockStyle.Fill;
      checkBoxDoubleclickable.Location = new Point(150, 792);
      checkBoxDoubleclickable.Margin = new Padding(4);
      checkBoxDoubleclickable.Name = "checkBoxDoubleclickable";
      checkBoxDoubleclickable.Size = new Size(138, 24);
      checkBoxDoubleclickable.TabIndex = 10;
      checkBoxDoubleclickable.Text = "";
      checkBoxDoubleclickable.UseVisualStyleBackColor = true;

      // buttonAdd
      buttonAdd.Dock = DockStyle.Right;
      buttonAdd.Image = Resources.BitmapResourceTwo;
      buttonAdd.Location = new Point(88, 930);
      buttonAdd.Margin = new Padding(4);
      buttonAdd.Name = "buttonAdd";
      buttonAdd.RightToLeft = RightToLeft.No;
      buttonAdd.Size = new Size(100, 34);
      buttonAdd.TabIndex = 45;
      buttonAdd.Text = "";
      buttonAdd.TextAlign = ContentAlignment.MiddleRight;
      buttonAdd.TextImageRelation = TextImageRelation.ImageBeforeText;
      buttonAdd.UseVisualStyleBackColor = true;

      // labelErrorMessage
      labelErrorMessage.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(labelErrorMessage, 3);
      labelErrorMessage.Dock = DockStyle.Fill;
      labelErrorMessage.ForeColor = Color.Red;
      labelErrorMessage.Location = new Point(8, 888);
      labelErrorMessage.Margin = new Padding(8, 4, 10, 4);
      labelErrorMessage.Name = "labelErrorMessage";
      labelErrorMessage.Size = new Size(274, 24);
      labelErrorMessage.TabIndex = 44;
      labelErrorMessage.Text = "";
      labelErrorMessage.TextAlign = ContentAlignment.MiddleLeft;

      // tabControlIcon
      tableLayoutPanel.SetColumnSpan(tabControlIcon, 3);
      tabControlIcon.Controls.Add(tabPageIcon);
      tabControlIcon.Controls.Add(tabPageIconHighlight);
      tabControlIcon.Dock = DockStyle.Fill;
      tabControlIcon.Location = new Point(4, 328);
      tabControlIcon.Margin = new Padding(4);
      tabControlIcon.Name = "tabControlIcon";
      tabControlIcon.SelectedIndex = 0;
      tabControlIcon.Size = new Size(284, 260);
      tabControlIcon.TabIndex = 28;

      // tabPageIcon
      tabPageIcon.BackColor = SystemColors.Control;
      tabPageIcon.Controls.Add(iconDisplaySettingsControl);
      tabPageIcon.Location = new Point(4, 25);
      tabPageIcon.Margin = new Padding(4);
      tabPageIcon.Name = "tabPageIcon";
      tabPageIcon.Padding = new Padding(4);
      tabPageIcon.Size = new Size(276, 231);
      tabPageIcon.TabIndex = 0;
      tabPageIcon.Text = "";

      // iconDisplaySettingsControl
      pinDisplaySettings.PinStyle = PinStyleOption.Red;
      iconDisplaySettingsControl.DisplaySettings = pinDisplaySettings;
      iconDisplaySettingsControl.Dock = DockStyle.Fill;
      iconDisplaySettingsControl.Location = new Point(4, 4);
      iconDisplaySettingsControl.Margin = new Padding(4);
      iconDisplaySettingsControl.Name = "iconDisplaySettingsControl";
      iconDisplaySettingsControl.Size = new Size(268, 223);
      iconDisplaySettingsControl.TabIndex = 29;
      iconDisplaySettingsControl.Title = "";

      // tabPageIconHighlight
      tabPageIconHighlight.BackColor = SystemColors.Control;
      tabPageIconHighlight.Controls.Add(iconDisplaySettingsControlHighlight);
      tabPageIconHighlight.Location = new Point(4, 25);
      tabPageIconHighlight.Margin = new Padding(4);
      tabPageIconHighlight.Name = "tabPageIconHighlight";
      tabPageIconHighlight.Padding = new Padding(4);
      tabPageIconHighlight.Size = new Size(276, 231);
      tabPageIconHighlight.TabIndex = 1;
      tabPageIconHighlight.Text = "";

      // iconDisplaySettingsControlHighlight
      iconPinHighlightDisplaySettings.PinStyle = PinStyleOption.Red;
      iconDisplaySettingsControlHighlight.DisplaySettings = iconPinHighlightDisplaySettings;
      iconDisplaySettingsControlHighlight.Dock = DockStyle.Fill;
      iconDisplaySettingsControlHighlight.Location = new Point(4, 4);
      iconDisplaySettingsControlHighlight.Margin = new Padding(4);
      iconDisplaySettingsControlHighlight.Name = "iconDisplaySettingsControlHighlight";
      iconDisplaySettingsControlHighlight.Size = new Size(268, 223);
      iconDisplaySettingsControlHighlight.TabIndex = 30;
      iconDisplaySettingsControlHighlight.Title = "";

      // textBoxZIndex
      tableLayoutPanel.SetColumnSpan(textBoxZIndex, 2);
      textBoxZIndex.Dock = DockStyle.Fill;
      textBoxZIndex.Location = new Point(150, 856);
      textBoxZIndex.Margin = new Padding(4);
      textBoxZIndex.Name = "textBoxZIndex";
      textBoxZIndex.Size = new Size(138, 22);
      textBoxZIndex.TabIndex = 43;
      textBoxZIndex.Text = "";

      // buttonReset
      buttonReset.Image = Resources.BitmapResourceFive;
      buttonReset.Location = new Point(192, 930);
      buttonReset.Margin = new Padding(4);
      buttonReset.Name = "buttonReset";
      buttonReset.Size = new Size(96, 34);
      buttonReset.TabIndex = 46;
      buttonReset.Text = "";
      buttonReset.TextAlign = ContentAlignment.MiddleRight;
      buttonReset.TextImageRelation = TextImageRelation.ImageBeforeText;
      buttonReset.UseVisualStyleBackColor = true;

      // labelClusterInspectable
      labelClusterInspectable.AutoSize = true;
      labelClusterInspectable.Dock = DockStyle.Fill;
      labelClusterInspectable.Location = new Point(8, 632);
      labelClusterInspectable.Margin = new Padding(8, 4, 8, 4);
      labelClusterInspectable.Name = "labelClusterInspectable";
      labelClusterInspectable.Size = new Size(130, 24);
      labelClusterInspectable.TabIndex = 23;
      labelClusterInspectable.Text = "";
      labelClusterInspectable.TextAlign = ContentAlignment.MiddleLeft;

      // labelClusterClickable
      labelClusterClickable.AutoSize = true;
      labelClusterClickable.Dock = DockStyle.Fill;
      labelClusterClickable.Location = new Point(8, 600);
      labelClusterClickable.Margin = new Padding(8, 4, 8, 4);
      labelClusterClickable.Name = "labelClusterClickable";
      labelClusterClickable.Size = new Size(130, 24);
      labelClusterClickable.TabIndex = 32;
      labelClusterClickable.Text = "";
      labelClusterClickable.TextAlign = ContentAlignment.MiddleLeft;

      // checkBoxClusterInspectable
      checkBoxClusterInspectable.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxClusterInspectable, 2);
      checkBoxClusterInspectable.Dock = DockStyle.Fill;
      checkBoxClusterInspectable.Location = new Point(150, 632);
      checkBoxClusterInspectable.Margin = new Padding(4);
      checkBoxClusterInspectable.Name = "checkBoxClusterInspectable";
      checkBoxClusterInspectable.Size = new Size(138, 24);
      checkBoxClusterInspectable.TabIndex = 31;
      checkBoxClusterInspectable.Text = "";
      checkBoxClusterInspectable.UseVisualStyleBackColor = true;

      // checkBoxClusterClickable
      checkBoxClusterClickable.AutoSize = true;
      tableLayoutPanel.SetColumnSpan(checkBoxClusterClickable, 2);
      checkBoxClusterClickable.Dock = DockStyle.Fill;
      checkBoxClusterClickable.Location = new Point(150, 600);
      checkBoxClusterClickable.Margin = new Padding(4);
      checkBoxClusterClickable.Name = "checkBoxClusterClickable";
      checkBoxClusterClickable.Size = new Size(138, 24);
      checkBoxClusterClickable.TabIndex = 33;
      checkBoxClusterClickable.Text = "";
      checkBoxClusterClickable.UseVisualStyleBackColor = true;

      // descriptionControl
      tableLayoutPanel.SetColumnSpan(descriptionControl, 3);
      descriptionControl.Dock = DockStyle.Fill;
      descriptionControl.Location = new Point(4, 4);
      descriptionControl.Margin = new Padding(4);
      descriptionControl.Name = "descriptionControl";
      descriptionControl.Size = new Size(284, 50);
      descriptionControl.TabIndex = 3;
      descriptionControl.Title = "";

      // descriptionControlHighlight
      tableLayoutPanel.SetColumnSpan(descriptionControlHighlight, 3);
      descriptionControlHighlight.Dock = DockStyle.Fill;
      descriptionControlHighlight.Location = new Point(4, 270);
      descriptionControlHighlight.Margin = new Padding(4);
      descriptionControlHighlight.Name = "descriptionControlHighlight";
      descriptionControlHighlight.Size = new Size(284, 50);
      descriptionControlHighlight.TabIndex = 15;
      descriptionControlHighlight.Title = "";

      // ClusterableIconPinLayerPropertiesControl
      this.AutoScaleDimensions = new SizeF(8F, 16F);
      this.AutoScaleMode = AutoScaleMode.Font;
      this.Controls.Add(groupBoxLayerProperties);
      this.Name = "ClusterableIconPinLayerPropertiesControl";
      this.Size = new Size(300, 990);
      groupBoxLayerProperties.ResumeLayout(false);
      tableLayoutPanel.ResumeLayout(false);
      tableLayoutPanel.PerformLayout();
      tabControlCluster.ResumeLayout(false);
      tabPageCluster.ResumeLayout(false);
      tabPageClusterHighlight.ResumeLayout(false);
      tabControlIcon.ResumeLayout(false);
      tabPageIcon.ResumeLayout(false);
      tabPageIconHighlight.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    private GroupBox groupBoxLayerProperties;
    private TableLayoutPanel tableLayoutPanel;
    private TabControl tabControlCluster;
    private TabPage tabPageCluster;
    private ClusterDisplaySettingsControl clusterDisplaySettingsControl;
    private TabPage tabPageClusterHighlight;
    private ClusterDisplaySettingsControl clusterDisplaySettingsControlHighlight;
    private Label labelZIndex;
    private CheckBox checkBoxDraggable;
    private Label labelDraggable;
    private CheckBox checkBoxFeatureVisible;
    private Label labelFeatureVisible;
    private Label labelShowDescription;
    private CheckBox checkBoxShowDescription;
    private Label labelInspectable;
    private CheckBox checkBoxInspectable;
    private Label labelClickable;
    private CheckBox checkBoxClickable;
    private Label labelDoubleclickable;
    private CheckBox checkBoxDoubleclickable;
    private Label labelErrorMessage;
    private TabControl tabControlIcon;
    private TabPage tabPageIcon;
    private TabPage tabPageIconHighlight;
    private TextBox textBoxZIndex;
    private Label labelClusterInspectable;
    private Label labelClusterClickable;
    private CheckBox checkBoxClusterInspectable;
    private CheckBox checkBoxClusterClickable;
    private ContentControl descriptionControl;
    private ContentControl descriptionControlHighlight;
    private IconPinDisplaySettingsControl iconDisplaySettingsControl;
    private IconPinDisplaySettingsControl iconDisplaySettingsControlHighlight;
    private Button buttonAdd;
    private Button buttonReset;
  }
}
