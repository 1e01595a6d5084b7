/*
 * A WinForms user control for editing a bubble pin's display settings: size, four colours, font
 * family, size and style, and text position. Assigning DisplaySettings passes the value to
 * CopyFrom on a single internal settings object, then pushes that object's values into the widgets
 * with change notifications switched off. User edits raise DisplaySettingsChanged but leave the
 * internal object untouched. A caller must call SaveDisplaySettingsFromUi, which validates the
 * widgets, throws on bad input and only then writes every widget value back into that object. The
 * constructor builds the widgets, fills both combo boxes and sets defaults before it subscribes
 * any change handler.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.DisplaySettings.GUI {
    public sealed partial class BubblePinDisplaySettingsControl : UserControl {
        #region 事件定義
        /// <summary>
        /// Raised with empty EventArgs after a user edit while notifications are enabled; at that
        /// moment the internal settings still hold the old values, so handlers must call
        /// SaveDisplaySettingsFromUi to obtain the edited ones.
        /// </summary>
        public event EventHandler DisplaySettingsChanged;
        #endregion

        #region 屬性
        public string Title {
            get { return this.groupBox.Text; }
            set { this.groupBox.Text = value; }
        }

        /// <summary>
        /// The getter hands out the internal instance itself, so callers see later saves through
        /// it; the setter never replaces that instance, it copies into it and refreshes the widgets
        /// without raising DisplaySettingsChanged.
        /// </summary>
        public BubblePinDisplaySettings DisplaySettings {
            get { return this.bubble_pin_display_settings; }
            set {
                this.bubble_pin_display_settings.CopyFrom(value);
                this.ApplyDisplaySettings();
            }
        }
        /// <summary>
        /// Created once in the constructor; it is the only target of SaveDisplaySettingsFromUi and
        /// the only source for ApplyDisplaySettings.
        /// </summary>
        private readonly BubblePinDisplaySettings bubble_pin_display_settings;
        #endregion

        /// <summary>
        /// While false, every change handler returns at once, so programmatic widget updates in the
        /// constructor and in ApplyDisplaySettings are not reported as user edits.
        /// </summary>
        private Boolean event_display_settings_changed__enable;

        private IContainer components;
        private GroupBox groupBox;
        private TableLayoutPanel tableLayoutPanel;
        private Label labelTextColor;
        private Label labelFillColor;
        private Label labelBorderColor;
        private Label labelSize;
        private ComboBox comboBoxSize;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPickerBorderColor;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPickerFillColor;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPickerTextColor;
        private Label labelTextPosition;
        private RadioButton radioButtonTextPositionBottom;
        private RadioButton radioButtonTextPositionRight;
        private Label labelCircleFillColor;
        private Calvobex.GoogleMap.GUI.ColorPicker colorPickerCircleFillColor;
        private Label labelTextFontFamily;
        private Label labelTextFontSize;
        private Label labelTextFontStyle;
        private TextBox textBoxFontFamily;
        private TextBox textBoxFontSize;
        private ComboBox comboBoxTextFontStyle;

        public BubblePinDisplaySettingsControl() {
            this.components = null;

            // Must run before anything below, since every widget field is null until it has run.
            this.InitializeComponent();

            this.bubble_pin_display_settings = new BubblePinDisplaySettings();

            this.event_display_settings_changed__enable = false;
            {
                // Items are appended in enum value order, and the index casts elsewhere depend on
                // an item's position equalling its enum value, e.g. the third item is treated as
                // (MarkerSizeOption)2.
                foreach (Object size in Enum.GetValues(typeof(MarkerSizeOption)))
                    this.comboBoxSize.Items.Add(MarkerSizeTable.GetSizeName((MarkerSizeOption)size));

                this.comboBoxSize.SelectedIndex = 0;

                // The boxed FontStyle values themselves are stored, not their names, so
                // ApplyTextFontStyleChanged can cast items back; only the single flags are listed,
                // so a combined style such as Bold | Italic has no matching item.
                foreach (Object font_style in Enum.GetValues(typeof(System.Drawing.FontStyle)))
                    this.comboBoxTextFontStyle.Items.Add(font_style);
                this.ApplyTextFontStyleChanged(this.bubble_pin_display_settings.TextFontStyle);

                this.radioButtonTextPositionBottom.Checked = true;
                this.radioButtonTextPositionRight.Checked = false;
            }
            this.event_display_settings_changed__enable = true;

            // Subscribing only after setup means the initial selections above never reach these
            // handlers.
            this.comboBoxSize.SelectedIndexChanged += this.OnSizeSelectedIndexChanged;
            this.textBoxFontFamily.TextChanged += this.OnTextFontFamilyChanged;
            this.colorPickerBorderColor.ColorChanged += this.OnColorChanged;
            this.colorPickerFillColor.ColorChanged += this.OnColorChanged;
            this.colorPickerTextColor.ColorChanged += this.OnColorChanged;
            this.textBoxFontSize.TextChanged += this.OnTextFontSizeChanged;
            this.comboBoxTextFontStyle.SelectedIndexChanged += this.OnTextFontStyleChanged;
            this.colorPickerCircleFillColor.ColorChanged += this.OnColorChanged;
            this.radioButtonTextPositionBottom.Click += this.OnTextPositionBottomClick;
            this.radioButtonTextPositionRight.Click += this.OnTextPositionRightClick;
        }


        #region 函式
        /// <summary>
        /// Linear search for the item equal to the given style; when none matches, the current
        /// selection is left as it is, which on first use stays -1 and makes
        /// SaveDisplaySettingsFromUi throw.
        /// </summary>
        private void ApplyTextFontStyleChanged(FontStyle font_style) {
            for (Int32 i = 0; i < this.comboBoxTextFontStyle.Items.Count; ++i) {
                if ((FontStyle)this.comboBoxTextFontStyle.Items[i] != font_style)
                    continue;

                this.comboBoxTextFontStyle.SelectedIndex = i;
                break;
            }
        }

        /// <summary>
        /// Switches notifications off, copies every stored value into its widget, then switches
        /// them back on, so loading settings never looks like a user edit.
        /// </summary>
        private void ApplyDisplaySettings() {
            this.event_display_settings_changed__enable = false;

            this.textBoxFontFamily.Text = this.bubble_pin_display_settings.TextFontFamily;
            this.textBoxFontSize.Text = this.bubble_pin_display_settings.TextFontSize.ToString();
            this.ApplyTextFontStyleChanged(this.bubble_pin_display_settings.TextFontStyle);
            this.radioButtonTextPositionBottom.Checked = this.bubble_pin_display_settings.TextPosition == MarkerTextPositionOption.Bottom;
            this.radioButtonTextPositionRight.Checked = this.bubble_pin_display_settings.TextPosition == MarkerTextPositionOption.Right;

            this.colorPickerBorderColor.Color = CalvobexColor.ConvertToDrawingColor(this.bubble_pin_display_settings.BorderColor);
            this.colorPickerFillColor.Color = CalvobexColor.ConvertToDrawingColor(this.bubble_pin_display_settings.FillColor);
            this.colorPickerTextColor.Color = CalvobexColor.ConvertToDrawingColor(this.bubble_pin_display_settings.TextColor);
            this.colorPickerCircleFillColor.Color = CalvobexColor.ConvertToDrawingColor(this.bubble_pin_display_settings.CircleFillColor);
            // Relies on the size enum value doubling as the combo box index, the mirror of the
            // cast in SaveDisplaySettingsFromUi.
            this.comboBoxSize.SelectedIndex = (Int32)this.bubble_pin_display_settings.Size;

            this.event_display_settings_changed__enable = true;
        }

        private void OnSizeSelectedIndexChanged(object sender, EventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            // Compared against the stored size, which changes only on save; picking another size
            // raises the event, and picking the saved size again does not.
            if (this.comboBoxSize.SelectedIndex != (Int32)this.bubble_pin_display_settings.Size) {
                EventHandler event_handler = this.DisplaySettingsChanged;
                if (event_handler == null) {
                    return;
                }

                event_handler(this, new EventArgs());
            }
        }

        /// <summary>
        /// Fires on every text change, so typing a name raises one event per keystroke, whatever
        /// the stored value is.
        /// </summary>
        private void OnTextFontFamilyChanged(object sender, EventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            EventHandler event_handler = this.DisplaySettingsChanged;
            if (event_handler == null) {
                return;
            }

            event_handler(this, new EventArgs());
        }

        private void OnTextFontSizeChanged(object sender, EventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            EventHandler event_handler = this.DisplaySettingsChanged;
            if (event_handler == null) {
                return;
            }

            event_handler(this, new EventArgs());
        }

        private void OnTextFontStyleChanged(object sender, EventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            EventHandler event_handler = this.DisplaySettingsChanged;
            if (event_handler == null) {
                return;
            }

            event_handler(this, new EventArgs());
        }

        /// <summary>
        /// Shared by all four colour pickers; the colour in the event args is ignored, and the
        /// event fires whether or not the colour differs from the stored one.
        /// </summary>
        private void OnColorChanged(object sender, ColorChangedEventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            EventHandler event_handler = this.DisplaySettingsChanged;
            if (event_handler == null) {
                return;
            }

            event_handler(this, new EventArgs());
        }

        /// <summary>
        /// Sets both radio buttons by hand so the pair stays mutually exclusive, then raises the
        /// event only if the stored position is not already Bottom.
        /// </summary>
        private void OnTextPositionBottomClick(object sender, EventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            this.radioButtonTextPositionBottom.Checked = true;
            this.radioButtonTextPositionRight.Checked = false;

            if (this.bubble_pin_display_settings.TextPosition != MarkerTextPositionOption.Bottom) {
                EventHandler event_handler = this.DisplaySettingsChanged;
                if (event_handler == null) {
                    return;
                }

                event_handler(this, new EventArgs());
            }
        }

        /// <summary>
        /// Mirror of the Bottom handler; it reports a change only when the stored position is not
        /// already Right.
        /// </summary>
        private void OnTextPositionRightClick(object sender, EventArgs e) {
            if (this.event_display_settings_changed__enable == false) {
                return;
            }

            this.radioButtonTextPositionBottom.Checked = false;
            this.radioButtonTextPositionRight.Checked = true;

            if (this.bubble_pin_display_settings.TextPosition != MarkerTextPositionOption.Right) {
                EventHandler event_handler = this.DisplaySettingsChanged;
                if (event_handler == null) {
                    return;
                }

                event_handler(this, new EventArgs());
            }
        }

        /// <summary>
        /// Checks run in field order and throw a plain Exception on the first failure. The settings
        /// object is written only after every check passes, so a failed save leaves it untouched.
        /// For example, "5" parses but is below 6, and "abc" fails to parse; both give the same
        /// range message.
        /// </summary>
        public void SaveDisplaySettingsFromUi() {
            if (this.comboBoxSize.SelectedIndex < 0) {
                throw new Exception("請選擇有效的 Size");
            }

            if (string.IsNullOrEmpty(this.textBoxFontFamily.Text)) {
                throw new Exception("請輸入有效的字型名稱");
            }

            string text_font_size = this.textBoxFontSize.Text;
            if (string.IsNullOrEmpty(text_font_size)) {
                throw new Exception("請輸入有效的字型大小");
            }

            // Inclusive bounds: 6 and 48 pass, 49 is rejected.
            Int32 min_font_size = 6;
            Int32 max_font_size = 48;
            {
                Int32 font_size;
                Boolean is_text_font_size_valid = Int32.TryParse(text_font_size, out font_size);
                if (is_text_font_size_valid == false) {
                    throw new Exception($"字型大小必須為 {min_font_size}~{max_font_size}");
                }

                if (font_size < min_font_size || font_size > max_font_size) {
                    throw new Exception($"字型大小必須為 {min_font_size}~{max_font_size}");
                }
            }

            if (this.comboBoxTextFontStyle.SelectedIndex < 0) {
                throw new Exception("請選擇有效的字型 Style");
            }

            // Safe to re-parse the font size here because the block above has already proven it
            // parses. Text position becomes Right whenever Bottom is unchecked. Saving raises no
            // event.
            this.bubble_pin_display_settings.Size = (MarkerSizeOption)this.comboBoxSize.SelectedIndex;
            this.bubble_pin_display_settings.CircleFillColor = CalvobexColor.ConvertFrom(this.colorPickerCircleFillColor.Color);
            this.bubble_pin_display_settings.TextFontSize = Int32.Parse(this.textBoxFontSize.Text);
            this.bubble_pin_display_settings.TextFontStyle = this.GetSelectedTextFontStyle();
            this.bubble_pin_display_settings.TextColor = CalvobexColor.ConvertFrom(this.colorPickerTextColor.Color);
            this.bubble_pin_display_settings.BorderColor = CalvobexColor.ConvertFrom(this.colorPickerBorderColor.Color);
            this.bubble_pin_display_settings.FillColor = CalvobexColor.ConvertFrom(this.colorPickerFillColor.Color);
            this.bubble_pin_display_settings.TextFontFamily = this.textBoxFontFamily.Text;
            this.bubble_pin_display_settings.TextPosition = this.radioButtonTextPositionBottom.Checked ? MarkerTextPositionOption.Bottom : MarkerTextPositionOption.Right;
        }
        #endregion

        #region 事件處理
        /// <summary>
        /// Child controls added to Controls are disposed by base.Dispose; the components container
        /// is disposed only when it exists.
        /// </summary>
        protected override void Dispose(Boolean disposing) {
            if (disposing && this.components != null) {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Lays out a 3-column, 10-row table with labels in column 0 and editors spanning columns 1
        /// and 2. The only exception is row 8, where the two radio buttons take one column each.
        /// The last row takes the spare height, and layout is suspended until every control has
        /// been added.
        /// </summary>
        private void InitializeComponent() {
            this.groupBox = new GroupBox();
            this.tableLayoutPanel = new TableLayoutPanel();
            this.labelTextColor = new Label();
            this.labelFillColor = new Label();
            this.labelBorderColor = new Label();
            this.labelSize = new Label();
            this.comboBoxSize = new ComboBox();
            this.colorPickerBorderColor = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.colorPickerFillColor = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.colorPickerTextColor = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.labelTextPosition = new Label();
            this.radioButtonTextPositionBottom = new RadioButton();
            this.radioButtonTextPositionRight = new RadioButton();
            this.labelCircleFillColor = new Label();
            this.colorPickerCircleFillColor = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.labelTextFontFamily = new Label();
            this.labelTextFontSize = new Label();
            this.labelTextFontStyle = new Label();
            this.textBoxFontFamily = new TextBox();
            this.textBoxFontSize = new TextBox();
            this.comboBoxTextFontStyle = new ComboBox();
            this.groupBox.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.tableLayoutPanel);
            this.groupBox.Dock = DockStyle.Fill;
            this.groupBox.Location = new Point(0, 0);
            this.groupBox.Margin = new Padding(4);
            this.groupBox.Name = "groupBox";
            this.groupBox.Padding = new Padding(7, 6, 7, 6);
            this.groupBox.Size = new Size(475, 480);
            this.groupBox.TabIndex = 1;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "Bubble Pin";
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 3;
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.labelTextColor, 0, 7);
            this.tableLayoutPanel.Controls.Add(this.labelFillColor, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.labelBorderColor, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.labelSize, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.comboBoxSize, 1, 0);
            this.tableLayoutPanel.Controls.Add(this.colorPickerBorderColor, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.colorPickerFillColor, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.colorPickerTextColor, 1, 7);
            this.tableLayoutPanel.Controls.Add(this.labelTextPosition, 0, 8);
            this.tableLayoutPanel.Controls.Add(this.radioButtonTextPositionBottom, 1, 8);
            this.tableLayoutPanel.Controls.Add(this.radioButtonTextPositionRight, 2, 8);
            this.tableLayoutPanel.Controls.Add(this.labelCircleFillColor, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.colorPickerCircleFillColor, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.labelTextFontFamily, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.labelTextFontSize, 0, 5);
            this.tableLayoutPanel.Controls.Add(this.labelTextFontStyle, 0, 6);
            this.tableLayoutPanel.Controls.Add(this.textBoxFontFamily, 1, 4);
            this.tableLayoutPanel.Controls.Add(this.textBoxFontSize, 1, 5);
            this.tableLayoutPanel.Controls.Add(this.comboBoxTextFontStyle, 1, 6);
            this.tableLayoutPanel.Dock = DockStyle.Fill;
            this.tableLayoutPanel.Location = new Point(7, 21);
            this.tableLayoutPanel.Margin = new Padding(4);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 10;
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel.Size = new Size(442, 439);
            this.tableLayoutPanel.TabIndex = 2;
            // 
            // labelTextColor
            // 
            this.labelTextColor.AutoSize = true;
            this.labelTextColor.Dock = DockStyle.Fill;
            this.labelTextColor.Location = new Point(4, 361);
            this.labelTextColor.Margin = new Padding(4);
            this.labelTextColor.Name = "labelTextColor";
            this.labelTextColor.Size = new Size(434, 51);
            this.labelTextColor.TabIndex = 17;
            this.labelTextColor.Text = "TextColor";
            this.labelTextColor.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelFillColor
            // 
            this.labelFillColor.AutoSize = true;
            this.labelFillColor.Dock = DockStyle.Fill;
            this.labelFillColor.Location = new Point(4, 111);
            this.labelFillColor.Margin = new Padding(4);
            this.labelFillColor.Name = "labelFillColor";
            this.labelFillColor.Size = new Size(434, 51);
            this.labelFillColor.TabIndex = 7;
            this.labelFillColor.Text = "BubbleFillColor";
            this.labelFillColor.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelBorderColor
            // 
            this.labelBorderColor.AutoSize = true;
            this.labelBorderColor.Dock = DockStyle.Fill;
            this.labelBorderColor.Location = new Point(4, 52);
            this.labelBorderColor.Margin = new Padding(4);
            this.labelBorderColor.Name = "labelBorderColor";
            this.labelBorderColor.Size = new Size(434, 51);
            this.labelBorderColor.TabIndex = 5;
            this.labelBorderColor.Text = "BubbleBorderColor";
            this.labelBorderColor.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelSize
            // 
            this.labelSize.AutoSize = true;
            this.labelSize.Dock = DockStyle.Fill;
            this.labelSize.Location = new Point(4, 4);
            this.labelSize.Margin = new Padding(4);
            this.labelSize.Name = "labelSize";
            this.labelSize.Size = new Size(434, 40);
            this.labelSize.TabIndex = 3;
            this.labelSize.Text = "Size";
            this.labelSize.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // comboBoxSize
            // 
            this.tableLayoutPanel.SetColumnSpan(this.comboBoxSize, 2);
            this.comboBoxSize.Dock = DockStyle.Fill;
            this.comboBoxSize.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxSize.FormattingEnabled = true;
            this.comboBoxSize.Location = new Point(450, 4);
            this.comboBoxSize.Margin = new Padding(4);
            this.comboBoxSize.Name = "comboBoxSize";
            this.comboBoxSize.Size = new Size(339, 40);
            this.comboBoxSize.TabIndex = 4;
            // 
            // colorPickerBorderColor
            // 
            this.colorPickerBorderColor.AlphaBindingEnable = true;
            this.colorPickerBorderColor.Color = Color.FromArgb(0, 0, 192);
            this.tableLayoutPanel.SetColumnSpan(this.colorPickerBorderColor, 2);
            this.colorPickerBorderColor.Dock = DockStyle.Fill;
            this.colorPickerBorderColor.Location = new Point(450, 52);
            this.colorPickerBorderColor.Margin = new Padding(4, 4, 4, 4);
            this.colorPickerBorderColor.Name = "colorPickerBorderColor";
            this.colorPickerBorderColor.Size = new Size(339, 51);
            this.colorPickerBorderColor.TabIndex = 6;
            // 
            // colorPickerFillColor
            // 
            this.colorPickerFillColor.AlphaBindingEnable = true;
            this.colorPickerFillColor.Color = Color.FromArgb(0, 0, 192);
            this.tableLayoutPanel.SetColumnSpan(this.colorPickerFillColor, 2);
            this.colorPickerFillColor.Dock = DockStyle.Fill;
            this.colorPickerFillColor.Location = new Point(450, 111);
            this.colorPickerFillColor.Margin = new Padding(4, 4, 4, 4);
            this.colorPickerFillColor.Name = "colorPickerFillColor";
            this.colorPickerFillColor.Size = new Size(339, 51);
            this.colorPickerFillColor.TabIndex = 8;
            // 
            // colorPickerTextColor
            // 
            this.colorPickerTextColor.AlphaBindingEnable = true;
            this.colorPickerTextColor.Color = Color.FromArgb(0, 0, 192);
            this.tableLayoutPanel.SetColumnSpan(this.colorPickerTextColor, 2);
            this.colorPickerTextColor.Dock = DockStyle.Fill;
            this.colorPickerTextColor.Location = new Point(450, 361);
            this.colorPickerTextColor.Margin = new Padding(4, 4, 4, 4);
            this.colorPickerTextColor.Name = "colorPickerTextColor";
            this.colorPickerTextColor.Size = new Size(339, 51);
            this.colorPickerTextColor.TabIndex = 9;
            // 
            // labelTextPosition
            // 
            this.labelTextPosition.AutoSize = true;
            this.labelTextPosition.Dock = DockStyle.Fill;
            this.labelTextPosition.Location = new Point(4, 420);
            this.labelTextPosition.Margin = new Padding(4);
            this.labelTextPosition.Name = "labelTextPosition";
            this.labelTextPosition.Size = new Size(434, 38);
            this.labelTextPosition.TabIndex = 19;
            this.labelTextPosition.Text = "TextPosition";
            this.labelTextPosition.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // radioButtonTextPositionBottom
            // 
            this.radioButtonTextPositionBottom.AutoSize = true;
            this.radioButtonTextPositionBottom.Dock = DockStyle.Fill;
            this.radioButtonTextPositionBottom.Location = new Point(450, 420);
            this.radioButtonTextPositionBottom.Margin = new Padding(4);
            this.radioButtonTextPositionBottom.Name = "radioButtonTextPositionBottom";
            this.radioButtonTextPositionBottom.Size = new Size(80, 38);
            this.radioButtonTextPositionBottom.TabIndex = 20;
            this.radioButtonTextPositionBottom.TabStop = true;
            this.radioButtonTextPositionBottom.Text = "Bottom";
            this.radioButtonTextPositionBottom.UseVisualStyleBackColor = true;
            // 
            // radioButtonTextPositionRight
            // 
            this.radioButtonTextPositionRight.AutoSize = true;
            this.radioButtonTextPositionRight.Dock = DockStyle.Fill;
            this.radioButtonTextPositionRight.Location = new Point(538, 420);
            this.radioButtonTextPositionRight.Margin = new Padding(4);
            this.radioButtonTextPositionRight.Name = "radioButtonTextPositionRight";
            this.radioButtonTextPositionRight.Size = new Size(75, 38);
            this.radioButtonTextPositionRight.TabIndex = 21;
            this.radioButtonTextPositionRight.TabStop = true;
            this.radioButtonTextPositionRight.Text = "Right";
            this.radioButtonTextPositionRight.UseVisualStyleBackColor = true;
            // 
            // labelCircleFillColor
            // 
            this.labelCircleFillColor.AutoSize = true;
            this.labelCircleFillColor.Dock = DockStyle.Fill;
            this.labelCircleFillColor.Location = new Point(4, 170);
            this.labelCircleFillColor.Margin = new Padding(4);
            this.labelCircleFillColor.Name = "labelCircleFillColor";
            this.labelCircleFillColor.Size = new Size(434, 51);
            this.labelCircleFillColor.TabIndex = 12;
            this.labelCircleFillColor.Text = "CircleFillColor";
            this.labelCircleFillColor.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // colorPickerCircleFillColor
            // 
            this.colorPickerCircleFillColor.AlphaBindingEnable = true;
            this.colorPickerCircleFillColor.Color = Color.Blue;
            this.tableLayoutPanel.SetColumnSpan(this.colorPickerCircleFillColor, 2);
            this.colorPickerCircleFillColor.Dock = DockStyle.Fill;
            this.colorPickerCircleFillColor.Location = new Point(450, 170);
            this.colorPickerCircleFillColor.Margin = new Padding(4, 4, 4, 4);
            this.colorPickerCircleFillColor.Name = "colorPickerCircleFillColor";
            this.colorPickerCircleFillColor.Size = new Size(339, 51);
            this.colorPickerCircleFillColor.TabIndex = 10;
            // 
            // labelTextFontFamily
            // 
            this.labelTextFontFamily.AutoSize = true;
            this.labelTextFontFamily.Dock = DockStyle.Fill;
            this.labelTextFontFamily.Location = new Point(4, 229);
            this.labelTextFontFamily.Margin = new Padding(4);
            this.labelTextFontFamily.Name = "labelTextFontFamily";
            this.labelTextFontFamily.Size = new Size(434, 34);
            this.labelTextFontFamily.TabIndex = 11;
            this.labelTextFontFamily.Text = "TextFontFamily";
            this.labelTextFontFamily.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelTextFontSize
            // 
            this.labelTextFontSize.AutoSize = true;
            this.labelTextFontSize.Dock = DockStyle.Fill;
            this.labelTextFontSize.Location = new Point(4, 271);
            this.labelTextFontSize.Margin = new Padding(4);
            this.labelTextFontSize.Name = "labelTextFontSize";
            this.labelTextFontSize.Size = new Size(434, 34);
            this.labelTextFontSize.TabIndex = 13;
            this.labelTextFontSize.Text = "TextFontSize";
            this.labelTextFontSize.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelTextFontStyle
            // 
            this.labelTextFontStyle.AutoSize = true;
            this.labelTextFontStyle.Dock = DockStyle.Fill;
            this.labelTextFontStyle.Location = new Point(4, 313);
            this.labelTextFontStyle.Margin = new Padding(4);
            this.labelTextFontStyle.Name = "labelTextFontStyle";
            this.labelTextFontStyle.Size = new Size(434, 40);
            this.labelTextFontStyle.TabIndex = 15;
            this.labelTextFontStyle.Text = "TextFontStyle";
            this.labelTextFontStyle.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // textBoxFontFamily
            // 
            this.tableLayoutPanel.SetColumnSpan(this.textBoxFontFamily, 2);
            this.textBoxFontFamily.Dock = DockStyle.Fill;
            this.textBoxFontFamily.Location = new Point(450, 229);
            this.textBoxFontFamily.Margin = new Padding(4);
            this.textBoxFontFamily.Name = "textBoxFontFamily";
            this.textBoxFontFamily.Size = new Size(339, 34);
            this.textBoxFontFamily.TabIndex = 14;
            // 
            // textBoxFontSize
            // 
            this.tableLayoutPanel.SetColumnSpan(this.textBoxFontSize, 2);
            this.textBoxFontSize.Dock = DockStyle.Fill;
            this.textBoxFontSize.Location = new Point(450, 271);
            this.textBoxFontSize.Margin = new Padding(4);
            this.textBoxFontSize.Name = "textBoxFontSize";
            this.textBoxFontSize.Size = new Size(339, 34);
            this.textBoxFontSize.TabIndex = 18;
            // 
            // comboBoxTextFontStyle
            // 
            this.tableLayoutPanel.SetColumnSpan(this.comboBoxTextFontStyle, 2);
            this.comboBoxTextFontStyle.Dock = DockStyle.Fill;
            this.comboBoxTextFontStyle.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxTextFontStyle.FormattingEnabled = true;
            this.comboBoxTextFontStyle.Location = new Point(450, 313);
            this.comboBoxTextFontStyle.Margin = new Padding(4);
            this.comboBoxTextFontStyle.Name = "comboBoxTextFontStyle";
            this.comboBoxTextFontStyle.Size = new Size(339, 40);
            this.comboBoxTextFontStyle.TabIndex = 16;
            // 
            // BubblePinDisplaySettingsControl
            // 
            this.AutoScaleDimensions = new SizeF(8F, 16F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBox);
            this.Name = "BubblePinDisplaySettingsControl";
            this.Size = new Size(475, 480);
            this.groupBox.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
