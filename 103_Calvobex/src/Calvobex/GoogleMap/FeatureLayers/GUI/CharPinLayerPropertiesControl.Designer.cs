namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    partial class CharPinLayerPropertiesControl
    {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings charPinDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings charPinDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings();
            this.chkLabelVisible = new System.Windows.Forms.CheckBox();
            this.lblLabel = new System.Windows.Forms.Label();
            this.lblTitle = new System.Windows.Forms.Label();
            this.chkVisible = new System.Windows.Forms.CheckBox();
            this.lblVisible = new System.Windows.Forms.Label();
            this.chkInteractive = new System.Windows.Forms.CheckBox();
            this.lblInteractive = new System.Windows.Forms.Label();
            this.chkDraggable = new System.Windows.Forms.CheckBox();
            this.chkRestrictToWorldExtent = new System.Windows.Forms.CheckBox();
            this.grpCharPinLayerProperties = new System.Windows.Forms.GroupBox();
            this.tblCharPinLayerProperties = new System.Windows.Forms.TableLayoutPanel();
            this.lblDesc = new System.Windows.Forms.Label();
            this.chkCursorVisible = new System.Windows.Forms.CheckBox();
            this.lblCursor = new System.Windows.Forms.Label();
            this.lblObscureLabel = new System.Windows.Forms.Label();
            this.txtDesc = new System.Windows.Forms.TextBox();
            this.tabLayerPropertiesTabs = new System.Windows.Forms.TabControl();
            this.tabLayerProperties = new System.Windows.Forms.TabPage();
            this.tabDisplaySettings = new System.Windows.Forms.TabPage();
            this.btnApplyChanges = new System.Windows.Forms.Button();
            this.lblTrackApplyChanges = new System.Windows.Forms.Label();
            this.btnTrackApplyChangesIcon = new System.Windows.Forms.Button();
            this.charPinDisplaySettingsControl1 = new Calvobex.GoogleMap.DisplaySettings.GUI.CharPinDisplaySettingsControl();
            this.charPinDisplaySettingsControl2 = new Calvobex.GoogleMap.DisplaySettings.GUI.CharPinDisplaySettingsControl();
            this.grpCharPinLayerProperties.SuspendLayout();
            this.tblCharPinLayerProperties.SuspendLayout();
            this.tabLayerPropertiesTabs.SuspendLayout();
            this.tabLayerProperties.SuspendLayout();
            this.tabDisplaySettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkLabelVisible
            // 
            this.chkLabelVisible.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.chkLabelVisible, 2);
            this.chkLabelVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkLabelVisible.Location = new System.Drawing.Point(102, 205);
            this.chkLabelVisible.Margin = new System.Windows.Forms.Padding(4);
            this.chkLabelVisible.Name = "chkLabelVisible";
            this.chkLabelVisible.Size = new System.Drawing.Size(146, 38);
            this.chkLabelVisible.TabIndex = 32;
            this.chkLabelVisible.Text = "";
            this.chkLabelVisible.UseVisualStyleBackColor = true;
            // 
            // lblLabel
            // 
            this.lblLabel.AutoSize = true;
            this.lblLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblLabel.Location = new System.Drawing.Point(11, 202);
            this.lblLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblLabel.Name = "lblLabel";
            this.lblLabel.Size = new System.Drawing.Size(169, 38);
            this.lblLabel.TabIndex = 6;
            this.lblLabel.Text = "Label";
            this.lblLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblTitle
            // 
            this.lblTitle.AutoSize = true;
            this.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblTitle.Location = new System.Drawing.Point(11, 201);
            this.lblTitle.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(169, 38);
            this.lblTitle.TabIndex = 33;
            this.lblTitle.Text = "Title";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkVisible
            // 
            this.chkVisible.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.chkVisible, 2);
            this.chkVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkVisible.Location = new System.Drawing.Point(102, 201);
            this.chkVisible.Margin = new System.Windows.Forms.Padding(4);
            this.chkVisible.Name = "chkVisible";
            this.chkVisible.Size = new System.Drawing.Size(146, 38);
            this.chkVisible.TabIndex = 34;
            this.chkVisible.Text = "";
            this.chkVisible.UseVisualStyleBackColor = true;
            // 
            // lblVisible
            // 
            this.lblVisible.AutoSize = true;
            this.lblVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblVisible.Location = new System.Drawing.Point(11, 203);
            this.lblVisible.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblVisible.Name = "lblVisible";
            this.lblVisible.Size = new System.Drawing.Size(169, 38);
            this.lblVisible.TabIndex = 8;
            this.lblVisible.Text = "Visible";
            this.lblVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkInteractive
            // 
            this.chkInteractive.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.chkInteractive, 2);
            this.chkInteractive.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkInteractive.Location = new System.Drawing.Point(102, 203);
            this.chkInteractive.Margin = new System.Windows.Forms.Padding(4);
            this.chkInteractive.Name = "chkInteractive";
            this.chkInteractive.Size = new System.Drawing.Size(146, 38);
            this.chkInteractive.TabIndex = 29;
            this.chkInteractive.Text = "";
            this.chkInteractive.UseVisualStyleBackColor = true;
            // 
            // lblInteractive
            // 
            this.lblInteractive.AutoSize = true;
            this.lblInteractive.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblInteractive.Location = new System.Drawing.Point(11, 204);
            this.lblInteractive.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblInteractive.Name = "lblInteractive";
            this.lblInteractive.Size = new System.Drawing.Size(169, 38);
            this.lblInteractive.TabIndex = 10;
            this.lblInteractive.Text = "Interactive";
            this.lblInteractive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkDraggable
            // 
            this.chkDraggable.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.chkDraggable, 2);
            this.chkDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkDraggable.Location = new System.Drawing.Point(102, 202);
            this.chkDraggable.Margin = new System.Windows.Forms.Padding(4);
            this.chkDraggable.Name = "chkDraggable";
            this.chkDraggable.Size = new System.Drawing.Size(146, 38);
            this.chkDraggable.TabIndex = 7;
            this.chkDraggable.Text = "";
            this.chkDraggable.UseVisualStyleBackColor = true;
            // 
            // chkRestrictToWorldExtent
            // 
            this.chkRestrictToWorldExtent.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.chkRestrictToWorldExtent, 2);
            this.chkRestrictToWorldExtent.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkRestrictToWorldExtent.Location = new System.Drawing.Point(102, 204);
            this.chkRestrictToWorldExtent.Margin = new System.Windows.Forms.Padding(4);
            this.chkRestrictToWorldExtent.Name = "chkRestrictToWorldExtent";
            this.chkRestrictToWorldExtent.Size = new System.Drawing.Size(146, 38);
            this.chkRestrictToWorldExtent.TabIndex = 11;
            this.chkRestrictToWorldExtent.Text = "";
            this.chkRestrictToWorldExtent.UseVisualStyleBackColor = true;
            // 
            // grpCharPinLayerProperties
            // 
            this.grpCharPinLayerProperties.Controls.Add(this.tblCharPinLayerProperties);
            this.grpCharPinLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpCharPinLayerProperties.Location = new System.Drawing.Point(0, 0);
            this.grpCharPinLayerProperties.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.grpCharPinLayerProperties.Name = "grpCharPinLayerProperties";
            this.grpCharPinLayerProperties.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.grpCharPinLayerProperties.Size = new System.Drawing.Size(110, 206);
            this.grpCharPinLayerProperties.TabIndex = 1;
            this.grpCharPinLayerProperties.TabStop = false;
            this.grpCharPinLayerProperties.Text = "CharPin layer";
            // 
            // tblCharPinLayerProperties
            // 
            this.tblCharPinLayerProperties.ColumnCount = 3;
            this.tblCharPinLayerProperties.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblCharPinLayerProperties.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100));
            this.tblCharPinLayerProperties.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tblCharPinLayerProperties.Controls.Add(this.chkRestrictToWorldExtent, 1, 3);
            this.tblCharPinLayerProperties.Controls.Add(this.chkDraggable, 1, 1);
            this.tblCharPinLayerProperties.Controls.Add(this.lblDesc, 0, 7);
            this.tblCharPinLayerProperties.Controls.Add(this.chkCursorVisible, 1, 6);
            this.tblCharPinLayerProperties.Controls.Add(this.lblCursor, 0, 6);
            this.tblCharPinLayerProperties.Controls.Add(this.lblObscureLabel, 0, 8);
            this.tblCharPinLayerProperties.Controls.Add(this.txtDesc, 1, 7);
            this.tblCharPinLayerProperties.Controls.Add(this.tabLayerPropertiesTabs, 0, 0);
            this.tblCharPinLayerProperties.Controls.Add(this.chkLabelVisible, 1, 4);
            this.tblCharPinLayerProperties.Controls.Add(this.lblInteractive, 0, 3);
            this.tblCharPinLayerProperties.Controls.Add(this.chkVisible, 1, 5);
            this.tblCharPinLayerProperties.Controls.Add(this.lblTitle, 0, 5);
            this.tblCharPinLayerProperties.Controls.Add(this.lblLabel, 0, 1);
            this.tblCharPinLayerProperties.Controls.Add(this.btnApplyChanges, 1, 10);
            this.tblCharPinLayerProperties.Controls.Add(this.lblVisible, 0, 2);
            this.tblCharPinLayerProperties.Controls.Add(this.chkInteractive, 1, 2);
            this.tblCharPinLayerProperties.Controls.Add(this.lblTrackApplyChanges, 0, 4);
            this.tblCharPinLayerProperties.Controls.Add(this.btnTrackApplyChangesIcon, 2, 10);
            this.tblCharPinLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tblCharPinLayerProperties.Location = new System.Drawing.Point(0, 36);
            this.tblCharPinLayerProperties.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.tblCharPinLayerProperties.Name = "tblCharPinLayerProperties";
            this.tblCharPinLayerProperties.RowCount = 11;
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tblCharPinLayerProperties.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tblCharPinLayerProperties.Size = new System.Drawing.Size(110, 207);
            this.tblCharPinLayerProperties.TabIndex = 2;
            // 
            // lblDesc
            // 
            this.lblDesc.AutoSize = true;
            this.lblDesc.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblDesc.Location = new System.Drawing.Point(11, 208);
            this.lblDesc.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblDesc.Name = "lblDesc";
            this.lblDesc.Size = new System.Drawing.Size(169, 10);
            this.lblDesc.TabIndex = 7;
            this.lblDesc.Text = "Description";
            this.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkCursorVisible
            // 
            this.chkCursorVisible.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.chkCursorVisible, 2);
            this.chkCursorVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkCursorVisible.Location = new System.Drawing.Point(102, 209);
            this.chkCursorVisible.Margin = new System.Windows.Forms.Padding(4);
            this.chkCursorVisible.Name = "chkCursorVisible";
            this.chkCursorVisible.Size = new System.Drawing.Size(146, 38);
            this.chkCursorVisible.TabIndex = 35;
            this.chkCursorVisible.Text = "";
            this.chkCursorVisible.UseVisualStyleBackColor = true;
            // 
            // lblCursor
            // 
            this.lblCursor.AutoSize = true;
            this.lblCursor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblCursor.Location = new System.Drawing.Point(11, 209);
            this.lblCursor.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblCursor.Name = "lblCursor";
            this.lblCursor.Size = new System.Drawing.Size(169, 38);
            this.lblCursor.TabIndex = 16;
            this.lblCursor.Text = "CursorVisible";
            this.lblCursor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblObscureLabel
            // 
            this.lblObscureLabel.AutoSize = true;
            this.tblCharPinLayerProperties.SetColumnSpan(this.lblObscureLabel, 3);
            this.lblObscureLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblObscureLabel.ForeColor = System.Drawing.Color.Red;
            this.lblObscureLabel.Location = new System.Drawing.Point(11, 210);
            this.lblObscureLabel.Margin = new System.Windows.Forms.Padding(11, 4, 8, 4);
            this.lblObscureLabel.Name = "lblObscureLabel";
            this.lblObscureLabel.Size = new System.Drawing.Size(181, 35);
            this.lblObscureLabel.TabIndex = 37;
            this.lblObscureLabel.Text = "warning";
            this.lblObscureLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtDesc
            // 
            this.tblCharPinLayerProperties.SetColumnSpan(this.txtDesc, 2);
            this.txtDesc.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDesc.Location = new System.Drawing.Point(102, 208);
            this.txtDesc.Margin = new System.Windows.Forms.Padding(4);
            this.txtDesc.Name = "txtDesc";
            this.txtDesc.Size = new System.Drawing.Size(146, 10);
            this.txtDesc.TabIndex = 36;
            // 
            // tabLayerPropertiesTabs
            // 
            this.tblCharPinLayerProperties.SetColumnSpan(this.tabLayerPropertiesTabs, 3);
            this.tabLayerPropertiesTabs.Controls.Add(this.tabLayerProperties);
            this.tabLayerPropertiesTabs.Controls.Add(this.tabDisplaySettings);
            this.tabLayerPropertiesTabs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabLayerPropertiesTabs.Location = new System.Drawing.Point(0, 4);
            this.tabLayerPropertiesTabs.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.tabLayerPropertiesTabs.Name = "tabLayerPropertiesTabs";
            this.tabLayerPropertiesTabs.SelectedIndex = 0;
            this.tabLayerPropertiesTabs.Size = new System.Drawing.Size(110, 211);
            this.tabLayerPropertiesTabs.TabIndex = 3;
            // 
            // tabLayerProperties
            // 
            this.tabLayerProperties.BackColor = System.Drawing.SystemColors.Control;
            this.tabLayerProperties.Controls.Add(this.charPinDisplaySettingsControl1);
            this.tabLayerProperties.Location = new System.Drawing.Point(4, 41);
            this.tabLayerProperties.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.tabLayerProperties.Name = "tabLayerProperties";
            this.tabLayerProperties.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.tabLayerProperties.Size = new System.Drawing.Size(170, 212);
            this.tabLayerProperties.TabIndex = 0;
            this.tabLayerProperties.Text = "Layer properties";
            // 
            // tabDisplaySettings
            // 
            this.tabDisplaySettings.BackColor = System.Drawing.SystemColors.Control;
            this.tabDisplaySettings.Controls.Add(this.charPinDisplaySettingsControl2);
            this.tabDisplaySettings.Location = new System.Drawing.Point(4, 41);
            this.tabDisplaySettings.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.tabDisplaySettings.Name = "tabDisplaySettings";
            this.tabDisplaySettings.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.tabDisplaySettings.Size = new System.Drawing.Size(170, 212);
            this.tabDisplaySettings.TabIndex = 1;
            this.tabDisplaySettings.Text = "Display settings";
            // 
            // btnApplyChanges
            // 
            this.btnApplyChanges.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnApplyChanges.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.btnApplyChanges.Location = new System.Drawing.Point(183, 213);
            this.btnApplyChanges.Margin = new System.Windows.Forms.Padding(4);
            this.btnApplyChanges.Name = "btnApplyChanges";
            this.btnApplyChanges.Size = new System.Drawing.Size(134, 47);
            this.btnApplyChanges.TabIndex = 38;
            this.btnApplyChanges.Text = "Apply";
            this.btnApplyChanges.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnApplyChanges.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnApplyChanges.UseVisualStyleBackColor = true;
            // 
            // lblTrackApplyChanges
            // 
            this.lblTrackApplyChanges.AutoSize = true;
            this.lblTrackApplyChanges.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblTrackApplyChanges.Location = new System.Drawing.Point(11, 205);
            this.lblTrackApplyChanges.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.lblTrackApplyChanges.Name = "lblTrackApplyChanges";
            this.lblTrackApplyChanges.Size = new System.Drawing.Size(169, 38);
            this.lblTrackApplyChanges.TabIndex = 31;
            this.lblTrackApplyChanges.Text = "Track apply changes";
            this.lblTrackApplyChanges.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnTrackApplyChangesIcon
            // 
            this.btnTrackApplyChangesIcon.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btnTrackApplyChangesIcon.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.btnTrackApplyChangesIcon.Location = new System.Drawing.Point(185, 213);
            this.btnTrackApplyChangesIcon.Margin = new System.Windows.Forms.Padding(4);
            this.btnTrackApplyChangesIcon.Name = "btnTrackApplyChangesIcon";
            this.btnTrackApplyChangesIcon.Size = new System.Drawing.Size(134, 47);
            this.btnTrackApplyChangesIcon.TabIndex = 10;
            this.btnTrackApplyChangesIcon.Text = "";
            this.btnTrackApplyChangesIcon.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.btnTrackApplyChangesIcon.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btnTrackApplyChangesIcon.UseVisualStyleBackColor = true;
            // 
            // charPinDisplaySettingsControl1
            // 
            charPinDisplaySettings1.PinStyle = Calvobex.GoogleMap.Features.Markers.PinStyleOption.Default;
            charPinDisplaySettingsControl1.DisplaySettings = charPinDisplaySettings1;
            this.charPinDisplaySettingsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.charPinDisplaySettingsControl1.Location = new System.Drawing.Point(0, 4);
            this.charPinDisplaySettingsControl1.Margin = new System.Windows.Forms.Padding(0, 5, 0, 5);
            this.charPinDisplaySettingsControl1.Name = "charPinDisplaySettingsControl1";
            this.charPinDisplaySettingsControl1.Size = new System.Drawing.Size(170, 214);
            this.charPinDisplaySettingsControl1.TabIndex = 4;
            this.charPinDisplaySettingsControl1.Title = "";
            // 
            // charPinDisplaySettingsControl2
            // 
            charPinDisplaySettings2.PinStyle = Calvobex.GoogleMap.Features.Markers.PinStyleOption.Default;
            charPinDisplaySettingsControl2.DisplaySettings = charPinDisplaySettings2;
            this.charPinDisplaySettingsControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.charPinDisplaySettingsControl2.Location = new System.Drawing.Point(0, 4);
            this.charPinDisplaySettingsControl2.Margin = new System.Windows.Forms.Padding(0, 5, 0, 5);
            this.charPinDisplaySettingsControl2.Name = "charPinDisplaySettingsControl2";
            this.charPinDisplaySettingsControl2.Size = new System.Drawing.Size(170, 214);
            this.charPinDisplaySettingsControl2.TabIndex = 5;
            this.charPinDisplaySettingsControl2.Title = "";
            // 
            // CharPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(4F, 5F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpCharPinLayerProperties);
            this.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
            this.Name = "CharPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(110, 206);
            this.grpCharPinLayerProperties.ResumeLayout(false);
            this.tblCharPinLayerProperties.ResumeLayout(false);
            this.tblCharPinLayerProperties.PerformLayout();
            this.tabLayerPropertiesTabs.ResumeLayout(false);
            this.tabLayerProperties.ResumeLayout(false);
            this.tabDisplaySettings.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.CheckBox chkLabelVisible;
        private System.Windows.Forms.Label lblLabel;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.CheckBox chkVisible;
        private System.Windows.Forms.Label lblVisible;
        private System.Windows.Forms.CheckBox chkInteractive;
        private System.Windows.Forms.Label lblInteractive;
        private System.Windows.Forms.CheckBox chkDraggable;
        private System.Windows.Forms.CheckBox chkRestrictToWorldExtent;
        private System.Windows.Forms.GroupBox grpCharPinLayerProperties;
        private System.Windows.Forms.Label lblDesc;
        private System.Windows.Forms.CheckBox chkCursorVisible;
        private System.Windows.Forms.Label lblCursor;
        private System.Windows.Forms.TableLayoutPanel tblCharPinLayerProperties;
        private System.Windows.Forms.TabControl tabLayerPropertiesTabs;
        private System.Windows.Forms.TabPage tabDisplaySettings;
        private System.Windows.Forms.TabPage tabLayerProperties;
        private DisplaySettings.GUI.CharPinDisplaySettingsControl charPinDisplaySettingsControl2;
        private DisplaySettings.GUI.CharPinDisplaySettingsControl charPinDisplaySettingsControl1;
        private System.Windows.Forms.Label lblObscureLabel;
        private System.Windows.Forms.TextBox txtDesc;
        private System.Windows.Forms.Button btnApplyChanges;
        private System.Windows.Forms.Label lblTrackApplyChanges;
        private System.Windows.Forms.Button btnTrackApplyChangesIcon;
    }
}
