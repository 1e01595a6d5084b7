/*
 * A WinForms panel for editing a polygon's stroke colour, stroke opacity, stroke weight, fill
 * colour and fill opacity. Any colour pick or text edit raises DisplaySettingsChanged unless
 * isUpdatingUi is set, but nothing is stored until SaveDisplaySettingsFromUi validates all three
 * text fields and copies them into displaySettings.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
	public partial class PolygonDisplaySettingsControl : UserControl
	{
		/// <summary>
		/// Created in the constructor and written only when every field passes validation in
		/// SaveDisplaySettingsFromUi.
		/// </summary>
		private readonly PolygonDisplaySettings displaySettings;

		/// <summary>
		/// While true, both OnSettingChanged overloads swallow change notifications.
		/// </summary>
		private bool isUpdatingUi;

		private IContainer components = null;

		private GroupBox groupBoxPolygonDisplaySettings;

		private TableLayoutPanel tableLayoutPanel;

		private Label labelStrokeColor;

		private Label labelStrokeOpacity;

		private TextBox textBoxStrokeOpacity;

		private Calvobex.GoogleMap.GUI.ColorPicker colorPickerStrokeColor;

		private Label labelStrokeWeight;

		private TextBox textBoxStrokeWeight;

		private Label labelFillColor;

		private Calvobex.GoogleMap.GUI.ColorPicker colorPickerFillColor;

		private Label labelFillOpacity;

		private TextBox textBoxFillOpacity;

		/// <summary>
		/// Reads and writes the group box caption.
		/// </summary>
		public string Title
		{
			get
			{
				return groupBoxPolygonDisplaySettings.Text;
			}
			set
			{
				groupBoxPolygonDisplaySettings.Text = value;
			}
		}

		public event EventHandler DisplaySettingsChanged;

		public PolygonDisplaySettingsControl()
		{
			InitializeComponent();
			displaySettings = new PolygonDisplaySettings();
			// Overrides the designer's true setting for both pickers.
			colorPickerStrokeColor.AlphaBindingEnable = false;
			colorPickerFillColor.AlphaBindingEnable = false;
			// Runs before the handlers below are attached, so the initial load raises no
			// DisplaySettingsChanged.
			LoadDisplaySettingsToUi();
			colorPickerStrokeColor.ColorChanged += new EventHandler<ColorChangedEventArgs>(OnSettingChanged);
			colorPickerFillColor.ColorChanged += new EventHandler<ColorChangedEventArgs>(OnSettingChanged);
			textBoxStrokeOpacity.TextChanged += new EventHandler(OnSettingChanged);
			textBoxStrokeWeight.TextChanged += new EventHandler(OnSettingChanged);
			textBoxFillOpacity.TextChanged += new EventHandler(OnSettingChanged);
			isUpdatingUi = false;
		}

		/// <summary>
		/// Needed because ColorChanged uses ColorChangedEventArgs; the colour details are dropped
		/// and a plain EventArgs is raised.
		/// </summary>
		private void OnSettingChanged(object sender, ColorChangedEventArgs e)
		{
			if (!isUpdatingUi && DisplaySettingsChanged != null)
			{
				DisplaySettingsChanged(this, new EventArgs());
			}
		}

		private void OnSettingChanged(object sender, EventArgs e)
		{
			if (!isUpdatingUi && DisplaySettingsChanged != null)
			{
				DisplaySettingsChanged(this, new EventArgs());
			}
		}

		/// <summary>
		/// Checks run in order with current-culture parsing, and the first failure throws before
		/// any field is written. For example, "1.5" parses but exceeds 1.0, so the box is cleared,
		/// which itself fires TextChanged; an empty box throws without clearing.
		/// </summary>
		public void SaveDisplaySettingsFromUi()
		{
			if (string.IsNullOrEmpty(textBoxStrokeOpacity.Text))
			{
				throw new Exception("Stroke opacity must be specified\n");
			}
			if (!double.TryParse(textBoxStrokeOpacity.Text, out var result) || result < 0.0 || result > 1.0)
			{
				textBoxStrokeOpacity.Text = "";
				throw new Exception("Stroke opacity must be between 0.0 and 1.0\n");
			}
			if (string.IsNullOrEmpty(textBoxStrokeWeight.Text))
			{
				throw new Exception("Stroke weight must be specified\n");
			}
			// Weight must be a whole number from 0 to 11, so "3.5" or "12" is rejected.
			if (!int.TryParse(textBoxStrokeWeight.Text, out var result2) || result2 < 0 || result2 > 11)
			{
				textBoxStrokeWeight.Text = "";
				throw new Exception("Stroke weight must be between 0 and 11\n");
			}
			if (string.IsNullOrEmpty(textBoxFillOpacity.Text))
			{
				throw new Exception("Fill opacity must be specified\n");
			}
			if (!double.TryParse(textBoxFillOpacity.Text, out var result3) || result3 < 0.0 || result3 > 1.0)
			{
				textBoxFillOpacity.Text = "";
				throw new Exception("Fill opacity must be between 0.0 and 1.0\n");
			}
			displaySettings.StrokeColor = CalvobexColor.ConvertFrom(colorPickerStrokeColor.Color);
			displaySettings.StrokeWeight = result2;
			displaySettings.StrokeOpacity = result;
			displaySettings.FillColor = CalvobexColor.ConvertFrom(colorPickerFillColor.Color);
			displaySettings.FillOpacity = result3;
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
		/// Fill opacity sits in row 4 and fill colour in row 5, leaving row 3 empty.
		/// </summary>
		private void InitializeComponent()
		{
			groupBoxPolygonDisplaySettings = new GroupBox();
			tableLayoutPanel = new TableLayoutPanel();
			labelStrokeColor = new Label();
			labelStrokeOpacity = new Label();
			textBoxStrokeOpacity = new TextBox();
			colorPickerStrokeColor = new Calvobex.GoogleMap.GUI.ColorPicker();
			labelStrokeWeight = new Label();
			textBoxStrokeWeight = new TextBox();
			labelFillColor = new Label();
			colorPickerFillColor = new Calvobex.GoogleMap.GUI.ColorPicker();
			labelFillOpacity = new Label();
			textBoxFillOpacity = new TextBox();
			groupBoxPolygonDisplaySettings.SuspendLayout();
			tableLayoutPanel.SuspendLayout();
			base.SuspendLayout();
			groupBoxPolygonDisplaySettings.Controls.Add(tableLayoutPanel);
			groupBoxPolygonDisplaySettings.Dock = DockStyle.Fill;
			groupBoxPolygonDisplaySettings.Location = new Point(1, 1);
			groupBoxPolygonDisplaySettings.Margin = new Padding(4);
			groupBoxPolygonDisplaySettings.Name = "groupBoxPolygonDisplaySettings";
			groupBoxPolygonDisplaySettings.Padding = new Padding(4);
			groupBoxPolygonDisplaySettings.Size = new Size(371, 429);
			groupBoxPolygonDisplaySettings.TabIndex = 1;
			groupBoxPolygonDisplaySettings.TabStop = false;
			groupBoxPolygonDisplaySettings.Text = "Polygon Display Settings";
			tableLayoutPanel.ColumnCount = 2;
			tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
			tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			tableLayoutPanel.Controls.Add(labelStrokeColor, 0, 0);
			tableLayoutPanel.Controls.Add(labelStrokeOpacity, 0, 1);
			tableLayoutPanel.Controls.Add(textBoxStrokeOpacity, 1, 1);
			tableLayoutPanel.Controls.Add(colorPickerStrokeColor, 1, 0);
			tableLayoutPanel.Controls.Add(labelStrokeWeight, 0, 2);
			tableLayoutPanel.Controls.Add(textBoxStrokeWeight, 1, 2);
			tableLayoutPanel.Controls.Add(labelFillColor, 0, 5);
			tableLayoutPanel.Controls.Add(colorPickerFillColor, 1, 5);
			tableLayoutPanel.Controls.Add(labelFillOpacity, 0, 4);
			tableLayoutPanel.Controls.Add(textBoxFillOpacity, 1, 4);
			tableLayoutPanel.Dock = DockStyle.Fill;
			tableLayoutPanel.Location = new Point(4, 36);
			tableLayoutPanel.Margin = new Padding(4);
			tableLayoutPanel.Name = "tableLayoutPanel";
			tableLayoutPanel.RowCount = 6;
			tableLayoutPanel.RowStyles.Add(new RowStyle());
			tableLayoutPanel.RowStyles.Add(new RowStyle());
			tableLayoutPanel.RowStyles.Add(new RowStyle());
			tableLayoutPanel.RowStyles.Add(new RowStyle());
			tableLayoutPanel.RowStyles.Add(new RowStyle());
			tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			tableLayoutPanel.Size = new Size(362, 388);
			tableLayoutPanel.TabIndex = 2;
			labelStrokeColor.AutoSize = true;
			labelStrokeColor.Dock = DockStyle.Fill;
			labelStrokeColor.Location = new Point(4, 4);
			labelStrokeColor.Margin = new Padding(4);
			labelStrokeColor.Name = "labelStrokeColor";
			labelStrokeColor.Size = new Size(487, 51);
			labelStrokeColor.TabIndex = 5;
			labelStrokeColor.Text = "Stroke Color";
			labelStrokeColor.TextAlign = ContentAlignment.MiddleLeft;
			labelStrokeOpacity.AutoSize = true;
			labelStrokeOpacity.Dock = DockStyle.Fill;
			labelStrokeOpacity.Location = new Point(4, 63);
			labelStrokeOpacity.Margin = new Padding(4);
			labelStrokeOpacity.Name = "labelStrokeOpacity";
			labelStrokeOpacity.Size = new Size(487, 10);
			labelStrokeOpacity.TabIndex = 5;
			labelStrokeOpacity.Text = "Stroke Opacity (0.0-1.0)";
			labelStrokeOpacity.TextAlign = ContentAlignment.MiddleLeft;
			textBoxStrokeOpacity.Dock = DockStyle.Fill;
			textBoxStrokeOpacity.Location = new Point(220, 63);
			textBoxStrokeOpacity.Margin = new Padding(4);
			textBoxStrokeOpacity.Name = "textBoxStrokeOpacity";
			textBoxStrokeOpacity.Size = new Size(513, 10);
			textBoxStrokeOpacity.TabIndex = 6;
			colorPickerStrokeColor.AlphaBindingEnable = true;
			colorPickerStrokeColor.Color = Color.FromArgb(0, 0, 95);
			colorPickerStrokeColor.Dock = DockStyle.Fill;
			colorPickerStrokeColor.Location = new Point(220, 4);
			colorPickerStrokeColor.Margin = new Padding(4, 4, 4, 4);
			colorPickerStrokeColor.Name = "colorPickerStrokeColor";
			colorPickerStrokeColor.Size = new Size(513, 51);
			colorPickerStrokeColor.TabIndex = 4;
			labelStrokeWeight.AutoSize = true;
			labelStrokeWeight.Dock = DockStyle.Fill;
			labelStrokeWeight.Location = new Point(4, 123);
			labelStrokeWeight.Margin = new Padding(4);
			labelStrokeWeight.Name = "labelStrokeWeight";
			labelStrokeWeight.Size = new Size(487, 10);
			labelStrokeWeight.TabIndex = 15;
			labelStrokeWeight.Text = "Stroke Weight (0-11)";
			labelStrokeWeight.TextAlign = ContentAlignment.MiddleLeft;
			textBoxStrokeWeight.Dock = DockStyle.Fill;
			textBoxStrokeWeight.Location = new Point(220, 123);
			textBoxStrokeWeight.Margin = new Padding(4);
			textBoxStrokeWeight.Name = "textBoxStrokeWeight";
			textBoxStrokeWeight.Size = new Size(513, 10);
			textBoxStrokeWeight.TabIndex = 28;
			labelFillColor.AutoSize = true;
			labelFillColor.Dock = DockStyle.Fill;
			labelFillColor.Location = new Point(4, 422);
			labelFillColor.Margin = new Padding(4);
			labelFillColor.Name = "labelFillColor";
			labelFillColor.Size = new Size(487, 51);
			labelFillColor.TabIndex = 29;
			labelFillColor.Text = "Fill Color";
			labelFillColor.TextAlign = ContentAlignment.MiddleLeft;
			colorPickerFillColor.AlphaBindingEnable = true;
			colorPickerFillColor.Color = Color.FromArgb(0, 0, 95);
			colorPickerFillColor.Dock = DockStyle.Fill;
			colorPickerFillColor.Location = new Point(220, 422);
			colorPickerFillColor.Margin = new Padding(4, 4, 4, 4);
			colorPickerFillColor.Name = "colorPickerFillColor";
			colorPickerFillColor.Size = new Size(513, 51);
			colorPickerFillColor.TabIndex = 30;
			labelFillOpacity.AutoSize = true;
			labelFillOpacity.Dock = DockStyle.Fill;
			labelFillOpacity.Location = new Point(4, 247);
			labelFillOpacity.Margin = new Padding(4);
			labelFillOpacity.Name = "labelFillOpacity";
			labelFillOpacity.Size = new Size(487, 10);
			labelFillOpacity.TabIndex = 23;
			labelFillOpacity.Text = "Fill Opacity (0.0-1.0)";
			labelFillOpacity.TextAlign = ContentAlignment.MiddleLeft;
			textBoxFillOpacity.Dock = DockStyle.Fill;
			textBoxFillOpacity.Location = new Point(220, 247);
			textBoxFillOpacity.Margin = new Padding(4);
			textBoxFillOpacity.Name = "textBoxFillOpacity";
			textBoxFillOpacity.Size = new Size(513, 10);
			textBoxFillOpacity.TabIndex = 31;
			AutoScaleDimensions = new SizeF(9f, 18f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.Controls.Add(groupBoxPolygonDisplaySettings);
			base.Margin = new Padding(4);
			base.Name = "PolygonDisplaySettingsUserControl";
			base.Size = new Size(371, 429);
			groupBoxPolygonDisplaySettings.ResumeLayout(performLayout: false);
			tableLayoutPanel.ResumeLayout(performLayout: false);
			tableLayoutPanel.PerformLayout();
			ResumeLayout(performLayout: false);
		}
	}
}
