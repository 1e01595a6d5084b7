using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using System.Drawing;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public sealed partial class DotPinDisplaySettingsControl : UserControl
    {
        private readonly DotPinDisplaySettings displaySettings = new DotPinDisplaySettings();
        private bool suppressEvents = true;
        private int selectedPinStyleIndex;
        private System.ComponentModel.IContainer components = null;
        private GroupBox groupBox;
        private TableLayoutPanel tableLayoutPanel;
        private Label starFillColorLabel;
        private Label fillColorLabel;
        private Label dotColorLabel;
        private Label pinStyleLabel;
        private System.Windows.Forms.ComboBox pinStyleComboBox;
        private ColorPicker dotColorPicker;
        private ColorPicker fillColorPicker;
        private ColorPicker starFillColorPicker;
        //========================== InitializeComponent ==========================
        void InitializeComponent()
        {
            groupBox = new GroupBox();
            tableLayoutPanel = new TableLayoutPanel();
            starFillColorLabel = new Label();
            fillColorLabel = new Label();
            dotColorLabel = new Label();
            pinStyleLabel = new Label();
            pinStyleComboBox = new ComboBox();
            dotColorPicker = new ColorPicker();
            fillColorPicker = new ColorPicker();
            starFillColorPicker = new ColorPicker();
            groupBox.SuspendLayout();
            tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // groupBox1
            groupBox.Controls.Add(this.tableLayoutPanel);
            groupBox.Dock = DockStyle.Fill;
            groupBox.Location = new Point(1, 1);
            groupBox.Margin = new Padding(4);
            groupBox.Name = "groupBox1";
            groupBox.Padding = new Padding(15, 12, 15, 12);
            groupBox.Size = new Size(492, 493);
            groupBox.TabIndex = 1;
            groupBox.TabStop = false;
            groupBox.Text = "Presets";
            // tableLayoutPanel1
            tableLayoutPanel.ColumnCount = 2;
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel.Controls.Add(pinStyleLabel, 0, 0);
            tableLayoutPanel.Controls.Add(pinStyleComboBox, 1, 0);
            tableLayoutPanel.Controls.Add(starFillColorLabel, 0, 3);
            tableLayoutPanel.Controls.Add(fillColorLabel, 0, 2);
            tableLayoutPanel.Controls.Add(dotColorPicker, 1, 1);
            tableLayoutPanel.Controls.Add(dotColorLabel, 0, 1);
            tableLayoutPanel.Controls.Add(fillColorPicker, 1, 2);
            tableLayoutPanel.Controls.Add(starFillColorPicker, 1, 3);
            tableLayoutPanel.Dock = DockStyle.Fill;
            tableLayoutPanel.Location = new Point(15, 38);
            tableLayoutPanel.Margin = new Padding(4);
            tableLayoutPanel.Name = "tableLayoutPanel1";
            tableLayoutPanel.Size = new Size(331, 344);
            tableLayoutPanel.TabIndex = 2;
            tableLayoutPanel.RowCount = 5;
            tableLayoutPanel.RowStyles.Add(new RowStyle());
            tableLayoutPanel.RowStyles.Add(new RowStyle());
            tableLayoutPanel.RowStyles.Add(new RowStyle());
            tableLayoutPanel.RowStyles.Add(new RowStyle());
            tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            // label3
            starFillColorLabel.AutoSize = true;
            starFillColorLabel.Dock = DockStyle.Fill;
            starFillColorLabel.Location = new Point(4, 478);
            starFillColorLabel.Margin = new Padding(4);
            starFillColorLabel.Name = "label3";
            starFillColorLabel.Size = new Size(133, 51);
            starFillColorLabel.TabIndex = 29;
            starFillColorLabel.Text = "Star fill color";
            starFillColorLabel.TextAlign = ContentAlignment.MiddleLeft;
            // label2
            fillColorLabel.AutoSize = true;
            fillColorLabel.Dock = DockStyle.Fill;
            fillColorLabel.Location = new Point(4, 124);
            fillColorLabel.Margin = new Padding(4);
            fillColorLabel.Name = "label2";
            fillColorLabel.Size = new Size(133, 51);
            fillColorLabel.TabIndex = 15;
            fillColorLabel.Text = "Fill color";
            fillColorLabel.TextAlign = ContentAlignment.MiddleLeft;
            // label1
            dotColorLabel.AutoSize = true;
            dotColorLabel.Dock = DockStyle.Fill;
            dotColorLabel.Location = new Point(4, 50);
            dotColorLabel.Margin = new Padding(4);
            dotColorLabel.Name = "label1";
            dotColorLabel.Size = new Size(133, 51);
            dotColorLabel.TabIndex = 5;
            dotColorLabel.Text = "Dot color";
            dotColorLabel.TextAlign = ContentAlignment.MiddleLeft;
            // label
            pinStyleLabel.AutoSize = true;
            pinStyleLabel.Dock = DockStyle.Fill;
            pinStyleLabel.Location = new System.Drawing.Point(4, 4);
            pinStyleLabel.Margin = new Padding(4);
            pinStyleLabel.Name = "label";
            pinStyleLabel.Size = new Size(133, 40);
            pinStyleLabel.TabIndex = 3;
            pinStyleLabel.Text = "Pin style";
            pinStyleLabel.TextAlign = ContentAlignment.MiddleLeft;
            // comboBox1
            pinStyleComboBox.Dock = DockStyle.Fill;
            pinStyleComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            pinStyleComboBox.FormattingEnabled = true;
            pinStyleComboBox.Location = new System.Drawing.Point(463, 4);
            pinStyleComboBox.Margin = new Padding(4);
            pinStyleComboBox.Name = "comboBox1";
            pinStyleComboBox.Size = new Size(494, 40);
            pinStyleComboBox.TabIndex = 4;
            // colorPicker1
            dotColorPicker.AlphaBindingEnable = true;
            dotColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
            dotColorPicker.Dock = DockStyle.Fill;
            dotColorPicker.Location = new System.Drawing.Point(463, 50);
            dotColorPicker.Margin = new Padding(4);
            dotColorPicker.Name = "colorPicker1";
            dotColorPicker.Size = new Size(494, 51);
            dotColorPicker.TabIndex = 12;
            // colorPicker2
            fillColorPicker.AlphaBindingEnable = true;
            fillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
            fillColorPicker.Dock = DockStyle.Fill;
            fillColorPicker.Location = new System.Drawing.Point(463, 124);
            fillColorPicker.Margin = new Padding(4);
            fillColorPicker.Name = "colorPicker2";
            fillColorPicker.Size = new Size(494, 51);
            fillColorPicker.TabIndex = 28;
            // colorPicker3
            starFillColorPicker.AlphaBindingEnable = true;
            starFillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
            starFillColorPicker.Dock = DockStyle.Fill;
            starFillColorPicker.Location = new System.Drawing.Point(463, 478);
            starFillColorPicker.Margin = new Padding(4);
            starFillColorPicker.Name = "colorPicker3";
            starFillColorPicker.Size = new Size(494, 51);
            starFillColorPicker.TabIndex = 30;
            // DotPinDisplaySettingsControl
            this.AutoScaleDimensions = new SizeF(8F, 16F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBox);
            this.Margin = new Padding(4);
            this.Name = "DotPinDisplaySettingsControl";
            this.Size = new Size(492, 493);
            this.groupBox.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
