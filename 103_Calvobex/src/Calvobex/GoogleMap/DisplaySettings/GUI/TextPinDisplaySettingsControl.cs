/*
 * Edits a TextPinDisplaySettings object through a color picker, three text boxes and a bold check
 * box. Every editor change raises DisplaySettingsChanged unless _suppressEvents is set, which
 * LoadDisplaySettingsToUi does while it copies the stored settings into the controls.
 * SaveDisplaySettingsFromUi works the other way: it parses and range-checks the text boxes and
 * writes the values back into the settings object.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.DisplaySettings.GUI;

public class TextPinDisplaySettingsControl : UserControl
{
	private IContainer components;

	private GroupBox groupBox2;

	private TableLayoutPanel tableLayoutPanel2;

	private Label label9;

	private Label label10;

	private ColorPicker colorPickerFillColor;

	private Label label11;

	private Label label12;

	private Label label13;

	private TextBox textBoxScaleFactor;

	private TextBox textBoxRoataionDegree;

	private TextBox textBoxFontSize;

	private CheckBox checkBoxFontBold;

	// Attribut
	private readonly TextPinDisplaySettings _displaySettings;

	// Attribut
	private bool _suppressEvents;

	// Event
	public event EventHandler DisplaySettingsChanged;

	/// <summary>
	/// Hooks each editor to the shared change handlers. The designer turns alpha binding on for the
	/// picker, so the last step turns it off again.
	/// </summary>
	public TextPinDisplaySettingsControl()
	{
		components = null;
		InitializeComponent();
		colorPickerFillColor.ColorChanged += ColorPickerFillColor_ColorChanged;
		textBoxScaleFactor.TextChanged += Control_ValueChanged;
		textBoxRoataionDegree.TextChanged += Control_ValueChanged;
		textBoxFontSize.TextChanged += Control_ValueChanged;
		checkBoxFontBold.CheckedChanged += Control_ValueChanged;
		_suppressEvents = true;
		_displaySettings = new TextPinDisplaySettings();
		_suppressEvents = false;
		colorPickerFillColor.AlphaBindingEnable = false;
	}

	private void LoadDisplaySettingsToUi()
	{
		// The flag stays set while each control is assigned, so the change events raised by these
		// writes do not fire DisplaySettingsChanged.
		_suppressEvents = true;
		colorPickerFillColor.Color = CalvobexColor.ConvertToDrawingColor(_displaySettings.FillColor);
		textBoxFontSize.Text = _displaySettings.FontSize.ToString();
		textBoxRoataionDegree.Text = _displaySettings.RotationDegree.ToString();
		textBoxScaleFactor.Text = _displaySettings.ScaleFactor.ToString(StringProvider.hyy("", 59601));
		checkBoxFontBold.Checked = _displaySettings.FontBold;
		_suppressEvents = false;
	}

	private void ColorPickerFillColor_ColorChanged(object sender, ColorChangedEventArgs e)
	{
		// The event carries no values; listeners only learn that some editor changed.
		if (!_suppressEvents && DisplaySettingsChanged != null)
		{
			DisplaySettingsChanged(this, new EventArgs());
		}
	}

	private void Control_ValueChanged(object sender, EventArgs e)
	{
		if (!_suppressEvents && DisplaySettingsChanged != null)
		{
			DisplaySettingsChanged(this, new EventArgs());
		}
	}

	/// <summary>
	/// Checks scale factor, then rotation, then font size, and throws on the first failure. All
	/// assignments come at the end, so an exception leaves _displaySettings unchanged.
	/// </summary>
	public void SaveDisplaySettingsFromUi()
	{
		if (string.IsNullOrEmpty(textBoxScaleFactor.Text))
		{
			throw new Exception(StringProvider.hyy("", 58041));
		}
		double scaleFactor;
		// double.TryParse without a provider uses the current culture, so whether "1.5" or "1,5"
		// parses depends on the locale.
		if (!double.TryParse(textBoxScaleFactor.Text, out scaleFactor))
		{
			textBoxScaleFactor.Text = string.Empty;
			throw new Exception(CalvobexMessages.ValueIsNotValid_MustBeAFractionValue);
		}
		// The lower bound is exclusive and the upper inclusive: 0.7 is rejected, while 0.71 and
		// 3.0 pass. Rejected text is cleared from the box.
		if (scaleFactor <= 0.7 || scaleFactor > 3.0)
		{
			textBoxScaleFactor.Text = string.Empty;
			throw new Exception(CalvobexMessages.ValueIsNotValid_MustBeAFractionValue);
		}
		if (string.IsNullOrEmpty(textBoxRoataionDegree.Text))
		{
			throw new Exception(StringProvider.hyy("", 59738));
		}
		int rotationDegree;
		if (!int.TryParse(textBoxRoataionDegree.Text, out rotationDegree))
		{
			textBoxRoataionDegree.Text = string.Empty;
			throw new Exception(StringProvider.hyy("", 61018));
		}
		// Both ends are inclusive, so 0 and 360 pass, and -1 or 361 clears the box.
		if (rotationDegree < 0 || rotationDegree > 360)
		{
			textBoxRoataionDegree.Text = string.Empty;
			throw new Exception(StringProvider.hyy("", 61018));
		}
		if (string.IsNullOrEmpty(textBoxFontSize.Text))
		{
			throw new Exception(StringProvider.hyy("", 60105));
		}
		int fontSize;
		// Unlike the other two fields, an invalid font size leaves its text in place.
		if (!int.TryParse(textBoxFontSize.Text, out fontSize))
		{
			throw new Exception(StringProvider.hyy("", 58629));
		}
		if (fontSize < 1 || fontSize > 72)
		{
			throw new Exception(StringProvider.hyy("", 58629));
		}
		_displaySettings.FillColor = CalvobexColor.ConvertFrom(colorPickerFillColor.Color);
		_displaySettings.ScaleFactor = scaleFactor;
		_displaySettings.RotationDegree = rotationDegree;
		_displaySettings.FontSize = fontSize;
		_displaySettings.FontBold = checkBoxFontBold.Checked;
	}

	/// <summary>
	/// The designer container is disposed only when disposing is true; the base call then releases
	/// the child controls.
	/// </summary>
	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Builds a two-column table inside a docked group box, with labels in column 0 and editors in
	/// column 1. Rows 0 to 4 hold color, scale, rotation, font size and bold, and rows 5 and 6 are
	/// spacers.
	/// </summary>
	private void InitializeComponent()
	{
		groupBox2 = new GroupBox();
		tableLayoutPanel2 = new TableLayoutPanel();
		label9 = new Label();
		label10 = new Label();
		colorPickerFillColor = new ColorPicker();
		label11 = new Label();
		label12 = new Label();
		label13 = new Label();
		textBoxScaleFactor = new TextBox();
		textBoxRoataionDegree = new TextBox();
		textBoxFontSize = new TextBox();
		checkBoxFontBold = new CheckBox();
		groupBox2.SuspendLayout();
		tableLayoutPanel2.SuspendLayout();
		SuspendLayout();
		groupBox2.Controls.Add(tableLayoutPanel2);
		groupBox2.Dock = DockStyle.Fill;
		groupBox2.Location = new Point(0, 0);
		groupBox2.Margin = new Padding(4);
		groupBox2.Name = StringProvider.hyy("", 57727);
		groupBox2.Padding = new Padding(15, 7, 15, 7);
		groupBox2.Size = new Size(420, 220);
		groupBox2.TabIndex = 1;
		groupBox2.TabStop = false;
		groupBox2.Text = StringProvider.hyy("", 57594);
		tableLayoutPanel2.ColumnCount = 2;
		tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
		tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
		tableLayoutPanel2.Controls.Add(label9, 0, 4);
		tableLayoutPanel2.Controls.Add(label10, 0, 3);
		tableLayoutPanel2.Controls.Add(label12, 0, 1);
		tableLayoutPanel2.Controls.Add(label11, 0, 2);
		tableLayoutPanel2.Controls.Add(colorPickerFillColor, 1, 0);
		tableLayoutPanel2.Controls.Add(label13, 0, 0);
		tableLayoutPanel2.Controls.Add(textBoxScaleFactor, 1, 1);
		tableLayoutPanel2.Controls.Add(textBoxRoataionDegree, 1, 2);
		tableLayoutPanel2.Controls.Add(textBoxFontSize, 1, 3);
		tableLayoutPanel2.Controls.Add(checkBoxFontBold, 1, 4);
		tableLayoutPanel2.Dock = DockStyle.Fill;
		tableLayoutPanel2.Location = new Point(15, 24);
		tableLayoutPanel2.Margin = new Padding(4);
		tableLayoutPanel2.Name = StringProvider.hyy("", 58245);
		tableLayoutPanel2.RowCount = 7;
		tableLayoutPanel2.RowStyles.Add(new RowStyle());
		tableLayoutPanel2.RowStyles.Add(new RowStyle());
		tableLayoutPanel2.RowStyles.Add(new RowStyle());
		tableLayoutPanel2.RowStyles.Add(new RowStyle());
		tableLayoutPanel2.RowStyles.Add(new RowStyle());
		tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
		tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
		tableLayoutPanel2.Size = new Size(390, 189);
		tableLayoutPanel2.TabIndex = 2;
		label9.AutoSize = true;
		label9.Dock = DockStyle.Fill;
		label9.Location = new Point(4, 133);
		label9.Margin = new Padding(4);
		label9.Name = StringProvider.hyy("", 58877);
		label9.Size = new Size(120, 24);
		label9.TabIndex = 14;
		label9.Text = StringProvider.hyy("", 57480);
		label9.TextAlign = ContentAlignment.MiddleLeft;
		label10.AutoSize = true;
		label10.Dock = DockStyle.Fill;
		label10.Location = new Point(4, 103);
		label10.Margin = new Padding(4);
		label10.Name = StringProvider.hyy("", 62676);
		label10.Size = new Size(120, 22);
		label10.TabIndex = 11;
		label10.Text = StringProvider.hyy("", 61556);
		label10.TextAlign = ContentAlignment.MiddleLeft;
		colorPickerFillColor.AlphaBindingEnable = true;
		colorPickerFillColor.Color = Color.FromArgb(0, 0, 255);
		colorPickerFillColor.Dock = DockStyle.Fill;
		colorPickerFillColor.Location = new Point(128, 4);
		colorPickerFillColor.Margin = new Padding(4);
		colorPickerFillColor.Name = StringProvider.hyy("", 59934);
		colorPickerFillColor.Size = new Size(258, 31);
		colorPickerFillColor.TabIndex = 4;
		label11.AutoSize = true;
		label11.Dock = DockStyle.Fill;
		label11.Location = new Point(4, 73);
		label11.Margin = new Padding(4);
		label11.Name = StringProvider.hyy("", 57448);
		label11.Size = new Size(120, 22);
		label11.TabIndex = 15;
		label11.Text = StringProvider.hyy("", 61310);
		label11.TextAlign = ContentAlignment.MiddleLeft;
		label12.AutoSize = true;
		label12.Dock = DockStyle.Fill;
		label12.Location = new Point(4, 43);
		label12.Margin = new Padding(4);
		label12.Name = StringProvider.hyy("", 60411);
		label12.Size = new Size(120, 22);
		label12.TabIndex = 5;
		label12.Text = StringProvider.hyy("", 62611);
		label12.TextAlign = ContentAlignment.MiddleLeft;
		label13.AutoSize = true;
		label13.Dock = DockStyle.Fill;
		label13.Location = new Point(4, 4);
		label13.Margin = new Padding(4);
		label13.Name = StringProvider.hyy("", 57996);
		label13.Size = new Size(120, 31);
		label13.TabIndex = 3;
		label13.Text = StringProvider.hyy("", 61736);
		label13.TextAlign = ContentAlignment.MiddleLeft;
		textBoxScaleFactor.Dock = DockStyle.Fill;
		textBoxScaleFactor.Location = new Point(128, 43);
		textBoxScaleFactor.Margin = new Padding(4);
		textBoxScaleFactor.Name = StringProvider.hyy("", 60558);
		textBoxScaleFactor.Size = new Size(258, 22);
		textBoxScaleFactor.TabIndex = 7;
		textBoxRoataionDegree.Dock = DockStyle.Fill;
		textBoxRoataionDegree.Location = new Point(128, 73);
		textBoxRoataionDegree.Margin = new Padding(4);
		textBoxRoataionDegree.Name = StringProvider.hyy("", 62455);
		textBoxRoataionDegree.Size = new Size(258, 22);
		textBoxRoataionDegree.TabIndex = 10;
		textBoxFontSize.Dock = DockStyle.Fill;
		textBoxFontSize.Location = new Point(128, 103);
		textBoxFontSize.Margin = new Padding(4);
		textBoxFontSize.Name = StringProvider.hyy("", 60269);
		textBoxFontSize.Size = new Size(258, 22);
		textBoxFontSize.TabIndex = 12;
		checkBoxFontBold.AutoSize = true;
		checkBoxFontBold.Dock = DockStyle.Fill;
		checkBoxFontBold.Location = new Point(128, 133);
		checkBoxFontBold.Margin = new Padding(4);
		checkBoxFontBold.Name = StringProvider.hyy("", 59298);
		checkBoxFontBold.Size = new Size(258, 24);
		checkBoxFontBold.TabIndex = 13;
		checkBoxFontBold.Text = StringProvider.hyy("", 62261);
		checkBoxFontBold.UseVisualStyleBackColor = true;
		AutoScaleDimensions = new SizeF(8F, 16F);
		AutoScaleMode = AutoScaleMode.Font;
		Controls.Add(groupBox2);
		Margin = new Padding(4);
		Name = StringProvider.hyy("", 60010);
		Size = new Size(420, 220);
		groupBox2.ResumeLayout(false);
		tableLayoutPanel2.ResumeLayout(false);
		tableLayoutPanel2.PerformLayout();
		ResumeLayout(false);
	}
}
