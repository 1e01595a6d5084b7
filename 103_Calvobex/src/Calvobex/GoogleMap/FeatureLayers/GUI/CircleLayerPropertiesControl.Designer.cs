namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	partial class CircleLayerPropertiesControl
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			Calvobex.GoogleMap.DisplaySettings.CircleDisplaySettings circleDisplaySettings1 = new Calvobex.GoogleMap.DisplaySettings.CircleDisplaySettings();
			Calvobex.GoogleMap.DisplaySettings.CircleDisplaySettings circleDisplaySettings2 = new Calvobex.GoogleMap.DisplaySettings.CircleDisplaySettings();
			this.btnApply = new System.Windows.Forms.Button();
			this.pageFillOptions = new System.Windows.Forms.TabPage();
			this.chkShowFillInLegend = new System.Windows.Forms.CheckBox();
			this.lblShowFillInLegend = new System.Windows.Forms.Label();
			this.lblSelected2Fill = new System.Windows.Forms.Label();
			this.chkShowSelected = new System.Windows.Forms.CheckBox();
			this.lblText2Fill = new System.Windows.Forms.Label();
			this.chkLabel = new System.Windows.Forms.CheckBox();
			this.lblLabel2 = new System.Windows.Forms.Label();
			this.chkShowFill = new System.Windows.Forms.CheckBox();
			this.lblFill = new System.Windows.Forms.Label();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.pageSelectedFillOptions = new System.Windows.Forms.TabPage();
			this.btnRevert = new System.Windows.Forms.Button();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.lblTitleInLegend = new System.Windows.Forms.Label();
			this.chkShowTitleInLegend = new System.Windows.Forms.CheckBox();
			this.lblShowSelectedInLegend = new System.Windows.Forms.Label();
			this.chkShowSelectedInLegend = new System.Windows.Forms.CheckBox();
			this.lblTitle = new System.Windows.Forms.Label();
			this.txtTitle = new System.Windows.Forms.TextBox();
			this.grpLayer = new System.Windows.Forms.GroupBox();
			this.fillDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.GUI.CircleDisplaySettingsControl();
			this.selectedFillDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.GUI.CircleDisplaySettingsControl();
			this.pageFillOptions.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.pageSelectedFillOptions.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.grpLayer.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnApply
			// 
			this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApply.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
			this.btnApply.Location = new System.Drawing.Point(178, 188);
			this.btnApply.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(152, 47);
			this.btnApply.TabIndex = 26;
			this.btnApply.Text = "Apply Changes";
			this.btnApply.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnApply.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.btnApply.UseVisualStyleBackColor = true;
			// 
			// pageFillOptions
			// 
			this.pageFillOptions.BackColor = System.Drawing.SystemColors.Control;
			this.pageFillOptions.Controls.Add(this.fillDisplaySettings);
			this.pageFillOptions.Location = new System.Drawing.Point(4, 41);
			this.pageFillOptions.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.pageFillOptions.Name = "pageFillOptions";
			this.pageFillOptions.Padding = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.pageFillOptions.Size = new System.Drawing.Size(202, 98);
			this.pageFillOptions.TabIndex = 1;
			this.pageFillOptions.Text = "Fill Options";
			// 
			// chkShowFillInLegend
			// 
			this.chkShowFillInLegend.AutoSize = true;
			this.chkShowFillInLegend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkShowFillInLegend.Location = new System.Drawing.Point(107, 66);
			this.chkShowFillInLegend.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.chkShowFillInLegend.Name = "chkShowFillInLegend";
			this.chkShowFillInLegend.Size = new System.Drawing.Size(90, 29);
			this.chkShowFillInLegend.TabIndex = 23;
			this.chkShowFillInLegend.UseVisualStyleBackColor = true;
			// 
			// lblShowFillInLegend
			// 
			this.lblShowFillInLegend.AutoSize = true;
			this.lblShowFillInLegend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblShowFillInLegend.Location = new System.Drawing.Point(23, 64);
			this.lblShowFillInLegend.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblShowFillInLegend.Name = "lblShowFillInLegend";
			this.lblShowFillInLegend.Size = new System.Drawing.Size(76, 34);
			this.lblShowFillInLegend.TabIndex = 22;
			this.lblShowFillInLegend.Text = "Legend";
			this.lblShowFillInLegend.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblSelected2Fill
			// 
			this.lblSelected2Fill.AutoSize = true;
			this.lblSelected2Fill.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblSelected2Fill.Location = new System.Drawing.Point(23, 99);
			this.lblSelected2Fill.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblSelected2Fill.Name = "lblSelected2Fill";
			this.lblSelected2Fill.Size = new System.Drawing.Size(76, 34);
			this.lblSelected2Fill.TabIndex = 20;
			this.lblSelected2Fill.Text = "Selected";
			this.lblSelected2Fill.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkShowSelected
			// 
			this.chkShowSelected.AutoSize = true;
			this.chkShowSelected.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkShowSelected.Location = new System.Drawing.Point(106, 101);
			this.chkShowSelected.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.chkShowSelected.Name = "chkShowSelected";
			this.chkShowSelected.Size = new System.Drawing.Size(187, 29);
			this.chkShowSelected.TabIndex = 21;
			this.chkShowSelected.Text = "Show in Legend";
			this.chkShowSelected.UseVisualStyleBackColor = true;
			// 
			// lblText2Fill
			// 
			this.lblText2Fill.AutoSize = true;
			this.lblText2Fill.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblText2Fill.Location = new System.Drawing.Point(23, 32);
			this.lblText2Fill.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblText2Fill.Name = "lblText2Fill";
			this.lblText2Fill.Size = new System.Drawing.Size(76, 32);
			this.lblText2Fill.TabIndex = 8;
			this.lblText2Fill.Text = "Label";
			this.lblText2Fill.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkLabel
			// 
			this.chkLabel.AutoSize = true;
			this.chkLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkLabel.Location = new System.Drawing.Point(107, 33);
			this.chkLabel.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.chkLabel.Name = "chkLabel";
			this.chkLabel.Size = new System.Drawing.Size(90, 29);
			this.chkLabel.TabIndex = 9;
			this.chkLabel.UseVisualStyleBackColor = true;
			// 
			// lblLabel2
			// 
			this.lblLabel2.AutoSize = true;
			this.lblLabel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblLabel2.Location = new System.Drawing.Point(24, 0);
			this.lblLabel2.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblLabel2.Name = "lblLabel2";
			this.lblLabel2.Size = new System.Drawing.Size(76, 26);
			this.lblLabel2.TabIndex = 10;
			this.lblLabel2.Text = "Label";
			this.lblLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkShowFill
			// 
			this.chkShowFill.AutoSize = true;
			this.chkShowFill.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkShowFill.Location = new System.Drawing.Point(107, 0);
			this.chkShowFill.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.chkShowFill.Name = "chkShowFill";
			this.chkShowFill.Size = new System.Drawing.Size(90, 29);
			this.chkShowFill.TabIndex = 7;
			this.chkShowFill.UseVisualStyleBackColor = true;
			// 
			// lblFill
			// 
			this.lblFill.AutoSize = true;
			this.tableLayoutPanel1.SetColumnSpan(this.lblFill, 2);
			this.lblFill.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblFill.ForeColor = System.Drawing.Color.Red;
			this.lblFill.Location = new System.Drawing.Point(24, 0);
			this.lblFill.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblFill.Name = "lblFill";
			this.lblFill.Size = new System.Drawing.Size(76, 26);
			this.lblFill.TabIndex = 6;
			this.lblFill.Text = "Show in Legend";
			this.lblFill.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabControl1
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.tabControl1, 3);
			this.tabControl1.Controls.Add(this.pageSelectedFillOptions);
			this.tabControl1.Controls.Add(this.pageFillOptions);
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl1.Location = new System.Drawing.Point(4, 4);
			this.tabControl1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(210, 143);
			this.tabControl1.TabIndex = 25;
			// 
			// pageSelectedFillOptions
			// 
			this.pageSelectedFillOptions.BackColor = System.Drawing.SystemColors.Control;
			this.pageSelectedFillOptions.Controls.Add(this.selectedFillDisplaySettings);
			this.pageSelectedFillOptions.Location = new System.Drawing.Point(4, 41);
			this.pageSelectedFillOptions.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.pageSelectedFillOptions.Name = "pageSelectedFillOptions";
			this.pageSelectedFillOptions.Padding = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.pageSelectedFillOptions.Size = new System.Drawing.Size(202, 98);
			this.pageSelectedFillOptions.TabIndex = 0;
			this.pageSelectedFillOptions.Text = "Selected Fill Options";
			// 
			// btnRevert
			// 
			this.btnRevert.Dock = System.Windows.Forms.DockStyle.Fill;
			this.btnRevert.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
			this.btnRevert.Location = new System.Drawing.Point(338, 188);
			this.btnRevert.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.btnRevert.Name = "btnRevert";
			this.btnRevert.Size = new System.Drawing.Size(152, 47);
			this.btnRevert.TabIndex = 33;
			this.btnRevert.Text = "Revert Changes";
			this.btnRevert.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnRevert.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			this.btnRevert.UseVisualStyleBackColor = true;
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.ColumnCount = 3;
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.Controls.Add(this.tabControl1, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.lblSelected2Fill, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.chkShowSelected, 1, 1);
			this.tableLayoutPanel1.Controls.Add(this.lblText2Fill, 0, 2);
			this.tableLayoutPanel1.Controls.Add(this.chkLabel, 1, 2);
			this.tableLayoutPanel1.Controls.Add(this.lblLabel2, 0, 3);
			this.tableLayoutPanel1.Controls.Add(this.chkShowFill, 1, 3);
			this.tableLayoutPanel1.Controls.Add(this.lblShowFillInLegend, 0, 4);
			this.tableLayoutPanel1.Controls.Add(this.chkShowFillInLegend, 1, 4);
			this.tableLayoutPanel1.Controls.Add(this.lblTitleInLegend, 0, 5);
			this.tableLayoutPanel1.Controls.Add(this.chkShowTitleInLegend, 1, 5);
			this.tableLayoutPanel1.Controls.Add(this.lblShowSelectedInLegend, 0, 6);
			this.tableLayoutPanel1.Controls.Add(this.chkShowSelectedInLegend, 1, 6);
			this.tableLayoutPanel1.Controls.Add(this.lblTitle, 0, 7);
			this.tableLayoutPanel1.Controls.Add(this.txtTitle, 1, 7);
			this.tableLayoutPanel1.Controls.Add(this.lblFill, 0, 8);
			this.tableLayoutPanel1.Controls.Add(this.btnApply, 1, 10);
			this.tableLayoutPanel1.Controls.Add(this.btnRevert, 2, 10);
			this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanel1.Location = new System.Drawing.Point(4, 36);
			this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 23;
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.Size = new System.Drawing.Size(196, 228);
			this.tableLayoutPanel1.TabIndex = 0;
			// 
			// lblTitleInLegend
			// 
			this.lblTitleInLegend.AutoSize = true;
			this.lblTitleInLegend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblTitleInLegend.Location = new System.Drawing.Point(23, 140);
			this.lblTitleInLegend.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblTitleInLegend.Name = "lblTitleInLegend";
			this.lblTitleInLegend.Size = new System.Drawing.Size(76, 29);
			this.lblTitleInLegend.TabIndex = 27;
			this.lblTitleInLegend.Text = "Title in Legend";
			this.lblTitleInLegend.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkShowTitleInLegend
			// 
			this.chkShowTitleInLegend.AutoSize = true;
			this.tableLayoutPanel1.SetColumnSpan(this.chkShowTitleInLegend, 2);
			this.chkShowTitleInLegend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkShowTitleInLegend.Location = new System.Drawing.Point(107, 140);
			this.chkShowTitleInLegend.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.chkShowTitleInLegend.Name = "chkShowTitleInLegend";
			this.chkShowTitleInLegend.Size = new System.Drawing.Size(90, 29);
			this.chkShowTitleInLegend.TabIndex = 28;
			this.chkShowTitleInLegend.UseVisualStyleBackColor = true;
			// 
			// lblShowSelectedInLegend
			// 
			this.lblShowSelectedInLegend.AutoSize = true;
			this.lblShowSelectedInLegend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblShowSelectedInLegend.Location = new System.Drawing.Point(23, 175);
			this.lblShowSelectedInLegend.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblShowSelectedInLegend.Name = "lblShowSelectedInLegend";
			this.lblShowSelectedInLegend.Size = new System.Drawing.Size(76, 29);
			this.lblShowSelectedInLegend.TabIndex = 29;
			this.lblShowSelectedInLegend.Text = "Selected in Legend";
			this.lblShowSelectedInLegend.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkShowSelectedInLegend
			// 
			this.chkShowSelectedInLegend.AutoSize = true;
			this.tableLayoutPanel1.SetColumnSpan(this.chkShowSelectedInLegend, 2);
			this.chkShowSelectedInLegend.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkShowSelectedInLegend.Location = new System.Drawing.Point(107, 175);
			this.chkShowSelectedInLegend.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.chkShowSelectedInLegend.Name = "chkShowSelectedInLegend";
			this.chkShowSelectedInLegend.Size = new System.Drawing.Size(90, 29);
			this.chkShowSelectedInLegend.TabIndex = 30;
			this.chkShowSelectedInLegend.UseVisualStyleBackColor = true;
			// 
			// lblTitle
			// 
			this.lblTitle.AutoSize = true;
			this.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblTitle.Location = new System.Drawing.Point(23, 210);
			this.lblTitle.Margin = new System.Windows.Forms.Padding(23, 4, 23, 4);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(76, 30);
			this.lblTitle.TabIndex = 31;
			this.lblTitle.Text = "Title";
			this.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtTitle
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.txtTitle, 2);
			this.txtTitle.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txtTitle.Location = new System.Drawing.Point(107, 210);
			this.txtTitle.Name = "txtTitle";
			this.txtTitle.Size = new System.Drawing.Size(90, 22);
			this.txtTitle.TabIndex = 32;
			// 
			// grpLayer
			// 
			this.grpLayer.Controls.Add(this.tableLayoutPanel1);
			this.grpLayer.Dock = System.Windows.Forms.DockStyle.Fill;
			this.grpLayer.Location = new System.Drawing.Point(0, 0);
			this.grpLayer.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.grpLayer.Name = "grpLayer";
			this.grpLayer.Padding = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.grpLayer.Size = new System.Drawing.Size(210, 187);
			this.grpLayer.TabIndex = 1;
			this.grpLayer.TabStop = false;
			this.grpLayer.Text = "Layer Properties";
			// 
			// fillDisplaySettings
			// 
			circleDisplaySettings1.FillOpacity = 0.8;
			circleDisplaySettings1.StrokeOpacity = 0.2;
			circleDisplaySettings1.StrokeWeight = 4;
			this.fillDisplaySettings.DisplaySettings = circleDisplaySettings1;
			this.fillDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fillDisplaySettings.Location = new System.Drawing.Point(4, 4);
			this.fillDisplaySettings.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.fillDisplaySettings.Name = "fillDisplaySettings";
			this.fillDisplaySettings.Size = new System.Drawing.Size(194, 90);
			this.fillDisplaySettings.TabIndex = 0;
			this.fillDisplaySettings.Title = "";
			// 
			// selectedFillDisplaySettings
			// 
			circleDisplaySettings2.FillOpacity = 0.8;
			circleDisplaySettings2.StrokeOpacity = 0.2;
			circleDisplaySettings2.StrokeWeight = 4;
			this.selectedFillDisplaySettings.DisplaySettings = circleDisplaySettings2;
			this.selectedFillDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
			this.selectedFillDisplaySettings.Location = new System.Drawing.Point(4, 4);
			this.selectedFillDisplaySettings.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
			this.selectedFillDisplaySettings.Name = "selectedFillDisplaySettings";
			this.selectedFillDisplaySettings.Size = new System.Drawing.Size(194, 90);
			this.selectedFillDisplaySettings.TabIndex = 0;
			this.selectedFillDisplaySettings.Title = "";
			// 
			// CircleLayerPropertiesControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 15F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.grpLayer);
			this.Name = "CircleLayerPropertiesControl";
			this.Size = new System.Drawing.Size(210, 187);
			this.pageFillOptions.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.pageSelectedFillOptions.ResumeLayout(false);
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.grpLayer.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.TabPage pageFillOptions;
		private System.Windows.Forms.CheckBox chkShowFillInLegend;
		private System.Windows.Forms.Label lblShowFillInLegend;
		private System.Windows.Forms.Label lblSelected2Fill;
		private System.Windows.Forms.CheckBox chkShowSelected;
		private System.Windows.Forms.Label lblText2Fill;
		private System.Windows.Forms.CheckBox chkLabel;
		private System.Windows.Forms.Label lblLabel2;
		private System.Windows.Forms.CheckBox chkShowFill;
		private System.Windows.Forms.Label lblFill;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage pageSelectedFillOptions;
		private System.Windows.Forms.Label lblTitleInLegend;
		private System.Windows.Forms.CheckBox chkShowTitleInLegend;
		private System.Windows.Forms.Label lblShowSelectedInLegend;
		private System.Windows.Forms.CheckBox chkShowSelectedInLegend;
		private System.Windows.Forms.Label lblTitle;
		private System.Windows.Forms.Button btnRevert;
		private System.Windows.Forms.TextBox txtTitle;
		private System.Windows.Forms.GroupBox grpLayer;
		private Calvobex.GoogleMap.DisplaySettings.GUI.CircleDisplaySettingsControl fillDisplaySettings;
		private Calvobex.GoogleMap.DisplaySettings.GUI.CircleDisplaySettingsControl selectedFillDisplaySettings;
	}
}
