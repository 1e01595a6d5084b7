namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    partial class FoamPinDisplaySettingsControl
    {
        /// <summary>
        /// Designer container.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Releases the resources used.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.groupBox_FoamPin = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.label_TextColor = new System.Windows.Forms.Label();
            this.label_Fill = new System.Windows.Forms.Label();
            this.label_Border = new System.Windows.Forms.Label();
            this.label_Size = new System.Windows.Forms.Label();
            this.comboBoxSize = new System.Windows.Forms.ComboBox();
            this.colorPicker_Border = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.colorPicker_Fill = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.colorPicker_DrawingTextColor = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.label_LabelPosition = new System.Windows.Forms.Label();
            this.radioButton_LabelPosCenter = new System.Windows.Forms.RadioButton();
            this.radioButton_LabelPosBelow = new System.Windows.Forms.RadioButton();
            this.label_FontFamily = new System.Windows.Forms.Label();
            this.label_FontSize = new System.Windows.Forms.Label();
            this.label_FontStyle = new System.Windows.Forms.Label();
            this.textBox_FontFamily = new System.Windows.Forms.TextBox();
            this.textBox_FontSize = new System.Windows.Forms.TextBox();
            this.comboBoxFonyStyle = new System.Windows.Forms.ComboBox();
            this.groupBox_FoamPin.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox_FoamPin
            // 
            this.groupBox_FoamPin.Controls.Add(this.tableLayoutPanel);
            this.groupBox_FoamPin.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox_FoamPin.Location = new System.Drawing.Point(0, 0);
            this.groupBox_FoamPin.Margin = new System.Windows.Forms.Padding(4);
            this.groupBox_FoamPin.Name = "groupBox_FoamPin";
            this.groupBox_FoamPin.Padding = new System.Windows.Forms.Padding(7, 6, 7, 6);
            this.groupBox_FoamPin.Size = new System.Drawing.Size(574, 434);
            this.groupBox_FoamPin.TabIndex = 1;
            this.groupBox_FoamPin.TabStop = false;
            this.groupBox_FoamPin.Text = "";
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 3;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.label_TextColor, 0, 6);
            this.tableLayoutPanel.Controls.Add(this.label_Fill, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.label_Border, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.label_Size, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.comboBoxSize, 1, 0);
            this.tableLayoutPanel.Controls.Add(this.colorPicker_Border, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.colorPicker_Fill, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.colorPicker_DrawingTextColor, 1, 6);
            this.tableLayoutPanel.Controls.Add(this.label_LabelPosition, 0, 7);
            this.tableLayoutPanel.Controls.Add(this.radioButton_LabelPosCenter, 1, 7);
            this.tableLayoutPanel.Controls.Add(this.radioButton_LabelPosBelow, 2, 7);
            this.tableLayoutPanel.Controls.Add(this.label_FontFamily, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.label_FontSize, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.label_FontStyle, 0, 5);
            this.tableLayoutPanel.Controls.Add(this.textBox_FontFamily, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.textBox_FontSize, 1, 4);
            this.tableLayoutPanel.Controls.Add(this.comboBoxFonyStyle, 1, 5);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(7, 38);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 9;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Size = new System.Drawing.Size(560, 390);
            this.tableLayoutPanel.TabIndex = 2;
            // 
            // label_TextColor
            // 
            this.label_TextColor.AutoSize = true;
            this.label_TextColor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_TextColor.Location = new System.Drawing.Point(4, 260);
            this.label_TextColor.Margin = new System.Windows.Forms.Padding(4);
            this.label_TextColor.Name = "label_TextColor";
            this.label_TextColor.Size = new System.Drawing.Size(170, 40);
            this.label_TextColor.TabIndex = 15;
            this.label_TextColor.Text = "";
            this.label_TextColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label_Fill
            // 
            this.label_Fill.AutoSize = true;
            this.label_Fill.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_Fill.Location = new System.Drawing.Point(4, 93);
            this.label_Fill.Margin = new System.Windows.Forms.Padding(4);
            this.label_Fill.Name = "label_Fill";
            this.label_Fill.Size = new System.Drawing.Size(170, 40);
            this.label_Fill.TabIndex = 7;
            this.label_Fill.Text = "";
            this.label_Fill.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label_Border
            // 
            this.label_Border.AutoSize = true;
            this.label_Border.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_Border.Location = new System.Drawing.Point(4, 45);
            this.label_Border.Margin = new System.Windows.Forms.Padding(4);
            this.label_Border.Name = "label_Border";
            this.label_Border.Size = new System.Drawing.Size(170, 40);
            this.label_Border.TabIndex = 5;
            this.label_Border.Text = "";
            this.label_Border.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label_Size
            // 
            this.label_Size.AutoSize = true;
            this.label_Size.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_Size.Location = new System.Drawing.Point(4, 4);
            this.label_Size.Margin = new System.Windows.Forms.Padding(4);
            this.label_Size.Name = "label_Size";
            this.label_Size.Size = new System.Drawing.Size(170, 33);
            this.label_Size.TabIndex = 3;
            this.label_Size.Text = "";
            this.label_Size.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxSize
            // 
            this.tableLayoutPanel.SetColumnSpan(this.comboBoxSize, 2);
            this.comboBoxSize.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxSize.FormattingEnabled = true;
            this.comboBoxSize.Location = new System.Drawing.Point(182, 4);
            this.comboBoxSize.Margin = new System.Windows.Forms.Padding(4);
            this.comboBoxSize.Name = "comboBoxSize";
            this.comboBoxSize.Size = new System.Drawing.Size(374, 33);
            this.comboBoxSize.TabIndex = 4;
            // 
            // colorPicker_Border
            // 
            this.colorPicker_Border.AlphaBindingEnable = true;
            this.colorPicker_Border.Color = System.Drawing.Color.FromArgb(0, 0, 192);
            this.tableLayoutPanel.SetColumnSpan(this.colorPicker_Border, 2);
            this.colorPicker_Border.Dock = System.Windows.Forms.DockStyle.Fill;
            this.colorPicker_Border.Location = new System.Drawing.Point(182, 45);
            this.colorPicker_Border.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.colorPicker_Border.Name = "colorPicker_Border";
            this.colorPicker_Border.Size = new System.Drawing.Size(374, 40);
            this.colorPicker_Border.TabIndex = 6;
            // 
            // colorPicker_Fill
            // 
            this.colorPicker_Fill.AlphaBindingEnable = true;
            this.colorPicker_Fill.Color = System.Drawing.Color.FromArgb(0, 0, 192);
            this.tableLayoutPanel.SetColumnSpan(this.colorPicker_Fill, 2);
            this.colorPicker_Fill.Dock = System.Windows.Forms.DockStyle.Fill;
            this.colorPicker_Fill.Location = new System.Drawing.Point(182, 93);
            this.colorPicker_Fill.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.colorPicker_Fill.Name = "colorPicker_Fill";
            this.colorPicker_Fill.Size = new System.Drawing.Size(374, 40);
            this.colorPicker_Fill.TabIndex = 8;
            // 
            // colorPicker_DrawingTextColor
            // 
            this.colorPicker_DrawingTextColor.AlphaBindingEnable = true;
            this.colorPicker_DrawingTextColor.Color = System.Drawing.Color.FromArgb(0, 0, 192);
            this.tableLayoutPanel.SetColumnSpan(this.colorPicker_DrawingTextColor, 2);
            this.colorPicker_DrawingTextColor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.colorPicker_DrawingTextColor.Location = new System.Drawing.Point(182, 260);
            this.colorPicker_DrawingTextColor.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.colorPicker_DrawingTextColor.Name = "colorPicker_DrawingTextColor";
            this.colorPicker_DrawingTextColor.Size = new System.Drawing.Size(374, 40);
            this.colorPicker_DrawingTextColor.TabIndex = 16;
            // 
            // label_LabelPosition
            // 
            this.label_LabelPosition.AutoSize = true;
            this.label_LabelPosition.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_LabelPosition.Location = new System.Drawing.Point(4, 308);
            this.label_LabelPosition.Margin = new System.Windows.Forms.Padding(4);
            this.label_LabelPosition.Name = "label_LabelPosition";
            this.label_LabelPosition.Size = new System.Drawing.Size(170, 38);
            this.label_LabelPosition.TabIndex = 17;
            this.label_LabelPosition.Text = "";
            this.label_LabelPosition.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // radioButton_LabelPosCenter
            // 
            this.radioButton_LabelPosCenter.AutoSize = true;
            this.radioButton_LabelPosCenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.radioButton_LabelPosCenter.Location = new System.Drawing.Point(182, 308);
            this.radioButton_LabelPosCenter.Margin = new System.Windows.Forms.Padding(4);
            this.radioButton_LabelPosCenter.Name = "radioButton_LabelPosCenter";
            this.radioButton_LabelPosCenter.Size = new System.Drawing.Size(110, 38);
            this.radioButton_LabelPosCenter.TabIndex = 18;
            this.radioButton_LabelPosCenter.TabStop = true;
            this.radioButton_LabelPosCenter.Text = "";
            this.radioButton_LabelPosCenter.UseVisualStyleBackColor = true;
            // 
            // radioButton_LabelPosBelow
            // 
            this.radioButton_LabelPosBelow.AutoSize = true;
            this.radioButton_LabelPosBelow.Dock = System.Windows.Forms.DockStyle.Fill;
            this.radioButton_LabelPosBelow.Location = new System.Drawing.Point(300, 308);
            this.radioButton_LabelPosBelow.Margin = new System.Windows.Forms.Padding(4);
            this.radioButton_LabelPosBelow.Name = "radioButton_LabelPosBelow";
            this.radioButton_LabelPosBelow.Size = new System.Drawing.Size(256, 38);
            this.radioButton_LabelPosBelow.TabIndex = 19;
            this.radioButton_LabelPosBelow.TabStop = true;
            this.radioButton_LabelPosBelow.Text = "";
            this.radioButton_LabelPosBelow.UseVisualStyleBackColor = true;
            // 
            // label_FontFamily
            // 
            this.label_FontFamily.AutoSize = true;
            this.label_FontFamily.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_FontFamily.Location = new System.Drawing.Point(4, 141);
            this.label_FontFamily.Margin = new System.Windows.Forms.Padding(4);
            this.label_FontFamily.Name = "label_FontFamily";
            this.label_FontFamily.Size = new System.Drawing.Size(170, 31);
            this.label_FontFamily.TabIndex = 9;
            this.label_FontFamily.Text = "";
            this.label_FontFamily.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label_FontSize
            // 
            this.label_FontSize.AutoSize = true;
            this.label_FontSize.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_FontSize.Location = new System.Drawing.Point(4, 180);
            this.label_FontSize.Margin = new System.Windows.Forms.Padding(4);
            this.label_FontSize.Name = "label_FontSize";
            this.label_FontSize.Size = new System.Drawing.Size(170, 31);
            this.label_FontSize.TabIndex = 11;
            this.label_FontSize.Text = "";
            this.label_FontSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label_FontStyle
            // 
            this.label_FontStyle.AutoSize = true;
            this.label_FontStyle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label_FontStyle.Location = new System.Drawing.Point(4, 219);
            this.label_FontStyle.Margin = new System.Windows.Forms.Padding(4);
            this.label_FontStyle.Name = "label_FontStyle";
            this.label_FontStyle.Size = new System.Drawing.Size(170, 33);
            this.label_FontStyle.TabIndex = 13;
            this.label_FontStyle.Text = "";
            this.label_FontStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBox_FontFamily
            // 
            this.tableLayoutPanel.SetColumnSpan(this.textBox_FontFamily, 2);
            this.textBox_FontFamily.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBox_FontFamily.Location = new System.Drawing.Point(182, 141);
            this.textBox_FontFamily.Margin = new System.Windows.Forms.Padding(4);
            this.textBox_FontFamily.Name = "textBox_FontFamily";
            this.textBox_FontFamily.Size = new System.Drawing.Size(374, 31);
            this.textBox_FontFamily.TabIndex = 10;
            // 
            // textBox_FontSize
            // 
            this.tableLayoutPanel.SetColumnSpan(this.textBox_FontSize, 2);
            this.textBox_FontSize.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBox_FontSize.Location = new System.Drawing.Point(182, 180);
            this.textBox_FontSize.Margin = new System.Windows.Forms.Padding(4);
            this.textBox_FontSize.Name = "textBox_FontSize";
            this.textBox_FontSize.Size = new System.Drawing.Size(374, 31);
            this.textBox_FontSize.TabIndex = 12;
            // 
            // comboBoxFonyStyle
            // 
            this.tableLayoutPanel.SetColumnSpan(this.comboBoxFonyStyle, 2);
            this.comboBoxFonyStyle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxFonyStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxFonyStyle.FormattingEnabled = true;
            this.comboBoxFonyStyle.Location = new System.Drawing.Point(182, 219);
            this.comboBoxFonyStyle.Margin = new System.Windows.Forms.Padding(4);
            this.comboBoxFonyStyle.Name = "comboBoxFonyStyle";
            this.comboBoxFonyStyle.Size = new System.Drawing.Size(374, 33);
            this.comboBoxFonyStyle.TabIndex = 14;
            // 
            // FoamPinDisplaySettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(12F, 25F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox_FoamPin);
            this.Name = "FoamPinDisplaySettingsControl";
            this.Size = new System.Drawing.Size(574, 434);
            this.groupBox_FoamPin.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.GroupBox groupBox_FoamPin;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.Label label_TextColor;
        private System.Windows.Forms.Label label_Fill;
        private System.Windows.Forms.Label label_Border;
        private System.Windows.Forms.Label label_Size;
        private System.Windows.Forms.ComboBox comboBoxSize;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPicker_Border;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPicker_Fill;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPicker_DrawingTextColor;
        private System.Windows.Forms.Label label_LabelPosition;
        private System.Windows.Forms.RadioButton radioButton_LabelPosCenter;
        private System.Windows.Forms.RadioButton radioButton_LabelPosBelow;
        private System.Windows.Forms.Label label_FontFamily;
        private System.Windows.Forms.Label label_FontSize;
        private System.Windows.Forms.Label label_FontStyle;
        private System.Windows.Forms.TextBox textBox_FontFamily;
        private System.Windows.Forms.TextBox textBox_FontSize;
        private System.Windows.Forms.ComboBox comboBoxFonyStyle;
    }
}
