using Calvobex.GoogleMap.Properties;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	partial class IconLayerPropertiesControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            Calvobex.GoogleMap.DisplaySettings.Markers.IconDisplaySettings iconDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.Markers.IconDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.IconDisplaySettings iconDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.Markers.IconDisplaySettings();
            this.groupBox = new System.Windows.Forms.GroupBox();
            this.mainTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.labelVisible = new System.Windows.Forms.Label();
            this.labelShowDescription = new System.Windows.Forms.Label();
            this.chkShowDescription = new System.Windows.Forms.CheckBox();
            this.labelInspectable = new System.Windows.Forms.Label();
            this.chkInspectable = new System.Windows.Forms.CheckBox();
            this.labelClickable = new System.Windows.Forms.Label();
            this.chkClickable = new System.Windows.Forms.CheckBox();
            this.labelDoubleClickable = new System.Windows.Forms.Label();
            this.chkDoubleClickable = new System.Windows.Forms.CheckBox();
            this.btnApply = new System.Windows.Forms.Button();
            this.labelInfo = new System.Windows.Forms.Label();
            this.btnLayerProperties = new System.Windows.Forms.Button();
            this.labelDraggable = new System.Windows.Forms.Label();
            this.chkDraggable = new System.Windows.Forms.CheckBox();
            this.labelZIndex = new System.Windows.Forms.Label();
            this.txtZIndex = new System.Windows.Forms.TextBox();
            this.layoutTabControl = new System.Windows.Forms.TabControl();
            this.displaySettingsTabPage = new System.Windows.Forms.TabPage();
            this.highlightTabPage = new System.Windows.Forms.TabPage();
            this.iconDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.IconDisplaySettingsControl();
            this.iconHighlightDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.IconDisplaySettingsControl();
            this.chkVisible = new System.Windows.Forms.CheckBox();
            this.groupBox.SuspendLayout();
            this.mainTableLayoutPanel.SuspendLayout();
            this.layoutTabControl.SuspendLayout();
            this.displaySettingsTabPage.SuspendLayout();
            this.highlightTabPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.mainTableLayoutPanel);
            this.groupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox.Location = new System.Drawing.Point(7, 6);
            this.groupBox.Margin = new System.Windows.Forms.Padding(4);
            this.groupBox.Name = "groupBox";
            this.groupBox.Padding = new System.Windows.Forms.Padding(4);
            this.groupBox.Size = new System.Drawing.Size(380, 483);
            this.groupBox.TabIndex = 1;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "Layer Properties";
            // 
            // mainTableLayoutPanel
            // 
            this.mainTableLayoutPanel.ColumnCount = 3;
            this.mainTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mainTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mainTableLayoutPanel.Controls.Add(this.labelVisible, 0, 5);
            this.mainTableLayoutPanel.Controls.Add(this.labelShowDescription, 0, 1);
            this.mainTableLayoutPanel.Controls.Add(this.chkShowDescription, 1, 1);
            this.mainTableLayoutPanel.Controls.Add(this.labelInspectable, 0, 2);
            this.mainTableLayoutPanel.Controls.Add(this.chkInspectable, 1, 2);
            this.mainTableLayoutPanel.Controls.Add(this.labelClickable, 0, 3);
            this.mainTableLayoutPanel.Controls.Add(this.chkClickable, 1, 3);
            this.mainTableLayoutPanel.Controls.Add(this.labelDoubleClickable, 0, 4);
            this.mainTableLayoutPanel.Controls.Add(this.chkDoubleClickable, 1, 4);
            this.mainTableLayoutPanel.Controls.Add(this.btnApply, 1, 8);
            this.mainTableLayoutPanel.Controls.Add(this.labelInfo, 0, 9);
            this.mainTableLayoutPanel.Controls.Add(this.btnLayerProperties, 2, 8);
            this.mainTableLayoutPanel.Controls.Add(this.labelDraggable, 0, 6);
            this.mainTableLayoutPanel.Controls.Add(this.chkDraggable, 1, 6);
            this.mainTableLayoutPanel.Controls.Add(this.labelZIndex, 0, 7);
            this.mainTableLayoutPanel.Controls.Add(this.txtZIndex, 1, 7);
            this.mainTableLayoutPanel.Controls.Add(this.layoutTabControl, 0, 0);
            this.mainTableLayoutPanel.Controls.Add(this.chkVisible, 1, 5);
            this.mainTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainTableLayoutPanel.Location = new System.Drawing.Point(4, 19);
            this.mainTableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.mainTableLayoutPanel.Name = "mainTableLayoutPanel";
            this.mainTableLayoutPanel.RowCount = 15;
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mainTableLayoutPanel.Size = new System.Drawing.Size(372, 460);
            this.mainTableLayoutPanel.TabIndex = 2;
            // 
            // labelVisible
            // 
            this.labelVisible.AutoSize = true;
            this.labelVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelVisible.Location = new System.Drawing.Point(15, 224);
            this.labelVisible.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelVisible.Name = "labelVisible";
            this.labelVisible.Size = new System.Drawing.Size(68, 20);
            this.labelVisible.TabIndex = 14;
            this.labelVisible.Text = "Visible";
            this.labelVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelShowDescription
            // 
            this.labelShowDescription.AutoSize = true;
            this.labelShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelShowDescription.Location = new System.Drawing.Point(15, 112);
            this.labelShowDescription.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelShowDescription.Name = "labelShowDescription";
            this.labelShowDescription.Size = new System.Drawing.Size(68, 20);
            this.labelShowDescription.TabIndex = 6;
            this.labelShowDescription.Text = "Title";
            this.labelShowDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkShowDescription
            // 
            this.chkShowDescription.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.chkShowDescription, 2);
            this.chkShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkShowDescription.Location = new System.Drawing.Point(102, 112);
            this.chkShowDescription.Margin = new System.Windows.Forms.Padding(4);
            this.chkShowDescription.Name = "chkShowDescription";
            this.chkShowDescription.Size = new System.Drawing.Size(266, 20);
            this.chkShowDescription.TabIndex = 7;
            this.chkShowDescription.Text = "Selectable";
            this.chkShowDescription.UseVisualStyleBackColor = true;
            // 
            // labelInspectable
            // 
            this.labelInspectable.AutoSize = true;
            this.labelInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelInspectable.Location = new System.Drawing.Point(15, 140);
            this.labelInspectable.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelInspectable.Name = "labelInspectable";
            this.labelInspectable.Size = new System.Drawing.Size(68, 20);
            this.labelInspectable.TabIndex = 9;
            this.labelInspectable.Text = "Title";
            this.labelInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkInspectable
            // 
            this.chkInspectable.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.chkInspectable, 2);
            this.chkInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkInspectable.Location = new System.Drawing.Point(102, 140);
            this.chkInspectable.Margin = new System.Windows.Forms.Padding(4);
            this.chkInspectable.Name = "chkInspectable";
            this.chkInspectable.Size = new System.Drawing.Size(266, 20);
            this.chkInspectable.TabIndex = 11;
            this.chkInspectable.Text = "Inspectable";
            this.chkInspectable.UseVisualStyleBackColor = true;
            // 
            // labelClickable
            // 
            this.labelClickable.AutoSize = true;
            this.labelClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelClickable.Location = new System.Drawing.Point(15, 168);
            this.labelClickable.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelClickable.Name = "labelClickable";
            this.labelClickable.Size = new System.Drawing.Size(68, 20);
            this.labelClickable.TabIndex = 8;
            this.labelClickable.Text = "Title";
            this.labelClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkClickable
            // 
            this.chkClickable.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.chkClickable, 2);
            this.chkClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkClickable.Location = new System.Drawing.Point(102, 168);
            this.chkClickable.Margin = new System.Windows.Forms.Padding(4);
            this.chkClickable.Name = "chkClickable";
            this.chkClickable.Size = new System.Drawing.Size(266, 20);
            this.chkClickable.TabIndex = 15;
            this.chkClickable.Text = "Clickable";
            this.chkClickable.UseVisualStyleBackColor = true;
            // 
            // labelDoubleClickable
            // 
            this.labelDoubleClickable.AutoSize = true;
            this.labelDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDoubleClickable.Location = new System.Drawing.Point(15, 196);
            this.labelDoubleClickable.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelDoubleClickable.Name = "labelDoubleClickable";
            this.labelDoubleClickable.Size = new System.Drawing.Size(68, 20);
            this.labelDoubleClickable.TabIndex = 12;
            this.labelDoubleClickable.Text = "Title";
            this.labelDoubleClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkDoubleClickable
            // 
            this.chkDoubleClickable.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.chkDoubleClickable, 2);
            this.chkDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkDoubleClickable.Location = new System.Drawing.Point(102, 196);
            this.chkDoubleClickable.Margin = new System.Windows.Forms.Padding(4);
            this.chkDoubleClickable.Name = "chkDoubleClickable";
            this.chkDoubleClickable.Size = new System.Drawing.Size(266, 20);
            this.chkDoubleClickable.TabIndex = 13;
            this.chkDoubleClickable.Text = "DoubleClickable";
            this.chkDoubleClickable.UseVisualStyleBackColor = true;
            // 
            // btnApply
            // 
            this.btnApply.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnApply.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.btnApply.Location = new System.Drawing.Point(180, 310);
            this.btnApply.Margin = new System.Windows.Forms.Padding(4);
            this.btnApply.Name = "btnApply";
            this.btnApply.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.btnApply.Size = new System.Drawing.Size(90, 30);
            this.btnApply.TabIndex = 22;
            this.btnApply.Text = "Apply";
            this.btnApply.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnApply.UseVisualStyleBackColor = true;
            // 
            // labelInfo
            // 
            this.labelInfo.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.labelInfo, 3);
            this.labelInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelInfo.ForeColor = System.Drawing.Color.Red;
            this.labelInfo.Location = new System.Drawing.Point(4, 348);
            this.labelInfo.Margin = new System.Windows.Forms.Padding(4);
            this.labelInfo.Name = "labelInfo";
            this.labelInfo.Size = new System.Drawing.Size(364, 28);
            this.labelInfo.TabIndex = 22;
            this.labelInfo.Text = "labelInfo";
            this.labelInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnLayerProperties
            // 
            this.btnLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btnLayerProperties.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.btnLayerProperties.Location = new System.Drawing.Point(278, 310);
            this.btnLayerProperties.Margin = new System.Windows.Forms.Padding(4);
            this.btnLayerProperties.Name = "btnLayerProperties";
            this.btnLayerProperties.Size = new System.Drawing.Size(90, 30);
            this.btnLayerProperties.TabIndex = 20;
            this.btnLayerProperties.Text = "Properties";
            this.btnLayerProperties.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnLayerProperties.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnLayerProperties.UseVisualStyleBackColor = true;
            // 
            // labelDraggable
            // 
            this.labelDraggable.AutoSize = true;
            this.labelDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDraggable.Location = new System.Drawing.Point(15, 252);
            this.labelDraggable.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelDraggable.Name = "labelDraggable";
            this.labelDraggable.Size = new System.Drawing.Size(68, 20);
            this.labelDraggable.TabIndex = 16;
            this.labelDraggable.Text = "Draggable";
            this.labelDraggable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkDraggable
            // 
            this.chkDraggable.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.chkDraggable, 2);
            this.chkDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkDraggable.Location = new System.Drawing.Point(102, 252);
            this.chkDraggable.Margin = new System.Windows.Forms.Padding(4);
            this.chkDraggable.Name = "chkDraggable";
            this.chkDraggable.Size = new System.Drawing.Size(266, 20);
            this.chkDraggable.TabIndex = 18;
            this.chkDraggable.Text = "Draggable";
            this.chkDraggable.UseVisualStyleBackColor = true;
            // 
            // labelZIndex
            // 
            this.labelZIndex.AutoSize = true;
            this.labelZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelZIndex.Location = new System.Drawing.Point(15, 280);
            this.labelZIndex.Margin = new System.Windows.Forms.Padding(15, 4, 15, 4);
            this.labelZIndex.Name = "labelZIndex";
            this.labelZIndex.Size = new System.Drawing.Size(68, 22);
            this.labelZIndex.TabIndex = 10;
            this.labelZIndex.Text = "Title";
            this.labelZIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtZIndex
            // 
            this.mainTableLayoutPanel.SetColumnSpan(this.txtZIndex, 2);
            this.txtZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtZIndex.Location = new System.Drawing.Point(102, 280);
            this.txtZIndex.Margin = new System.Windows.Forms.Padding(4);
            this.txtZIndex.Name = "txtZIndex";
            this.txtZIndex.Size = new System.Drawing.Size(266, 22);
            this.txtZIndex.TabIndex = 19;
            // 
            // layoutTabControl
            // 
            this.mainTableLayoutPanel.SetColumnSpan(this.layoutTabControl, 3);
            this.layoutTabControl.Controls.Add(this.displaySettingsTabPage);
            this.layoutTabControl.Controls.Add(this.highlightTabPage);
            this.layoutTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layoutTabControl.Location = new System.Drawing.Point(4, 4);
            this.layoutTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.layoutTabControl.Name = "layoutTabControl";
            this.layoutTabControl.SelectedIndex = 0;
            this.layoutTabControl.Size = new System.Drawing.Size(364, 100);
            this.layoutTabControl.TabIndex = 3;
            // 
            // displaySettingsTabPage
            // 
            this.displaySettingsTabPage.Controls.Add(this.iconDisplaySettingsControl);
            this.displaySettingsTabPage.Location = new System.Drawing.Point(4, 25);
            this.displaySettingsTabPage.Name = "displaySettingsTabPage";
            this.displaySettingsTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.displaySettingsTabPage.Size = new System.Drawing.Size(356, 71);
            this.displaySettingsTabPage.TabIndex = 0;
            this.displaySettingsTabPage.Text = "Display Conditions";
            this.displaySettingsTabPage.UseVisualStyleBackColor = true;
            // 
            // highlightTabPage
            // 
            this.highlightTabPage.Controls.Add(this.iconHighlightDisplaySettingsControl);
            this.highlightTabPage.Location = new System.Drawing.Point(4, 25);
            this.highlightTabPage.Name = "highlightTabPage";
            this.highlightTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.highlightTabPage.Size = new System.Drawing.Size(356, 71);
            this.highlightTabPage.TabIndex = 1;
            this.highlightTabPage.Text = "Highlight";
            this.highlightTabPage.UseVisualStyleBackColor = true;
            // 
            // iconDisplaySettingsControl
            // 
            iconDisplaySettings1.IconImagePath = "";
            iconDisplaySettings1.TextFontFamily = "Arial";
            iconDisplaySettings1.TextFontSize = 12;
            iconDisplaySettings1.TextFontStyle = System.Drawing.FontStyle.Regular;
            this.iconDisplaySettingsControl.DisplaySettings = iconDisplaySettings1;
            this.iconDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.iconDisplaySettingsControl.Location = new System.Drawing.Point(3, 3);
            this.iconDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.iconDisplaySettingsControl.Name = "iconDisplaySettingsControl";
            this.iconDisplaySettingsControl.Size = new System.Drawing.Size(350, 65);
            this.iconDisplaySettingsControl.TabIndex = 4;
            this.iconDisplaySettingsControl.Title = "";
            // 
            // iconHighlightDisplaySettingsControl
            // 
            iconDisplaySettings2.IconImagePath = "";
            iconDisplaySettings2.TextFontFamily = "Arial";
            iconDisplaySettings2.TextFontSize = 12;
            iconDisplaySettings2.TextFontStyle = System.Drawing.FontStyle.Regular;
            this.iconHighlightDisplaySettingsControl.DisplaySettings = iconDisplaySettings2;
            this.iconHighlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.iconHighlightDisplaySettingsControl.Location = new System.Drawing.Point(3, 3);
            this.iconHighlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.iconHighlightDisplaySettingsControl.Name = "iconHighlightDisplaySettingsControl";
            this.iconHighlightDisplaySettingsControl.Size = new System.Drawing.Size(350, 65);
            this.iconHighlightDisplaySettingsControl.TabIndex = 5;
            this.iconHighlightDisplaySettingsControl.Title = "";
            // 
            // chkVisible
            // 
            this.chkVisible.AutoSize = true;
            this.mainTableLayoutPanel.SetColumnSpan(this.chkVisible, 2);
            this.chkVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkVisible.Location = new System.Drawing.Point(102, 224);
            this.chkVisible.Margin = new System.Windows.Forms.Padding(4);
            this.chkVisible.Name = "chkVisible";
            this.chkVisible.Size = new System.Drawing.Size(266, 20);
            this.chkVisible.TabIndex = 17;
            this.chkVisible.Text = "Visible";
            this.chkVisible.UseVisualStyleBackColor = true;
            // 
            // IconLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "IconLayerPropertiesControl";
            this.Padding = new System.Windows.Forms.Padding(7, 6, 7, 6);
            this.Size = new System.Drawing.Size(394, 495);
            this.groupBox.ResumeLayout(false);
            this.mainTableLayoutPanel.ResumeLayout(false);
            this.mainTableLayoutPanel.PerformLayout();
            this.layoutTabControl.ResumeLayout(false);
            this.displaySettingsTabPage.ResumeLayout(false);
            this.highlightTabPage.ResumeLayout(false);
            this.ResumeLayout(false);

		}

		#endregion

        private System.Windows.Forms.GroupBox groupBox;
        private System.Windows.Forms.TableLayoutPanel mainTableLayoutPanel;
        private System.Windows.Forms.Label labelShowDescription;
        private System.Windows.Forms.CheckBox chkShowDescription;
        private System.Windows.Forms.Label labelInspectable;
        private System.Windows.Forms.CheckBox chkInspectable;
        private System.Windows.Forms.Label labelClickable;
        private System.Windows.Forms.CheckBox chkClickable;
        private System.Windows.Forms.Label labelDoubleClickable;
        private System.Windows.Forms.CheckBox chkDoubleClickable;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.Label labelVisible;
        private System.Windows.Forms.Label labelInfo;
        private System.Windows.Forms.Button btnLayerProperties;
        private System.Windows.Forms.Label labelDraggable;
        private System.Windows.Forms.CheckBox chkDraggable;
        private System.Windows.Forms.Label labelZIndex;
        private System.Windows.Forms.TextBox txtZIndex;
        private System.Windows.Forms.TabControl layoutTabControl;
        private System.Windows.Forms.TabPage displaySettingsTabPage;
        private System.Windows.Forms.TabPage highlightTabPage;
        private DisplaySettings.GUI.IconDisplaySettingsControl iconDisplaySettingsControl;
        private DisplaySettings.GUI.IconDisplaySettingsControl iconHighlightDisplaySettingsControl;
        private System.Windows.Forms.CheckBox chkVisible;
    }
}
