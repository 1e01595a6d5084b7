/*
 * A WinForms user control for editing one IconDisplaySettings object: the icon image path and the
 * text's font family, size, style and color. Setting DisplaySettings copies the given values into
 * the control's own settings object and then fills the child editors from it.
 * SaveDisplaySettingsFromUi checks the editors and writes them back into that same object,
 * throwing an Exception with a message at the first invalid field. Edits in any editor raise
 * DisplaySettingsChanged, except while the control is filling the editors itself, which the
 * suspendRaisingEvents flag blocks.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public class IconDisplaySettingsControl : UserControl
    {
        #region Events
        [field:System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public event EventHandler DisplaySettingsChanged;
        #endregion

        /// <summary>
        /// The only settings object the control owns. It is readonly, so the getter always returns
        /// the same instance, and the setter copies values into it instead of replacing it.
        /// </summary>
        private readonly IconDisplaySettings iconDisplaySettings;

        /// <summary>
        /// True while code writes values into the editors, so that their change events do not raise
        /// DisplaySettingsChanged.
        /// </summary>
        private bool suspendRaisingEvents;

        private IContainer components = null;
        private GroupBox groupBoxGeneral;
        private TableLayoutPanel tableLayoutPanelGeneral;
        private Label labelTextColor;
        private Label labelIconImagePath;
        private ColorPicker colorPickerTextColor;
        private ImagePicker imagePickerIconImagePath;
        private Label labelTextFontFamily;
        private TextBox textBoxTextFontFamily;
        private TextBox textBoxTextFontSize;
        private ComboBox comboBoxTextFontStyle;
        private Label labelTextFontSize;
        private Label labelTextFontStyle;

        public IconDisplaySettingsControl()
        {
            this.InitializeComponent();

            this.iconDisplaySettings = new IconDisplaySettings();

            // Items are boxed FontStyle values in enum order, and both style helpers below cast
            // items back to FontStyle. Only the single named values are listed, so a combined
            // style such as Bold|Italic (value 3) has no matching item.
            foreach (FontStyle currentEnumValue in Enum.GetValues(typeof(FontStyle)))
            {
                this.comboBoxTextFontStyle.Items.Add(currentEnumValue);
            }

            // Only the style is applied here. The color editor keeps its designer default of blue
            // and the text boxes stay empty until DisplaySettings is set.
            this.SetIconDisplaySettingsToUi(this.iconDisplaySettings.TextFontStyle);

            this.suspendRaisingEvents = true;

            // The three handlers differ only in their argument types, and each forwards a plain
            // EventArgs.
            this.imagePickerIconImagePath.ImagePathChanged += this.EventRaiserForIconSetting;
            this.textBoxTextFontFamily.TextChanged += this.EventRaiserForOtherSetting;
            this.colorPickerTextColor.ColorChanged += this.EventRaiserForColorSetting;
            this.textBoxTextFontSize.TextChanged += this.EventRaiserForOtherSetting;
            this.comboBoxTextFontStyle.SelectedIndexChanged += this.EventRaiserForOtherSetting;

            this.suspendRaisingEvents = false;
        }

        public string Title
        {
            get { return this.groupBoxGeneral.Text; }
            set { this.groupBoxGeneral.Text = value; }
        }

        public IconDisplaySettings DisplaySettings
        {
            get { return this.iconDisplaySettings; }
            set
            {
                // Values are copied first and the editors are refreshed afterwards. The caller's
                // object is never linked to the control, so it must read DisplaySettings again
                // after saving.
                this.iconDisplaySettings.CopyFrom(value);
                this.CopyFrom(this.iconDisplaySettings);
            }
        }

        #region Private methods

        private FontStyle GetIconDisplaySettingsFromUi()
        {
            // SelectedIndex is -1 when nothing is selected. In that case the method returns
            // Regular rather than indexing out of range.
            if ((this.comboBoxTextFontStyle.SelectedIndex >= 0) &&
                (this.comboBoxTextFontStyle.SelectedIndex < this.comboBoxTextFontStyle.Items.Count))
            {
                return (FontStyle)this.comboBoxTextFontStyle.Items[this.comboBoxTextFontStyle.SelectedIndex];
            }
            else
            {
                return FontStyle.Regular;
            }
        }

        private void SetIconDisplaySettingsToUi(FontStyle fontStyle)
        {
            // This is a linear search. If no item matches, the previous selection stays. For
            // example, Bold|Italic leaves the combo unchanged.
            for (int i = 0; i < this.comboBoxTextFontStyle.Items.Count; i++)
            {
                if ((FontStyle)this.comboBoxTextFontStyle.Items[i] == fontStyle)
                {
                    this.comboBoxTextFontStyle.SelectedIndex = i;
                    break;
                }
            }
        }

        private void CopyFrom(IconDisplaySettings source)
        {
            this.suspendRaisingEvents = true;

            this.imagePickerIconImagePath.ImagePath = source.IconImagePath;

            this.textBoxTextFontFamily.Text = source.TextFontFamily;
            this.colorPickerTextColor.Color = CalvobexColor.ConvertToDrawingColor(source.TextColor);
            this.textBoxTextFontSize.Text = source.TextFontSize.ToString();
            this.SetIconDisplaySettingsToUi(source.TextFontStyle);

            this.suspendRaisingEvents = false;
        }

        /// <summary>
        /// Every field is checked before any is assigned, so a throw leaves the target object
        /// untouched. The parameter receives the values despite its name.
        /// </summary>
        private void CopyTo(IconDisplaySettings source)
        {   
            if (string.IsNullOrEmpty(this.imagePickerIconImagePath.ImagePath))
            {
                throw new Exception("Icon image file path field is required.");
            }

            // A path that is not empty but points to no existing file is rejected as well.
            if (File.Exists(this.imagePickerIconImagePath.ImagePath) != true)
            {
                throw new Exception(this.imagePickerIconImagePath.ImagePath + " does not exist.");
            }

            if (string.IsNullOrEmpty(this.textBoxTextFontFamily.Text))
            {
                throw new Exception("Text font family field is required.");
            }

            string textFontSizeString = this.textBoxTextFontSize.Text;
            if (string.IsNullOrEmpty(textFontSizeString))
            {
                throw new Exception("Text font size field is required.");
            }

            var minimumTextFontSize = 6;
            var maximumTextFontSize = 255;
            // The text is parsed as an integer and must fall within 6 to 255 inclusive. For
            // example, "12" and "255" pass; "5", "256", "12.5" and "abc" all throw.
            var isTextFontSizeNumberValid = int.TryParse(textFontSizeString, out int textFontSize);
            if ((isTextFontSizeNumberValid != true) || (textFontSize < minimumTextFontSize) || (textFontSize > maximumTextFontSize))
            {
                throw new Exception("Text font size has to be a number between " + minimumTextFontSize.ToString() + " and " + maximumTextFontSize.ToString());
            }

            // The combo uses the DropDownList style, so the user can only pick listed items, and
            // the selection alone decides the style.
            if (this.comboBoxTextFontStyle.SelectedIndex < 0)
            {
                throw new Exception("Text font style field is required.");
            }

            source.IconImagePath = this.imagePickerIconImagePath.ImagePath;

            source.TextFontFamily = this.textBoxTextFontFamily.Text;
            source.TextColor = CalvobexColor.ConvertFrom(this.colorPickerTextColor.Color);
            source.TextFontSize = textFontSize;
            source.TextFontStyle = this.GetIconDisplaySettingsFromUi();
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// This method will raise the event DisplaySettingsChanged.
        /// </summary>
        /// <param name="sender">default parameter for event handler</param>
        /// <param name="e">default parameter for event handler</param>
        private void EventRaiserForIconSetting(object sender, ImagePathChangedEventArgs e)
        {
            // This returns early while CopyFrom or the constructor is writing the editors.
            if (this.suspendRaisingEvents) return;

            // The delegate is copied to a local variable so that a handler removed between the
            // null check and the call cannot cause a null invocation.
            EventHandler handler = this.DisplaySettingsChanged;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        /// <summary>
        /// This method will raise the event DisplaySettingsChanged.
        /// </summary>
        /// <param name="sender">default parameter for event handler</param>
        /// <param name="e">default parameter for event handler</param>
        private void EventRaiserForOtherSetting(object sender, EventArgs e)
        {
            if (this.suspendRaisingEvents) return;

            EventHandler handler = this.DisplaySettingsChanged;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        /// <summary>
        /// This method will raise the event DisplaySettingsChanged.
        /// </summary>
        /// <param name="sender">default parameter for event handler</param>
        /// <param name="e">default parameter for event handler</param>
        private void EventRaiserForColorSetting(object sender, ColorChangedEventArgs e)
        {
            if (this.suspendRaisingEvents) return;

            EventHandler handler = this.DisplaySettingsChanged;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        #endregion

        /// <summary>
        /// This is the public save path. It throws whatever Exception CopyTo raises, so callers
        /// need to catch it to show the message. The stored settings are unchanged after a throw.
        /// </summary>
        public void SaveDisplaySettingsFromUi()
        {
            this.CopyTo(this.iconDisplaySettings);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// A two-column table holds labels in column 0 and editors in column 1. Rows 0 to 4 are
        /// image, font family, font size, font style and color, and the sixth row absorbs the
        /// remaining height.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBoxGeneral = new GroupBox();
            this.tableLayoutPanelGeneral = new TableLayoutPanel();
            this.labelTextColor = new Label();
            this.labelIconImagePath = new Label();
            this.labelTextFontFamily = new Label();
            this.textBoxTextFontFamily = new TextBox();
            this.textBoxTextFontSize = new TextBox();
            this.comboBoxTextFontStyle = new ComboBox();
            this.labelTextFontSize = new Label();
            this.labelTextFontStyle = new Label();
            this.colorPickerTextColor = new ColorPicker();
            this.imagePickerIconImagePath = new ImagePicker();
            this.groupBoxGeneral.SuspendLayout();
            this.tableLayoutPanelGeneral.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxGeneral
            // 
            this.groupBoxGeneral.Controls.Add(this.tableLayoutPanelGeneral);
            this.groupBoxGeneral.Dock = DockStyle.Fill;
            this.groupBoxGeneral.Location = new Point(0, 0);
            this.groupBoxGeneral.Margin = new Padding(4);
            this.groupBoxGeneral.Name = "groupBoxGeneral";
            this.groupBoxGeneral.Padding = new Padding(8, 6, 8, 6);
            this.groupBoxGeneral.Size = new Size(362, 268);
            this.groupBoxGeneral.TabIndex = 1;
            this.groupBoxGeneral.TabStop = false;
            this.groupBoxGeneral.Text = "Icon";
            // 
            // tableLayoutPanelGeneral
            // 
            this.tableLayoutPanelGeneral.ColumnCount = 2;
            this.tableLayoutPanelGeneral.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanelGeneral.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelGeneral.Controls.Add(this.labelTextColor, 0, 4);
            this.tableLayoutPanelGeneral.Controls.Add(this.labelIconImagePath, 0, 0);
            this.tableLayoutPanelGeneral.Controls.Add(this.colorPickerTextColor, 1, 4);
            this.tableLayoutPanelGeneral.Controls.Add(this.imagePickerIconImagePath, 1, 0);
            this.tableLayoutPanelGeneral.Controls.Add(this.labelTextFontFamily, 0, 1);
            this.tableLayoutPanelGeneral.Controls.Add(this.textBoxTextFontFamily, 1, 1);
            this.tableLayoutPanelGeneral.Controls.Add(this.textBoxTextFontSize, 1, 2);
            this.tableLayoutPanelGeneral.Controls.Add(this.comboBoxTextFontStyle, 1, 3);
            this.tableLayoutPanelGeneral.Controls.Add(this.labelTextFontSize, 0, 2);
            this.tableLayoutPanelGeneral.Controls.Add(this.labelTextFontStyle, 0, 3);
            this.tableLayoutPanelGeneral.Dock = DockStyle.Fill;
            this.tableLayoutPanelGeneral.Location = new Point(8, 22);
            this.tableLayoutPanelGeneral.Margin = new Padding(4);
            this.tableLayoutPanelGeneral.Name = "tableLayoutPanelGeneral";
            this.tableLayoutPanelGeneral.RowCount = 6;
            this.tableLayoutPanelGeneral.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelGeneral.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelGeneral.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelGeneral.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelGeneral.RowStyles.Add(new RowStyle());
            this.tableLayoutPanelGeneral.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanelGeneral.Size = new Size(346, 240);
            this.tableLayoutPanelGeneral.TabIndex = 2;
            // 
            // labelTextColor
            // 
            this.labelTextColor.AutoSize = true;
            this.labelTextColor.Dock = DockStyle.Fill;
            this.labelTextColor.Location = new Point(4, 155);
            this.labelTextColor.Margin = new Padding(4);
            this.labelTextColor.Name = "labelTextColor";
            this.labelTextColor.Size = new Size(110, 51);
            this.labelTextColor.TabIndex = 12;
            this.labelTextColor.Text = "Text color:";
            this.labelTextColor.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelIconImagePath
            // 
            this.labelIconImagePath.AutoSize = true;
            this.labelIconImagePath.Dock = DockStyle.Fill;
            this.labelIconImagePath.Location = new Point(4, 4);
            this.labelIconImagePath.Margin = new Padding(4);
            this.labelIconImagePath.Name = "labelIconImagePath";
            this.labelIconImagePath.Size = new Size(110, 51);
            this.labelIconImagePath.TabIndex = 3;
            this.labelIconImagePath.Text = "Icon image:";
            this.labelIconImagePath.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelTextFontFamily
            // 
            this.labelTextFontFamily.AutoSize = true;
            this.labelTextFontFamily.Dock = DockStyle.Fill;
            this.labelTextFontFamily.Location = new Point(4, 63);
            this.labelTextFontFamily.Margin = new Padding(4);
            this.labelTextFontFamily.Name = "labelTextFontFamily";
            this.labelTextFontFamily.Size = new Size(110, 22);
            this.labelTextFontFamily.TabIndex = 5;
            this.labelTextFontFamily.Text = "Text font family:";
            this.labelTextFontFamily.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // textBoxTextFontFamily
            // 
            this.textBoxTextFontFamily.Dock = DockStyle.Fill;
            this.textBoxTextFontFamily.Location = new Point(122, 63);
            this.textBoxTextFontFamily.Margin = new Padding(4);
            this.textBoxTextFontFamily.Name = "textBoxTextFontFamily";
            this.textBoxTextFontFamily.Size = new Size(220, 22);
            this.textBoxTextFontFamily.TabIndex = 6;
            // 
            // textBoxTextFontSize
            // 
            this.textBoxTextFontSize.Dock = DockStyle.Fill;
            this.textBoxTextFontSize.Location = new Point(122, 93);
            this.textBoxTextFontSize.Margin = new Padding(4);
            this.textBoxTextFontSize.Name = "textBoxTextFontSize";
            this.textBoxTextFontSize.Size = new Size(220, 22);
            this.textBoxTextFontSize.TabIndex = 9;
            // 
            // comboBoxTextFontStyle
            // 
            this.comboBoxTextFontStyle.Dock = DockStyle.Fill;
            this.comboBoxTextFontStyle.DropDownStyle = ComboBoxStyle.DropDownList;
            this.comboBoxTextFontStyle.FormattingEnabled = true;
            this.comboBoxTextFontStyle.ItemHeight = 16;
            this.comboBoxTextFontStyle.Location = new Point(122, 123);
            this.comboBoxTextFontStyle.Margin = new Padding(4);
            this.comboBoxTextFontStyle.Name = "comboBoxTextFontStyle";
            this.comboBoxTextFontStyle.Size = new Size(220, 24);
            this.comboBoxTextFontStyle.TabIndex = 11;
            // 
            // labelTextFontSize
            // 
            this.labelTextFontSize.AutoSize = true;
            this.labelTextFontSize.Dock = DockStyle.Fill;
            this.labelTextFontSize.Location = new Point(4, 93);
            this.labelTextFontSize.Margin = new Padding(4);
            this.labelTextFontSize.Name = "labelTextFontSize";
            this.labelTextFontSize.Size = new Size(110, 22);
            this.labelTextFontSize.TabIndex = 8;
            this.labelTextFontSize.Text = "Text font size:";
            this.labelTextFontSize.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // labelTextFontStyle
            // 
            this.labelTextFontStyle.AutoSize = true;
            this.labelTextFontStyle.Dock = DockStyle.Fill;
            this.labelTextFontStyle.Location = new Point(4, 123);
            this.labelTextFontStyle.Margin = new Padding(4);
            this.labelTextFontStyle.Name = "labelTextFontStyle";
            this.labelTextFontStyle.Size = new Size(110, 24);
            this.labelTextFontStyle.TabIndex = 10;
            this.labelTextFontStyle.Text = "Text font style:";
            this.labelTextFontStyle.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // colorPickerTextColor
            // 
            this.colorPickerTextColor.AlphaBindingEnable = true;
            this.colorPickerTextColor.Color = Color.FromArgb(0, 0, 255);
            this.colorPickerTextColor.Dock = DockStyle.Fill;
            this.colorPickerTextColor.Location = new Point(122, 155);
            this.colorPickerTextColor.Margin = new Padding(4, 4, 4, 4);
            this.colorPickerTextColor.Name = "colorPickerTextColor";
            this.colorPickerTextColor.Size = new Size(220, 51);
            this.colorPickerTextColor.TabIndex = 13;
            // 
            // imagePickerIconImagePath
            // 
            this.imagePickerIconImagePath.Dock = DockStyle.Fill;
            this.imagePickerIconImagePath.ImagePath = "";
            this.imagePickerIconImagePath.Location = new Point(122, 4);
            this.imagePickerIconImagePath.Margin = new Padding(4);
            this.imagePickerIconImagePath.Name = "imagePickerIconImagePath";
            this.imagePickerIconImagePath.Size = new Size(220, 51);
            this.imagePickerIconImagePath.TabIndex = 4;
            // 
            // IconDisplaySettingsControl
            // 
            this.AutoScaleDimensions = new SizeF(8F, 16F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.groupBoxGeneral);
            this.Name = "IconDisplaySettingsControl";
            this.Size = new Size(362, 268);
            this.groupBoxGeneral.ResumeLayout(false);
            this.tableLayoutPanelGeneral.ResumeLayout(false);
            this.tableLayoutPanelGeneral.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
