namespace Calvobex.GoogleMap.FeatureLayers.GUI {
    partial class RectangleLayerPropertiesControl {
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent() {
            var rectangleDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.RectangleDisplaySettings();
            var rectangleDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.RectangleDisplaySettings();
            this.visibleCheckBox = new System.Windows.Forms.CheckBox();
            this.visibleLabel = new System.Windows.Forms.Label();
            this.inspectableLabel = new System.Windows.Forms.Label();
            this.inspectableCheckBox = new System.Windows.Forms.CheckBox();
            this.clickableLabel = new System.Windows.Forms.Label();
            this.clickableCheckBox = new System.Windows.Forms.CheckBox();
            this.doubleClickableLabel = new System.Windows.Forms.Label();
            this.doubleClickableCheckBox = new System.Windows.Forms.CheckBox();
            this.saveButton = new System.Windows.Forms.Button();
            this.errorLabel = new System.Windows.Forms.Label();
            this.displaySettingsTabControl = new System.Windows.Forms.TabControl();
            this.defaultTabPage = new System.Windows.Forms.TabPage();
            this.defaultDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.RectangleDisplaySettingsControl();
            this.highlightTabPage = new System.Windows.Forms.TabPage();
            this.draggableLabel = new System.Windows.Forms.Label();
            this.draggableCheckBox = new System.Windows.Forms.CheckBox();
            this.editableLabel = new System.Windows.Forms.Label();
            this.editableCheckBox = new System.Windows.Forms.CheckBox();
            this.refreshButton = new System.Windows.Forms.Button();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.zIndexLabel = new System.Windows.Forms.Label();
            this.zIndexTextBox = new System.Windows.Forms.TextBox();
            this.titleGroupBox = new System.Windows.Forms.GroupBox();
            this.highlightDisplaySettingsControl = new Calvobex.GoogleMap.DisplaySettings.GUI.RectangleDisplaySettingsControl();
            this.displaySettingsTabControl.SuspendLayout();
            this.defaultTabPage.SuspendLayout();
            this.highlightTabPage.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.titleGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // visibleCheckBox
            // 
            this.visibleCheckBox.AutoSize = true;
            this.visibleCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleCheckBox.Location = new System.Drawing.Point(106, 219);
            this.visibleCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.visibleCheckBox.Name = "visibleCheckBox";
            this.visibleCheckBox.Size = new System.Drawing.Size(348, 35);
            this.visibleCheckBox.TabIndex = 50;
            this.visibleCheckBox.UseVisualStyleBackColor = true;
            // 
            // visibleLabel
            // 
            this.visibleLabel.AutoSize = true;
            this.visibleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.visibleLabel.Location = new System.Drawing.Point(23, 219);
            this.visibleLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.visibleLabel.Name = "visibleLabel";
            this.visibleLabel.Size = new System.Drawing.Size(220, 35);
            this.visibleLabel.TabIndex = 49;
            this.visibleLabel.Text = "Visible";
            this.visibleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // inspectableLabel
            // 
            this.inspectableLabel.AutoSize = true;
            this.inspectableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableLabel.Location = new System.Drawing.Point(23, 221);
            this.inspectableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.inspectableLabel.Name = "inspectableLabel";
            this.inspectableLabel.Size = new System.Drawing.Size(220, 38);
            this.inspectableLabel.TabIndex = 15;
            this.inspectableLabel.Text = "Draggable";
            this.inspectableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // inspectableCheckBox
            // 
            this.inspectableCheckBox.AutoSize = true;
            this.inspectableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.inspectableCheckBox.Location = new System.Drawing.Point(106, 221);
            this.inspectableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.inspectableCheckBox.Name = "inspectableCheckBox";
            this.inspectableCheckBox.Size = new System.Drawing.Size(348, 38);
            this.inspectableCheckBox.TabIndex = 28;
            this.inspectableCheckBox.Text = "Inspectable";
            this.inspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // clickableLabel
            // 
            this.clickableLabel.AutoSize = true;
            this.clickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableLabel.Location = new System.Drawing.Point(23, 222);
            this.clickableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.clickableLabel.Name = "clickableLabel";
            this.clickableLabel.Size = new System.Drawing.Size(220, 35);
            this.clickableLabel.TabIndex = 29;
            this.clickableLabel.Text = "Clickable";
            this.clickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // clickableCheckBox
            // 
            this.clickableCheckBox.AutoSize = true;
            this.clickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.clickableCheckBox.Location = new System.Drawing.Point(106, 222);
            this.clickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.clickableCheckBox.Name = "clickableCheckBox";
            this.clickableCheckBox.Size = new System.Drawing.Size(348, 35);
            this.clickableCheckBox.TabIndex = 30;
            this.clickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // doubleClickableLabel
            // 
            this.doubleClickableLabel.AutoSize = true;
            this.doubleClickableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableLabel.Location = new System.Drawing.Point(23, 223);
            this.doubleClickableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.doubleClickableLabel.Name = "doubleClickableLabel";
            this.doubleClickableLabel.Size = new System.Drawing.Size(220, 35);
            this.doubleClickableLabel.TabIndex = 23;
            this.doubleClickableLabel.Text = "Double-Clickable";
            this.doubleClickableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // doubleClickableCheckBox
            // 
            this.doubleClickableCheckBox.AutoSize = true;
            this.doubleClickableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.doubleClickableCheckBox.Location = new System.Drawing.Point(106, 223);
            this.doubleClickableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.doubleClickableCheckBox.Name = "doubleClickableCheckBox";
            this.doubleClickableCheckBox.Size = new System.Drawing.Size(348, 35);
            this.doubleClickableCheckBox.TabIndex = 31;
            this.doubleClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // saveButton
            // 
            this.saveButton.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.saveButton.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this.saveButton.Location = new System.Drawing.Point(349, 161);
            this.saveButton.Margin = new System.Windows.Forms.Padding(4);
            this.saveButton.Name = "saveButton";
            this.saveButton.Size = new System.Drawing.Size(134, 47);
            this.saveButton.TabIndex = 33;
            this.saveButton.Text = "Save";
            this.saveButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.saveButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.saveButton.UseVisualStyleBackColor = true;
            // 
            // errorLabel
            // 
            this.errorLabel.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.errorLabel, 5);
            this.errorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.errorLabel.ForeColor = System.Drawing.Color.Red;
            this.errorLabel.Location = new System.Drawing.Point(23, 224);
            this.errorLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.errorLabel.Name = "errorLabel";
            this.errorLabel.Size = new System.Drawing.Size(265, 35);
            this.errorLabel.TabIndex = 53;
            this.errorLabel.Text = "Inspectable";
            this.errorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 5;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.visibleLabel, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.visibleCheckBox, 1, 4);
            this.tableLayoutPanel.Controls.Add(this.inspectableCheckBox, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.inspectableLabel, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.clickableCheckBox, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.clickableLabel, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.doubleClickableCheckBox, 1, 5);
            this.tableLayoutPanel.Controls.Add(this.doubleClickableLabel, 0, 5);
            this.tableLayoutPanel.Controls.Add(this.saveButton, 1, 30);
            this.tableLayoutPanel.Controls.Add(this.editableCheckBox, 1, 12);
            this.tableLayoutPanel.Controls.Add(this.draggableCheckBox, 1, 13);
            this.tableLayoutPanel.Controls.Add(this.editableLabel, 0, 12);
            this.tableLayoutPanel.Controls.Add(this.draggableLabel, 0, 13);
            this.tableLayoutPanel.Controls.Add(this.displaySettingsTabControl, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.zIndexLabel, 0, 15);
            this.tableLayoutPanel.Controls.Add(this.refreshButton, 3, 30);
            this.tableLayoutPanel.Controls.Add(this.zIndexTextBox, 1, 15);
            this.tableLayoutPanel.Controls.Add(this.errorLabel, 0, 28);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(4, 36);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 23;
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
            this.tableLayoutPanel.Size = new System.Drawing.Size(355, 356);
            this.tableLayoutPanel.TabIndex = 0;
            // 
            // displaySettingsTabControl
            // 
            this.displaySettingsTabControl.Controls.Add(this.defaultTabPage);
            this.displaySettingsTabControl.Controls.Add(this.highlightTabPage);
            this.displaySettingsTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.SetColumnSpan(this.displaySettingsTabControl, 5);
            this.displaySettingsTabControl.Location = new System.Drawing.Point(4, 4);
            this.displaySettingsTabControl.Margin = new System.Windows.Forms.Padding(4);
            this.displaySettingsTabControl.Name = "displaySettingsTabControl";
            this.displaySettingsTabControl.SelectedIndex = 0;
            this.displaySettingsTabControl.Size = new System.Drawing.Size(350, 155);
            this.displaySettingsTabControl.TabIndex = 54;
            // 
            // defaultTabPage
            // 
            this.defaultTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.defaultTabPage.Controls.Add(this.defaultDisplaySettingsControl);
            this.defaultTabPage.Location = new System.Drawing.Point(4, 41);
            this.defaultTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.defaultTabPage.Name = "defaultTabPage";
            this.defaultTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.defaultTabPage.Size = new System.Drawing.Size(351, 218);
            this.defaultTabPage.TabIndex = 0;
            this.defaultTabPage.Text = "Default";
            // 
            // highlightTabPage
            // 
            this.highlightTabPage.BackColor = System.Drawing.SystemColors.Control;
            this.highlightTabPage.Controls.Add(this.highlightDisplaySettingsControl);
            this.highlightTabPage.Location = new System.Drawing.Point(4, 41);
            this.highlightTabPage.Margin = new System.Windows.Forms.Padding(4);
            this.highlightTabPage.Name = "highlightTabPage";
            this.highlightTabPage.Padding = new System.Windows.Forms.Padding(4);
            this.highlightTabPage.Size = new System.Drawing.Size(351, 218);
            this.highlightTabPage.TabIndex = 1;
            this.highlightTabPage.Text = "Highlight";
            // 
            // draggableLabel
            // 
            this.draggableLabel.AutoSize = true;
            this.draggableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableLabel.Location = new System.Drawing.Point(23, 229);
            this.draggableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.draggableLabel.Name = "draggableLabel";
            this.draggableLabel.Size = new System.Drawing.Size(220, 35);
            this.draggableLabel.TabIndex = 55;
            this.draggableLabel.Text = "Draggable";
            this.draggableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // draggableCheckBox
            // 
            this.draggableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.draggableCheckBox, 3);
            this.draggableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.draggableCheckBox.Location = new System.Drawing.Point(106, 229);
            this.draggableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.draggableCheckBox.Name = "draggableCheckBox";
            this.draggableCheckBox.Size = new System.Drawing.Size(353, 35);
            this.draggableCheckBox.TabIndex = 56;
            this.draggableCheckBox.UseVisualStyleBackColor = true;
            // 
            // editableLabel
            // 
            this.editableLabel.AutoSize = true;
            this.editableLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.editableLabel.Location = new System.Drawing.Point(23, 231);
            this.editableLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.editableLabel.Name = "editableLabel";
            this.editableLabel.Size = new System.Drawing.Size(220, 35);
            this.editableLabel.TabIndex = 57;
            this.editableLabel.Text = "Editable";
            this.editableLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // editableCheckBox
            // 
            this.editableCheckBox.AutoSize = true;
            this.tableLayoutPanel.SetColumnSpan(this.editableCheckBox, 3);
            this.editableCheckBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.editableCheckBox.Location = new System.Drawing.Point(106, 231);
            this.editableCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.editableCheckBox.Name = "editableCheckBox";
            this.editableCheckBox.Size = new System.Drawing.Size(353, 35);
            this.editableCheckBox.TabIndex = 58;
            this.editableCheckBox.UseVisualStyleBackColor = true;
            // 
            // zIndexLabel
            // 
            this.zIndexLabel.AutoSize = true;
            this.zIndexLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexLabel.Location = new System.Drawing.Point(23, 232);
            this.zIndexLabel.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
            this.zIndexLabel.Name = "zIndexLabel";
            this.zIndexLabel.Size = new System.Drawing.Size(220, 37);
            this.zIndexLabel.TabIndex = 59;
            this.zIndexLabel.Text = "ZIndex";
            this.zIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // refreshButton
            // 
            this.refreshButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.refreshButton.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this.refreshButton.Location = new System.Drawing.Point(354, 161);
            this.refreshButton.Margin = new System.Windows.Forms.Padding(4);
            this.refreshButton.Name = "refreshButton";
            this.refreshButton.Size = new System.Drawing.Size(134, 47);
            this.refreshButton.TabIndex = 61;
            this.refreshButton.Text = "Refresh";
            this.refreshButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.refreshButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.refreshButton.UseVisualStyleBackColor = true;
            // 
            // zIndexTextBox
            // 
            this.tableLayoutPanel.SetColumnSpan(this.zIndexTextBox, 3);
            this.zIndexTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.zIndexTextBox.Location = new System.Drawing.Point(233, 234);
            this.zIndexTextBox.Name = "zIndexTextBox";
            this.zIndexTextBox.Size = new System.Drawing.Size(93, 10);
            this.zIndexTextBox.TabIndex = 62;
            // 
            // titleGroupBox
            // 
            this.titleGroupBox.Controls.Add(this.tableLayoutPanel);
            this.titleGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.titleGroupBox.Location = new System.Drawing.Point(0, 0);
            this.titleGroupBox.Margin = new System.Windows.Forms.Padding(4);
            this.titleGroupBox.Name = "titleGroupBox";
            this.titleGroupBox.Padding = new System.Windows.Forms.Padding(4);
            this.titleGroupBox.Size = new System.Drawing.Size(357, 358);
            this.titleGroupBox.TabIndex = 1;
            this.titleGroupBox.TabStop = false;
            this.titleGroupBox.Text = "Title";
            // 
            // defaultDisplaySettingsControl
            // 
            rectangleDisplaySettings1.FillOpacity = 0.35D;
            rectangleDisplaySettings1.StrokeOpacity = 0.8D;
            rectangleDisplaySettings1.StrokeWeight = 4;
            this.defaultDisplaySettingsControl.DisplaySettings = rectangleDisplaySettings1;
            this.defaultDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.defaultDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.defaultDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.defaultDisplaySettingsControl.Name = "defaultDisplaySettingsControl";
            this.defaultDisplaySettingsControl.Size = new System.Drawing.Size(352, 97);
            this.defaultDisplaySettingsControl.TabIndex = 0;
            this.defaultDisplaySettingsControl.Title = "";
            // 
            // highlightDisplaySettingsControl
            // 
            rectangleDisplaySettings2.FillOpacity = 0.35D;
            rectangleDisplaySettings2.StrokeOpacity = 0.8D;
            rectangleDisplaySettings2.StrokeWeight = 4;
            this.highlightDisplaySettingsControl.DisplaySettings = rectangleDisplaySettings2;
            this.highlightDisplaySettingsControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.highlightDisplaySettingsControl.Location = new System.Drawing.Point(4, 4);
            this.highlightDisplaySettingsControl.Margin = new System.Windows.Forms.Padding(4);
            this.highlightDisplaySettingsControl.Name = "highlightDisplaySettingsControl";
            this.highlightDisplaySettingsControl.Size = new System.Drawing.Size(352, 97);
            this.highlightDisplaySettingsControl.TabIndex = 0;
            this.highlightDisplaySettingsControl.Title = "";
            // 
            // RectangleLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.titleGroupBox);
            this.Name = "RectangleLayerPropertiesControl";
            this.Size = new System.Drawing.Size(357, 358);
            this.displaySettingsTabControl.ResumeLayout(false);
            this.defaultTabPage.ResumeLayout(false);
            this.highlightTabPage.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.titleGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.CheckBox visibleCheckBox;
        private System.Windows.Forms.Label visibleLabel;
        private System.Windows.Forms.Label inspectableLabel;
        private System.Windows.Forms.CheckBox inspectableCheckBox;
        private System.Windows.Forms.Label clickableLabel;
        private System.Windows.Forms.CheckBox clickableCheckBox;
        private System.Windows.Forms.Label doubleClickableLabel;
        private System.Windows.Forms.CheckBox doubleClickableCheckBox;
        private System.Windows.Forms.Button saveButton;
        private System.Windows.Forms.Label errorLabel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.TabControl displaySettingsTabControl;
        private System.Windows.Forms.TabPage defaultTabPage;
        private System.Windows.Forms.TabPage highlightTabPage;
        private System.Windows.Forms.Label draggableLabel;
        private System.Windows.Forms.CheckBox draggableCheckBox;
        private System.Windows.Forms.Label editableLabel;
        private System.Windows.Forms.CheckBox editableCheckBox;
        private System.Windows.Forms.Label zIndexLabel;
        private System.Windows.Forms.Button refreshButton;
        private System.Windows.Forms.TextBox zIndexTextBox;
        private System.Windows.Forms.GroupBox titleGroupBox;
        private DisplaySettings.GUI.RectangleDisplaySettingsControl defaultDisplaySettingsControl;
        private DisplaySettings.GUI.RectangleDisplaySettingsControl highlightDisplaySettingsControl;
    }
}
