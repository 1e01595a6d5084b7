namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    partial class PolylineDisplaySettingsControl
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
            this.groupBox_MarkerCoordinateDisplaySettings = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.textBox_StrokeOpacity = new System.Windows.Forms.TextBox();
            this.colorPicker_StrokeColor = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.label3 = new System.Windows.Forms.Label();
            this.textBox_StrokeWeight = new System.Windows.Forms.TextBox();
            this.radioButton_DashStyle = new System.Windows.Forms.RadioButton();
            this.comboBox_DashStyleOption = new System.Windows.Forms.ComboBox();
            this.radioButton_LineArrowStyle = new System.Windows.Forms.RadioButton();
            this.comboBox_ArrowStyleOption = new System.Windows.Forms.ComboBox();
            this.groupBox_MarkerCoordinateDisplaySettings.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox_MarkerCoordinateDisplaySettings
            // 
            this.groupBox_MarkerCoordinateDisplaySettings.Controls.Add(this.tableLayoutPanel);
            this.groupBox_MarkerCoordinateDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox_MarkerCoordinateDisplaySettings.Location = new System.Drawing.Point(0, 0);
            this.groupBox_MarkerCoordinateDisplaySettings.Margin = new System.Windows.Forms.Padding(4);
            this.groupBox_MarkerCoordinateDisplaySettings.Name = "groupBox_MarkerCoordinateDisplaySettings";
            this.groupBox_MarkerCoordinateDisplaySettings.Padding = new System.Windows.Forms.Padding(4);
            this.groupBox_MarkerCoordinateDisplaySettings.Size = new System.Drawing.Size(514, 404);
            this.groupBox_MarkerCoordinateDisplaySettings.TabIndex = 1;
            this.groupBox_MarkerCoordinateDisplaySettings.TabStop = false;
            this.groupBox_MarkerCoordinateDisplaySettings.Text = "Settings";
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 2;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel.Controls.Add(this.label1, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.label2, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.textBox_StrokeOpacity, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.colorPicker_StrokeColor, 1, 0);
            this.tableLayoutPanel.Controls.Add(this.label3, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.textBox_StrokeWeight, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.radioButton_DashStyle, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.comboBox_DashStyleOption, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.radioButton_LineArrowStyle, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.comboBox_ArrowStyleOption, 1, 4);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(4, 20);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 6;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel.Size = new System.Drawing.Size(506, 380);
            this.tableLayoutPanel.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label1.Location = new System.Drawing.Point(4, 4);
            this.label1.Margin = new System.Windows.Forms.Padding(4);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(208, 51);
            this.label1.TabIndex = 3;
            this.label1.Text = "Color of the line.";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label2.Location = new System.Drawing.Point(4, 63);
            this.label2.Margin = new System.Windows.Forms.Padding(4);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(208, 27);
            this.label2.TabIndex = 5;
            this.label2.Text = "Transparency the line [0.0, 1.0].";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBox_StrokeOpacity
            // 
            this.textBox_StrokeOpacity.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBox_StrokeOpacity.Location = new System.Drawing.Point(220, 63);
            this.textBox_StrokeOpacity.Margin = new System.Windows.Forms.Padding(4);
            this.textBox_StrokeOpacity.Name = "textBox_StrokeOpacity";
            this.textBox_StrokeOpacity.Size = new System.Drawing.Size(282, 27);
            this.textBox_StrokeOpacity.TabIndex = 6;
            // 
            // colorPicker_StrokeColor
            // 
            this.colorPicker_StrokeColor.AlphaBindingEnable = true;
            this.colorPicker_StrokeColor.Color = System.Drawing.Color.Blue;
            this.colorPicker_StrokeColor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.colorPicker_StrokeColor.Location = new System.Drawing.Point(220, 4);
            this.colorPicker_StrokeColor.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.colorPicker_StrokeColor.Name = "colorPicker_StrokeColor";
            this.colorPicker_StrokeColor.Size = new System.Drawing.Size(282, 51);
            this.colorPicker_StrokeColor.TabIndex = 4;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label3.Location = new System.Drawing.Point(4, 123);
            this.label3.Margin = new System.Windows.Forms.Padding(4);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(208, 27);
            this.label3.TabIndex = 15;
            this.label3.Text = "Thickness of the line in pixels.";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // textBox_StrokeWeight
            // 
            this.textBox_StrokeWeight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBox_StrokeWeight.Location = new System.Drawing.Point(220, 123);
            this.textBox_StrokeWeight.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.textBox_StrokeWeight.Name = "textBox_StrokeWeight";
            this.textBox_StrokeWeight.Size = new System.Drawing.Size(282, 27);
            this.textBox_StrokeWeight.TabIndex = 28;
            // 
            // radioButton_DashStyle
            // 
            this.radioButton_DashStyle.AutoSize = true;
            this.radioButton_DashStyle.Location = new System.Drawing.Point(4, 422);
            this.radioButton_DashStyle.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.radioButton_DashStyle.Name = "radioButton_DashStyle";
            this.radioButton_DashStyle.Size = new System.Drawing.Size(498, 38);
            this.radioButton_DashStyle.TabIndex = 29;
            this.radioButton_DashStyle.TabStop = true;
            this.radioButton_DashStyle.Text = "Dashed Line with Style";
            this.radioButton_DashStyle.UseVisualStyleBackColor = true;
            // 
            // comboBox_DashStyleOption
            // 
            this.comboBox_DashStyleOption.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBox_DashStyleOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_DashStyleOption.FormattingEnabled = true;
            this.comboBox_DashStyleOption.ItemHeight = 16;
            this.comboBox_DashStyleOption.Location = new System.Drawing.Point(220, 422);
            this.comboBox_DashStyleOption.Margin = new System.Windows.Forms.Padding(4);
            this.comboBox_DashStyleOption.Name = "comboBox_DashStyleOption";
            this.comboBox_DashStyleOption.Size = new System.Drawing.Size(282, 40);
            this.comboBox_DashStyleOption.TabIndex = 30;
            // 
            // radioButton_LineArrowStyle
            // 
            this.radioButton_LineArrowStyle.AutoSize = true;
            this.radioButton_LineArrowStyle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.radioButton_LineArrowStyle.Location = new System.Drawing.Point(4, 495);
            this.radioButton_LineArrowStyle.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.radioButton_LineArrowStyle.Name = "radioButton_LineArrowStyle";
            this.radioButton_LineArrowStyle.Size = new System.Drawing.Size(208, 40);
            this.radioButton_LineArrowStyle.TabIndex = 23;
            this.radioButton_LineArrowStyle.TabStop = true;
            this.radioButton_LineArrowStyle.Text = "Line Arrow Style";
            this.radioButton_LineArrowStyle.UseVisualStyleBackColor = true;
            // 
            // comboBox_ArrowStyleOption
            // 
            this.comboBox_ArrowStyleOption.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBox_ArrowStyleOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_ArrowStyleOption.FormattingEnabled = true;
            this.comboBox_ArrowStyleOption.Location = new System.Drawing.Point(220, 495);
            this.comboBox_ArrowStyleOption.Margin = new System.Windows.Forms.Padding(4);
            this.comboBox_ArrowStyleOption.Name = "comboBox_ArrowStyleOption";
            this.comboBox_ArrowStyleOption.Size = new System.Drawing.Size(282, 40);
            this.comboBox_ArrowStyleOption.TabIndex = 31;
            // 
            // PolylineDisplaySettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox_MarkerCoordinateDisplaySettings);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "PolylineDisplaySettingsControl";
            this.Size = new System.Drawing.Size(514, 404);
            this.groupBox_MarkerCoordinateDisplaySettings.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox_MarkerCoordinateDisplaySettings;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.Label label1;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPicker_StrokeColor;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox textBox_StrokeOpacity;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox textBox_StrokeWeight;
        private System.Windows.Forms.RadioButton radioButton_DashStyle;
        private System.Windows.Forms.ComboBox comboBox_DashStyleOption;
        private System.Windows.Forms.RadioButton radioButton_LineArrowStyle;
        private System.Windows.Forms.ComboBox comboBox_ArrowStyleOption;
    }
}
