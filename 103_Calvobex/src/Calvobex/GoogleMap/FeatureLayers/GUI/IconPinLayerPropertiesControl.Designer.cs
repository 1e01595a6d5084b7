namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    partial class IconPinLayerPropertiesControl
    {
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.CheckBox visibleCheckBox;
        private System.Windows.Forms.TabPage displayTabPage;
        private System.Windows.Forms.Label visibleLabel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.Label showDescriptionLabel;
        private System.Windows.Forms.CheckBox showDescriptionCheckBox;
        private System.Windows.Forms.Label inspectableLabel;
        private System.Windows.Forms.CheckBox inspectableCheckBox;
        private System.Windows.Forms.Label clickableLabel;
        private System.Windows.Forms.CheckBox clickableCheckBox;
        private System.Windows.Forms.Label doubleClickableLabel;
        private System.Windows.Forms.CheckBox doubleClickableCheckBox;
        private System.Windows.Forms.Button applyButton;
        private System.Windows.Forms.Label errorLabel;
        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage highlightTabPage;
        private System.Windows.Forms.GroupBox titleGroupBox;
        private Calvobex.GoogleMap.DisplaySettings.GUI.IconPinDisplaySettingsControl displaySettingsControl;
        private Calvobex.GoogleMap.DisplaySettings.GUI.IconPinDisplaySettingsControl highlightDisplaySettingsControl;
        private System.Windows.Forms.Label draggableLabel;
        private System.Windows.Forms.CheckBox draggableCheckBox;
        private System.Windows.Forms.Label zIndexLabel;
        private System.Windows.Forms.TextBox zIndexTextBox;
        private System.Windows.Forms.Button revertButton;

        private void InitializeComponent()
        {
            Calvobex.GoogleMap.DisplaySettings.Markers.IconPinDisplaySettings iconPinDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.Markers.IconPinDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.IconPinDisplaySettings iconPinDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.Markers.IconPinDisplaySettings();
            this.visibleCheckBox = new System.Windows.Forms.CheckBox();
            this.displayTabPage = new System.Windows.Forms.TabPage();
            this.displaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.IconPinDisplaySettingsControl();
            this.visibleLabel = new System.Windows.Forms.Label();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.showDescriptionLabel = new System.Windows.Forms.Label();
            this.showDescriptionCheckBox = new System.Windows.Forms.CheckBox();
            this.inspectableLabel = new System.Windows.Forms.Label();
            this.inspectableCheckBox = new System.Windows.Forms.CheckBox();
            this.clickableLabel = new System.Windows.Forms.Label();
            this.clickableCheckBox = new System.Windows.Forms.CheckBox();
            this.doubleClickableLabel = new System.Windows.Forms.Label();
            this.doubleClickableCheckBox = new System.Windows.Forms.CheckBox();
            this.applyButton = new System.Windows.Forms.Button();
            this.errorLabel = new System.Windows.Forms.Label();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.highlightTabPage = new System.Windows.Forms.TabPage();
            this.highlightDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.IconPinDisplaySettingsControl();
            this.draggableLabel = new System.Windows.Forms.Label();
            this.draggableCheckBox = new System.Windows.Forms.CheckBox();
            this.zIndexLabel = new System.Windows.Forms.Label();
            this.zIndexTextBox = new System.Windows.Forms.TextBox();
            this.revertButton = new System.Windows.Forms.Button();
            this.titleGroupBox = new System.Windows.Forms.GroupBox();
            this.displayTabPage.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.tabControl.SuspendLayout();
            this.highlightTabPage.SuspendLayout();
            this.titleGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // visibleCheckBox
            // 
            this.visibleCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.visibleCheckBox, 2);
            this.visibleCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleCheckBox.Location = new System.Drawing.Point(176, 574);
            this.visibleCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.visibleCheckBox.Name = "visibleCheckBox";
            this.visibleCheckBox.Size = new System.Drawing.Size(252, 30);
            this.visibleCheckBox.TabIndex = 11;
            this.visibleCheckBox.Text = "";
            this.visibleCheckBox.UseVisualStyleBackColor = true;
            // 
            // displayTabPage
            // 
            this.displayTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.displayTabPage.Controls.Add(this.displaySettingsControl);
            this.displayTabPage.Location = new System.Drawing.Point(4, 25);
            this.displayTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.displayTabPage.Name = "displayTabPage";
            this.displayTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.displayTabPage.Size = new System.Drawing.Size(416, 351);
            this.displayTabPage.TabIndex = 0;
            this.displayTabPage.Text = "";
            // 
            // displaySettingsControl
            // 
            iconPinDisplaySettings1.PinStyle = default(Calvobex.GoogleMap.Features.Markers.PinStyleOption);
            this.displaySettingsControl.DisplaySettings = iconPinDisplaySettings1;
            this.displaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.displaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.displaySettingsControl.Margin = new System.Windows.Forms.Padding(5);
            this.displaySettingsControl.Name = "displaySettingsControl";
            this.displaySettingsControl.Size = new System.Drawing.Size(408, 343);
            this.displaySettingsControl.TabIndex = 4;
            this.displaySettingsControl.Title = "";
            // 
            // visibleLabel
            // 
            this.visibleLabel.AutoSize = true;
            this.visibleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleLabel.Location = new System.Drawing.Point(11, 574);
            this.visibleLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.visibleLabel.Name = "visibleLabel";
            this.visibleLabel.Size = new System.Drawing.Size(150, 30);
            this.visibleLabel.TabIndex = 10;
            this.visibleLabel.Text = "";
            this.visibleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 3;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.Controls.Add(this.tabControl, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.showDescriptionLabel, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.showDescriptionCheckBox, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.inspectableLabel, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.inspectableCheckBox, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.clickableLabel, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.clickableCheckBox, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.doubleClickableLabel, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.doubleClickableCheckBox, 1, 4);
            this.tableLayoutPanel.Controls.Add(this.visibleLabel, 0, 5);
            this.tableLayoutPanel.Controls.Add(this.visibleCheckBox, 1, 5);
            this.tableLayoutPanel.Controls.Add(this.draggableLabel, 0, 6);
            this.tableLayoutPanel.Controls.Add(this.draggableCheckBox, 1, 6);
            this.tableLayoutPanel.Controls.Add(this.zIndexLabel, 0, 7);
            this.tableLayoutPanel.Controls.Add(this.zIndexTextBox, 1, 7);
            this.tableLayoutPanel.Controls.Add(this.applyButton, 1, 8);
            this.tableLayoutPanel.Controls.Add(this.revertButton, 2, 8);
            this.tableLayoutPanel.Controls.Add(this.errorLabel, 0, 9);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(4, 19);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 11;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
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
            this.tableLayoutPanel.Size = new System.Drawing.Size(432, 697);
            this.tableLayoutPanel.TabIndex = 2;
            // 
            // showDescriptionLabel
            // 
            this.showDescriptionLabel.AutoSize = true;
            this.showDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionLabel.Location = new System.Drawing.Point(11, 394);
            this.showDescriptionLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.showDescriptionLabel.Name = "showDescriptionLabel";
            this.showDescriptionLabel.Size = new System.Drawing.Size(150, 30);
            this.showDescriptionLabel.TabIndex = 0;
            this.showDescriptionLabel.Text = "";
            this.showDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // showDescriptionCheckBox
            // 
            this.showDescriptionCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.showDescriptionCheckBox, 2);
            this.showDescriptionCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.showDescriptionCheckBox.Location = new System.Drawing.Point(176, 394);
            this.showDescriptionCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.showDescriptionCheckBox.Name = "showDescriptionCheckBox";
            this.showDescriptionCheckBox.Size = new System.Drawing.Size(252, 30);
            this.showDescriptionCheckBox.TabIndex = 1;
            this.showDescriptionCheckBox.Text = "";
            this.showDescriptionCheckBox.UseVisualStyleBackColor = true;
            // 
            // inspectableLabel
            // 
            this.inspectableLabel.AutoSize = true;
            this.inspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableLabel.Location = new System.Drawing.Point(11, 432);
            this.inspectableLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.inspectableLabel.Name = "inspectableLabel";
            this.inspectableLabel.Size = new System.Drawing.Size(150, 30);
            this.inspectableLabel.TabIndex = 2;
            this.inspectableLabel.Text = "";
            this.inspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // inspectableCheckBox
            // 
            this.inspectableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.inspectableCheckBox, 2);
            this.inspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableCheckBox.Location = new System.Drawing.Point(176, 432);
            this.inspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.inspectableCheckBox.Name = "inspectableCheckBox";
            this.inspectableCheckBox.Size = new System.Drawing.Size(252, 30);
            this.inspectableCheckBox.TabIndex = 3;
            this.inspectableCheckBox.Text = "";
            this.inspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // clickableLabel
            // 
            this.clickableLabel.AutoSize = true;
            this.clickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableLabel.Location = new System.Drawing.Point(11, 470);
            this.clickableLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.clickableLabel.Name = "clickableLabel";
            this.clickableLabel.Size = new System.Drawing.Size(150, 30);
            this.clickableLabel.TabIndex = 4;
            this.clickableLabel.Text = "";
            this.clickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // clickableCheckBox
            // 
            this.clickableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.clickableCheckBox, 2);
            this.clickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableCheckBox.Location = new System.Drawing.Point(176, 470);
            this.clickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clickableCheckBox.Name = "clickableCheckBox";
            this.clickableCheckBox.Size = new System.Drawing.Size(252, 30);
            this.clickableCheckBox.TabIndex = 5;
            this.clickableCheckBox.Text = "";
            this.clickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // doubleClickableLabel
            // 
            this.doubleClickableLabel.AutoSize = true;
            this.doubleClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableLabel.Location = new System.Drawing.Point(11, 508);
            this.doubleClickableLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.doubleClickableLabel.Name = "doubleClickableLabel";
            this.doubleClickableLabel.Size = new System.Drawing.Size(150, 30);
            this.doubleClickableLabel.TabIndex = 6;
            this.doubleClickableLabel.Text = "";
            this.doubleClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // doubleClickableCheckBox
            // 
            this.doubleClickableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.doubleClickableCheckBox, 2);
            this.doubleClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableCheckBox.Location = new System.Drawing.Point(176, 508);
            this.doubleClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.doubleClickableCheckBox.Name = "doubleClickableCheckBox";
            this.doubleClickableCheckBox.Size = new System.Drawing.Size(252, 30);
            this.doubleClickableCheckBox.TabIndex = 7;
            this.doubleClickableCheckBox.Text = "";
            this.doubleClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // applyButton
            // 
            this.applyButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.applyButton.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.applyButton.Location = new System.Drawing.Point(172, 650);
            this.applyButton.Margin = new System.Windows.Forms.Padding(4);
            this.applyButton.Name = "applyButton";
            this.applyButton.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.applyButton.Size = new System.Drawing.Size(120, 40);
            this.applyButton.TabIndex = 18;
            this.applyButton.Text = "Apply";
            this.applyButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.applyButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.applyButton.UseVisualStyleBackColor = true;
            // 
            // errorLabel
            // 
            this.errorLabel.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.errorLabel, 3);
            this.errorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.errorLabel.ForeColor = System.Drawing.Color.Red;
            this.errorLabel.Location = new System.Drawing.Point(11, 698);
            this.errorLabel.Margin = new System.Windows.Forms.Padding(11, 4, 9, 4);
            this.errorLabel.Name = "errorLabel";
            this.errorLabel.Size = new System.Drawing.Size(412, 30);
            this.errorLabel.TabIndex = 20;
            this.errorLabel.Text = "";
            this.errorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabControl
            // 
            this.tableLayoutPanel.SetColumnSpan(this.tabControl, 3);
            this.tabControl.Controls.Add(this.displayTabPage);
            this.tabControl.Controls.Add(this.highlightTabPage);
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Location = new System.Drawing.Point(4, 4);
            this.tabControl.Margin = new System.Windows.Forms.Padding(4);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(424, 380);
            this.tabControl.TabIndex = 3;
            // 
            // highlightTabPage
            // 
            this.highlightTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.highlightTabPage.Controls.Add(this.highlightDisplaySettingsControl);
            this.highlightTabPage.Location = new System.Drawing.Point(4, 25);
            this.highlightTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.highlightTabPage.Name = "highlightTabPage";
            this.highlightTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.highlightTabPage.Size = new System.Drawing.Size(416, 351);
            this.highlightTabPage.TabIndex = 1;
            this.highlightTabPage.Text = "";
            // 
            // highlightDisplaySettingsControl
            // 
            iconPinDisplaySettings2.PinStyle = default(Calvobex.GoogleMap.Features.Markers.PinStyleOption);
            this.highlightDisplaySettingsControl.DisplaySettings = iconPinDisplaySettings2;
            this.highlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.highlightDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.highlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(5);
            this.highlightDisplaySettingsControl.Name = "highlightDisplaySettingsControl";
            this.highlightDisplaySettingsControl.Size = new System.Drawing.Size(408, 343);
            this.highlightDisplaySettingsControl.TabIndex = 5;
            this.highlightDisplaySettingsControl.Title = "";
            // 
            // draggableLabel
            // 
            this.draggableLabel.AutoSize = true;
            this.draggableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableLabel.Location = new System.Drawing.Point(11, 612);
            this.draggableLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.draggableLabel.Name = "draggableLabel";
            this.draggableLabel.Size = new System.Drawing.Size(150, 30);
            this.draggableLabel.TabIndex = 12;
            this.draggableLabel.Text = "";
            this.draggableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // draggableCheckBox
            // 
            this.draggableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.draggableCheckBox, 2);
            this.draggableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableCheckBox.Location = new System.Drawing.Point(176, 612);
            this.draggableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.draggableCheckBox.Name = "draggableCheckBox";
            this.draggableCheckBox.Size = new System.Drawing.Size(252, 30);
            this.draggableCheckBox.TabIndex = 13;
            this.draggableCheckBox.Text = "";
            this.draggableCheckBox.UseVisualStyleBackColor = true;
            // 
            // zIndexLabel
            // 
            this.zIndexLabel.AutoSize = true;
            this.zIndexLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexLabel.Location = new System.Drawing.Point(11, 650);
            this.zIndexLabel.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this.zIndexLabel.Name = "zIndexLabel";
            this.zIndexLabel.Size = new System.Drawing.Size(150, 22);
            this.zIndexLabel.TabIndex = 14;
            this.zIndexLabel.Text = "";
            this.zIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // zIndexTextBox
            // 
            this.tableLayoutPanel.SetColumnSpan(this.zIndexTextBox, 2);
            this.zIndexTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexTextBox.Location = new System.Drawing.Point(176, 650);
            this.zIndexTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.zIndexTextBox.Name = "zIndexTextBox";
            this.zIndexTextBox.Size = new System.Drawing.Size(252, 22);
            this.zIndexTextBox.TabIndex = 15;
            this.zIndexTextBox.Text = "";
            // 
            // revertButton
            // 
            this.revertButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.revertButton.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.revertButton.Location = new System.Drawing.Point(300, 650);
            this.revertButton.Margin = new System.Windows.Forms.Padding(4);
            this.revertButton.Name = "revertButton";
            this.revertButton.Size = new System.Drawing.Size(120, 40);
            this.revertButton.TabIndex = 19;
            this.revertButton.Text = "";
            this.revertButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.revertButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.revertButton.UseVisualStyleBackColor = true;
            // 
            // titleGroupBox
            // 
            this.titleGroupBox.Controls.Add(this.tableLayoutPanel);
            this.titleGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.titleGroupBox.Location = new System.Drawing.Point(0, 0);
            this.titleGroupBox.Margin = new System.Windows.Forms.Padding(4);
            this.titleGroupBox.Name = "titleGroupBox";
            this.titleGroupBox.Padding = new System.Windows.Forms.Padding(4);
            this.titleGroupBox.Size = new System.Drawing.Size(440, 720);
            this.titleGroupBox.TabIndex = 0;
            this.titleGroupBox.TabStop = false;
            this.titleGroupBox.Text = "";
            // 
            // IconPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.titleGroupBox);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "IconPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(440, 720);
            this.displayTabPage.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.tabControl.ResumeLayout(false);
            this.highlightTabPage.ResumeLayout(false);
            this.titleGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
