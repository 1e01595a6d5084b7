/*
 * Builds the layer-properties editor as a group box that fills the control and holds a five-column
 * table layout. The table holds labelled check boxes, a z-index text box, a red error label and
 * two image buttons. It also holds two header content controls and two tab controls, each tab
 * control with a default and a highlight display-settings editor. Each editor starts with a fresh
 * settings object; both foam pin settings start as Medium, Arial 11 regular, text below the
 * marker. Layout is suspended while children are added and resumed only after the whole tree is in
 * place.
 */
using System;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.Properties;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    partial class ClusterableFoamPinLayerPropertiesControl
    {
        /// <summary>
        /// Designer container; Dispose disposes it only when it is non-null.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Creates every child control, sets its placement in the table by column and row, and
        /// attaches the settings objects to the four display-settings editors before layout
        /// resumes.
        /// </summary>
        private void InitializeComponent()
        {
            var clusterDisplaySettings = new ClusterDisplaySettings();
            var highlightClusterDisplaySettings = new ClusterDisplaySettings();
            var markerDisplaySettings = new FoamPinDisplaySettings();
            var markerHighlightDisplaySettings = new FoamPinDisplaySettings();

            generalPropertiesTabControl = new System.Windows.Forms.TabControl();
            clusterDefaultTabPage = new System.Windows.Forms.TabPage();
            defaultDisplaySettingsControl = new ClusterDisplaySettingsControl();
            clusterHighlightTabPage = new System.Windows.Forms.TabPage();
            highlightDisplaySettingsControl = new ClusterDisplaySettingsControl();
            zIndexLabel = new System.Windows.Forms.Label();
            draggableCheckBox = new System.Windows.Forms.CheckBox();
            draggableLabel = new System.Windows.Forms.Label();
            visibleCheckBox = new System.Windows.Forms.CheckBox();
            visibleLabel = new System.Windows.Forms.Label();
            showDescriptionLabel = new System.Windows.Forms.Label();
            showDescriptionCheckBox = new System.Windows.Forms.CheckBox();
            inspectableLabel = new System.Windows.Forms.Label();
            inspectableCheckBox = new System.Windows.Forms.CheckBox();
            clickableLabel = new System.Windows.Forms.Label();
            clickableCheckBox = new System.Windows.Forms.CheckBox();
            doubleClickableLabel = new System.Windows.Forms.Label();
            doubleClickableCheckBox = new System.Windows.Forms.CheckBox();
            addIconButton = new System.Windows.Forms.Button();
            errorLabel = new System.Windows.Forms.Label();
            zIndexTextBox = new System.Windows.Forms.TextBox();
            applyButton = new System.Windows.Forms.Button();
            clusterInspectableLabel = new System.Windows.Forms.Label();
            clusterClickableLabel = new System.Windows.Forms.Label();
            clusterInspectableCheckBox = new System.Windows.Forms.CheckBox();
            clusterClickableCheckBox = new System.Windows.Forms.CheckBox();
            generalPropertiesContentControl = new Calvobex.GoogleMap.GUI.ContentControl();
            clusterSettingsContentControl = new Calvobex.GoogleMap.GUI.ContentControl();
            tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            clusterSettingsTabControl = new System.Windows.Forms.TabControl();
            markerDefaultTabPage = new System.Windows.Forms.TabPage();
            markerDisplaySettingsControl1 = new Calvobex.GoogleMap.DisplaySettings.GUI.FoamPinDisplaySettingsControl();
            markerHighlightTabPage = new System.Windows.Forms.TabPage();
            markerDisplaySettingsControl2 = new Calvobex.GoogleMap.DisplaySettings.GUI.FoamPinDisplaySettingsControl();
            layerPropertiesGroupBox = new System.Windows.Forms.GroupBox();
            this.generalPropertiesTabControl.SuspendLayout();
            this.clusterDefaultTabPage.SuspendLayout();
            this.clusterHighlightTabPage.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.clusterSettingsTabControl.SuspendLayout();
            this.markerDefaultTabPage.SuspendLayout();
            this.markerHighlightTabPage.SuspendLayout();
            this.layerPropertiesGroupBox.SuspendLayout();
            this.SuspendLayout();
            //
            // tabControl3
            //
            this.tableLayoutPanel.SetColumnSpan(this.generalPropertiesTabControl, 5);
            this.generalPropertiesTabControl.Controls.Add(this.clusterDefaultTabPage);
            this.generalPropertiesTabControl.Controls.Add(this.clusterHighlightTabPage);
            this.generalPropertiesTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.generalPropertiesTabControl.Location = new System.Drawing.Point(4, 62);
            this.generalPropertiesTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.generalPropertiesTabControl.Name = "tabControl3";
            this.generalPropertiesTabControl.SelectedIndex = 0;
            this.generalPropertiesTabControl.ShowToolTips = true;
            this.generalPropertiesTabControl.Size = new System.Drawing.Size(229, 274);
            this.generalPropertiesTabControl.TabIndex = 15;
            //
            // tabPage13
            //
            this.clusterDefaultTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.clusterDefaultTabPage.Controls.Add(this.defaultDisplaySettingsControl);
            this.clusterDefaultTabPage.Location = new System.Drawing.Point(4, 35);
            this.clusterDefaultTabPage.Margin = new System.Windows.Forms.Padding(3);
            this.clusterDefaultTabPage.Name = "tabPage13";
            this.clusterDefaultTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.clusterDefaultTabPage.Size = new System.Drawing.Size(221, 235);
            this.clusterDefaultTabPage.TabIndex = 1;
            this.clusterDefaultTabPage.Text = "Default Display Settings";
            //
            // clusterDisplaySettingsControl4
            //
            this.defaultDisplaySettingsControl.DisplaySettings = clusterDisplaySettings;
            this.defaultDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.defaultDisplaySettingsControl.Location = new System.Drawing.Point(3, 3);
            this.defaultDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(3);
            this.defaultDisplaySettingsControl.Name = "clusterDisplaySettingsControl4";
            this.defaultDisplaySettingsControl.Size = new System.Drawing.Size(227, 232);
            this.defaultDisplaySettingsControl.TabIndex = 13;
            this.defaultDisplaySettingsControl.Title = "Default Display Settings";
            //
            // tabPage8
            //
            this.clusterHighlightTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.clusterHighlightTabPage.Controls.Add(this.highlightDisplaySettingsControl);
            this.clusterHighlightTabPage.Location = new System.Drawing.Point(4, 35);
            this.clusterHighlightTabPage.Margin = new System.Windows.Forms.Padding(3);
            this.clusterHighlightTabPage.Name = "tabPage8";
            this.clusterHighlightTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.clusterHighlightTabPage.Size = new System.Drawing.Size(221, 235);
            this.clusterHighlightTabPage.TabIndex = 0;
            this.clusterHighlightTabPage.Text = "Highlight";
            //
            // clusterDisplaySettingsControl2
            //
            this.highlightDisplaySettingsControl.DisplaySettings = highlightClusterDisplaySettings;
            this.highlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.highlightDisplaySettingsControl.Location = new System.Drawing.Point(3, 3);
            this.highlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(3);
            this.highlightDisplaySettingsControl.Name = "clusterDisplaySettingsControl2";
            this.highlightDisplaySettingsControl.Size = new System.Drawing.Size(227, 232);
            this.highlightDisplaySettingsControl.TabIndex = 12;
            this.highlightDisplaySettingsControl.Title = "Highlight Display Settings";
            //
            // label8
            //
            this.zIndexLabel.AutoSize = true;
            this.zIndexLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexLabel.Location = new System.Drawing.Point(20, 213);
            this.zIndexLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.zIndexLabel.Name = "label8";
            this.zIndexLabel.Size = new System.Drawing.Size(222, 41);
            this.zIndexLabel.TabIndex = 25;
            this.zIndexLabel.Text = "Maximum Zoom Level";
            this.zIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // inspectableCheckBox
            //
            this.draggableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.draggableCheckBox, 3);
            this.draggableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableCheckBox.Location = new System.Drawing.Point(211, 216);
            this.draggableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.draggableCheckBox.Name = "inspectableCheckBox";
            this.draggableCheckBox.Size = new System.Drawing.Size(21, 33);
            this.draggableCheckBox.TabIndex = 42;
            this.draggableCheckBox.Text = "checkBox1";
            this.draggableCheckBox.UseVisualStyleBackColor = true;
            //
            // label9
            //
            this.draggableLabel.AutoSize = true;
            this.draggableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableLabel.Location = new System.Drawing.Point(20, 216);
            this.draggableLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.draggableLabel.Name = "label9";
            this.draggableLabel.Size = new System.Drawing.Size(222, 41);
            this.draggableLabel.TabIndex = 41;
            this.draggableLabel.Text = "Inspectable";
            this.draggableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // visibleCheckBox
            //
            this.visibleCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.visibleCheckBox, 3);
            this.visibleCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleCheckBox.Location = new System.Drawing.Point(211, 217);
            this.visibleCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.visibleCheckBox.Name = "visibleCheckBox";
            this.visibleCheckBox.Size = new System.Drawing.Size(21, 33);
            this.visibleCheckBox.TabIndex = 40;
            this.visibleCheckBox.Text = "checkBox1";
            this.visibleCheckBox.UseVisualStyleBackColor = true;
            //
            // label10
            //
            this.visibleLabel.AutoSize = true;
            this.visibleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleLabel.Location = new System.Drawing.Point(20, 217);
            this.visibleLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.visibleLabel.Name = "label10";
            this.visibleLabel.Size = new System.Drawing.Size(222, 41);
            this.visibleLabel.TabIndex = 39;
            this.visibleLabel.Text = "Visible";
            this.visibleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // label11
            //
            this.showDescriptionLabel.AutoSize = true;
            this.showDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionLabel.Location = new System.Drawing.Point(20, 218);
            this.showDescriptionLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.showDescriptionLabel.Name = "label11";
            this.showDescriptionLabel.Size = new System.Drawing.Size(222, 41);
            this.showDescriptionLabel.TabIndex = 34;
            this.showDescriptionLabel.Text = "Clickable Clusters";
            this.showDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // clusterInspectableCheckBox
            //
            this.showDescriptionCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.showDescriptionCheckBox, 3);
            this.showDescriptionCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionCheckBox.Location = new System.Drawing.Point(211, 218);
            this.showDescriptionCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.showDescriptionCheckBox.Name = "clusterInspectableCheckBox";
            this.showDescriptionCheckBox.Size = new System.Drawing.Size(21, 33);
            this.showDescriptionCheckBox.TabIndex = 33;
            this.showDescriptionCheckBox.Text = "checkBox1";
            this.showDescriptionCheckBox.UseVisualStyleBackColor = true;
            //
            // label12
            //
            this.inspectableLabel.AutoSize = true;
            this.inspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableLabel.Location = new System.Drawing.Point(20, 219);
            this.inspectableLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.inspectableLabel.Name = "label12";
            this.inspectableLabel.Size = new System.Drawing.Size(222, 41);
            this.inspectableLabel.TabIndex = 36;
            this.inspectableLabel.Text = "Clickable Clusters";
            this.inspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // checkBox4
            //
            this.inspectableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.inspectableCheckBox, 3);
            this.inspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableCheckBox.Location = new System.Drawing.Point(211, 219);
            this.inspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.inspectableCheckBox.Name = "checkBox4";
            this.inspectableCheckBox.Size = new System.Drawing.Size(21, 33);
            this.inspectableCheckBox.TabIndex = 35;
            this.inspectableCheckBox.Text = "checkBox4";
            this.inspectableCheckBox.UseVisualStyleBackColor = true;
            //
            // label13
            //
            this.clickableLabel.AutoSize = true;
            this.clickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableLabel.Location = new System.Drawing.Point(20, 220);
            this.clickableLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.clickableLabel.Name = "label13";
            this.clickableLabel.Size = new System.Drawing.Size(222, 41);
            this.clickableLabel.TabIndex = 37;
            this.clickableLabel.Text = "Clickable";
            this.clickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // draggableCheckBox
            //
            this.clickableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.clickableCheckBox, 3);
            this.clickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableCheckBox.Location = new System.Drawing.Point(211, 220);
            this.clickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clickableCheckBox.Name = "draggableCheckBox";
            this.clickableCheckBox.Size = new System.Drawing.Size(21, 33);
            this.clickableCheckBox.TabIndex = 38;
            this.clickableCheckBox.Text = "checkBox1";
            this.clickableCheckBox.UseVisualStyleBackColor = true;
            //
            // label14
            //
            this.doubleClickableLabel.AutoSize = true;
            this.doubleClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableLabel.Location = new System.Drawing.Point(20, 221);
            this.doubleClickableLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.doubleClickableLabel.Name = "label14";
            this.doubleClickableLabel.Size = new System.Drawing.Size(222, 41);
            this.doubleClickableLabel.TabIndex = 44;
            this.doubleClickableLabel.Text = "Movable";
            this.doubleClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // doubleClickableCheckBox
            //
            this.doubleClickableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.doubleClickableCheckBox, 3);
            this.doubleClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableCheckBox.Location = new System.Drawing.Point(211, 221);
            this.doubleClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.doubleClickableCheckBox.Name = "doubleClickableCheckBox";
            this.doubleClickableCheckBox.Size = new System.Drawing.Size(21, 33);
            this.doubleClickableCheckBox.TabIndex = 10;
            this.doubleClickableCheckBox.Text = "checkBox1";
            this.doubleClickableCheckBox.UseVisualStyleBackColor = true;
            //
            // pasteFromClipboardButton
            //
            this.addIconButton.Dock = System.Windows.Forms.DockStyle.Left;
            this.addIconButton.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.addIconButton.Location = new System.Drawing.Point(111, 258);
            this.addIconButton.Margin = new System.Windows.Forms.Padding(4);
            this.addIconButton.Name = "pasteFromClipboardButton";
            this.addIconButton.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.addIconButton.Size = new System.Drawing.Size(114, 39);
            this.addIconButton.TabIndex = 45;
            this.addIconButton.Text = "Apply";
            this.addIconButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.addIconButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.addIconButton.UseVisualStyleBackColor = true;
            //
            // label4
            //
            this.errorLabel.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.errorLabel, 5);
            this.errorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.errorLabel.ForeColor = System.Drawing.Color.Red;
            this.errorLabel.Location = new System.Drawing.Point(20, 124);
            this.errorLabel.Margin = new System.Windows.Forms.Padding(20, 4, 24, 4);
            this.errorLabel.Name = "label4";
            this.errorLabel.Size = new System.Drawing.Size(218, 30);
            this.errorLabel.TabIndex = 44;
            this.errorLabel.Text = "checkBox4";
            this.errorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // textBox1
            //
            this.tableLayoutPanel.SetColumnSpan(this.zIndexTextBox, 3);
            this.zIndexTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexTextBox.Location = new System.Drawing.Point(211, 220);
            this.zIndexTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.zIndexTextBox.Name = "textBox1";
            this.zIndexTextBox.Size = new System.Drawing.Size(21, 33);
            this.zIndexTextBox.TabIndex = 43;
            this.zIndexTextBox.Text = "checkBox1";
            //
            // applyButton
            //
            this.applyButton.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.applyButton.Location = new System.Drawing.Point(220, 258);
            this.applyButton.Margin = new System.Windows.Forms.Padding(4);
            this.applyButton.Name = "applyButton";
            this.applyButton.Size = new System.Drawing.Size(112, 39);
            this.applyButton.TabIndex = 46;
            this.applyButton.Text = "Apply";
            this.applyButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.applyButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.applyButton.UseVisualStyleBackColor = true;
            //
            // label2
            //
            this.clusterInspectableLabel.AutoSize = true;
            this.clusterInspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterInspectableLabel.Location = new System.Drawing.Point(20, 187);
            this.clusterInspectableLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.clusterInspectableLabel.Name = "label2";
            this.clusterInspectableLabel.Size = new System.Drawing.Size(222, 41);
            this.clusterInspectableLabel.TabIndex = 29;
            this.clusterInspectableLabel.Text = "Z - Index";
            this.clusterInspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // label3
            //
            this.clusterClickableLabel.AutoSize = true;
            this.clusterClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterClickableLabel.Location = new System.Drawing.Point(20, 188);
            this.clusterClickableLabel.Margin = new System.Windows.Forms.Padding(20, 4, 20, 4);
            this.clusterClickableLabel.Name = "label3";
            this.clusterClickableLabel.Size = new System.Drawing.Size(222, 41);
            this.clusterClickableLabel.TabIndex = 32;
            this.clusterClickableLabel.Text = "Default Cluster Icons";
            this.clusterClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // clusterMovableCheckBox
            //
            this.clusterInspectableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.clusterInspectableCheckBox, 3);
            this.clusterInspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterInspectableCheckBox.Location = new System.Drawing.Point(211, 187);
            this.clusterInspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clusterInspectableCheckBox.Name = "clusterMovableCheckBox";
            this.clusterInspectableCheckBox.Size = new System.Drawing.Size(21, 33);
            this.clusterInspectableCheckBox.TabIndex = 31;
            this.clusterInspectableCheckBox.Text = "checkBox1";
            this.clusterInspectableCheckBox.UseVisualStyleBackColor = true;
            //
            // clusterDraggableCheckBox
            //
            this.clusterClickableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.clusterClickableCheckBox, 3);
            this.clusterClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterClickableCheckBox.Location = new System.Drawing.Point(211, 188);
            this.clusterClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clusterClickableCheckBox.Name = "clusterDraggableCheckBox";
            this.clusterClickableCheckBox.Size = new System.Drawing.Size(21, 33);
            this.clusterClickableCheckBox.TabIndex = 11;
            this.clusterClickableCheckBox.Text = "checkBox1";
            this.clusterClickableCheckBox.UseVisualStyleBackColor = true;
            //
            // contentControl6
            //
            this.tableLayoutPanel.SetColumnSpan(this.generalPropertiesContentControl, 5);
            this.generalPropertiesContentControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.generalPropertiesContentControl.Location = new System.Drawing.Point(4, 4);
            this.generalPropertiesContentControl.Margin = new System.Windows.Forms.Padding(4);
            this.generalPropertiesContentControl.Name = "contentControl6";
            this.generalPropertiesContentControl.Size = new System.Drawing.Size(213, 50);
            this.generalPropertiesContentControl.TabIndex = 5;
            this.generalPropertiesContentControl.Title = "General Properties";
            //
            // contentControl1
            //
            this.tableLayoutPanel.SetColumnSpan(this.clusterSettingsContentControl, 5);
            this.clusterSettingsContentControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterSettingsContentControl.Location = new System.Drawing.Point(4, 217);
            this.clusterSettingsContentControl.Margin = new System.Windows.Forms.Padding(4);
            this.clusterSettingsContentControl.Name = "contentControl1";
            this.clusterSettingsContentControl.Size = new System.Drawing.Size(213, 50);
            this.clusterSettingsContentControl.TabIndex = 15;
            this.clusterSettingsContentControl.Title = "Cluster Settings";
            //
            // tableLayoutPanel1
            //
            this.tableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel.ColumnCount = 5;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.Controls.Add(this.generalPropertiesTabControl, 1, 0);
            this.tableLayoutPanel.Controls.Add(this.zIndexLabel, 1, 31);
            this.tableLayoutPanel.Controls.Add(this.draggableCheckBox, 0, 23);
            this.tableLayoutPanel.Controls.Add(this.draggableLabel, 1, 23);
            this.tableLayoutPanel.Controls.Add(this.visibleCheckBox, 0, 30);
            this.tableLayoutPanel.Controls.Add(this.visibleLabel, 1, 30);
            this.tableLayoutPanel.Controls.Add(this.showDescriptionLabel, 1, 12);
            this.tableLayoutPanel.Controls.Add(this.showDescriptionCheckBox, 0, 12);
            this.tableLayoutPanel.Controls.Add(this.inspectableLabel, 1, 15);
            this.tableLayoutPanel.Controls.Add(this.inspectableCheckBox, 0, 15);
            this.tableLayoutPanel.Controls.Add(this.clickableLabel, 1, 28);
            this.tableLayoutPanel.Controls.Add(this.clickableCheckBox, 0, 28);
            this.tableLayoutPanel.Controls.Add(this.doubleClickableLabel, 1, 29);
            this.tableLayoutPanel.Controls.Add(this.doubleClickableCheckBox, 0, 29);
            this.tableLayoutPanel.Controls.Add(this.addIconButton, 0, 34);
            this.tableLayoutPanel.Controls.Add(this.errorLabel, 1, 32);
            this.tableLayoutPanel.Controls.Add(this.zIndexTextBox, 0, 31);
            this.tableLayoutPanel.Controls.Add(this.applyButton, 3, 34);
            this.tableLayoutPanel.Controls.Add(this.clusterInspectableLabel, 1, 4);
            this.tableLayoutPanel.Controls.Add(this.clusterClickableLabel, 1, 13);
            this.tableLayoutPanel.Controls.Add(this.clusterInspectableCheckBox, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.clusterClickableCheckBox, 0, 13);
            this.tableLayoutPanel.Controls.Add(this.generalPropertiesContentControl, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.clusterSettingsContentControl, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.clusterSettingsTabControl, 1, 5);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(4, 36);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel1";
            this.tableLayoutPanel.RowCount = 17;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 300F));
            this.tableLayoutPanel.Size = new System.Drawing.Size(241, 301);
            this.tableLayoutPanel.TabIndex = 2;
            //
            // tabControl2
            //
            this.clusterSettingsTabControl.Controls.Add(this.markerDefaultTabPage);
            this.clusterSettingsTabControl.Controls.Add(this.markerHighlightTabPage);
            this.clusterSettingsTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterSettingsTabControl.Location = new System.Drawing.Point(4, 243);
            this.clusterSettingsTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.clusterSettingsTabControl.Name = "tabControl2";
            this.clusterSettingsTabControl.SelectedIndex = 0;
            this.tableLayoutPanel.SetColumnSpan(this.clusterSettingsTabControl, 5);
            this.clusterSettingsTabControl.Size = new System.Drawing.Size(229, 54);
            this.clusterSettingsTabControl.TabIndex = 28;
            //
            // tabPage11
            //
            this.markerDefaultTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.markerDefaultTabPage.Controls.Add(this.markerDisplaySettingsControl1);
            this.markerDefaultTabPage.Location = new System.Drawing.Point(4, 35);
            this.markerDefaultTabPage.Margin = new System.Windows.Forms.Padding(3);
            this.markerDefaultTabPage.Name = "tabPage11";
            this.markerDefaultTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.markerDefaultTabPage.Size = new System.Drawing.Size(221, 15);
            this.markerDefaultTabPage.TabIndex = 1;
            this.markerDefaultTabPage.Text = "Default Display Settings";
            //
            // markerDisplaySettingsControl1
            //
            markerDisplaySettings.Size = MarkerSizeOption.Medium;
            markerDisplaySettings.TextFontFamily = "Arial";
            markerDisplaySettings.TextFontSize = 11F;
            markerDisplaySettings.TextFontStyle = System.Drawing.FontStyle.Regular;
            markerDisplaySettings.TextPosition = MarkerTextPositionOption.BelowMarker;
            this.markerDisplaySettingsControl1.DisplaySettings = markerDisplaySettings;
            this.markerDisplaySettingsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.markerDisplaySettingsControl1.Location = new System.Drawing.Point(3, 3);
            this.markerDisplaySettingsControl1.Margin = new System.Windows.Forms.Padding(3);
            this.markerDisplaySettingsControl1.Name = "markerDisplaySettingsControl1";
            this.markerDisplaySettingsControl1.Size = new System.Drawing.Size(215, 9);
            this.markerDisplaySettingsControl1.TabIndex = 29;
            this.markerDisplaySettingsControl1.Title = "";
            //
            // tabPage12
            //
            this.markerHighlightTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.markerHighlightTabPage.Controls.Add(this.markerDisplaySettingsControl2);
            this.markerHighlightTabPage.Location = new System.Drawing.Point(4, 35);
            this.markerHighlightTabPage.Margin = new System.Windows.Forms.Padding(3);
            this.markerHighlightTabPage.Name = "tabPage12";
            this.markerHighlightTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.markerHighlightTabPage.Size = new System.Drawing.Size(221, 15);
            this.markerHighlightTabPage.TabIndex = 0;
            this.markerHighlightTabPage.Text = "Highlight";
            //
            // markerDisplaySettingsControl2
            //
            markerHighlightDisplaySettings.Size = MarkerSizeOption.Medium;
            markerHighlightDisplaySettings.TextFontFamily = "Arial";
            markerHighlightDisplaySettings.TextFontSize = 11F;
            markerHighlightDisplaySettings.TextFontStyle = System.Drawing.FontStyle.Regular;
            markerHighlightDisplaySettings.TextPosition = MarkerTextPositionOption.BelowMarker;
            this.markerDisplaySettingsControl2.DisplaySettings = markerHighlightDisplaySettings;
            this.markerDisplaySettingsControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.markerDisplaySettingsControl2.Location = new System.Drawing.Point(3, 3);
            this.markerDisplaySettingsControl2.Margin = new System.Windows.Forms.Padding(3);
            this.markerDisplaySettingsControl2.Name = "markerDisplaySettingsControl2";
            this.markerDisplaySettingsControl2.Size = new System.Drawing.Size(215, 9);
            this.markerDisplaySettingsControl2.TabIndex = 30;
            this.markerDisplaySettingsControl2.Title = "";
            //
            // groupBox10
            //
            this.layerPropertiesGroupBox.Controls.Add(this.tableLayoutPanel);
            this.layerPropertiesGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layerPropertiesGroupBox.Location = new System.Drawing.Point(1, 1);
            this.layerPropertiesGroupBox.Margin = new System.Windows.Forms.Padding(4);
            this.layerPropertiesGroupBox.Name = "groupBox10";
            this.layerPropertiesGroupBox.Padding = new System.Windows.Forms.Padding(4);
            this.layerPropertiesGroupBox.Size = new System.Drawing.Size(238, 301);
            this.layerPropertiesGroupBox.TabIndex = 0;
            this.layerPropertiesGroupBox.TabStop = false;
            this.layerPropertiesGroupBox.Text = "Layer Properties";
            //
            // ClusterableFoamPinLayerPropertiesControl
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(5F, 6F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.layerPropertiesGroupBox);
            this.Name = "ClusterableFoamPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(238, 301);
            this.generalPropertiesTabControl.ResumeLayout(false);
            this.clusterDefaultTabPage.ResumeLayout(false);
            this.clusterHighlightTabPage.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.clusterSettingsTabControl.ResumeLayout(false);
            this.markerDefaultTabPage.ResumeLayout(false);
            this.markerHighlightTabPage.ResumeLayout(false);
            this.layerPropertiesGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Holds the cluster default and highlight editors; the constructor hides it and the
        /// general content control shows or collapses it.
        /// </summary>
        private System.Windows.Forms.TabControl generalPropertiesTabControl;
        /// <summary>
        /// Row 14 takes the remaining height by percent and row 16 is fixed at 300 pixels.
        /// </summary>
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.Label zIndexLabel;
        private System.Windows.Forms.CheckBox draggableCheckBox;
        private System.Windows.Forms.Label draggableLabel;
        private System.Windows.Forms.CheckBox visibleCheckBox;
        private System.Windows.Forms.Label visibleLabel;
        private System.Windows.Forms.Label showDescriptionLabel;
        private System.Windows.Forms.CheckBox showDescriptionCheckBox;
        private System.Windows.Forms.Label inspectableLabel;
        private System.Windows.Forms.CheckBox inspectableCheckBox;
        private System.Windows.Forms.Label clickableLabel;
        private System.Windows.Forms.CheckBox clickableCheckBox;
        private System.Windows.Forms.Label doubleClickableLabel;
        private System.Windows.Forms.CheckBox doubleClickableCheckBox;
        /// <summary>
        /// Commits the form to the layer when clicked; its caption gains " *" while edits are
        /// pending.
        /// </summary>
        private System.Windows.Forms.Button addIconButton;
        /// <summary>
        /// Red, spans all five columns, and shows validation failures and exception messages from a
        /// commit.
        /// </summary>
        private System.Windows.Forms.Label errorLabel;
        /// <summary>
        /// Read on commit and accepted only as a non-negative int.
        /// </summary>
        private System.Windows.Forms.TextBox zIndexTextBox;
        /// <summary>
        /// Reruns InitialiseController, the same call the Layer setter makes.
        /// </summary>
        private System.Windows.Forms.Button applyButton;
        private System.Windows.Forms.Label clusterInspectableLabel;
        private System.Windows.Forms.Label clusterClickableLabel;
        private System.Windows.Forms.CheckBox clusterInspectableCheckBox;
        private System.Windows.Forms.CheckBox clusterClickableCheckBox;
        /// <summary>
        /// Header whose content change shows or hides generalPropertiesTabControl.
        /// </summary>
        private Calvobex.GoogleMap.GUI.ContentControl generalPropertiesContentControl;
        /// <summary>
        /// Header whose content change shows or hides clusterSettingsTabControl.
        /// </summary>
        private Calvobex.GoogleMap.GUI.ContentControl clusterSettingsContentControl;
        private System.Windows.Forms.TabPage clusterDefaultTabPage;
        private ClusterDisplaySettingsControl defaultDisplaySettingsControl;
        private System.Windows.Forms.TabPage clusterHighlightTabPage;
        private ClusterDisplaySettingsControl highlightDisplaySettingsControl;
        private System.Windows.Forms.GroupBox layerPropertiesGroupBox;
        /// <summary>
        /// Holds the two foam pin display-settings editors, default and highlight.
        /// </summary>
        private System.Windows.Forms.TabControl clusterSettingsTabControl;
        private System.Windows.Forms.TabPage markerDefaultTabPage;
        private System.Windows.Forms.TabPage markerHighlightTabPage;
        private Calvobex.GoogleMap.DisplaySettings.GUI.FoamPinDisplaySettingsControl markerDisplaySettingsControl1;
        private Calvobex.GoogleMap.DisplaySettings.GUI.FoamPinDisplaySettingsControl markerDisplaySettingsControl2;
    }
}
