/*
 * A WinForms control that edits a CharPinDisplaySettings object through a pin style drop-down,
 * filled from the PinStyleOption enum, and three color pickers. Edits in the UI raise
 * DisplaySettingsChanged, but the settings object is written only when SaveDisplaySettingsFromUi
 * is called. The constructor keeps suppressEvents true while it builds and wires the controls, so
 * setup raises no change events.
 */
namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
  using System;
  using System.Drawing;
  using System.Windows.Forms;
  using Calvobex.GoogleMap.GUI;
  using Calvobex.GoogleMap.GUI.Events;
  using Calvobex.GoogleMap.Features.Markers;
  using Calvobex.GoogleMap.DisplaySettings.Markers;

  /// <summary>
  /// This control shows and adjusts character pin display settings.
  /// </summary>
  public sealed class CharPinDisplaySettingsControl : UserControl
  {
    private readonly CharPinDisplaySettings displaySettings;
    /// <summary>
    /// True during construction; both handlers return early while it is set.
    /// </summary>
    private bool suppressEvents;
    /// <summary>
    /// Last style index reported to listeners; it starts at 0 to match the initial selection.
    /// </summary>
    private int selectedStyleIndex;
    private System.ComponentModel.IContainer components;
    private GroupBox groupBox;
    private TableLayoutPanel tableLayoutPanel;
    private Label additionalColorLabel;
    private Label coreColorLabel;
    private Label fillColorLabel;
    private Label starTypeLabel;
    private ComboBox pinStyleComboBox;
    private ColorPicker charColorPicker;
    private ColorPicker fillColorPicker;
    private ColorPicker starFillColorPicker;

    #region Event Handlers
    /// <summary>
    /// Occurs when a display property has changed.
    /// </summary>
    public event EventHandler DisplaySettingsChanged;

    private void OnDisplaySettingChanged(object sender, EventArgs e)
    {
      if (suppressEvents)
      {
        return;
      }

      // Reselecting the style already reported, e.g. index 2 after index 2, raises nothing; only a
      // new index is reported and remembered.
      if (selectedStyleIndex == this.pinStyleComboBox.SelectedIndex)
      {
        return;
      }

      this.selectedStyleIndex = pinStyleComboBox.SelectedIndex;

      var handler = this.DisplaySettingsChanged;
      handler?.Invoke(this, new EventArgs());
    }

    /// <summary>
    /// Color picker overload; it raises on every ColorChanged without comparing against an earlier
    /// color.
    /// </summary>
    private void OnDisplaySettingChanged(object sender, ColorChangedEventArgs e)
    {
      if (suppressEvents)
      {
        return;
      }

      var handler = this.DisplaySettingsChanged;
      handler?.Invoke(this, new EventArgs());
    }
    #endregion

    #region Public Properties
    /// <summary>
    /// The title for this control
    /// </summary>
    public string Title
    {
      get { return this.groupBox.Text; }
    }

    /// <summary>
    /// The display settings this control modifies.
    /// </summary>
    public CharPinDisplaySettings DisplaySettings
    {
      get { return displaySettings; }
    }
    #endregion

    #region Constructors
    /// <summary>
    /// Initializes a new instance of the <see cref="CharPinDisplaySettingsControl"/> class.
    /// </summary>
    public CharPinDisplaySettingsControl()
      : base()
    {
      this.components = null;
      // Set before InitializeComponent and cleared at the end of the constructor, so nothing
      // during setup fires DisplaySettingsChanged.
      this.suppressEvents = true;
      this.InitializeComponent();

      this.displaySettings = new CharPinDisplaySettings();
      // Overrides the true value that InitializeComponent gives all three pickers.
      this.starFillColorPicker.AlphaBindingEnable = false;
      this.fillColorPicker.AlphaBindingEnable = false;
      this.charColorPicker.AlphaBindingEnable = false;

      foreach (object value in Enum.GetValues(typeof(PinStyleOption)))
      {
        var style = (PinStyleOption)value;
        // Items are added in Enum.GetValues order, and SaveDisplaySettingsFromUi casts the
        // selected index straight back to PinStyleOption, so list position and enum value must
        // line up.
        this.pinStyleComboBox.Items.Add(PinLookupTable.dij(style));
      }

      this.selectedStyleIndex = 0;
      // Selected before the handlers are attached below, so this initial selection raises no
      // event.
      this.pinStyleComboBox.SelectedIndex = 0;

      this.pinStyleComboBox.SelectedIndexChanged += new EventHandler(this.OnDisplaySettingChanged);
      this.charColorPicker.ColorChanged += new EventHandler<ColorChangedEventArgs>(this.OnDisplaySettingChanged);
      this.fillColorPicker.ColorChanged += new EventHandler<ColorChangedEventArgs>(this.OnDisplaySettingChanged);
      this.starFillColorPicker.ColorChanged += new EventHandler<ColorChangedEventArgs>(this.OnDisplaySettingChanged);

      this.suppressEvents = false;
    }
    #endregion

    #region Processing Methods
    /// <summary>
    /// Saves data from the user interface to the underlying display
    /// settings.
    /// </summary>
    public void SaveDisplaySettingsFromUi()
    {
      // SelectedIndex is -1 when no item is selected; DropDownList style allows no typed text, so
      // any other value is a list position.
      if ((pinStyleComboBox.SelectedIndex) < 0)
      {
        throw new Exception("No pin style was selected. Click the drop down menu and select a style.");
      }

      // The index is cast directly, so item n becomes the enum value whose number is n.
      this.displaySettings.PinStyle = ((PinStyleOption)pinStyleComboBox.SelectedIndex);
      this.displaySettings.FillColor = CalvobexColor.ConvertFrom(this.fillColorPicker.Color);
      displaySettings.CharColor = CalvobexColor.ConvertFrom(charColorPicker.Color);
      this.displaySettings.StarFillColor = CalvobexColor.ConvertFrom(this.starFillColorPicker.Color);
    }
    #endregion

    #region Helper Methods
    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">
    /// true if managed resources should be disposed; otherwise, false.
    /// </param>
    protected override void Dispose(bool disposing)
    {
      // The container is disposed only on an explicit Dispose call, not from a finalizer.
      if (disposing && this.components != null)
      {
        this.components.Dispose();
      }

      base.Dispose(disposing);
    }

    /// <summary>
    /// Builds a group box holding a two-column table with labels in column 0 and the style combo
    /// and pickers in column 1 across rows 0 to 3; a fifth row takes the leftover height.
    /// </summary>
    private void InitializeComponent()
    {
      this.groupBox = new GroupBox();
      this.tableLayoutPanel = new TableLayoutPanel();
      this.additionalColorLabel = new Label();
      this.coreColorLabel = new Label();
      this.fillColorLabel = new Label();
      this.starTypeLabel = new Label();
      this.pinStyleComboBox = new ComboBox();
      this.charColorPicker = new ColorPicker();
      this.fillColorPicker = new ColorPicker();
      this.starFillColorPicker = new ColorPicker();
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
      this.groupBox.Padding = new System.Windows.Forms.Padding(15, 12, 15, 12);
      this.groupBox.Size = new System.Drawing.Size(475, 483);
      this.groupBox.TabIndex = 1;
      this.groupBox.TabStop = false;
      this.groupBox.Text = "txxt";
      // 
      // tableLayoutPanel
      // 
      this.tableLayoutPanel.ColumnCount = 2;
      this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel.Controls.Add(this.additionalColorLabel, 0, 3);
      this.tableLayoutPanel.Controls.Add(this.pinStyleComboBox, 1, 0);
      this.tableLayoutPanel.Controls.Add(this.starTypeLabel, 0, 0);
      this.tableLayoutPanel.Controls.Add(this.coreColorLabel, 0, 1);
      this.tableLayoutPanel.Controls.Add(this.fillColorLabel, 0, 2);
      this.tableLayoutPanel.Controls.Add(this.charColorPicker, 1, 1);
      this.tableLayoutPanel.Controls.Add(this.fillColorPicker, 1, 2);
      this.tableLayoutPanel.Controls.Add(this.starFillColorPicker, 1, 3);
      this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel.Location = new System.Drawing.Point(15, 38);
      this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
      this.tableLayoutPanel.Name = "tableLayoutPanel";
      this.tableLayoutPanel.RowCount = 5;
      this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel.Size = new System.Drawing.Size(192, 484);
      this.tableLayoutPanel.TabIndex = 2;
      // 
      // additionalColorLabel
      // 
      this.additionalColorLabel.AutoSize = true;
      this.additionalColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
      this.additionalColorLabel.Location = new System.Drawing.Point(4, 478);
      this.additionalColorLabel.Margin = new System.Windows.Forms.Padding(4);
      this.additionalColorLabel.Name = "additionalColorLabel";
      this.additionalColorLabel.Size = new System.Drawing.Size(133, 51);
      this.additionalColorLabel.TabIndex = 29;
      this.additionalColorLabel.Text = "Additional Color\r\n(Hover, Select)";
      this.additionalColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // coreColorLabel
      // 
      this.coreColorLabel.AutoSize = true;
      this.coreColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
      this.coreColorLabel.Location = new System.Drawing.Point(4, 124);
      this.coreColorLabel.Margin = new System.Windows.Forms.Padding(4);
      this.coreColorLabel.Name = "coreColorLabel";
      this.coreColorLabel.Size = new System.Drawing.Size(133, 51);
      this.coreColorLabel.TabIndex = 15;
      this.coreColorLabel.Text = "Core Color";
      this.coreColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // fillColorLabel
      // 
      this.fillColorLabel.AutoSize = true;
      this.fillColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
      this.fillColorLabel.Location = new System.Drawing.Point(4, 50);
      this.fillColorLabel.Margin = new System.Windows.Forms.Padding(4);
      this.fillColorLabel.Name = "fillColorLabel";
      this.fillColorLabel.Size = new System.Drawing.Size(133, 51);
      this.fillColorLabel.TabIndex = 5;
      this.fillColorLabel.Text = "Fill Color";
      this.fillColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // starTypeLabel
      // 
      this.starTypeLabel.AutoSize = true;
      this.starTypeLabel.Dock = System.Windows.Forms.DockStyle.Fill;
      this.starTypeLabel.Location = new System.Drawing.Point(4, 4);
      this.starTypeLabel.Margin = new System.Windows.Forms.Padding(4);
      this.starTypeLabel.Name = "starTypeLabel";
      this.starTypeLabel.Size = new System.Drawing.Size(133, 40);
      this.starTypeLabel.TabIndex = 3;
      this.starTypeLabel.Text = "Star Type";
      this.starTypeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
      // 
      // pinStyleComboBox
      // 
      this.pinStyleComboBox.Dock = System.Windows.Forms.DockStyle.Fill;
      this.pinStyleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.pinStyleComboBox.FormattingEnabled = true;
      this.pinStyleComboBox.Location = new System.Drawing.Point(463, 4);
      this.pinStyleComboBox.Margin = new System.Windows.Forms.Padding(4);
      this.pinStyleComboBox.Name = "pinStyleComboBox";
      this.pinStyleComboBox.Size = new System.Drawing.Size(485, 40);
      this.pinStyleComboBox.TabIndex = 4;
      // 
      // charColorPicker
      // 
      this.charColorPicker.AlphaBindingEnable = true;
      this.charColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
      this.charColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
      this.charColorPicker.Location = new System.Drawing.Point(463, 50);
      this.charColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
      this.charColorPicker.Name = "charColorPicker";
      this.charColorPicker.Size = new System.Drawing.Size(485, 51);
      this.charColorPicker.TabIndex = 12;
      // 
      // fillColorPicker
      // 
      this.fillColorPicker.AlphaBindingEnable = true;
      this.fillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
      this.fillColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
      this.fillColorPicker.Location = new System.Drawing.Point(463, 124);
      this.fillColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
      this.fillColorPicker.Name = "fillColorPicker";
      this.fillColorPicker.Size = new System.Drawing.Size(485, 51);
      this.fillColorPicker.TabIndex = 28;
      // 
      // starFillColorPicker
      // 
      this.starFillColorPicker.AlphaBindingEnable = true;
      this.starFillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 95);
      this.starFillColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
      this.starFillColorPicker.Location = new System.Drawing.Point(463, 478);
      this.starFillColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
      this.starFillColorPicker.Name = "starFillColorPicker";
      this.starFillColorPicker.Size = new System.Drawing.Size(485, 51);
      this.starFillColorPicker.TabIndex = 30;
      // 
      // CharPinDisplaySettingsControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.groupBox);
      this.Margin = new System.Windows.Forms.Padding(4);
      this.Name = "CharPinDisplaySettingsControl";
      this.Size = new System.Drawing.Size(475, 483);
      this.groupBox.ResumeLayout(false);
      this.tableLayoutPanel.ResumeLayout(false);
      this.tableLayoutPanel.PerformLayout();
      this.ResumeLayout(false);
    }
    #endregion
  }
}
