namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    partial class HeatmapDisplaySettingsControl
    {
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.GroupBox GroupBox;

        private System.Windows.Forms.TableLayoutPanel TableLayoutPanel;

        private System.Windows.Forms.Label ColorAddLabel;

        private Calvobex.GoogleMap.GUI.ColorPicker AddColorPicker;

        private System.Windows.Forms.Button AddButton;

        private System.Windows.Forms.Button RemoveButton;

        private Mapping.GoogleMap.GoogleData.GUI.RgbaListBox ColorItemListBox;

        private System.Windows.Forms.Label OpacityValueLabel;

        private System.Windows.Forms.TextBox TextBox;

        private System.Windows.Forms.Label MaxRadiusValueLabel;

        private System.Windows.Forms.TextBox MaxRadiusTextBox;

        private void InitializeComponent()
        {
            GroupBox = new System.Windows.Forms.GroupBox();
            TableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            MaxRadiusTextBox = new System.Windows.Forms.TextBox();
            MaxRadiusValueLabel = new System.Windows.Forms.Label();
            OpacityValueLabel = new System.Windows.Forms.Label();
            RemoveButton = new System.Windows.Forms.Button();
            ColorAddLabel = new System.Windows.Forms.Label();
            AddColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
            AddButton = new System.Windows.Forms.Button();
            ColorItemListBox = new Mapping.GoogleMap.GoogleData.GUI.RgbaListBox();
            TextBox = new System.Windows.Forms.TextBox();
            GroupBox.SuspendLayout();
            TableLayoutPanel.SuspendLayout();
            SuspendLayout();
            GroupBox.Controls.Add(TableLayoutPanel);
            GroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            GroupBox.Location = new System.Drawing.Point(4, 4);
            GroupBox.Margin = new System.Windows.Forms.Padding(4);
            GroupBox.Name = "GroupBox";
            GroupBox.Padding = new System.Windows.Forms.Padding(4);
            GroupBox.Size = new System.Drawing.Size(231, 506);
            GroupBox.TabIndex = 1;
            GroupBox.TabStop = false;
            GroupBox.Text = "Heatmap Layer";
            TableLayoutPanel.ColumnCount = 4;
            TableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            TableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            TableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            TableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            TableLayoutPanel.Controls.Add(MaxRadiusTextBox, 1, 3);
            TableLayoutPanel.Controls.Add(MaxRadiusValueLabel, 0, 3);
            TableLayoutPanel.Controls.Add(OpacityValueLabel, 0, 2);
            TableLayoutPanel.Controls.Add(RemoveButton, 3, 0);
            TableLayoutPanel.Controls.Add(ColorAddLabel, 0, 0);
            TableLayoutPanel.Controls.Add(AddColorPicker, 1, 0);
            TableLayoutPanel.Controls.Add(AddButton, 2, 0);
            TableLayoutPanel.Controls.Add(ColorItemListBox, 1, 1);
            TableLayoutPanel.Controls.Add(TextBox, 1, 2);
            TableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            TableLayoutPanel.Location = new System.Drawing.Point(4, 36);
            TableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            TableLayoutPanel.Name = "TableLayoutPanel";
            TableLayoutPanel.RowCount = 4;
            TableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            TableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            TableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            TableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            TableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            TableLayoutPanel.Size = new System.Drawing.Size(209, 507);
            TableLayoutPanel.TabIndex = 2;
            TableLayoutPanel.SetColumnSpan(MaxRadiusTextBox, 3);
            MaxRadiusTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            MaxRadiusTextBox.Location = new System.Drawing.Point(89, 242);
            MaxRadiusTextBox.Margin = new System.Windows.Forms.Padding(4);
            MaxRadiusTextBox.Name = "MaxRadiusTextBox";
            MaxRadiusTextBox.Size = new System.Drawing.Size(410, 10);
            MaxRadiusTextBox.TabIndex = 23;
            MaxRadiusValueLabel.AutoSize = true;
            MaxRadiusValueLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            MaxRadiusValueLabel.Location = new System.Drawing.Point(4, 242);
            MaxRadiusValueLabel.Margin = new System.Windows.Forms.Padding(4);
            MaxRadiusValueLabel.Name = "MaxRadiusValueLabel";
            MaxRadiusValueLabel.Size = new System.Drawing.Size(77, 10);
            MaxRadiusValueLabel.TabIndex = 30;
            MaxRadiusValueLabel.Text = "最大半径";
            MaxRadiusValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            OpacityValueLabel.AutoSize = true;
            OpacityValueLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            OpacityValueLabel.Location = new System.Drawing.Point(4, 508);
            OpacityValueLabel.Margin = new System.Windows.Forms.Padding(4);
            OpacityValueLabel.Name = "OpacityValueLabel";
            OpacityValueLabel.Size = new System.Drawing.Size(77, 10);
            OpacityValueLabel.TabIndex = 28;
            OpacityValueLabel.Text = "透明度";
            OpacityValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            RemoveButton.Dock = System.Windows.Forms.DockStyle.Fill;
            RemoveButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            RemoveButton.Location = new System.Drawing.Point(509, 15);
            RemoveButton.Margin = new System.Windows.Forms.Padding(4, 15, 4, 15);
            RemoveButton.Name = "RemoveButton";
            RemoveButton.Size = new System.Drawing.Size(47, 47);
            RemoveButton.TabIndex = 12;
            RemoveButton.UseVisualStyleBackColor = true;
            ColorAddLabel.AutoSize = true;
            ColorAddLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            ColorAddLabel.Location = new System.Drawing.Point(4, 4);
            ColorAddLabel.Margin = new System.Windows.Forms.Padding(4);
            ColorAddLabel.Name = "ColorAddLabel";
            ColorAddLabel.Size = new System.Drawing.Size(77, 52);
            ColorAddLabel.TabIndex = 3;
            ColorAddLabel.Text = "関数を追加";
            ColorAddLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            AddColorPicker.AlphaBindingEnable = true;
            AddColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
            AddColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
            AddColorPicker.Location = new System.Drawing.Point(89, 4);
            AddColorPicker.Margin = new System.Windows.Forms.Padding(4);
            AddColorPicker.Name = "AddColorPicker";
            AddColorPicker.Size = new System.Drawing.Size(230, 52);
            AddColorPicker.TabIndex = 4;
            AddButton.Dock = System.Windows.Forms.DockStyle.Fill;
            AddButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceOne;
            AddButton.Location = new System.Drawing.Point(510, 15);
            AddButton.Margin = new System.Windows.Forms.Padding(4, 15, 4, 15);
            AddButton.Name = "AddButton";
            AddButton.Size = new System.Drawing.Size(47, 47);
            AddButton.TabIndex = 5;
            AddButton.UseVisualStyleBackColor = true;
            TableLayoutPanel.SetColumnSpan(ColorItemListBox, 3);
            ColorItemListBox.Dock = System.Windows.Forms.DockStyle.Fill;
            ColorItemListBox.Location = new System.Drawing.Point(89, 64);
            ColorItemListBox.Margin = new System.Windows.Forms.Padding(4);
            ColorItemListBox.Name = "ColorItemListBox";
            ColorItemListBox.SelectedIndex = -1;
            ColorItemListBox.Size = new System.Drawing.Size(410, 511);
            ColorItemListBox.TabIndex = 15;
            TableLayoutPanel.SetColumnSpan(TextBox, 3);
            TextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            TextBox.Location = new System.Drawing.Point(89, 508);
            TextBox.Margin = new System.Windows.Forms.Padding(4);
            TextBox.Name = "TextBox";
            TextBox.Size = new System.Drawing.Size(410, 10);
            TextBox.TabIndex = 29;
            this.AutoScaleDimensions = new System.Drawing.SizeF(8f, 15f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(GroupBox);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "HeatmapDisplaySettingsControl";
            this.Padding = new System.Windows.Forms.Padding(4);
            this.Size = new System.Drawing.Size(344, 512);
            GroupBox.ResumeLayout(false);
            TableLayoutPanel.ResumeLayout(false);
            TableLayoutPanel.PerformLayout();
            ResumeLayout(false);
        }
    }
}
