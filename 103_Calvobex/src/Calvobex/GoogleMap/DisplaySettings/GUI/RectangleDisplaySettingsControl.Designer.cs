using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using CALVOBEX = Calvobex.GoogleMap;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    partial class RectangleDisplaySettingsControl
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

        #region コンポーネント デザイナーで生成されたコード

        /// <summary> 
        /// デザイナー サポートに必要なメソッドです。このメソッドの内容を 
        /// コード エディターで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.strokeColorLabel = new System.Windows.Forms.Label();
            this.strokeOpacityLabel = new System.Windows.Forms.Label();
            this.strokeOpacityTextBox = new System.Windows.Forms.TextBox();
            this.strokeColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.strokeWeightLabel = new System.Windows.Forms.Label();
            this.strokeWeightTextBox = new System.Windows.Forms.TextBox();
            this.fillColorLabel = new System.Windows.Forms.Label();
            this.fillColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.fillOpacityLabel = new System.Windows.Forms.Label();
            this.fillOpacityTextBox = new System.Windows.Forms.TextBox();
            this.groupBox.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.tableLayoutPanel);
            this.groupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox.Location = new System.Drawing.Point(0, 0);
            this.groupBox.Margin = new System.Windows.Forms.Padding(4);
            this.groupBox.Name = "groupBox";
            this.groupBox.Padding = new System.Windows.Forms.Padding(4);
            this.groupBox.Size = new System.Drawing.Size(240, 200);
            this.groupBox.TabIndex = 1;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "円の表示";
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 2;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.strokeColorLabel, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.strokeOpacityLabel, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.strokeOpacityTextBox, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.strokeColorPicker, 1, 0);
            this.tableLayoutPanel.Controls.Add(this.strokeWeightLabel, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.strokeWeightTextBox, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.fillColorLabel, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.fillColorPicker, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.fillOpacityLabel, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.fillOpacityTextBox, 1, 4);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(4, 36);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 6;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Size = new System.Drawing.Size(232, 160);
            this.tableLayoutPanel.TabIndex = 2;
            // 
            // strokeColorLabel
            // 
            this.strokeColorLabel.AutoSize = true;
            this.strokeColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.strokeColorLabel.Location = new System.Drawing.Point(4, 4);
            this.strokeColorLabel.Margin = new System.Windows.Forms.Padding(4);
            this.strokeColorLabel.Name = "strokeColorLabel";
            this.strokeColorLabel.Size = new System.Drawing.Size(110, 21);
            this.strokeColorLabel.TabIndex = 3;
            this.strokeColorLabel.Text = "輪郭線色：";
            this.strokeColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // strokeOpacityLabel
            // 
            this.strokeOpacityLabel.AutoSize = true;
            this.strokeOpacityLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.strokeOpacityLabel.Location = new System.Drawing.Point(4, 33);
            this.strokeOpacityLabel.Margin = new System.Windows.Forms.Padding(4);
            this.strokeOpacityLabel.Name = "strokeOpacityLabel";
            this.strokeOpacityLabel.Size = new System.Drawing.Size(110, 25);
            this.strokeOpacityLabel.TabIndex = 5;
            this.strokeOpacityLabel.Text = "輪郭線不透明度：";
            this.strokeOpacityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // strokeOpacityTextBox
            // 
            this.strokeOpacityTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.strokeOpacityTextBox.Location = new System.Drawing.Point(122, 33);
            this.strokeOpacityTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.strokeOpacityTextBox.Name = "strokeOpacityTextBox";
            this.strokeOpacityTextBox.Size = new System.Drawing.Size(106, 25);
            this.strokeOpacityTextBox.TabIndex = 6;
            // 
            // strokeColorPicker
            // 
            this.strokeColorPicker.AlphaBindingEnable = true;
            this.strokeColorPicker.Color = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(255)))));
            this.strokeColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
            this.strokeColorPicker.Location = new System.Drawing.Point(122, 4);
            this.strokeColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.strokeColorPicker.Name = "strokeColorPicker";
            this.strokeColorPicker.Size = new System.Drawing.Size(106, 21);
            this.strokeColorPicker.TabIndex = 4;
            // 
            // strokeWeightLabel
            // 
            this.strokeWeightLabel.AutoSize = true;
            this.strokeWeightLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.strokeWeightLabel.Location = new System.Drawing.Point(4, 66);
            this.strokeWeightLabel.Margin = new System.Windows.Forms.Padding(4);
            this.strokeWeightLabel.Name = "strokeWeightLabel";
            this.strokeWeightLabel.Size = new System.Drawing.Size(110, 25);
            this.strokeWeightLabel.TabIndex = 7;
            this.strokeWeightLabel.Text = "輪郭線の太さ：";
            this.strokeWeightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // strokeWeightTextBox
            // 
            this.strokeWeightTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.strokeWeightTextBox.Location = new System.Drawing.Point(122, 66);
            this.strokeWeightTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.strokeWeightTextBox.Name = "strokeWeightTextBox";
            this.strokeWeightTextBox.Size = new System.Drawing.Size(106, 25);
            this.strokeWeightTextBox.TabIndex = 8;
            // 
            // fillColorLabel
            // 
            this.fillColorLabel.AutoSize = true;
            this.fillColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fillColorLabel.Location = new System.Drawing.Point(4, 99);
            this.fillColorLabel.Margin = new System.Windows.Forms.Padding(4);
            this.fillColorLabel.Name = "fillColorLabel";
            this.fillColorLabel.Size = new System.Drawing.Size(110, 21);
            this.fillColorLabel.TabIndex = 9;
            this.fillColorLabel.Text = "塗りつぶし色：";
            this.fillColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // fillColorPicker
            // 
            this.fillColorPicker.AlphaBindingEnable = true;
            this.fillColorPicker.Color = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(255)))));
            this.fillColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fillColorPicker.Location = new System.Drawing.Point(122, 99);
            this.fillColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.fillColorPicker.Name = "fillColorPicker";
            this.fillColorPicker.Size = new System.Drawing.Size(106, 21);
            this.fillColorPicker.TabIndex = 10;
            // 
            // fillOpacityLabel
            // 
            this.fillOpacityLabel.AutoSize = true;
            this.fillOpacityLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fillOpacityLabel.Location = new System.Drawing.Point(4, 128);
            this.fillOpacityLabel.Margin = new System.Windows.Forms.Padding(4);
            this.fillOpacityLabel.Name = "fillOpacityLabel";
            this.fillOpacityLabel.Size = new System.Drawing.Size(110, 25);
            this.fillOpacityLabel.TabIndex = 11;
            this.fillOpacityLabel.Text = "塗りつぶし不透明度：";
            this.fillOpacityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // fillOpacityTextBox
            // 
            this.fillOpacityTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fillOpacityTextBox.Location = new System.Drawing.Point(122, 128);
            this.fillOpacityTextBox.Margin = new System.Windows.Forms.Padding(4);
            this.fillOpacityTextBox.Name = "fillOpacityTextBox";
            this.fillOpacityTextBox.Size = new System.Drawing.Size(106, 25);
            this.fillOpacityTextBox.TabIndex = 12;
            // 
            // RectangleDisplaySettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox);
            this.Name = "RectangleDisplaySettingsControl";
            this.Size = new System.Drawing.Size(240, 200);
            this.groupBox.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.Label strokeColorLabel;
        private System.Windows.Forms.Label strokeOpacityLabel;
        private System.Windows.Forms.TextBox strokeOpacityTextBox;
        private Calvobex.GoogleMap.GUI.ColorPicker strokeColorPicker;
        private System.Windows.Forms.Label strokeWeightLabel;
        private System.Windows.Forms.TextBox strokeWeightTextBox;
        private System.Windows.Forms.Label fillColorLabel;
        private Calvobex.GoogleMap.GUI.ColorPicker fillColorPicker;
        private System.Windows.Forms.Label fillOpacityLabel;
        private System.Windows.Forms.TextBox fillOpacityTextBox;
    }
}
