/*
 * A WinForms user control for editing a PolygonLayer's flags, its z-index and two sets of polygon
 * display settings, default and highlight, each held in a nested settings control. Edits to any
 * checkbox, the z-index box or either settings control only reset the Apply button's text. Nothing
 * reaches the layer until Apply is clicked. Apply then checks the z-index, saves both settings
 * controls from their UI, copies every value onto the layer and raises LayerPropertiesChanged,
 * showing any failure in the red error label.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.FeatureLayers;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    public partial class PolygonLayerPropertiesControl : UserControl
    {
        #region Members
        private const string APPLY = "Apply";

        /// <summary>
        /// When this is null, Apply only clears the error label and leaves everything else as it
        /// is.
        /// </summary>
        private PolygonLayer layer;
        /// <summary>
        /// While true, On_ValueChanged ignores change events, so filling the controls from code
        /// does not mark the form as edited.
        /// </summary>
        private bool isLoading;

        private System.ComponentModel.IContainer components = null;
        private GroupBox groupBox1;
        private TableLayoutPanel tableLayoutPanel;
        private Label lblInspectable;
        private CheckBox chkBoxInspectable;
        private Label lblSelectable;
        private CheckBox chkBoxSelectable;
        private Label lblDoubleClickable;
        private CheckBox chkBoxDoubleClickable;
        private Button btnApply;
        private Label lblVisible;
        private CheckBox chkBoxVisible;
        private Label lblError;
        private TabControl tabControl;
        private TabPage tabPageDefault;
        private PolygonDisplaySettingsControl polygonDisplaySettingsControlDefault;
        private TabPage tabPageHighlight;
        private PolygonDisplaySettingsControl polygonDisplaySettingsControlHighlight;
        private Label lblDraggable;
        private CheckBox chkBoxDraggable;
        private Label lblEditable;
        private CheckBox chkBoxEditable;
        private Label lblZIndex;
        private Button btnFormatSet;
        private TextBox txtBoxZIndex;
        #endregion

        #region Properties
        public PolygonLayer Layer { get { return this.layer; } }
        public string Title { get { return this.groupBox1.Text; } }
        #endregion

        #region Constructor
        public PolygonLayerPropertiesControl()
        {
            InitializeComponent();
            this.isLoading = false;

            // Every editable input shares one change handler, so adding a new input needs its own
            // subscription here to reset the Apply text.
            this.polygonDisplaySettingsControlDefault.DisplaySettingsChanged += On_ValueChanged;
            this.polygonDisplaySettingsControlHighlight.DisplaySettingsChanged += On_ValueChanged;
            this.chkBoxSelectable.CheckedChanged += On_ValueChanged;
            this.chkBoxDraggable.CheckedChanged += On_ValueChanged;
            this.chkBoxDoubleClickable.CheckedChanged += On_ValueChanged;
            this.chkBoxInspectable.CheckedChanged += On_ValueChanged;
            this.chkBoxEditable.CheckedChanged += On_ValueChanged;
            this.chkBoxVisible.CheckedChanged += On_ValueChanged;
            this.txtBoxZIndex.TextChanged += On_ValueChanged;
            this.btnApply.Click += On_ApplyLayerProperties;
            this.btnFormatSet.Click += On_FormatSetClick;
        }
        #endregion

        #region Event handlers
        public event System.EventHandler LayerPropertiesChanged;

        /// <summary>
        /// Only resets the Apply button's text; the layer itself stays unchanged until Apply is
        /// clicked.
        /// </summary>
        private void On_ValueChanged(object sender, System.EventArgs e)
        {
            if (this.isLoading) //do not track changes when loading the settings
                return;

            this.btnApply.Text = APPLY;
        }
        #endregion

        #region Overridden methods
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Private methods
        private void On_FormatSetClick(object sender, System.EventArgs e)
        {
            On_SetFormat();
        }

        /// <summary>
        /// Checks come first, so invalid input returns before any layer property is touched.
        /// </summary>
        private void On_ApplyLayerProperties(object sender, System.EventArgs e)
        {
            this.lblError.Text = "";

            if (this.layer == null)
            {
                this.lblError.Text = "";
                return;
            }

            // An empty z-index box is cleared and Apply stops.
            if (string.IsNullOrEmpty(this.txtBoxZIndex.Text))
            {
                this.lblError.Text = "";
                this.txtBoxZIndex.Text = "";
                return;
            }

            int zIndex;
            // Text that does not parse or is negative stops Apply, for example "abc" or "-3". Zero
            // is accepted.
            if (!int.TryParse(this.txtBoxZIndex.Text, out zIndex) || zIndex < 0)
            {
                this.lblError.Text = "";
                this.txtBoxZIndex.Text = "";
                return;
            }

            try
            {
                this.btnApply.Text = PolygonLayerPropertiesControl.APPLY;


                // Both saves run before DisplaySettings is read further down, so the settings
                // copied onto the layer are the ones present after each control's save step.
                this.polygonDisplaySettingsControlDefault.SaveDisplaySettingsFromUi();
                this.polygonDisplaySettingsControlHighlight.SaveDisplaySettingsFromUi();

                this.layer.DoubleClickable = chkBoxDoubleClickable.Checked;
                this.layer.Clickable = chkBoxSelectable.Checked;
                this.layer.Draggable = chkBoxDraggable.Checked;
                this.layer.Visible = chkBoxVisible.Checked;
                this.layer.ZIndex = zIndex;
                this.layer.Editable = chkBoxEditable.Checked;
                this.layer.Inspectable = chkBoxInspectable.Checked;
                this.layer.DisplaySettings = this.polygonDisplaySettingsControlDefault.DisplaySettings;
                this.layer.HighlightDisplaySettings = this.polygonDisplaySettingsControlHighlight.DisplaySettings;


                // The event fires only after every property has been assigned, and is skipped when
                // nothing is subscribed.
                if (this.LayerPropertiesChanged == null)
                    return;

                this.LayerPropertiesChanged(this, new System.EventArgs());
            }
            catch (System.Exception ex)
            {
                // Properties assigned before the exception stay on the layer, so a failure can
                // leave it partly updated.
                this.lblError.Text = ex.Message;
            }
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// The table has three columns and eleven rows. The tabs sit in row 0, the flags in rows 1
        /// to 6, the z-index in row 7 and the error in row 8. Row 9 takes all spare height, which
        /// keeps the buttons in row 10 at the bottom. Both settings controls start with fill
        /// opacity 0.35, stroke opacity 0.8 and stroke weight 4.
        /// </summary>
        private void InitializeComponent()
        {
            PolygonDisplaySettings polygonDisplaySettingsDefault = new PolygonDisplaySettings();
            PolygonDisplaySettings polygonDisplaySettingsHighlight = new PolygonDisplaySettings();
            this.groupBox1 = new GroupBox();
            this.tableLayoutPanel = new TableLayoutPanel();
            this.chkBoxVisible = new CheckBox();
            this.lblVisible = new Label();
            this.lblInspectable = new Label();
            this.chkBoxInspectable = new CheckBox();
            this.lblSelectable = new Label();
            this.chkBoxSelectable = new CheckBox();
            this.lblDoubleClickable = new Label();
            this.chkBoxDoubleClickable = new CheckBox();
            this.btnApply = new Button();
            this.lblError = new Label();
            this.tabControl = new TabControl();
            this.tabPageDefault = new TabPage();
            this.polygonDisplaySettingsControlDefault = new PolygonDisplaySettingsControl();
            this.tabPageHighlight = new TabPage();
            this.polygonDisplaySettingsControlHighlight = new PolygonDisplaySettingsControl();
            this.lblDraggable = new Label();
            this.chkBoxDraggable = new CheckBox();
            this.lblEditable = new Label();
            this.chkBoxEditable = new CheckBox();
            this.lblZIndex = new Label();
            this.btnFormatSet = new Button();
            this.txtBoxZIndex = new TextBox();
            this.groupBox1.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.tabControl.SuspendLayout();
            this.tabPageDefault.SuspendLayout();
            this.tabPageHighlight.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.tableLayoutPanel);
            this.groupBox1.Dock = DockStyle.Fill;
            this.groupBox1.Location = new Point(4, 4);
            this.groupBox1.Margin = new Padding(4);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new Padding(4);
            this.groupBox1.Size = new Size(412, 552);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "";
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 3;
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel.Controls.Add(this.chkBoxVisible, 1, 4);
            this.tableLayoutPanel.Controls.Add(this.lblVisible, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.lblInspectable, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.chkBoxInspectable, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.lblSelectable, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.chkBoxSelectable, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.lblDoubleClickable, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.chkBoxDoubleClickable, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.btnApply, 1, 10);
            this.tableLayoutPanel.Controls.Add(this.lblError, 0, 8);
            this.tableLayoutPanel.Controls.Add(this.tabControl, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.lblDraggable, 0, 5);
            this.tableLayoutPanel.Controls.Add(this.chkBoxDraggable, 1, 5);
            this.tableLayoutPanel.Controls.Add(this.lblEditable, 0, 6);
            this.tableLayoutPanel.Controls.Add(this.chkBoxEditable, 1, 6);
            this.tableLayoutPanel.Controls.Add(this.lblZIndex, 0, 7);
            this.tableLayoutPanel.Controls.Add(this.btnFormatSet, 2, 10);
            this.tableLayoutPanel.Controls.Add(this.txtBoxZIndex, 1, 7);
            this.tableLayoutPanel.Dock = DockStyle.Fill;
            this.tableLayoutPanel.Location = new Point(4, 19);
            this.tableLayoutPanel.Margin = new Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 11;
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.Size = new Size(404, 529);
            this.tableLayoutPanel.TabIndex = 0;
            // 
            // chkBoxVisible
            // 
            this.chkBoxVisible.AutoSize = true;
            this.chkBoxVisible.Dock = DockStyle.Fill;
            this.chkBoxVisible.Location = new Point(110, 311);
            this.chkBoxVisible.Margin = new Padding(4);
            this.chkBoxVisible.Name = "chkBoxVisible";
            this.chkBoxVisible.Size = new Size(150, 25);
            this.chkBoxVisible.TabIndex = 15;
            this.chkBoxVisible.UseVisualStyleBackColor = true;
            // 
            // lblVisible
            // 
            this.lblVisible.AutoSize = true;
            this.lblVisible.Dock = DockStyle.Fill;
            this.lblVisible.Location = new Point(11, 311);
            this.lblVisible.Margin = new Padding(11, 4, 11, 4);
            this.lblVisible.Name = "lblVisible";
            this.lblVisible.Size = new Size(84, 25);
            this.lblVisible.TabIndex = 14;
            this.lblVisible.Text = "";
            this.lblVisible.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // lblInspectable
            // 
            this.lblInspectable.AutoSize = true;
            this.lblInspectable.Dock = DockStyle.Fill;
            this.lblInspectable.Location = new Point(11, 212);
            this.lblInspectable.Margin = new Padding(11, 4, 11, 4);
            this.lblInspectable.Name = "lblInspectable";
            this.lblInspectable.Size = new Size(84, 27);
            this.lblInspectable.TabIndex = 7;
            this.lblInspectable.Text = "";
            this.lblInspectable.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // chkBoxInspectable
            // 
            this.chkBoxInspectable.AutoSize = true;
            this.chkBoxInspectable.Dock = DockStyle.Fill;
            this.chkBoxInspectable.Location = new Point(110, 212);
            this.chkBoxInspectable.Margin = new Padding(4);
            this.chkBoxInspectable.Name = "chkBoxInspectable";
            this.chkBoxInspectable.Size = new Size(150, 27);
            this.chkBoxInspectable.TabIndex = 8;
            this.chkBoxInspectable.Text = "";
            this.chkBoxInspectable.UseVisualStyleBackColor = true;
            // 
            // lblSelectable
            // 
            this.lblSelectable.AutoSize = true;
            this.lblSelectable.Dock = DockStyle.Fill;
            this.lblSelectable.Location = new Point(11, 245);
            this.lblSelectable.Margin = new Padding(11, 4, 11, 4);
            this.lblSelectable.Name = "lblSelectable";
            this.lblSelectable.Size = new Size(84, 25);
            this.lblSelectable.TabIndex = 9;
            this.lblSelectable.Text = "";
            this.lblSelectable.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // chkBoxSelectable
            // 
            this.chkBoxSelectable.AutoSize = true;
            this.chkBoxSelectable.Dock = DockStyle.Fill;
            this.chkBoxSelectable.Location = new Point(110, 245);
            this.chkBoxSelectable.Margin = new Padding(4);
            this.chkBoxSelectable.Name = "chkBoxSelectable";
            this.chkBoxSelectable.Size = new Size(150, 25);
            this.chkBoxSelectable.TabIndex = 10;
            this.chkBoxSelectable.UseVisualStyleBackColor = true;
            // 
            // lblDoubleClickable
            // 
            this.lblDoubleClickable.AutoSize = true;
            this.lblDoubleClickable.Dock = DockStyle.Fill;
            this.lblDoubleClickable.Location = new Point(11, 278);
            this.lblDoubleClickable.Margin = new Padding(11, 4, 11, 4);
            this.lblDoubleClickable.Name = "lblDoubleClickable";
            this.lblDoubleClickable.Size = new Size(84, 25);
            this.lblDoubleClickable.TabIndex = 11;
            this.lblDoubleClickable.Text = "";
            this.lblDoubleClickable.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // chkBoxDoubleClickable
            // 
            this.chkBoxDoubleClickable.AutoSize = true;
            this.chkBoxDoubleClickable.Dock = DockStyle.Fill;
            this.chkBoxDoubleClickable.Location = new Point(110, 278);
            this.chkBoxDoubleClickable.Margin = new Padding(4);
            this.chkBoxDoubleClickable.Name = "chkBoxDoubleClickable";
            this.chkBoxDoubleClickable.Size = new Size(150, 25);
            this.chkBoxDoubleClickable.TabIndex = 12;
            this.chkBoxDoubleClickable.UseVisualStyleBackColor = true;
            // 
            // btnApply
            // 
            this.btnApply.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnApply.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.btnApply.Location = new Point(164, 478);
            this.btnApply.Margin = new Padding(4);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new Size(100, 40);
            this.btnApply.TabIndex = 13;
            this.btnApply.Text = "";
            this.btnApply.TextAlign = ContentAlignment.MiddleRight;
            this.btnApply.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.btnApply.UseVisualStyleBackColor = true;
            // 
            // lblError
            // 
            this.lblError.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.lblError, 3);
            this.lblError.Dock = DockStyle.Fill;
            this.lblError.ForeColor = Color.Red;
            this.lblError.Location = new Point(11, 443);
            this.lblError.Margin = new Padding(11, 4, 11, 4);
            this.lblError.Name = "lblError";
            this.lblError.Size = new Size(382, 25);
            this.lblError.TabIndex = 16;
            this.lblError.Text = "";
            this.lblError.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // tabControl
            // 
            this.tableLayoutPanel.SetColumnSpan(this.tabControl, 3);
            this.tabControl.Controls.Add(this.tabPageDefault);
            this.tabControl.Controls.Add(this.tabPageHighlight);
            this.tabControl.Dock = DockStyle.Fill;
            this.tabControl.Location = new Point(4, 4);
            this.tabControl.Margin = new Padding(4);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new Size(396, 200);
            this.tabControl.TabIndex = 17;
            // 
            // tabPageDefault
            // 
            this.tabPageDefault.BackColor = SystemColors.Control;
            this.tabPageDefault.Controls.Add(this.polygonDisplaySettingsControlDefault);
            this.tabPageDefault.Location = new Point(4, 25);
            this.tabPageDefault.Margin = new Padding(4);
            this.tabPageDefault.Name = "tabPageDefault";
            this.tabPageDefault.Padding = new Padding(4);
            this.tabPageDefault.Size = new Size(388, 171);
            this.tabPageDefault.TabIndex = 0;
            this.tabPageDefault.Text = "";
            // 
            // polygonDisplaySettingsControlDefault
            // 
            polygonDisplaySettingsDefault.FillOpacity = 0.35;
            polygonDisplaySettingsDefault.StrokeOpacity = 0.8;
            polygonDisplaySettingsDefault.StrokeWeight = 4;
            this.polygonDisplaySettingsControlDefault.DisplaySettings = polygonDisplaySettingsDefault;
            this.polygonDisplaySettingsControlDefault.Dock = DockStyle.Fill;
            this.polygonDisplaySettingsControlDefault.Location = new Point(4, 4);
            this.polygonDisplaySettingsControlDefault.Margin = new Padding(5);
            this.polygonDisplaySettingsControlDefault.Name = "polygonDisplaySettingsControlDefault";
            this.polygonDisplaySettingsControlDefault.Size = new Size(380, 163);
            this.polygonDisplaySettingsControlDefault.TabIndex = 0;
            this.polygonDisplaySettingsControlDefault.Title = "";
            // 
            // tabPageHighlight
            // 
            this.tabPageHighlight.BackColor = SystemColors.Control;
            this.tabPageHighlight.Controls.Add(this.polygonDisplaySettingsControlHighlight);
            this.tabPageHighlight.Location = new Point(4, 25);
            this.tabPageHighlight.Margin = new Padding(4);
            this.tabPageHighlight.Name = "tabPageHighlight";
            this.tabPageHighlight.Padding = new Padding(4);
            this.tabPageHighlight.Size = new Size(388, 171);
            this.tabPageHighlight.TabIndex = 1;
            this.tabPageHighlight.Text = "";
            // 
            // polygonDisplaySettingsControlHighlight
            // 
            polygonDisplaySettingsHighlight.FillOpacity = 0.35;
            polygonDisplaySettingsHighlight.StrokeOpacity = 0.8;
            polygonDisplaySettingsHighlight.StrokeWeight = 4;
            this.polygonDisplaySettingsControlHighlight.DisplaySettings = polygonDisplaySettingsHighlight;
            this.polygonDisplaySettingsControlHighlight.Dock = DockStyle.Fill;
            this.polygonDisplaySettingsControlHighlight.Location = new Point(4, 4);
            this.polygonDisplaySettingsControlHighlight.Margin = new Padding(5);
            this.polygonDisplaySettingsControlHighlight.Name = "polygonDisplaySettingsControlHighlight";
            this.polygonDisplaySettingsControlHighlight.Size = new Size(380, 163);
            this.polygonDisplaySettingsControlHighlight.TabIndex = 0;
            this.polygonDisplaySettingsControlHighlight.Title = "";
            // 
            // lblDraggable
            // 
            this.lblDraggable.AutoSize = true;
            this.lblDraggable.Dock = DockStyle.Fill;
            this.lblDraggable.Location = new Point(11, 344);
            this.lblDraggable.Margin = new Padding(11, 4, 11, 4);
            this.lblDraggable.Name = "lblDraggable";
            this.lblDraggable.Size = new Size(84, 25);
            this.lblDraggable.TabIndex = 18;
            this.lblDraggable.Text = "";
            this.lblDraggable.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // chkBoxDraggable
            // 
            this.chkBoxDraggable.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.chkBoxDraggable, 2);
            this.chkBoxDraggable.Dock = DockStyle.Fill;
            this.chkBoxDraggable.Location = new Point(110, 344);
            this.chkBoxDraggable.Margin = new Padding(4);
            this.chkBoxDraggable.Name = "chkBoxDraggable";
            this.chkBoxDraggable.Size = new Size(290, 25);
            this.chkBoxDraggable.TabIndex = 19;
            this.chkBoxDraggable.UseVisualStyleBackColor = true;
            // 
            // lblEditable
            // 
            this.lblEditable.AutoSize = true;
            this.lblEditable.Dock = DockStyle.Fill;
            this.lblEditable.Location = new Point(11, 377);
            this.lblEditable.Margin = new Padding(11, 4, 11, 4);
            this.lblEditable.Name = "lblEditable";
            this.lblEditable.Size = new Size(84, 25);
            this.lblEditable.TabIndex = 20;
            this.lblEditable.Text = "";
            this.lblEditable.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // chkBoxEditable
            // 
            this.chkBoxEditable.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.chkBoxEditable, 2);
            this.chkBoxEditable.Dock = DockStyle.Fill;
            this.chkBoxEditable.Location = new Point(110, 377);
            this.chkBoxEditable.Margin = new Padding(4);
            this.chkBoxEditable.Name = "chkBoxEditable";
            this.chkBoxEditable.Size = new Size(290, 25);
            this.chkBoxEditable.TabIndex = 21;
            this.chkBoxEditable.UseVisualStyleBackColor = true;
            // 
            // lblZIndex
            // 
            this.lblZIndex.AutoSize = true;
            this.lblZIndex.Dock = DockStyle.Fill;
            this.lblZIndex.Location = new Point(11, 410);
            this.lblZIndex.Margin = new Padding(11, 4, 11, 4);
            this.lblZIndex.Name = "lblZIndex";
            this.lblZIndex.Size = new Size(84, 26);
            this.lblZIndex.TabIndex = 22;
            this.lblZIndex.Text = "";
            this.lblZIndex.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // btnFormatSet
            // 
            this.btnFormatSet.Dock = DockStyle.Fill;
            this.btnFormatSet.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.btnFormatSet.Location = new Point(272, 478);
            this.btnFormatSet.Margin = new Padding(4);
            this.btnFormatSet.Name = "btnFormatSet";
            this.btnFormatSet.Size = new Size(100, 40);
            this.btnFormatSet.TabIndex = 23;
            this.btnFormatSet.Text = "";
            this.btnFormatSet.TextAlign = ContentAlignment.MiddleRight;
            this.btnFormatSet.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.btnFormatSet.UseVisualStyleBackColor = true;
            // 
            // txtBoxZIndex
            // 
            this.tableLayoutPanel.SetColumnSpan(this.txtBoxZIndex, 2);
            this.txtBoxZIndex.Dock = DockStyle.Fill;
            this.txtBoxZIndex.Location = new Point(110, 410);
            this.txtBoxZIndex.Name = "txtBoxZIndex";
            this.txtBoxZIndex.Size = new Size(290, 22);
            this.txtBoxZIndex.TabIndex = 24;
            // 
            // PolygonLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new SizeF(8F, 16F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Margin = new Padding(4);
            this.Name = "PolygonLayerPropertiesControl";
            this.Padding = new Padding(4);
            this.Size = new Size(420, 560);
            this.groupBox1.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.tabControl.ResumeLayout(false);
            this.tabPageDefault.ResumeLayout(false);
            this.tabPageHighlight.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
