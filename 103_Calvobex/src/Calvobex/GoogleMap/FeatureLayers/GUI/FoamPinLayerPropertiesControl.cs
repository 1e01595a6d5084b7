/*
 * A WinForms control that edits one FoamPinLayer. Setting Layer copies the layer's values into
 * checkboxes, a z-index text box and two display-settings editors, one for standard settings and
 * one for highlight settings. Change events from those controls route to FormUpdated, which
 * ignores them while pendingUpdates is set during loading. Apply validates the z-index, writes
 * every field back to the layer and raises LayerPropertiesChanged. Cancel reloads the controls
 * from the layer, discarding edits, and errors are shown in a red message label instead of being
 * thrown.
 */
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    public sealed class FoamPinLayerPropertiesControl : UserControl
    {
        #region Local Constants
        private const string APPLY = "Apply";
        #endregion Local Constants

        #region Instance Variables
        /// <summary>
        /// Assigned only through Layer; while it is null, Apply returns at once and loading only
        /// clears the message.
        /// </summary>
        private FoamPinLayer layer;
        /// <summary>
        /// True only while SetUiForLayer fills the controls, so the change events those assignments
        /// raise do not count as user edits.
        /// </summary>
        private bool pendingUpdates;
        #endregion Instance Variables

        #region Events
        /// <summary>
        /// Raised only after Apply has written all values to the layer, never when validation fails
        /// or a setter throws.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;
        #endregion Events

        /// <summary>
        /// Write-only: every assignment, including null, immediately refreshes the controls from
        /// the new layer.
        /// </summary>
        public FoamPinLayer Layer { set { this.layer = value; SetUiForLayer(); } }

        public String Title { get { return groupBoxLayerProperties.Text; } set { groupBoxLayerProperties.Text = value; } }

        #region Constructors
        /// <summary>
        /// Handlers are attached after InitializeComponent, so the designer's initial values never
        /// reach FormUpdated.
        /// </summary>
        public FoamPinLayerPropertiesControl()
            : base()
        {
            InitializeComponent();

            checkBoxDraggable.CheckedChanged += new EventHandler(FormUpdated);
            checkBoxInspectable.CheckedChanged += new EventHandler(FormUpdated);
            checkBoxVisible.CheckedChanged += new EventHandler(FormUpdated);
            this.iconDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(FormUpdated);
            textBoxZindex.TextChanged += new EventHandler(FormUpdated);
            buttonApply.Click += new EventHandler(ApplyButton_Clicked);
            checkBoxClickable.CheckedChanged += new EventHandler(FormUpdated);
            this.highlightIconDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(FormUpdated);
            checkboxShowDescription.CheckedChanged += new EventHandler(FormUpdated);
            checkBoxDoubleClickable.CheckedChanged += new EventHandler(FormUpdated);
            buttonCancel.Click += new EventHandler(CancelButton_Clicked);
            this.pendingUpdates = false;
        }
        #endregion Constructors

        #region GUI methods
        /// <summary>
        /// Copies each layer property into its control, handing the layer's display-settings
        /// objects straight to the two editors; pendingUpdates brackets the assignments so
        /// FormUpdated stays silent.
        /// </summary>
        private void SetUiForLayer()
        {
            if (this.layer == null)
            {
                this.labelMessage.Text = "";
                return;
            }

            this.pendingUpdates = true;

            this.textBoxZindex.Text = this.layer.ZIndex.ToString();
            this.checkBoxDoubleClickable.Checked = this.layer.DoubleClickable;
            this.checkBoxClickable.Checked = this.layer.Clickable;
            this.checkBoxVisible.Checked = this.layer.Visible;
            this.iconDisplaySettingsControl.DisplaySettings = this.layer.DisplaySettings;
            this.checkBoxDraggable.Checked = this.layer.Draggable;
            this.checkBoxInspectable.Checked = this.layer.Inspectable;
            this.buttonApply.Text = "Apply";
            this.checkboxShowDescription.Checked = this.layer.ShowDescription;
            this.labelMessage.Text = "";
            this.highlightIconDisplaySettingsControl.DisplaySettings = this.layer.HighlightDisplaySettings;
            this.pendingUpdates = false;
        }

        /// <summary>
        /// Restores the Apply caption, which Apply blanks, so the button reads "Apply" again as
        /// soon as any field is edited afterwards.
        /// </summary>
        private void FormUpdated(Object sender, EventArgs e)
        {
            //Ignore events if form is being configured
            if (this.pendingUpdates == true) return;

            this.buttonApply.Text = "Apply";
        }

        /// <summary>
        /// The z-index must be a non-negative Int32; for example "" fails the first check, "abc"
        /// fails TryParse and "-3" parses but fails the sign check. Each failure shows the same
        /// message, clears the box and leaves the layer untouched.
        /// </summary>
        private void ApplyButton_Clicked(Object sender, EventArgs e)
        {
            this.labelMessage.Text = "";
            if (this.layer == null) return;

            if (String.IsNullOrEmpty(this.textBoxZindex.Text) == true)
            {
                this.labelMessage.Text = "Please enter a numeric z-Index.";
                this.textBoxZindex.Text = "";
                return;
            }

            if (Int32.TryParse(this.textBoxZindex.Text, out int zIndex) == false)
            {
                this.labelMessage.Text = "Please enter a numeric z-Index.";
                this.textBoxZindex.Text = "";
                return;
            }

            // Zero passes, so 0 is the smallest accepted z-index.
            if (zIndex < 0)
            {
                this.labelMessage.Text = "Please enter a numeric z-Index.";
                this.textBoxZindex.Text = "";
                return;
            }

            try
            {
                this.buttonApply.Text = "";

                // Commits the editor's pending UI values into its settings object before that
                // object is read and assigned to the layer; the highlight editor is committed the
                // same way before its settings are read.
                this.iconDisplaySettingsControl.SaveDisplaySettingsFromUi();

                this.layer.Visible = this.checkBoxVisible.Checked;
                this.layer.ZIndex = zIndex;
                this.layer.Draggable = this.checkBoxDraggable.Checked;
                this.layer.Inspectable = this.checkBoxInspectable.Checked;
                this.layer.Clickable = this.checkBoxClickable.Checked;
                this.layer.DoubleClickable = this.checkBoxDoubleClickable.Checked;
                this.layer.DisplaySettings = this.iconDisplaySettingsControl.DisplaySettings;
                this.layer.ShowDescription = checkboxShowDescription.Checked;
                this.highlightIconDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.layer.HighlightDisplaySettings = this.highlightIconDisplaySettingsControl.DisplaySettings;

                // Copying the delegate to a local keeps the null check and the call on the same
                // snapshot of subscribers.
                var eventListener = this.LayerPropertiesChanged;
                if (eventListener == null) return;
                eventListener(this, new EventArgs());
            }
            catch (Exception ex)
            {
                // Setters that ran before the exception have already changed the layer; only the
                // message reports the failure.
                this.labelMessage.Text = ex.Message;
            }
        }

        /// <summary>
        /// Discards unapplied edits by reloading every control from the current layer.
        /// </summary>
        private void CancelButton_Clicked(Object sender,
                                          EventArgs e)
        {
            this.SetUiForLayer();
        }

        /// <summary>
        /// Disposes the designer container when disposing is true and it is non-null, then lets the
        /// base class release the rest.
        /// </summary>
        protected override void Dispose(Boolean disposing)
        {
            if ((disposing) && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion GUI methods

        #region GUI Code
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelLayerProperties;
        private System.Windows.Forms.Label labelZIndex;
        private System.Windows.Forms.CheckBox checkBoxDraggable;
        private System.Windows.Forms.Label labelDraggable;
        private System.Windows.Forms.CheckBox checkBoxVisible;
        private System.Windows.Forms.Label labelVisible;
        private System.Windows.Forms.Label labelShowDescription;
        private System.Windows.Forms.CheckBox checkboxShowDescription;
        private System.Windows.Forms.Label labelInspectable;
        private System.Windows.Forms.CheckBox checkBoxInspectable;
        private System.Windows.Forms.Label labelClickable;
        private System.Windows.Forms.CheckBox checkBoxClickable;
        private System.Windows.Forms.Label labelDoubleClickable;
        private System.Windows.Forms.CheckBox checkBoxDoubleClickable;
        private System.Windows.Forms.Label labelMessage;
        private System.Windows.Forms.TabControl tabControlDisplaySettings;
        private System.Windows.Forms.TabPage tabPageStandardSettings;
        private FoamPinDisplaySettingsControl iconDisplaySettingsControl;
        private System.Windows.Forms.TabPage tabPageHighlightSettings;
        private System.Windows.Forms.TextBox textBoxZindex;
        private System.Windows.Forms.Button buttonApply;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.GroupBox groupBoxLayerProperties;
        private FoamPinDisplaySettingsControl highlightIconDisplaySettingsControl;

        /// <summary>
        /// Builds the layout: a group box holds a table whose top row is a tab control with the
        /// standard and highlight editors. Each editor starts with its own default
        /// FoamPinDisplaySettings (Arial, size 31, centred text) until a layer supplies real
        /// settings.
        /// </summary>
        private void InitializeComponent()
        {
            var editorDisplaySettings = new FoamPinDisplaySettings();
            var highlightDisplaySettings = new FoamPinDisplaySettings();
            this.tableLayoutPanelLayerProperties = new System.Windows.Forms.TableLayoutPanel();
            this.labelZIndex = new System.Windows.Forms.Label();
            this.checkBoxDraggable = new System.Windows.Forms.CheckBox();
            this.labelDraggable = new System.Windows.Forms.Label();
            this.checkBoxVisible = new System.Windows.Forms.CheckBox();
            this.labelVisible = new System.Windows.Forms.Label();
            this.labelShowDescription = new System.Windows.Forms.Label();
            this.checkboxShowDescription = new System.Windows.Forms.CheckBox();
            this.labelInspectable = new System.Windows.Forms.Label();
            this.checkBoxInspectable = new System.Windows.Forms.CheckBox();
            this.labelClickable = new System.Windows.Forms.Label();
            this.checkBoxClickable = new System.Windows.Forms.CheckBox();
            this.labelDoubleClickable = new System.Windows.Forms.Label();
            this.checkBoxDoubleClickable = new System.Windows.Forms.CheckBox();
            this.labelMessage = new System.Windows.Forms.Label();
            this.tabControlDisplaySettings = new System.Windows.Forms.TabControl();
            this.tabPageStandardSettings = new System.Windows.Forms.TabPage();
            this.iconDisplaySettingsControl = new FoamPinDisplaySettingsControl();
            this.tabPageHighlightSettings = new System.Windows.Forms.TabPage();
            this.highlightIconDisplaySettingsControl = new FoamPinDisplaySettingsControl();
            this.textBoxZindex = new System.Windows.Forms.TextBox();
            this.buttonApply = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.groupBoxLayerProperties = new System.Windows.Forms.GroupBox();
            tableLayoutPanelLayerProperties.SuspendLayout();
            tabControlDisplaySettings.SuspendLayout();
            tabPageStandardSettings.SuspendLayout();
            tabPageHighlightSettings.SuspendLayout();
            groupBoxLayerProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanelLayerProperties
            // 
            tableLayoutPanelLayerProperties.ColumnCount = 5;
            tableLayoutPanelLayerProperties.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanelLayerProperties.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            tableLayoutPanelLayerProperties.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanelLayerProperties.Controls.Add(labelZIndex, 0, 15);
            tableLayoutPanelLayerProperties.Controls.Add(checkBoxDraggable, 1, 12);
            tableLayoutPanelLayerProperties.Controls.Add(labelDraggable, 0, 12);
            tableLayoutPanelLayerProperties.Controls.Add(textBoxZindex, 1, 15);
            tableLayoutPanelLayerProperties.Controls.Add(buttonApply, 1, 30);
            tableLayoutPanelLayerProperties.Controls.Add(buttonCancel, 3, 30);
            tableLayoutPanelLayerProperties.Controls.Add(checkBoxVisible, 1, 13);
            tableLayoutPanelLayerProperties.Controls.Add(labelVisible, 0, 13);
            tableLayoutPanelLayerProperties.Controls.Add(labelShowDescription, 0, 1);
            tableLayoutPanelLayerProperties.Controls.Add(checkboxShowDescription, 1, 1);
            tableLayoutPanelLayerProperties.Controls.Add(labelInspectable, 0, 3);
            tableLayoutPanelLayerProperties.Controls.Add(checkBoxInspectable, 1, 3);
            tableLayoutPanelLayerProperties.Controls.Add(labelDoubleClickable, 0, 4);
            tableLayoutPanelLayerProperties.Controls.Add(checkBoxDoubleClickable, 1, 4);
            tableLayoutPanelLayerProperties.Controls.Add(labelClickable, 0, 5);
            tableLayoutPanelLayerProperties.Controls.Add(checkBoxClickable, 1, 5);
            tableLayoutPanelLayerProperties.Controls.Add(labelMessage, 0, 28);
            tableLayoutPanelLayerProperties.Controls.Add(tabControlDisplaySettings, 0, 0);
            tableLayoutPanelLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            tableLayoutPanelLayerProperties.Location = new System.Drawing.Point(0, 36);
            tableLayoutPanelLayerProperties.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            tableLayoutPanelLayerProperties.Name = "tableLayoutPanelLayerProperties";
            tableLayoutPanelLayerProperties.RowCount = 23;
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            tableLayoutPanelLayerProperties.RowStyles.Add(new RowStyle());
            tableLayoutPanelLayerProperties.Size = new System.Drawing.Size(110, 337);
            tableLayoutPanelLayerProperties.TabIndex = 3;
            // 
            // label2
            // 
            labelZIndex.AutoSize = true;
            labelZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            labelZIndex.Location = new System.Drawing.Point(23, 168);
            labelZIndex.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelZIndex.Name = "label2";
            labelZIndex.Size = new System.Drawing.Size(169, 10);
            labelZIndex.TabIndex = 7;
            labelZIndex.Text = "Z-Index";
            labelZIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxDraggable
            // 
            checkBoxDraggable.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(checkBoxDraggable, 3);
            checkBoxDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            checkBoxDraggable.Location = new System.Drawing.Point(102, 173);
            checkBoxDraggable.Margin = new System.Windows.Forms.Padding(4);
            checkBoxDraggable.Name = "checkBoxDraggable";
            checkBoxDraggable.Size = new System.Drawing.Size(146, 38);
            checkBoxDraggable.TabIndex = 35;
            checkBoxDraggable.Text = "checkBox1";
            checkBoxDraggable.UseVisualStyleBackColor = true;
            // 
            // labelDraggable
            // 
            labelDraggable.AutoSize = true;
            labelDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            labelDraggable.Location = new System.Drawing.Point(23, 173);
            labelDraggable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelDraggable.Name = "labelDraggable";
            labelDraggable.Size = new System.Drawing.Size(169, 38);
            labelDraggable.TabIndex = 6;
            labelDraggable.Text = "Draggable";
            labelDraggable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxVisible
            // 
            checkBoxVisible.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(checkBoxVisible, 3);
            checkBoxVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            checkBoxVisible.Location = new System.Drawing.Point(102, 175);
            checkBoxVisible.Margin = new System.Windows.Forms.Padding(4);
            checkBoxVisible.Name = "checkBoxVisible";
            checkBoxVisible.Size = new System.Drawing.Size(146, 38);
            checkBoxVisible.TabIndex = 34;
            checkBoxVisible.Text = "checkBox1";
            checkBoxVisible.UseVisualStyleBackColor = true;
            // 
            // labelVisible
            // 
            labelVisible.AutoSize = true;
            labelVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            labelVisible.Location = new System.Drawing.Point(23, 175);
            labelVisible.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelVisible.Name = "labelVisible";
            labelVisible.Size = new System.Drawing.Size(169, 38);
            labelVisible.TabIndex = 33;
            labelVisible.Text = "Visible";
            labelVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelShowDescription
            // 
            labelShowDescription.AutoSize = true;
            labelShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            labelShowDescription.Location = new System.Drawing.Point(23, 176);
            labelShowDescription.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelShowDescription.Name = "labelShowDescription";
            labelShowDescription.Size = new System.Drawing.Size(169, 38);
            labelShowDescription.TabIndex = 12;
            labelShowDescription.Text = "Show Description";
            labelShowDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkboxShowDescription
            // 
            checkboxShowDescription.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(checkboxShowDescription, 3);
            checkboxShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            checkboxShowDescription.Location = new System.Drawing.Point(102, 176);
            checkboxShowDescription.Margin = new System.Windows.Forms.Padding(4);
            checkboxShowDescription.Name = "checkboxShowDescription";
            checkboxShowDescription.Size = new System.Drawing.Size(146, 38);
            checkboxShowDescription.TabIndex = 15;
            checkboxShowDescription.Text = "checkBox1";
            checkboxShowDescription.UseVisualStyleBackColor = true;
            // 
            // labelInspectable
            // 
            labelInspectable.AutoSize = true;
            labelInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            labelInspectable.Location = new System.Drawing.Point(23, 177);
            labelInspectable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelInspectable.Name = "labelInspectable";
            labelInspectable.Size = new System.Drawing.Size(169, 38);
            labelInspectable.TabIndex = 28;
            labelInspectable.Text = "Inspectable-onMouseOver";
            labelInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxInspectable
            // 
            checkBoxInspectable.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(checkBoxInspectable, 3);
            checkBoxInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            checkBoxInspectable.Location = new System.Drawing.Point(102, 177);
            checkBoxInspectable.Margin = new System.Windows.Forms.Padding(4);
            checkBoxInspectable.Name = "checkBoxInspectable";
            checkBoxInspectable.Size = new System.Drawing.Size(146, 38);
            checkBoxInspectable.TabIndex = 29;
            checkBoxInspectable.Text = "";
            checkBoxInspectable.UseVisualStyleBackColor = true;
            // 
            // labelClickable
            // 
            labelClickable.AutoSize = true;
            labelClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            labelClickable.Location = new System.Drawing.Point(23, 178);
            labelClickable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelClickable.Name = "labelClickable";
            labelClickable.Size = new System.Drawing.Size(169, 38);
            labelClickable.TabIndex = 30;
            labelClickable.Text = "Clickable";
            labelClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxClickable
            // 
            checkBoxClickable.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(checkBoxClickable, 3);
            checkBoxClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            checkBoxClickable.Location = new System.Drawing.Point(102, 178);
            checkBoxClickable.Margin = new System.Windows.Forms.Padding(4);
            checkBoxClickable.Name = "checkBoxClickable";
            checkBoxClickable.Size = new System.Drawing.Size(146, 38);
            checkBoxClickable.TabIndex = 23;
            checkBoxClickable.Text = "checkBox1";
            checkBoxClickable.UseVisualStyleBackColor = true;
            // 
            // labelDoubleClickable
            // 
            labelDoubleClickable.AutoSize = true;
            labelDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            labelDoubleClickable.Location = new System.Drawing.Point(23, 179);
            labelDoubleClickable.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            labelDoubleClickable.Name = "labelDoubleClickable";
            labelDoubleClickable.Size = new System.Drawing.Size(169, 38);
            labelDoubleClickable.TabIndex = 31;
            labelDoubleClickable.Text = "Double-Clickable";
            labelDoubleClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkBoxDoubleClickable
            // 
            checkBoxDoubleClickable.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(checkBoxDoubleClickable, 3);
            checkBoxDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            checkBoxDoubleClickable.Location = new System.Drawing.Point(102, 179);
            checkBoxDoubleClickable.Margin = new System.Windows.Forms.Padding(4);
            checkBoxDoubleClickable.Name = "checkBoxDoubleClickable";
            checkBoxDoubleClickable.Size = new System.Drawing.Size(146, 38);
            checkBoxDoubleClickable.TabIndex = 32;
            checkBoxDoubleClickable.Text = "checkBox1";
            checkBoxDoubleClickable.UseVisualStyleBackColor = true;
            // 
            // labelMessage
            // 
            labelMessage.AutoSize = true;
            tableLayoutPanelLayerProperties.SetColumnSpan(labelMessage, 5);
            labelMessage.Dock = System.Windows.Forms.DockStyle.Fill;
            labelMessage.ForeColor = System.Drawing.Color.Red;
            labelMessage.Location = new System.Drawing.Point(23, 180);
            labelMessage.Margin = new System.Windows.Forms.Padding(23, 4, 28, 4);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new System.Drawing.Size(181, 35);
            labelMessage.TabIndex = 37;
            labelMessage.Text = "";
            labelMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabControlDisplaySettings
            // 
            tableLayoutPanelLayerProperties.SetColumnSpan(tabControlDisplaySettings, 5);
            tabControlDisplaySettings.Controls.Add(tabPageStandardSettings);
            tabControlDisplaySettings.Controls.Add(tabPageHighlightSettings);
            tabControlDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
            tabControlDisplaySettings.Location = new System.Drawing.Point(0, 4);
            tabControlDisplaySettings.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            tabControlDisplaySettings.Name = "tabControlDisplaySettings";
            tabControlDisplaySettings.SelectedIndex = 0;
            tabControlDisplaySettings.ShowToolTips = true;
            tabControlDisplaySettings.Size = new System.Drawing.Size(110, 182);
            tabControlDisplaySettings.TabIndex = 5;
            // 
            // tabPageStandardSettings
            // 
            tabPageStandardSettings.BackColor = System.Drawing.SystemColors.Control;
            tabPageStandardSettings.Controls.Add(this.iconDisplaySettingsControl);
            tabPageStandardSettings.Location = new System.Drawing.Point(4, 41);
            tabPageStandardSettings.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            tabPageStandardSettings.Name = "tabPageStandardSettings";
            tabPageStandardSettings.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
            tabPageStandardSettings.Size = new System.Drawing.Size(170, 171);
            tabPageStandardSettings.TabIndex = 0;
            tabPageStandardSettings.Text = "Default Settings";
            // 
            // iconDisplaySettingsControl
            // 
            editorDisplaySettings.Size = MarkerSizeOption.Default;
            editorDisplaySettings.TextFontFamily = "Arial";
            editorDisplaySettings.TextFontSize = 31;
            editorDisplaySettings.TextFontStyle = System.Drawing.FontStyle.Regular;
            editorDisplaySettings.TextPosition = MarkerTextPositionOption.Center;
            this.iconDisplaySettingsControl.DisplaySettings = editorDisplaySettings;
            this.iconDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.iconDisplaySettingsControl.Location = new System.Drawing.Point(0, 4);
            this.iconDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.iconDisplaySettingsControl.Name = "standardIconDisplaySettingsControl";
            this.iconDisplaySettingsControl.Size = new System.Drawing.Size(170, 172);
            this.iconDisplaySettingsControl.TabIndex = 4;
            this.iconDisplaySettingsControl.Title = "";
            // 
            // tabPageHighlightSettings
            // 
            tabPageHighlightSettings.BackColor = System.Drawing.SystemColors.Control;
            tabPageHighlightSettings.Controls.Add(this.highlightIconDisplaySettingsControl);
            tabPageHighlightSettings.Location = new System.Drawing.Point(4, 41);
            tabPageHighlightSettings.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            tabPageHighlightSettings.Name = "tabPageHighlightSettings";
            tabPageHighlightSettings.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
            tabPageHighlightSettings.Size = new System.Drawing.Size(170, 171);
            tabPageHighlightSettings.TabIndex = 1;
            tabPageHighlightSettings.Text = "Highlight Settings";
            // 
            // highlightIconDisplaySettingsControl
            // 
            highlightDisplaySettings.Size = MarkerSizeOption.Default;
            highlightDisplaySettings.TextFontFamily = "Arial";
            highlightDisplaySettings.TextFontSize = 31;
            highlightDisplaySettings.TextFontStyle = System.Drawing.FontStyle.Regular;
            highlightDisplaySettings.TextPosition = MarkerTextPositionOption.Center;
            this.highlightIconDisplaySettingsControl.DisplaySettings = highlightDisplaySettings;
            this.highlightIconDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.highlightIconDisplaySettingsControl.Location = new System.Drawing.Point(0, 4);
            this.highlightIconDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.highlightIconDisplaySettingsControl.Name = "highlightIconDisplaySettingsControl";
            this.highlightIconDisplaySettingsControl.Size = new System.Drawing.Size(170, 172);
            this.highlightIconDisplaySettingsControl.TabIndex = 13;
            this.highlightIconDisplaySettingsControl.Title = "";
            // 
            // textBoxZindex
            // 
            tableLayoutPanelLayerProperties.SetColumnSpan(textBoxZindex, 3);
            textBoxZindex.Dock = System.Windows.Forms.DockStyle.Fill;
            textBoxZindex.Location = new System.Drawing.Point(102, 168);
            textBoxZindex.Margin = new System.Windows.Forms.Padding(4);
            textBoxZindex.Name = "textBoxZindex";
            textBoxZindex.Size = new System.Drawing.Size(146, 10);
            textBoxZindex.TabIndex = 36;
            // 
            // buttonApply
            // 
            buttonApply.Dock = System.Windows.Forms.DockStyle.Left;
            buttonApply.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            buttonApply.Location = new System.Drawing.Point(183, 174);
            buttonApply.Margin = new System.Windows.Forms.Padding(4);
            buttonApply.Name = "buttonApply";
            buttonApply.Size = new System.Drawing.Size(134, 47);
            buttonApply.TabIndex = 38;
            buttonApply.Text = "     Apply";
            buttonApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            buttonApply.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            buttonApply.UseVisualStyleBackColor = true;
            // 
            // buttonCancel
            // 
            buttonCancel.Dock = System.Windows.Forms.DockStyle.Fill;
            buttonCancel.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            buttonCancel.Location = new System.Drawing.Point(185, 174);
            buttonCancel.Margin = new System.Windows.Forms.Padding(4);
            buttonCancel.Name = "buttonCancel";
            buttonCancel.Size = new System.Drawing.Size(134, 47);
            buttonCancel.TabIndex = 10;
            buttonCancel.Text = "Cancel     ";
            buttonCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            buttonCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
            buttonCancel.UseVisualStyleBackColor = true;
            // 
            // groupBoxLayerProperties
            // 
            groupBoxLayerProperties.Controls.Add(tableLayoutPanelLayerProperties);
            groupBoxLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            groupBoxLayerProperties.Location = new System.Drawing.Point(0, 0);
            groupBoxLayerProperties.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            groupBoxLayerProperties.Name = "groupBoxLayerProperties";
            groupBoxLayerProperties.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
            groupBoxLayerProperties.Size = new System.Drawing.Size(110, 338);
            groupBoxLayerProperties.TabIndex = 1;
            groupBoxLayerProperties.TabStop = false;
            groupBoxLayerProperties.Text = "Layer Properties";
            // 
            // FoamPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(groupBoxLayerProperties);
            this.Name = "FoamPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(110, 338);
            tableLayoutPanelLayerProperties.ResumeLayout(false);
            tableLayoutPanelLayerProperties.PerformLayout();
            tabControlDisplaySettings.ResumeLayout(false);
            tabPageStandardSettings.ResumeLayout(false);
            tabPageHighlightSettings.ResumeLayout(false);
            groupBoxLayerProperties.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion GUI Code
    }
}
