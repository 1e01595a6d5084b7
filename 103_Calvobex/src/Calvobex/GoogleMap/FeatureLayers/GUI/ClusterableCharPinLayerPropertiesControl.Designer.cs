using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.Properties;
using System;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    partial class ClusterableCharPinLayerPropertiesControl
    {
        #region Constructor

        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion Constructor


        #region Element definition

        /// <summary>
        /// Defines the layout elements.
        /// </summary>
        private void InitializeComponent()
        {
            Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings highlightCharPinDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings normalCharPinDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings normalClusterDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings highlightClusterDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
            this.zIndexLabel = new System.Windows.Forms.Label();
            this.highlightedMarkerTabPage = new System.Windows.Forms.TabPage();
            this.highlightDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.CharPinDisplaySettingsControl();
            this.normalMarkerTabPage = new System.Windows.Forms.TabPage();
            this.displaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.CharPinDisplaySettingsControl();
            this.draggableCheckBox = new System.Windows.Forms.CheckBox();
            this.draggableLabel = new System.Windows.Forms.Label();
            this.layoutTable = new System.Windows.Forms.TableLayoutPanel();
            this.clusterDisplaySettingsTabControl = new System.Windows.Forms.TabControl();
            this.normalClusterTabPage = new System.Windows.Forms.TabPage();
            this.clusterDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl();
            this.highlightedClusterTabPage = new System.Windows.Forms.TabPage();
            this.clusterHighlightDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl();
            this.visibleCheckBox = new System.Windows.Forms.CheckBox();
            this.visibleLabel = new System.Windows.Forms.Label();
            this.showDescriptionLabel = new System.Windows.Forms.Label();
            this.showDescriptionCheckBox = new System.Windows.Forms.CheckBox();
            this.inspectableLabel = new System.Windows.Forms.Label();
            this.inspectableCheckBox = new System.Windows.Forms.CheckBox();
            this.clickableLabel = new System.Windows.Forms.Label();
            this.clickableCheckBox = new System.Windows.Forms.CheckBox();
            this.doubleClickableLabel = new System.Windows.Forms.Label();
            this.doubleClickableCheckBox = new System.Windows.Forms.CheckBox();
            this.applyButton = new System.Windows.Forms.Button();
            this.messageLabel = new System.Windows.Forms.Label();
            this.markerDisplaySettingsTabControl = new System.Windows.Forms.TabControl();
            this.zIndexTextBox = new System.Windows.Forms.TextBox();
            this.reloadButton = new System.Windows.Forms.Button();
            this.clusterInspectableLabel = new System.Windows.Forms.Label();
            this.clusterClickableLabel = new System.Windows.Forms.Label();
            this.clusterInspectableCheckBox = new System.Windows.Forms.CheckBox();
            this.clusterClickableCheckBox = new System.Windows.Forms.CheckBox();
            this.clusterSettingsContentControl = new Calvobex.GoogleMap.GUI.ContentControl();
            this.markerSettingsContentControl = new Calvobex.GoogleMap.GUI.ContentControl();
            this.detailsGroupBox = new System.Windows.Forms.GroupBox();
            this.highlightedMarkerTabPage.SuspendLayout();
            this.normalMarkerTabPage.SuspendLayout();
            this.layoutTable.SuspendLayout();
            this.clusterDisplaySettingsTabControl.SuspendLayout();
            this.normalClusterTabPage.SuspendLayout();
            this.highlightedClusterTabPage.SuspendLayout();
            this.markerDisplaySettingsTabControl.SuspendLayout();
            this.detailsGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // zIndexLabel
            // 
            this.zIndexLabel.AutoSize = true;
            this.zIndexLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexLabel.Location = new System.Drawing.Point(23, 283);
            this.zIndexLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.zIndexLabel.Name = "zIndexLabel";
            this.zIndexLabel.Size = new System.Drawing.Size(246, 10);
            this.zIndexLabel.TabIndex = 25;
            this.zIndexLabel.Text = "Z-Index";
            this.zIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // highlightedMarkerTabPage
            // 
            this.highlightedMarkerTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.highlightedMarkerTabPage.Controls.Add(this.highlightDisplaySettingsControl);
            this.highlightedMarkerTabPage.Location = new System.Drawing.Point(4, 41);
            this.highlightedMarkerTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.highlightedMarkerTabPage.Name = "highlightedMarkerTabPage";
            this.highlightedMarkerTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.highlightedMarkerTabPage.Size = new System.Drawing.Size(243, 212);
            this.highlightedMarkerTabPage.TabIndex = 1;
            this.highlightedMarkerTabPage.Text = "Highlighted";
            // 
            // highlightDisplaySettingsControl
            // 
            highlightCharPinDisplaySettings.PinStyle = Calvobex.GoogleMap.Features.Markers.PinStyleOption.StrokedPointTop;
            this.highlightDisplaySettingsControl.DisplaySettings = highlightCharPinDisplaySettings;
            this.highlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.highlightDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.highlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(13);
            this.highlightDisplaySettingsControl.Name = "highlightDisplaySettingsControl";
            this.highlightDisplaySettingsControl.Size = new System.Drawing.Size(261, 214);
            this.highlightDisplaySettingsControl.TabIndex = 30;
            this.highlightDisplaySettingsControl.Title = "";
            // 
            // normalMarkerTabPage
            // 
            this.normalMarkerTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.normalMarkerTabPage.Controls.Add(this.displaySettingsControl);
            this.normalMarkerTabPage.Location = new System.Drawing.Point(4, 41);
            this.normalMarkerTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.normalMarkerTabPage.Name = "normalMarkerTabPage";
            this.normalMarkerTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.normalMarkerTabPage.Size = new System.Drawing.Size(243, 212);
            this.normalMarkerTabPage.TabIndex = 0;
            this.normalMarkerTabPage.Text = "Normal";
            // 
            // displaySettingsControl
            // 
            normalCharPinDisplaySettings.PinStyle = Calvobex.GoogleMap.Features.Markers.PinStyleOption.StrokedPointTop;
            this.displaySettingsControl.DisplaySettings = normalCharPinDisplaySettings;
            this.displaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.displaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.displaySettingsControl.Margin = new System.Windows.Forms.Padding(13);
            this.displaySettingsControl.Name = "displaySettingsControl";
            this.displaySettingsControl.Size = new System.Drawing.Size(261, 214);
            this.displaySettingsControl.TabIndex = 29;
            this.displaySettingsControl.Title = "";
            // 
            // draggableCheckBox
            // 
            this.draggableCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.draggableCheckBox, 3);
            this.draggableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableCheckBox.Location = new System.Drawing.Point(247, 284);
            this.draggableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.draggableCheckBox.Name = "draggableCheckBox";
            this.draggableCheckBox.Size = new System.Drawing.Size(249, 38);
            this.draggableCheckBox.TabIndex = 42;
            this.draggableCheckBox.Text = "Available";
            this.draggableCheckBox.UseVisualStyleBackColor = true;
            // 
            // draggableLabel
            // 
            this.draggableLabel.AutoSize = true;
            this.draggableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableLabel.Location = new System.Drawing.Point(23, 284);
            this.draggableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.draggableLabel.Name = "draggableLabel";
            this.draggableLabel.Size = new System.Drawing.Size(246, 38);
            this.draggableLabel.TabIndex = 41;
            this.draggableLabel.Text = "Draggable";
            this.draggableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // layoutTable
            // 
            this.layoutTable.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.layoutTable.ColumnCount = 5;
            this.layoutTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.layoutTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layoutTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.layoutTable.Controls.Add(this.clusterDisplaySettingsTabControl, 0, 1);
            this.layoutTable.Controls.Add(this.zIndexLabel, 0, 32);
            this.layoutTable.Controls.Add(this.draggableCheckBox, 1, 31);
            this.layoutTable.Controls.Add(this.draggableLabel, 0, 31);
            this.layoutTable.Controls.Add(this.zIndexTextBox, 1, 32);
            this.layoutTable.Controls.Add(this.clusterInspectableLabel, 0, 13);
            this.layoutTable.Controls.Add(this.clusterClickableLabel, 0, 12);
            this.layoutTable.Controls.Add(this.clusterInspectableCheckBox, 1, 13);
            this.layoutTable.Controls.Add(this.clusterClickableCheckBox, 1, 12);
            this.layoutTable.Controls.Add(this.clusterSettingsContentControl, 0, 0);
            this.layoutTable.Controls.Add(this.markerSettingsContentControl, 0, 3);
            this.layoutTable.Controls.Add(this.markerDisplaySettingsTabControl, 0, 5);
            this.layoutTable.Controls.Add(this.messageLabel, 0, 33);
            this.layoutTable.Controls.Add(this.showDescriptionCheckBox, 1, 15);
            this.layoutTable.Controls.Add(this.applyButton, 1, 6);
            this.layoutTable.Controls.Add(this.reloadButton, 3, 6);
            this.layoutTable.Controls.Add(this.showDescriptionLabel, 0, 15);
            this.layoutTable.Controls.Add(this.visibleCheckBox, 1, 23);
            this.layoutTable.Controls.Add(this.visibleLabel, 0, 23);
            this.layoutTable.Controls.Add(this.doubleClickableLabel, 0, 30);
            this.layoutTable.Controls.Add(this.doubleClickableCheckBox, 1, 30);
            this.layoutTable.Controls.Add(this.clickableCheckBox, 1, 29);
            this.layoutTable.Controls.Add(this.clickableLabel, 0, 29);
            this.layoutTable.Controls.Add(this.inspectableCheckBox, 1, 28);
            this.layoutTable.Controls.Add(this.inspectableLabel, 0, 28);
            this.layoutTable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layoutTable.Location = new System.Drawing.Point(4, 36);
            this.layoutTable.Margin = new System.Windows.Forms.Padding(4);
            this.layoutTable.Name = "layoutTable";
            this.layoutTable.RowCount = 35;
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layoutTable.Size = new System.Drawing.Size(177, 285);
            this.layoutTable.TabIndex = 3;
            // 
            // clusterDisplaySettingsTabControl
            // 
            this.layoutTable.SetColumnSpan(this.clusterDisplaySettingsTabControl, 5);
            this.clusterDisplaySettingsTabControl.Controls.Add(this.normalClusterTabPage);
            this.clusterDisplaySettingsTabControl.Controls.Add(this.highlightedClusterTabPage);
            this.clusterDisplaySettingsTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterDisplaySettingsTabControl.Location = new System.Drawing.Point(4, 62);
            this.clusterDisplaySettingsTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.clusterDisplaySettingsTabControl.Name = "clusterDisplaySettingsTabControl";
            this.clusterDisplaySettingsTabControl.SelectedIndex = 0;
            this.clusterDisplaySettingsTabControl.ShowToolTips = true;
            this.clusterDisplaySettingsTabControl.Size = new System.Drawing.Size(241, 242);
            this.clusterDisplaySettingsTabControl.TabIndex = 4;
            // 
            // normalClusterTabPage
            // 
            this.normalClusterTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.normalClusterTabPage.Controls.Add(this.clusterDisplaySettingsControl);
            this.normalClusterTabPage.Location = new System.Drawing.Point(4, 41);
            this.normalClusterTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.normalClusterTabPage.Name = "normalClusterTabPage";
            this.normalClusterTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.normalClusterTabPage.Size = new System.Drawing.Size(243, 244);
            this.normalClusterTabPage.TabIndex = 0;
            this.normalClusterTabPage.Text = "Normal";
            // 
            // clusterDisplaySettingsControl
            // 
            this.clusterDisplaySettingsControl.DisplaySettings = normalClusterDisplaySettings;
            this.clusterDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.clusterDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.clusterDisplaySettingsControl.Name = "clusterDisplaySettingsControl";
            this.clusterDisplaySettingsControl.Size = new System.Drawing.Size(261, 262);
            this.clusterDisplaySettingsControl.TabIndex = 13;
            this.clusterDisplaySettingsControl.Title = "Normal";
            // 
            // highlightedClusterTabPage
            // 
            this.highlightedClusterTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.highlightedClusterTabPage.Controls.Add(this.clusterHighlightDisplaySettingsControl);
            this.highlightedClusterTabPage.Location = new System.Drawing.Point(4, 41);
            this.highlightedClusterTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.highlightedClusterTabPage.Name = "highlightedClusterTabPage";
            this.highlightedClusterTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.highlightedClusterTabPage.Size = new System.Drawing.Size(243, 244);
            this.highlightedClusterTabPage.TabIndex = 1;
            this.highlightedClusterTabPage.Text = "Highlighted";
            // 
            // clusterHighlightDisplaySettingsControl
            // 
            this.clusterHighlightDisplaySettingsControl.DisplaySettings = highlightClusterDisplaySettings;
            this.clusterHighlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterHighlightDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.clusterHighlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.clusterHighlightDisplaySettingsControl.Name = "clusterHighlightDisplaySettingsControl";
            this.clusterHighlightDisplaySettingsControl.Size = new System.Drawing.Size(261, 262);
            this.clusterHighlightDisplaySettingsControl.TabIndex = 12;
            this.clusterHighlightDisplaySettingsControl.Title = "Highlighted";
            // 
            // visibleCheckBox
            // 
            this.visibleCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.visibleCheckBox, 3);
            this.visibleCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleCheckBox.Location = new System.Drawing.Point(247, 286);
            this.visibleCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.visibleCheckBox.Name = "visibleCheckBox";
            this.visibleCheckBox.Size = new System.Drawing.Size(249, 38);
            this.visibleCheckBox.TabIndex = 40;
            this.visibleCheckBox.Text = "Available";
            this.visibleCheckBox.UseVisualStyleBackColor = true;
            // 
            // visibleLabel
            // 
            this.visibleLabel.AutoSize = true;
            this.visibleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleLabel.Location = new System.Drawing.Point(23, 286);
            this.visibleLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.visibleLabel.Name = "visibleLabel";
            this.visibleLabel.Size = new System.Drawing.Size(246, 38);
            this.visibleLabel.TabIndex = 39;
            this.visibleLabel.Text = "Visible";
            this.visibleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // showDescriptionLabel
            // 
            this.showDescriptionLabel.AutoSize = true;
            this.showDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionLabel.Location = new System.Drawing.Point(23, 287);
            this.showDescriptionLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.showDescriptionLabel.Name = "showDescriptionLabel";
            this.showDescriptionLabel.Size = new System.Drawing.Size(246, 38);
            this.showDescriptionLabel.TabIndex = 34;
            this.showDescriptionLabel.Text = "Show description";
            this.showDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // showDescriptionCheckBox
            // 
            this.showDescriptionCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.showDescriptionCheckBox, 3);
            this.showDescriptionCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionCheckBox.Location = new System.Drawing.Point(247, 287);
            this.showDescriptionCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.showDescriptionCheckBox.Name = "showDescriptionCheckBox";
            this.showDescriptionCheckBox.Size = new System.Drawing.Size(249, 38);
            this.showDescriptionCheckBox.TabIndex = 6;
            this.showDescriptionCheckBox.Text = "Available";
            this.showDescriptionCheckBox.UseVisualStyleBackColor = true;
            // 
            // inspectableLabel
            // 
            this.inspectableLabel.AutoSize = true;
            this.inspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableLabel.Location = new System.Drawing.Point(23, 288);
            this.inspectableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.inspectableLabel.Name = "inspectableLabel";
            this.inspectableLabel.Size = new System.Drawing.Size(246, 38);
            this.inspectableLabel.TabIndex = 35;
            this.inspectableLabel.Text = "Inspectable";
            this.inspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // inspectableCheckBox
            // 
            this.inspectableCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.inspectableCheckBox, 3);
            this.inspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableCheckBox.Location = new System.Drawing.Point(247, 288);
            this.inspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.inspectableCheckBox.Name = "inspectableCheckBox";
            this.inspectableCheckBox.Size = new System.Drawing.Size(249, 38);
            this.inspectableCheckBox.TabIndex = 7;
            this.inspectableCheckBox.Text = "Available";
            this.inspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // clickableLabel
            // 
            this.clickableLabel.AutoSize = true;
            this.clickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableLabel.Location = new System.Drawing.Point(23, 289);
            this.clickableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.clickableLabel.Name = "clickableLabel";
            this.clickableLabel.Size = new System.Drawing.Size(246, 38);
            this.clickableLabel.TabIndex = 36;
            this.clickableLabel.Text = "Clickable";
            this.clickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // clickableCheckBox
            // 
            this.clickableCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.clickableCheckBox, 3);
            this.clickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableCheckBox.Location = new System.Drawing.Point(247, 289);
            this.clickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clickableCheckBox.Name = "clickableCheckBox";
            this.clickableCheckBox.Size = new System.Drawing.Size(249, 38);
            this.clickableCheckBox.TabIndex = 37;
            this.clickableCheckBox.Text = "Available";
            this.clickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // doubleClickableLabel
            // 
            this.doubleClickableLabel.AutoSize = true;
            this.doubleClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableLabel.Location = new System.Drawing.Point(23, 290);
            this.doubleClickableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.doubleClickableLabel.Name = "doubleClickableLabel";
            this.doubleClickableLabel.Size = new System.Drawing.Size(246, 38);
            this.doubleClickableLabel.TabIndex = 38;
            this.doubleClickableLabel.Text = "Double-clickable";
            this.doubleClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // doubleClickableCheckBox
            // 
            this.doubleClickableCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.doubleClickableCheckBox, 3);
            this.doubleClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableCheckBox.Location = new System.Drawing.Point(247, 290);
            this.doubleClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.doubleClickableCheckBox.Name = "doubleClickableCheckBox";
            this.doubleClickableCheckBox.Size = new System.Drawing.Size(249, 38);
            this.doubleClickableCheckBox.TabIndex = 10;
            this.doubleClickableCheckBox.Text = "Available";
            this.doubleClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // applyButton
            // 
            this.applyButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.applyButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.applyButton.Location = new System.Drawing.Point(255, 291);
            this.applyButton.Margin = new System.Windows.Forms.Padding(4);
            this.applyButton.Name = "applyButton";
            this.applyButton.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.applyButton.Size = new System.Drawing.Size(134, 47);
            this.applyButton.TabIndex = 45;
            this.applyButton.Text = "Save";
            this.applyButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.applyButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.applyButton.UseVisualStyleBackColor = true;
            // 
            // messageLabel
            // 
            this.messageLabel.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.messageLabel, 5);
            this.messageLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.messageLabel.ForeColor = System.Drawing.Color.Red;
            this.messageLabel.Location = new System.Drawing.Point(23, 292);
            this.messageLabel.Margin = new System.Windows.Forms.Padding(23, 4, 28, 4);
            this.messageLabel.Name = "messageLabel";
            this.messageLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.messageLabel.Size = new System.Drawing.Size(257, 35);
            this.messageLabel.TabIndex = 44;
            this.messageLabel.Text = "Available";
            this.messageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // markerDisplaySettingsTabControl
            // 
            this.layoutTable.SetColumnSpan(this.markerDisplaySettingsTabControl, 5);
            this.markerDisplaySettingsTabControl.Controls.Add(this.normalMarkerTabPage);
            this.markerDisplaySettingsTabControl.Controls.Add(this.highlightedMarkerTabPage);
            this.markerDisplaySettingsTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.markerDisplaySettingsTabControl.Location = new System.Drawing.Point(4, 243);
            this.markerDisplaySettingsTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.markerDisplaySettingsTabControl.Name = "markerDisplaySettingsTabControl";
            this.markerDisplaySettingsTabControl.SelectedIndex = 0;
            this.markerDisplaySettingsTabControl.Size = new System.Drawing.Size(241, 211);
            this.markerDisplaySettingsTabControl.TabIndex = 28;
            // 
            // zIndexTextBox
            // 
            this.layoutTable.SetColumnSpan(this.zIndexTextBox, 3);
            this.zIndexTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexTextBox.Location = new System.Drawing.Point(247, 283);
            this.zIndexTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.zIndexTextBox.Name = "zIndexTextBox";
            this.zIndexTextBox.Size = new System.Drawing.Size(249, 10);
            this.zIndexTextBox.TabIndex = 43;
            // 
            // reloadButton
            // 
            this.reloadButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.reloadButton.Location = new System.Drawing.Point(258, 291);
            this.reloadButton.Margin = new System.Windows.Forms.Padding(4);
            this.reloadButton.Name = "reloadButton";
            this.reloadButton.Size = new System.Drawing.Size(133, 47);
            this.reloadButton.TabIndex = 46;
            this.reloadButton.Text = "Reload";
            this.reloadButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.reloadButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.reloadButton.UseVisualStyleBackColor = true;
            // 
            // clusterInspectableLabel
            // 
            this.clusterInspectableLabel.AutoSize = true;
            this.clusterInspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterInspectableLabel.Location = new System.Drawing.Point(23, 293);
            this.clusterInspectableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.clusterInspectableLabel.Name = "clusterInspectableLabel";
            this.clusterInspectableLabel.Size = new System.Drawing.Size(246, 38);
            this.clusterInspectableLabel.TabIndex = 23;
            this.clusterInspectableLabel.Text = "Clusters inspectable";
            this.clusterInspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // clusterClickableLabel
            // 
            this.clusterClickableLabel.AutoSize = true;
            this.clusterClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterClickableLabel.Location = new System.Drawing.Point(23, 294);
            this.clusterClickableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.clusterClickableLabel.Name = "clusterClickableLabel";
            this.clusterClickableLabel.Size = new System.Drawing.Size(246, 38);
            this.clusterClickableLabel.TabIndex = 32;
            this.clusterClickableLabel.Text = "Clusters clickable";
            this.clusterClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // clusterInspectableCheckBox
            // 
            this.clusterInspectableCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.clusterInspectableCheckBox, 3);
            this.clusterInspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterInspectableCheckBox.Location = new System.Drawing.Point(247, 293);
            this.clusterInspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clusterInspectableCheckBox.Name = "clusterInspectableCheckBox";
            this.clusterInspectableCheckBox.Size = new System.Drawing.Size(249, 38);
            this.clusterInspectableCheckBox.TabIndex = 31;
            this.clusterInspectableCheckBox.Text = "Available";
            this.clusterInspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // clusterClickableCheckBox
            // 
            this.clusterClickableCheckBox.AutoSize = true;
            this.layoutTable.SetColumnSpan(this.clusterClickableCheckBox, 3);
            this.clusterClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterClickableCheckBox.Location = new System.Drawing.Point(247, 294);
            this.clusterClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clusterClickableCheckBox.Name = "clusterClickableCheckBox";
            this.clusterClickableCheckBox.Size = new System.Drawing.Size(249, 38);
            this.clusterClickableCheckBox.TabIndex = 33;
            this.clusterClickableCheckBox.Text = "Available";
            this.clusterClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // clusterSettingsContentControl
            // 
            this.layoutTable.SetColumnSpan(this.clusterSettingsContentControl, 5);
            this.clusterSettingsContentControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clusterSettingsContentControl.Location = new System.Drawing.Point(4, 4);
            this.clusterSettingsContentControl.Margin = new System.Windows.Forms.Padding(4);
            this.clusterSettingsContentControl.Name = "clusterSettingsContentControl";
            this.clusterSettingsContentControl.Size = new System.Drawing.Size(241, 50);
            this.clusterSettingsContentControl.TabIndex = 5;
            this.clusterSettingsContentControl.Title = "Change center position";
            // 
            // markerSettingsContentControl
            // 
            this.layoutTable.SetColumnSpan(this.markerSettingsContentControl, 5);
            this.markerSettingsContentControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.markerSettingsContentControl.Location = new System.Drawing.Point(4, 263);
            this.markerSettingsContentControl.Margin = new System.Windows.Forms.Padding(4);
            this.markerSettingsContentControl.Name = "markerSettingsContentControl";
            this.markerSettingsContentControl.Size = new System.Drawing.Size(241, 50);
            this.markerSettingsContentControl.TabIndex = 15;
            this.markerSettingsContentControl.Title = "Change displayed information";
            // 
            // detailsGroupBox
            // 
            this.detailsGroupBox.Controls.Add(this.layoutTable);
            this.detailsGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.detailsGroupBox.Location = new System.Drawing.Point(1, 1);
            this.detailsGroupBox.Margin = new System.Windows.Forms.Padding(4);
            this.detailsGroupBox.Name = "detailsGroupBox";
            this.detailsGroupBox.Padding = new System.Windows.Forms.Padding(4);
            this.detailsGroupBox.Size = new System.Drawing.Size(238, 295);
            this.detailsGroupBox.TabIndex = 1;
            this.detailsGroupBox.TabStop = false;
            this.detailsGroupBox.Text = "Details";
            // 
            // ClusterableCharPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.detailsGroupBox);
            this.Name = "ClusterableCharPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(238, 295);
            this.highlightedMarkerTabPage.ResumeLayout(false);
            this.normalMarkerTabPage.ResumeLayout(false);
            this.layoutTable.ResumeLayout(false);
            this.layoutTable.PerformLayout();
            this.clusterDisplaySettingsTabControl.ResumeLayout(false);
            this.normalClusterTabPage.ResumeLayout(false);
            this.highlightedClusterTabPage.ResumeLayout(false);
            this.markerDisplaySettingsTabControl.ResumeLayout(false);
            this.detailsGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }


        private System.Windows.Forms.Label zIndexLabel;
        private CharPinDisplaySettingsControl highlightDisplaySettingsControl;
        private System.Windows.Forms.TabPage highlightedMarkerTabPage;
        private CharPinDisplaySettingsControl displaySettingsControl;
        private System.Windows.Forms.TabPage normalMarkerTabPage;
        private System.Windows.Forms.CheckBox draggableCheckBox;
        private System.Windows.Forms.TableLayoutPanel layoutTable;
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
        private System.Windows.Forms.Button applyButton;
        private System.Windows.Forms.Label messageLabel;
        private System.Windows.Forms.TabControl markerDisplaySettingsTabControl;
        private System.Windows.Forms.TextBox zIndexTextBox;
        private System.Windows.Forms.Button reloadButton;
        private System.Windows.Forms.GroupBox detailsGroupBox;
        private System.Windows.Forms.TabControl clusterDisplaySettingsTabControl;
        private System.Windows.Forms.TabPage normalClusterTabPage;
        private ClusterDisplaySettingsControl clusterDisplaySettingsControl;
        private ClusterDisplaySettingsControl clusterHighlightDisplaySettingsControl;
        private System.Windows.Forms.Label clusterInspectableLabel;
        private System.Windows.Forms.Label clusterClickableLabel;
        private System.Windows.Forms.CheckBox clusterInspectableCheckBox;
        private System.Windows.Forms.CheckBox clusterClickableCheckBox;
        private System.Windows.Forms.TabPage highlightedClusterTabPage;
        private Calvobex.GoogleMap.GUI.ContentControl clusterSettingsContentControl;
        private Calvobex.GoogleMap.GUI.ContentControl markerSettingsContentControl;

        #endregion Element definition
    }
}
