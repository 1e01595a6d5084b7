/*
 * A WinForms user control for editing a BallPinDisplaySettings object: it fills its combo boxes
 * from enums, writes the held settings into its inputs through InitUiValues, and copies validated
 * input back with SaveDisplaySettingsFromUi. Each input's change or click handler raises
 * DisplaySettingsChanged, but only while _isCallback is true. The flag is cleared while the
 * control assigns values itself, so those assignments do not look like user edits. The event only
 * signals a change: the settings object changes only when SaveDisplaySettingsFromUi runs, and that
 * method throws on invalid input.
 */
#region Using Directives

using Calvobex.GoogleMap.Directions.Results;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public sealed partial class BallPinDisplaySettingsControl : UserControl
    {
        #region Public Event Handlers

        /// <summary>
        /// Fires when any display setting is changed.
        /// </summary>
        public event EventHandler DisplaySettingsChanged;

        #endregion

        #region Public Properties

        /// <summary>
        /// Caption of the surrounding group box.
        /// </summary>
        public string Title
        {
            get
            {
                return groupBox.Text;
            }
            set
            {
                groupBox.Text = value;
            }
        }

        /// <summary>
        /// The held settings; they match the inputs only after SaveDisplaySettingsFromUi has run.
        /// </summary>
        public BallPinDisplaySettings DisplaySettings => _displaySettings;

        #endregion

        #region Public Methods

        /// <summary>
        /// The settings are created before InitializeComponent, and _isCallback stays false until
        /// the handlers are wired, so initial selections raise no change event.
        /// </summary>
        public BallPinDisplaySettingsControl()
        {
            _displaySettings = new BallPinDisplaySettings();
            this._isCallback = false;

            InitializeComponent();

            // Populates the Marker Size selection box.
            foreach (var item in Enum.GetValues(typeof(MarkerSizeOption)))
            {
                // Names are added in Enum.GetValues order, so list index i stands for the i-th
                // enum value. InitUiValues and SaveDisplaySettingsFromUi cast between index and
                // MarkerSizeOption directly, which is correct only while the enum values run 0, 1,
                // 2, … in order.
                var size = (MarkerSizeOption)item;

                this.comboBoxMarkerSize.Items.Add(MarkerSizeTable.GetSizeName(size));
            }

            this.comboBoxMarkerSize.SelectedIndex = 0;

            // Populates the Font Style selection box.
            foreach (FontStyle item in Enum.GetValues(typeof(FontStyle)))
            {
                // Items are stored as boxed FontStyle values, not strings, so SetFontStyle can
                // cast them back. GetValues yields only the single flags (Regular, Bold, Italic,
                // Underline, Strikeout), so a combined style such as Bold | Italic has no entry.
                this.comboBoxFontStyle.Items.Add(item);
            }

            this.SetFontStyle(_displaySettings.TextFontStyle);

            //  Callback setup.
            this.radioButtonTextBottom.Click += this.RadioButtonTextBottom_Click;
            this.radioButtonTextBottom.Checked = true;
            // From here on, events from the remaining wiring and from the user are treated as
            // edits.
            this._isCallback = true;
            this.radioButtonTextRight.Click += this.RadioButtonTextRight_Click;

            this.radioButtonTextRight.Checked = false;
            this.textBoxFontSize.TextChanged += this.OnTextBoxFontSize_TextChanged;
            this.textBoxFontFamily.TextChanged += this.OnTextBoxFontFamily_TextChanged;

            this.comboBoxMarkerSize.SelectedIndexChanged += this.ComboBoxSize_SelectedIndexChanged;
            this.comboBoxFontStyle.SelectedIndexChanged += this.ComboBoxTextFontStyle_SelectedIndexChanged;

            this.ballPinColorPicker.ColorChanged += this.ColorPickerItem_ColorChanged;
            this.textColorPicker.ColorChanged += this.ColorPickerItem_ColorChanged;
            this.borderColorPicker.ColorChanged += this.ColorPickerItem_ColorChanged;
        }

        /// <summary>
        /// Selects the first item exactly equal to fontStyle by linear search; if none matches, the
        /// current selection is left unchanged.
        /// </summary>
        private void SetFontStyle(FontStyle fontStyle)
        {
            for (var i = 0; i < this.comboBoxFontStyle.Items.Count; i++)
            {
                var item = (FontStyle)this.comboBoxFontStyle.Items[i];
                if (item == fontStyle)
                {
                    this.comboBoxFontStyle.SelectedIndex = i;
                    break;
                }
            }
        }


        /// <summary>
        /// Pushes the stored settings into the inputs with _isCallback cleared, so none of these
        /// assignments raises DisplaySettingsChanged; the flag is set again at the end.
        /// </summary>
        private void InitUiValues()
        {
            this._isCallback = false;

            this.comboBoxMarkerSize.SelectedIndex = (int)_displaySettings.Size;
            this.textBoxFontFamily.Text = _displaySettings.TextFontFamily;
            this.SetFontStyle(_displaySettings.TextFontStyle);

            this.textBoxFontSize.Text = _displaySettings.TextFontSize.ToString();

            this.ballPinColorPicker.Color = CalvobexColor.ConvertToDrawingColor(_displaySettings.FillColor);
            this.borderColorPicker.Color = CalvobexColor.ConvertToDrawingColor(_displaySettings.BorderColor);
            this.textColorPicker.Color = CalvobexColor.ConvertToDrawingColor(_displaySettings.TextColor);

            // Both buttons are set explicitly, so a position that is neither Bottom nor Right
            // leaves both unchecked.
            this.radioButtonTextBottom.Checked = (_displaySettings.TextPosition == MarkerTextPositionOption.Bottom);
            this.radioButtonTextRight.Checked = (_displaySettings.TextPosition == MarkerTextPositionOption.Right);

            this._isCallback = true;
        }

        /// <summary>
        /// Every input is checked before any field is assigned, so a thrown exception leaves the
        /// settings untouched. For example, font size "12" passes, while "0", "51" and "12.5" all
        /// throw.
        /// </summary>
        public void SaveDisplaySettingsFromUi()
        {
            const Int32 MinFontSize = 1;
            const Int32 MaxFontSize = 50;

            if (this.comboBoxMarkerSize.SelectedIndex < 0)
                throw new Exception("SaveDisplaySettingsFromUi: invalid comboBoxMarkerSize.SelectedIndex.");

            if (string.IsNullOrEmpty(this.textBoxFontFamily.Text))
                throw new Exception("SaveDisplaySettingsFromUi: invalid textBoxFontFamily.");

            var textFontSize = this.textBoxFontSize.Text;
            if (string.IsNullOrEmpty(textFontSize))
                throw new Exception("SaveDisplaySettingsFromUi: invalid textBoxFontSize.");

            // TryParse also rejects values outside the Int32 range, which then get the same range
            // message.
            var fontSizeValid = Int32.TryParse(textFontSize, out Int32 fontSize);
            if (!fontSizeValid)
                throw new Exception($"Font size must be an integer. ({MinFontSize.ToString()} - {MaxFontSize.ToString()})");
            else if (fontSize < MinFontSize || fontSize > MaxFontSize)
                throw new Exception($"Font size must be an integer. ({MinFontSize.ToString()} - {MaxFontSize.ToString()})");

            if (this.comboBoxFontStyle.SelectedIndex < 0)
                throw new Exception("SaveDisplaySettingsFromUi: invalid comboBoxMarkerSize.SelectedIndex.");

            _displaySettings.Size = (MarkerSizeOption)this.comboBoxMarkerSize.SelectedIndex;
            _displaySettings.TextFontSize = fontSize;
            _displaySettings.TextFontFamily = this.textBoxFontFamily.Text;
            _displaySettings.TextFontStyle = this.GetFontStyle();
            _displaySettings.FillColor = CalvobexColor.ConvertFrom(this.ballPinColorPicker.Color);
            _displaySettings.BorderColor = CalvobexColor.ConvertFrom(this.borderColorPicker.Color);
            _displaySettings.TextColor = CalvobexColor.ConvertFrom(this.textColorPicker.Color);
            // Any state other than Bottom checked is saved as Right.
            _displaySettings.TextPosition = this.radioButtonTextBottom.Checked ? MarkerTextPositionOption.Bottom : MarkerTextPositionOption.Right;
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Disposes the container holding the designer-created components, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (_container != null))
            {
                _container.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Private Event Handlers


        /// <summary>
        /// Compares with the saved Size, not the previous selection: with Size at index 1, choosing
        /// 2 raises the event, while going back to 1 raises nothing.
        /// </summary>
        private void ComboBoxSize_SelectedIndexChanged(Object sender, EventArgs e)
        {
            if (_isCallback && (this.comboBoxMarkerSize.SelectedIndex != (Int32)_displaySettings.Size))
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Shared by the fill, text and border color pickers; it fires on every change without
        /// comparing with the saved color.
        /// </summary>
        private void ColorPickerItem_ColorChanged(Object sender, ColorChangedEventArgs e)
        {
            if (_isCallback)
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Fires on every keystroke without validating; bad text is only rejected by
        /// SaveDisplaySettingsFromUi.
        /// </summary>
        private void OnTextBoxFontSize_TextChanged(Object sender, EventArgs e)
        {
            if (_isCallback)
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Like the font size box, any edit raises the event, even one that ends on the saved
        /// family name.
        /// </summary>
        private void OnTextBoxFontFamily_TextChanged(Object sender, EventArgs e)
        {
            if (_isCallback)
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Unlike the marker size box, any selection change raises the event, even one that returns
        /// to the saved style.
        /// </summary>
        private void ComboBoxTextFontStyle_SelectedIndexChanged(Object sender, EventArgs e)
        {
            if (_isCallback)
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Both buttons are set by hand to keep them exclusive. The event fires only when the saved
        /// position is not already Bottom, so clicking the saved choice again raises nothing.
        /// </summary>
        private void RadioButtonTextBottom_Click(Object sender, EventArgs e)
        {
            if (_isCallback)
            {
                this.radioButtonTextBottom.Checked = true;
                this.radioButtonTextRight.Checked = false;

                if (_displaySettings.TextPosition != MarkerTextPositionOption.Bottom && this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Mirror of the Bottom handler: the event fires only when the saved position is not Right.
        /// </summary>
        private void RadioButtonTextRight_Click(Object sender, EventArgs e)
        {
            if (_isCallback)
            {
                this.radioButtonTextBottom.Checked = false;
                this.radioButtonTextRight.Checked = true;

                if (_displaySettings.TextPosition != MarkerTextPositionOption.Right && this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }
        

        #endregion

        #region Private Fields

        private BallPinDisplaySettings _displaySettings;
        /// <summary>
        /// True when input events count as user edits; false while the control assigns values
        /// itself.
        /// </summary>
        private Boolean _isCallback;

        /// <summary>
        /// Owns the designer components and is disposed in Dispose.
        /// </summary>
        private IContainer _container;

        private GroupBox groupBox;
        private TableLayoutPanel tableLayoutPanel;
        private Label labelMarkerSize;
        private Label labelTextColor;
        private Label labelTextPosition;
        private Label labelBorderColor;
        private ComboBox comboBoxMarkerSize;
        private ColorPicker ballPinColorPicker;
        private ColorPicker borderColorPicker;
        private ColorPicker textColorPicker;
        private Label labelFillColor;
        private RadioButton radioButtonTextBottom;
        private RadioButton radioButtonTextRight;
        private Label label1;
        private TextBox textBoxFontFamily;
        private Label label2;
        private TextBox textBoxFontSize;
        private Label label3;
        private ComboBox comboBoxFontStyle;

        #endregion


    }
}
