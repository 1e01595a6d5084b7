/*
 * A Windows Forms control for viewing and editing a DotPinLayer. Assigning Layer copies the
 * layer's flags, z-index and its normal and highlighted display settings into the editors. Any
 * user edit marks the Apply button with an asterisk; the suppressChangeTracking flag keeps the
 * loading step from doing the same. Apply checks the z-index text, writes every value back to the
 * layer and then raises LayerPropertiesChanged. Reload drops unapplied edits by reading the layer
 * again.
 */
using System;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    /// <summary>
    /// A graphical representation of the properties of a dot pin layer.
    /// </summary>
    public sealed class DotPinLayerPropertiesControl : UserControl
    {
        /// <summary>
        /// Raised only after Apply has written every value without an exception; it is not raised
        /// when there is no layer or the z-index text is rejected.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;

        private const string ApplyText = "Apply";

        DotPinLayer layer;

        /// <summary>
        /// True while LoadLayerIntoUi fills the controls, so the change events that fill fires do
        /// not mark Apply as having pending edits.
        /// </summary>
        bool suppressChangeTracking;

        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.CheckBox visibleCheckBox;

        private System.Windows.Forms.TabPage normalStateTabPage;

        private System.Windows.Forms.Label visibleLabel;

        private System.Windows.Forms.TableLayoutPanel layoutPanel;

        private System.Windows.Forms.Label showDescriptionLabel;

        private System.Windows.Forms.CheckBox showDescriptionCheckBox;

        private System.Windows.Forms.Label inspectableLabel;

        private System.Windows.Forms.CheckBox inspectableCheckBox;

        private System.Windows.Forms.Label clickableLabel;

        private System.Windows.Forms.CheckBox clickableCheckBox;

        private System.Windows.Forms.Label doubleClickableLabel;

        private System.Windows.Forms.CheckBox doubleClickableCheckBox;

        private System.Windows.Forms.Button applyButton;

        private System.Windows.Forms.Label statusLabel;

        private System.Windows.Forms.TabControl displaySettingsTabControl;

        private System.Windows.Forms.TabPage highlightedStateTabPage;

        private System.Windows.Forms.GroupBox groupBox;

        private DotPinDisplaySettingsControl displaySettingsControl;

        private DotPinDisplaySettingsControl highlightDisplaySettingsControl;

        private System.Windows.Forms.Label draggableLabel;

        private System.Windows.Forms.Label zIndexLabel;

        private System.Windows.Forms.CheckBox draggableCheckBox;

        private System.Windows.Forms.TextBox zIndexTextBox;

        private System.Windows.Forms.Button reloadButton;

        public DotPinLayerPropertiesControl()
        {
            this.InitializeComponent();

            // Every editor shares OnSettingsChanged, so any kind of edit produces the same marker.
            // The handlers are attached after InitializeComponent, so the designer's starting
            // values do not trigger them.
            displaySettingsControl.DisplaySettingsChanged += this.OnSettingsChanged;

            highlightDisplaySettingsControl.DisplaySettingsChanged += this.OnSettingsChanged;

            clickableCheckBox.CheckedChanged += this.OnSettingsChanged;

            inspectableCheckBox.CheckedChanged += this.OnSettingsChanged;

            doubleClickableCheckBox.CheckedChanged += this.OnSettingsChanged;

            visibleCheckBox.CheckedChanged += this.OnSettingsChanged;

            showDescriptionCheckBox.CheckedChanged += this.OnSettingsChanged;

            draggableCheckBox.CheckedChanged += this.OnSettingsChanged;

            zIndexTextBox.TextChanged += this.OnSettingsChanged;

            applyButton.Click += this.OnApplyClick;

            reloadButton.Click += this.OnReloadClick;

            this.suppressChangeTracking = false;
        }

        /// <summary>
        /// With a null layer the controls keep whatever they showed before. Otherwise the flag is
        /// raised for the whole fill, and resetting the button text at the end clears any earlier
        /// asterisk.
        /// </summary>
        private void LoadLayerIntoUi()
        {
            statusLabel.Text = "";

            if (layer == null)
            {
                statusLabel.Text = "";
                return;
            }

            this.suppressChangeTracking = true;

            visibleCheckBox.Checked = layer.Visible;

            showDescriptionCheckBox.Checked = layer.ShowDescription;

            doubleClickableCheckBox.Checked = layer.DoubleClickable;

            displaySettingsControl.DisplaySettings = layer.DisplaySettings;

            highlightDisplaySettingsControl.DisplaySettings = layer.HighlightDisplaySettings;

            draggableCheckBox.Checked = layer.Draggable;

            zIndexTextBox.Text = layer.ZIndex.ToString();

            clickableCheckBox.Checked = layer.Clickable;

            inspectableCheckBox.Checked = layer.Inspectable;

            applyButton.Text = ApplyText;

            this.suppressChangeTracking = false;
        }

        /// <summary>
        /// For example, after a layer is loaded, ticking Draggable changes the button text from
        /// "Apply" to "*Apply" until Apply or Reload resets it.
        /// </summary>
        private void OnSettingsChanged(object sender, System.EventArgs e)
        {
            if (this.suppressChangeTracking)
            {
                return;
            }

            applyButton.Text = "*" + ApplyText;
        }

        /// <summary>
        /// The z-index is checked before anything is written, so a rejected value leaves the layer
        /// untouched and the other edits still pending in the controls. Empty text is silently
        /// restored from the layer. "3+1" fails parsing, "-2" parses but is below zero, and both
        /// restore the old value with a message. "7" passes.
        /// </summary>
        private void OnApplyClick(object sender, System.EventArgs e)
        {
            int zIndex;

            statusLabel.Text = "";

            if (layer == null)
            {
                statusLabel.Text = "";
                return;
            }

            if (string.IsNullOrEmpty(zIndexTextBox.Text))
            {
                zIndexTextBox.Text = layer.ZIndex.ToString();

                statusLabel.Text = "";

                return;
            }

            if (!int.TryParse(zIndexTextBox.Text, out zIndex))
            {
                statusLabel.Text = "Please type a valid integer (and not an expression) into the edit box.";
                zIndexTextBox.Text = layer.ZIndex.ToString();
                return;
            }

            if (zIndex < 0)
            {
                statusLabel.Text = "Please type a valid integer (and not an expression) into the edit box.";
                zIndexTextBox.Text = layer.ZIndex.ToString();
                return;
            }

            try
            {
                applyButton.Text = "";

                this.layer.Visible = visibleCheckBox.Checked;

                this.layer.ShowDescription = showDescriptionCheckBox.Checked;

                this.layer.DoubleClickable = doubleClickableCheckBox.Checked;

                // Each editor saves its fields into its own DisplaySettings first, so the objects
                // handed to the layer on the next lines carry the user's edits.
                displaySettingsControl.SaveDisplaySettingsFromUi();

                highlightDisplaySettingsControl.SaveDisplaySettingsFromUi();

                this.layer.DisplaySettings = displaySettingsControl.DisplaySettings;

                this.layer.HighlightDisplaySettings = highlightDisplaySettingsControl.DisplaySettings;

                layer.Draggable = draggableCheckBox.Checked;

                layer.ZIndex = zIndex;

                layer.Clickable = clickableCheckBox.Checked;

                layer.Inspectable = inspectableCheckBox.Checked;

                // With no subscribers the method returns here, after the layer has already been
                // updated.
                if (this.LayerPropertiesChanged == null) { return; }

                this.LayerPropertiesChanged(this, new EventArgs());
            }
            catch (Exception ex)
            {
                // If any layer setter throws, the assignments after it are skipped, the event is
                // not raised, and the exception text appears in red.
                this.statusLabel.Text = ex.Message;
            }
        }

        private void OnReloadClick(object sender, System.EventArgs e)
        {
            this.LoadLayerIntoUi();
        }

        /// <summary>
        /// The layer you wish to display and modify.
        /// </summary>
        public DotPinLayer Layer
        {
            get { return layer; }
            // Assigning reloads the controls at once. Assigning null leaves the previous layer's
            // values on screen, but Apply then does nothing.
            set { layer = value; this.LoadLayerIntoUi(); }
        }

        /// <summary>
        /// The title for this control.
        /// </summary>
        public string Title
        {
            // Sets the caption of the group box that frames all the editors.
            get { return groupBox.Text; }
            set { groupBox.Text = value; }
        }

        /// <summary>
        /// <see cref="IDisposable.Dispose"/>
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on an explicit dispose, not from a
            // finalizer.
            if (disposing && (this.components != null)) { this.components.Dispose(); }

            base.Dispose(disposing);
        }


        /// <summary>
        /// Builds the grid. The tab control with the two display-settings editors sits in row 0.
        /// Labels go in column 0, with editors spanning columns 1 and 2. The status label spans row
        /// 9, and Apply and Reload sit in row 10. Each editor starts with a new MoonPin-style
        /// settings object until a layer is assigned.
        /// </summary>
        private void InitializeComponent()
        {
            var lPinDisplaySettings = new DotPinDisplaySettings();

            var lRolloverPinDisplaySettings = new DotPinDisplaySettings();

            this.visibleCheckBox = new System.Windows.Forms.CheckBox();

            normalStateTabPage = new System.Windows.Forms.TabPage();

            visibleLabel = new System.Windows.Forms.Label();

            this.layoutPanel = new System.Windows.Forms.TableLayoutPanel();

            showDescriptionLabel = new System.Windows.Forms.Label();

            showDescriptionCheckBox = new System.Windows.Forms.CheckBox();

            inspectableLabel = new System.Windows.Forms.Label();

            inspectableCheckBox = new System.Windows.Forms.CheckBox();

            clickableLabel = new System.Windows.Forms.Label();

            clickableCheckBox = new System.Windows.Forms.CheckBox();

            doubleClickableLabel = new System.Windows.Forms.Label();

            doubleClickableCheckBox = new System.Windows.Forms.CheckBox();

            applyButton = new System.Windows.Forms.Button();

            statusLabel = new System.Windows.Forms.Label();

            displaySettingsTabControl = new System.Windows.Forms.TabControl();

            highlightedStateTabPage = new System.Windows.Forms.TabPage();

            draggableLabel = new System.Windows.Forms.Label();

            zIndexLabel = new System.Windows.Forms.Label();

            draggableCheckBox = new System.Windows.Forms.CheckBox();

            zIndexTextBox = new System.Windows.Forms.TextBox();

            reloadButton = new System.Windows.Forms.Button();

            this.groupBox = new System.Windows.Forms.GroupBox();

            this.displaySettingsControl = new DotPinDisplaySettingsControl();

            this.highlightDisplaySettingsControl = new DotPinDisplaySettingsControl();

            normalStateTabPage.SuspendLayout();

            this.layoutPanel.SuspendLayout();

            displaySettingsTabControl.SuspendLayout();

            highlightedStateTabPage.SuspendLayout();

            this.groupBox.SuspendLayout();

            this.SuspendLayout();

            //
            // displaySettingsControl
            //
            lPinDisplaySettings.PinStyle = PinStyleOption.MoonPin;
            //
            // displaySettingsControl
            //
            this.displaySettingsControl.DisplaySettings = lPinDisplaySettings;
            this.displaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.displaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.displaySettingsControl.Margin = new System.Windows.Forms.Padding(5);
            this.displaySettingsControl.Name = "displaySettingsControl1";
            this.displaySettingsControl.Size = new System.Drawing.Size(170, 201);
            this.displaySettingsControl.TabIndex = 4;
            this.displaySettingsControl.Title = "";
            // 
            // highlightDisplaySettingsControl
            //
            lRolloverPinDisplaySettings.PinStyle = PinStyleOption.MoonPin;
            // 
            // highlightDisplaySettingsControl
            // 
            this.highlightDisplaySettingsControl.DisplaySettings = lRolloverPinDisplaySettings;
            this.highlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.highlightDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.highlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(5);
            this.highlightDisplaySettingsControl.Name = "highlightDisplaySettingsControl";
            this.highlightDisplaySettingsControl.Size = new System.Drawing.Size(170, 201);
            this.highlightDisplaySettingsControl.TabIndex = 5;
            this.highlightDisplaySettingsControl.Title = "";

            // visibleCheckBox
            // 
            this.visibleCheckBox.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.visibleCheckBox, 2);
            this.visibleCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleCheckBox.Location = new System.Drawing.Point(96, 190);
            this.visibleCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.visibleCheckBox.Name = "visibleCheckBox";
            this.visibleCheckBox.Size = new System.Drawing.Size(306, 34);
            this.visibleCheckBox.TabIndex = 34;
            this.visibleCheckBox.Text = "Show this layer";
            this.visibleCheckBox.UseVisualStyleBackColor = true;
            // 
            // normalStateTabPage
            // 
            normalStateTabPage.BackColor = System.Drawing.SystemColors.Control;
            normalStateTabPage.Controls.Add(this.displaySettingsControl);
            normalStateTabPage.Location = new System.Drawing.Point(4, 39);
            normalStateTabPage.Margin = new System.Windows.Forms.Padding(4);
            normalStateTabPage.Name = "normalStateTabPage";
            normalStateTabPage.Padding = new System.Windows.Forms.Padding(4);
            normalStateTabPage.Size = new System.Drawing.Size(310, 201);
            normalStateTabPage.TabIndex = 0;
            normalStateTabPage.Text = "&Unhighlighted State";
            // 
            // visibleLabel
            // 
            visibleLabel.AutoSize = true;
            visibleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            visibleLabel.Location = new System.Drawing.Point(21, 183);
            visibleLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            visibleLabel.Name = "visibleLabel";
            visibleLabel.Size = new System.Drawing.Size(160, 23);
            visibleLabel.TabIndex = 33;
            visibleLabel.Text = "Show this desc. layer:";
            visibleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // layoutPanel
            // 
            this.layoutPanel.ColumnCount = 3;
            this.layoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.layoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.layoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layoutPanel.Controls.Add(this.displaySettingsTabControl, 0, 0);
            this.layoutPanel.Controls.Add(this.showDescriptionLabel, 0, 1);
            this.layoutPanel.Controls.Add(this.showDescriptionCheckBox, 1, 1);
            this.layoutPanel.Controls.Add(this.inspectableLabel, 0, 2);
            this.layoutPanel.Controls.Add(this.inspectableCheckBox, 1, 2);
            this.layoutPanel.Controls.Add(this.clickableCheckBox, 1, 3);
            this.layoutPanel.Controls.Add(this.doubleClickableCheckBox, 1, 4);
            this.layoutPanel.Controls.Add(this.visibleCheckBox, 1, 5);
            this.layoutPanel.Controls.Add(this.draggableLabel, 0, 6);
            this.layoutPanel.Controls.Add(this.draggableCheckBox, 1, 6);
            this.layoutPanel.Controls.Add(this.zIndexLabel, 0, 7);
            this.layoutPanel.Controls.Add(this.statusLabel, 0, 9);
            this.layoutPanel.Controls.Add(this.reloadButton, 2, 10);
            this.layoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layoutPanel.Location = new System.Drawing.Point(4, 19);
            this.layoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.layoutPanel.Name = "layoutPanel";
            this.layoutPanel.RowCount = 13;
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutPanel.Size = new System.Drawing.Size(414, 429);
            this.layoutPanel.TabIndex = 2;
            // 
            // showDescriptionLabel
            // 
            this.layoutPanel.Controls.Add(this.doubleClickableLabel, 0, 4);
            this.showDescriptionLabel.AutoSize = true;
            this.showDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionLabel.Location = new System.Drawing.Point(21, 4);
            this.showDescriptionLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            this.showDescriptionLabel.Name = "showDescriptionLabel";
            this.showDescriptionLabel.Size = new System.Drawing.Size(74, 23);
            this.showDescriptionLabel.TabIndex = 12;
            this.showDescriptionLabel.Text = "&id or name:";
            this.showDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // showDescriptionCheckBox
            // 
            this.layoutPanel.Controls.Add(this.zIndexTextBox, 1, 7);
            this.showDescriptionCheckBox.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.showDescriptionCheckBox, 2);
            this.showDescriptionCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionCheckBox.Location = new System.Drawing.Point(96, 0);
            this.showDescriptionCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.showDescriptionCheckBox.Name = "showDescriptionCheckBox";
            this.showDescriptionCheckBox.Size = new System.Drawing.Size(306, 34);
            this.showDescriptionCheckBox.TabIndex = 37;
            this.showDescriptionCheckBox.Text = "Show description msgbox on mouse rollover";
            this.showDescriptionCheckBox.UseVisualStyleBackColor = true;
            // 
            // inspectableLabel
            // 
            this.inspectableLabel.AutoSize = true;
            this.inspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableLabel.Location = new System.Drawing.Point(21, 5);
            this.inspectableLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            this.inspectableLabel.Name = "inspectableLabel";
            this.inspectableLabel.Size = new System.Drawing.Size(74, 23);
            this.inspectableLabel.TabIndex = 28;
            this.inspectableLabel.Text = "&latitude:";
            this.inspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // inspectableCheckBox
            // 
            this.layoutPanel.Controls.Add(this.applyButton, 1, 10);
            this.inspectableCheckBox.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.inspectableCheckBox, 2);
            this.inspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableCheckBox.Location = new System.Drawing.Point(96, 32);
            this.inspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.inspectableCheckBox.Name = "inspectableCheckBox";
            this.inspectableCheckBox.Size = new System.Drawing.Size(306, 34);
            this.inspectableCheckBox.TabIndex = 23;
            this.inspectableCheckBox.Text = "Inspect";
            this.inspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // clickableLabel
            // 
            this.clickableLabel.AutoSize = true;
            this.clickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableLabel.Location = new System.Drawing.Point(21, 137);
            this.clickableLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            this.clickableLabel.Name = "clickableLabel";
            this.clickableLabel.Size = new System.Drawing.Size(74, 23);
            this.clickableLabel.TabIndex = 30;
            this.clickableLabel.Text = "&z-index:";
            this.clickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // clickableCheckBox
            // 
            this.layoutPanel.Controls.Add(this.visibleLabel, 0, 5);
            this.clickableCheckBox.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.clickableCheckBox, 2);
            this.clickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableCheckBox.Location = new System.Drawing.Point(96, 142);
            this.clickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clickableCheckBox.Name = "clickableCheckBox";
            this.clickableCheckBox.Size = new System.Drawing.Size(306, 34);
            this.clickableCheckBox.TabIndex = 33;
            this.clickableCheckBox.Text = "Clickable";
            this.clickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // doubleClickableLabel
            // 
            this.doubleClickableLabel.AutoSize = true;
            this.doubleClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableLabel.Location = new System.Drawing.Point(21, 85);
            this.doubleClickableLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            this.doubleClickableLabel.Name = "doubleClickableLabel";
            this.doubleClickableLabel.Size = new System.Drawing.Size(74, 23);
            this.doubleClickableLabel.TabIndex = 31;
            this.doubleClickableLabel.Text = "&d-click behav.:";
            this.doubleClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // doubleClickableCheckBox
            // 
            this.layoutPanel.Controls.Add(this.clickableLabel, 0, 3);
            this.doubleClickableCheckBox.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.doubleClickableCheckBox, 2);
            this.doubleClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableCheckBox.Location = new System.Drawing.Point(96, 85);
            this.doubleClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.doubleClickableCheckBox.Name = "doubleClickableCheckBox";
            this.doubleClickableCheckBox.Size = new System.Drawing.Size(306, 34);
            this.doubleClickableCheckBox.TabIndex = 32;
            this.doubleClickableCheckBox.Text = "Double-clickable";
            this.doubleClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // applyButton
            // 
            this.applyButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.applyButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.applyButton.Location = new System.Drawing.Point(96, 436);
            this.applyButton.Margin = new System.Windows.Forms.Padding(4);
            this.applyButton.Name = "applyButton";
            this.applyButton.Size = new System.Drawing.Size(142, 48);
            this.applyButton.TabIndex = 28;
            this.applyButton.Text = "Apply";
            this.applyButton.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.applyButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.applyButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.applyButton.UseVisualStyleBackColor = true;
            // 
            // statusLabel
            // 
            this.statusLabel.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.statusLabel, 3);
            this.statusLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.statusLabel.ForeColor = System.Drawing.Color.Red;
            this.statusLabel.Location = new System.Drawing.Point(21, 432);
            this.statusLabel.Margin = new System.Windows.Forms.Padding(21, 4, 28, 4);
            this.statusLabel.Name = "statusLabel";
            this.statusLabel.Size = new System.Drawing.Size(369, 23);
            this.statusLabel.TabIndex = 29;
            this.statusLabel.Text = @"Apply button not yet pressed";
            this.statusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // displaySettingsTabControl
            // 
            this.layoutPanel.SetColumnSpan(this.displaySettingsTabControl, 3);
            this.displaySettingsTabControl.Controls.Add(normalStateTabPage);
            this.displaySettingsTabControl.Controls.Add(highlightedStateTabPage);
            this.displaySettingsTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.displaySettingsTabControl.Location = new System.Drawing.Point(4, 4);
            this.displaySettingsTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.displaySettingsTabControl.Name = "displaySettingsTabControl";
            this.displaySettingsTabControl.SelectedIndex = 0;
            this.displaySettingsTabControl.Size = new System.Drawing.Size(316, 244);
            this.displaySettingsTabControl.TabIndex = 3;
            // 
            // highlightedStateTabPage
            // 
            highlightedStateTabPage.BackColor = System.Drawing.SystemColors.Control;
            highlightedStateTabPage.Controls.Add(this.highlightDisplaySettingsControl);
            highlightedStateTabPage.Location = new System.Drawing.Point(4, 39);
            highlightedStateTabPage.Margin = new System.Windows.Forms.Padding(4);
            highlightedStateTabPage.Name = "highlightedStateTabPage";
            highlightedStateTabPage.Padding = new System.Windows.Forms.Padding(4);
            highlightedStateTabPage.Size = new System.Drawing.Size(310, 201);
            highlightedStateTabPage.TabIndex = 1;
            highlightedStateTabPage.Text = "&Highlighted (Rolled Over) State";
            // 
            // draggableLabel
            // 
            this.draggableLabel.AutoSize = true;
            this.draggableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableLabel.Location = new System.Drawing.Point(21, 195);
            this.draggableLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            this.draggableLabel.Name = "draggableLabel";
            this.draggableLabel.Size = new System.Drawing.Size(74, 23);
            this.draggableLabel.TabIndex = 35;
            this.draggableLabel.Text = "Draggable:";
            this.draggableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.layoutPanel);
            this.groupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox.Location = new System.Drawing.Point(1, 1);
            this.groupBox.Margin = new System.Windows.Forms.Padding(4);
            this.groupBox.Name = "groupBox";
            this.groupBox.Padding = new System.Windows.Forms.Padding(4);
            this.groupBox.Size = new System.Drawing.Size(422, 250);
            this.groupBox.TabIndex = 1;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "";
            //
            // zIndexLabel
            // 
            this.zIndexLabel.AutoSize = true;
            this.zIndexLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexLabel.Location = new System.Drawing.Point(21, 170);
            this.zIndexLabel.Margin = new System.Windows.Forms.Padding(21, 4, 21, 4);
            this.zIndexLabel.Name = "zIndexLabel";
            this.zIndexLabel.Size = new System.Drawing.Size(74, 23);
            this.zIndexLabel.TabIndex = 36;
            this.zIndexLabel.Text = "Descr.:";
            this.zIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // draggableCheckBox
            // 
            this.draggableCheckBox.AutoSize = true;
            this.layoutPanel.SetColumnSpan(this.draggableCheckBox, 2);
            this.draggableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableCheckBox.Location = new System.Drawing.Point(96, 195);
            this.draggableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.draggableCheckBox.Name = "draggableCheckBox";
            this.draggableCheckBox.Size = new System.Drawing.Size(306, 34);
            this.draggableCheckBox.TabIndex = 35;
            this.draggableCheckBox.Text = "Draggable";
            this.draggableCheckBox.UseVisualStyleBackColor = true;
            // 
            // zIndexTextBox
            // 
            this.layoutPanel.SetColumnSpan(this.zIndexTextBox, 2);
            this.zIndexTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexTextBox.Location = new System.Drawing.Point(96, 191);
            this.zIndexTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.zIndexTextBox.Name = "zIndexTextBox";
            this.zIndexTextBox.Size = new System.Drawing.Size(306, 26);
            this.zIndexTextBox.TabIndex = 36;
            this.zIndexTextBox.Text = @"14";
            // 
            // reloadButton
            // 
            this.reloadButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.reloadButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.reloadButton.Location = new System.Drawing.Point(314, 436);
            this.reloadButton.Margin = new System.Windows.Forms.Padding(4);
            this.reloadButton.Name = "reloadButton";
            this.reloadButton.Size = new System.Drawing.Size(96, 48);
            this.reloadButton.TabIndex = 10;
            this.reloadButton.Text = "Reload";
            this.reloadButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.reloadButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.reloadButton.UseVisualStyleBackColor = true;
            // 
            // DotPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "DotPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(422, 250);
            normalStateTabPage.ResumeLayout(false);
            this.layoutPanel.ResumeLayout(false);
            this.layoutPanel.PerformLayout();
            displaySettingsTabControl.ResumeLayout(false);
            highlightedStateTabPage.ResumeLayout(false);
            this.groupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
