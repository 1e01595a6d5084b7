/*
 * A WinForms user control that holds one color, shows it as a label's background, and lets the
 * user change its RGB through a color dialog and its alpha through a 0–255 slider. Both user paths
 * skip unchanged values and raise ColorChanged with the new color. Setting the Color property
 * refreshes the view but raises no event.
 */
using Calvobex.GoogleMap.GUI.Events;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.GUI
{
	public class ColorPicker : UserControl
	{
		private Color currentColor;

		/// <summary>
		/// True only while UpdateView moves the slider, so the slider handler ignores that change
		/// and nothing fires back.
		/// </summary>
		private bool updating;

		private System.ComponentModel.IContainer components = null;

		private TableLayoutPanel tableLayoutPanel;

		private Label colorLabel;

		private Button selectButton;

		private TrackBar alphaTrackBar;

		public Color Color
		{
			get => currentColor;
			set
			{
				if (currentColor == value)
				{
					return;
				}

				currentColor = value;
				UpdateView();
			}
		}

		public bool AlphaBindingEnable
		{
			set => alphaTrackBar.Enabled = value;
		}

		public event EventHandler<ColorChangedEventArgs> ColorChanged;

		public ColorPicker()
		{
			InitializeComponent();

			selectButton.Click += OnSelectButtonClick;
			alphaTrackBar.ValueChanged += OnAlphaTrackBarValueChanged;

			updating = false;
			currentColor = Color.Blue;
			UpdateView();
		}

		private void UpdateView()
		{
			colorLabel.BackColor = currentColor;

			updating = true;

			alphaTrackBar.Value = currentColor.A;

			updating = false;
		}

		private void OnSelectButtonClick(object sender, EventArgs e)
		{
			// 色選択ダイアログの表示
			var dialog = new ColorDialog();
			dialog.Color = currentColor;
			if (dialog.ShowDialog() != DialogResult.OK)
			{
				return;
			}

			// a値をスライダーの値に合わせる & 色が変わった場合
			var newColor = Color.FromArgb(alphaTrackBar.Value, dialog.Color);
			// The dialog's own alpha is dropped, so a slider value of 128 is kept for any picked
			// color.
			if (currentColor != newColor)
			{
				currentColor = newColor;
				UpdateView();
				ColorChanged?.Invoke(this, new ColorChangedEventArgs(currentColor));
			}
		}

		private void OnAlphaTrackBarValueChanged(object sender, EventArgs e)
		{
			if (updating)
			{
				return;
			}

			// Keeps the current RGB and replaces only the alpha.
			var newColor = Color.FromArgb(alphaTrackBar.Value, currentColor);
			if (currentColor == newColor)
			{
				return;
			}

			currentColor = newColor;

			// Only the label is refreshed, since the slider already shows this value.
			colorLabel.BackColor = currentColor;

			ColorChanged?.Invoke(this, new ColorChangedEventArgs(currentColor));
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// Lays out swatch, slider and button in one row, with the slider column taking the
		/// remaining width and its range of 0–255 matching an alpha byte.
		/// </summary>
		private void InitializeComponent()
		{
			this.tableLayoutPanel = new TableLayoutPanel();
			this.colorLabel = new Label();
			this.selectButton = new Button();
			this.alphaTrackBar = new TrackBar();
			this.tableLayoutPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.alphaTrackBar)).BeginInit();
			this.SuspendLayout();
			//
			// tableLayoutPanel1
			//
			this.tableLayoutPanel.ColumnCount = 3;
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel.Controls.Add(this.colorLabel, 0, 0);
			this.tableLayoutPanel.Controls.Add(this.alphaTrackBar, 1, 0);
			this.tableLayoutPanel.Controls.Add(this.selectButton, 2, 0);
			this.tableLayoutPanel.Dock = DockStyle.Top;
			this.tableLayoutPanel.Location = new Point(0, 0);
			this.tableLayoutPanel.Margin = new Padding(4, 4, 4, 4);
			this.tableLayoutPanel.Name = "tableLayoutPanel1";
			this.tableLayoutPanel.RowCount = 1;
			this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel.Size = new Size(93, 51);
			this.tableLayoutPanel.TabIndex = 1;
			//
			// label1
			//
			this.colorLabel.BorderStyle = BorderStyle.Fixed3D;
			this.colorLabel.Dock = DockStyle.Top;
			this.colorLabel.Location = new Point(1, 15);
			this.colorLabel.Margin = new Padding(1, 15, 1, 15);
			this.colorLabel.Name = "label1";
			this.colorLabel.Size = new Size(40, 39);
			this.colorLabel.TabIndex = 2;
			//
			// button1
			//
			this.selectButton.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFour;
			this.selectButton.Location = new Point(94, 4);
			this.selectButton.Margin = new Padding(1, 4, 1, 4);
			this.selectButton.Name = "button1";
			this.selectButton.Size = new Size(47, 44);
			this.selectButton.TabIndex = 4;
			this.selectButton.TextImageRelation = TextImageRelation.ImageAboveText;
			this.selectButton.UseVisualStyleBackColor = true;
			//
			// trackBar1
			//
			this.alphaTrackBar.AutoSize = false;
			this.alphaTrackBar.Dock = DockStyle.Top;
			this.alphaTrackBar.Location = new Point(26, 15);
			this.alphaTrackBar.Margin = new Padding(0, 15, 0, 15);
			this.alphaTrackBar.Maximum = 255;
			this.alphaTrackBar.Name = "trackBar1";
			this.alphaTrackBar.Size = new Size(96, 39);
			this.alphaTrackBar.TabIndex = 3;
			this.alphaTrackBar.TickStyle = TickStyle.None;
			//
			// ColorPickerControl
			//
			this.AutoScaleDimensions = new SizeF(7F, 17F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.tableLayoutPanel);
			this.Margin = new Padding(4, 4, 4, 4);
			this.Name = "ColorPickerControl";
			this.Size = new Size(93, 51);
			this.tableLayoutPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.alphaTrackBar)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
