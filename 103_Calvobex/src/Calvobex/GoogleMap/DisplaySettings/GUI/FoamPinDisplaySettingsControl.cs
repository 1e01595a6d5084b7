/*
 * Shows the display settings of a foam pin marker in a form and keeps them in a private settings
 * object that the form never replaces. Setting DisplaySettings copies the given values into that
 * object and pushes them into the controls while the eventsPaused flag is on. Edits by the user
 * only raise DisplaySettingsChanged; nothing is written back until SaveDisplaySettingsFromUi
 * validates the inputs and stores them. The flag starts out on and is cleared at the end of the
 * constructor, so any change made during setup or while loading values raises no event.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    /// <summary>
    /// Control for display settings of foam pin markers.
    /// </summary>
    public sealed partial class FoamPinDisplaySettingsControl : UserControl
    {
        /// <summary>
        /// Event: display settings changed.
        /// </summary>
        public event EventHandler DisplaySettingsChanged;

        /// <summary>
        /// Display settings.
        /// </summary>
        public FoamPinDisplaySettings DisplaySettings
        {
            get
            {
                // Returns the field itself, so callers see and share the same instance the control
                // saves into.
                return this.displaySettings;
            }

            set
            {
                // Copies into the existing readonly object instead of replacing it, then refreshes
                // every control from it.
                this.displaySettings.CopyFrom(value);
                this.updateUiFromDisplaySetting();
            }
        }


        /// <summary>
        /// Display settings object.
        /// </summary>
        private readonly FoamPinDisplaySettings displaySettings = new FoamPinDisplaySettings();

        /// <summary>
        /// Pauses the events.
        /// </summary>
        private bool eventsPaused = true;

        /// <summary>
        /// Constructor.
        /// </summary>
        public FoamPinDisplaySettingsControl()
        {
            this.InitializeComponent();

            //Size options.
            foreach (MarkerSizeOption markerSizeOption in Enum.GetValues(typeof(MarkerSizeOption)))
            {
                // The list index is later cast straight to MarkerSizeOption and back, so the items
                // must appear in the same order as the enum's numeric values 0, 1, 2 and so on.
                this.comboBoxSize.Items.Add(MarkerSizeTable.GetSizeName(markerSizeOption));
            }
            // Runs before any handler is attached and while eventsPaused is still true, so no
            // event is raised.
            this.comboBoxSize.SelectedIndex = 0;

            //Text style.
            foreach (FontStyle item in Enum.GetValues(typeof(FontStyle)))
            {
                // Items are stored as boxed FontStyle values so SelectFontStyle can cast them
                // back. Only the single enum members are listed, not combinations such as Bold and
                // Italic together.
                this.comboBoxFonyStyle.Items.Add(item);
            }

            //Initialize display settings.
            this.SelectFontStyle(this.displaySettings.TextFontStyle);

            //Color changed.
            this.colorPicker_DrawingTextColor.ColorChanged += this.ColorPicker_ColorChanged;
            this.comboBoxFonyStyle.SelectedIndexChanged += this.comboBoxFonyStyle_SelectedIndexChanged;

            //Label position changed.
            this.radioButton_LabelPosBelow.Click += this.radioButton_LabelPosBelow_Click;

            //Common events.
            this.comboBoxSize.SelectedIndexChanged += this.comboBoxSize_SelectedIndexChanged;
            this.colorPicker_Border.ColorChanged += this.ColorPicker_ColorChanged;
            this.colorPicker_Fill.ColorChanged += this.ColorPicker_ColorChanged;
            this.textBox_FontFamily.TextChanged += this.textBox_FontFamily_TextChanged;
            this.textBox_FontSize.TextChanged += this.textBox_FontSize_TextChanged;

            // Center is the default label position. These assignments happen before eventsPaused
            // is cleared on the next line.
            this.radioButton_LabelPosCenter.Checked = true;
            this.radioButton_LabelPosBelow.Checked = false;
            this.eventsPaused = false;
            // The center click handler is attached last, after events are turned back on.
            this.radioButton_LabelPosCenter.Click += this.radioButton_LabelPosCenter_Click;
        }

        /// <summary>
        /// Select font style.
        /// </summary>
        /// <param name="fontStyle"></param>
        private void SelectFontStyle(FontStyle fontStyle)
        {
            // Does a linear search for an exact match. If none is found, for example a combined
            // style whose value is 3, the current selection is left as it is.
            for (int i = 0; i < this.comboBoxFonyStyle.Items.Count; ++i)
            {
                if ((FontStyle)this.comboBoxFonyStyle.Items[i] == fontStyle)
                {
                    this.comboBoxFonyStyle.SelectedIndex = i;
                    return;
                }
            }
        }

        /// <summary>
        /// Updates the UI from the display setting.
        /// </summary>
        private void updateUiFromDisplaySetting()
        {
            // Blocks every handler below, so loading values from code raises no
            // DisplaySettingsChanged event.
            this.eventsPaused = true;
            // The numeric value of Size is used as the list index, which is the reverse of the
            // cast in SaveDisplaySettingsFromUi.
            this.comboBoxSize.SelectedIndex = (int)this.displaySettings.Size;
            this.colorPicker_Border.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.BorderColor);
            this.colorPicker_Fill.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.FillColor);
            // Both radio buttons are set explicitly. If TextPosition is neither Center nor Below,
            // both end up unchecked.
            this.radioButton_LabelPosCenter.Checked = this.displaySettings.TextPosition == MarkerTextPositionOption.Center;
            this.colorPicker_DrawingTextColor.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.TextColor);
            this.radioButton_LabelPosBelow.Checked = this.displaySettings.TextPosition == MarkerTextPositionOption.Below;
            this.textBox_FontFamily.Text = this.displaySettings.TextFontFamily;
            this.SelectFontStyle(this.displaySettings.TextFontStyle);
            this.textBox_FontSize.Text = this.displaySettings.TextFontSize.ToString();
            // Re-enables the handlers only after every control holds the loaded values.
            this.eventsPaused = false;
        }

        /// <summary>
        /// Size changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void comboBoxSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Like the other handlers, this only notifies listeners. The stored settings stay
            // unchanged until SaveDisplaySettingsFromUi is called.
            if (this.eventsPaused)
            {
                return;
            }
            // Compares with the last saved size. If Size was saved as value 2 and the user picks
            // index 2 again, no event is raised.
            if (this.comboBoxSize.SelectedIndex == (int)this.displaySettings.Size)
            {
                //No change.
            }
            else
            {
                DisplaySettingsChanged?.Invoke(this, new EventArgs());
            }
        }

        /// <summary>
        /// Color changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ColorPicker_ColorChanged(object sender, ColorChangedEventArgs e)
        {
            // Shared by all three color pickers, so listeners cannot tell which color changed.
            if (this.eventsPaused)
            {
                return;
            }
            DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Text font family.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBox_FontFamily_TextChanged(object sender, EventArgs e)
        {
            if (this.eventsPaused)
            {
                return;
            }
            DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Text size changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void textBox_FontSize_TextChanged(object sender, EventArgs e)
        {
            if (this.eventsPaused)
            {
                return;
            }
            DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Text font style changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void comboBoxFonyStyle_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.eventsPaused)
            {
                return;
            }
            DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// Label below selected.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void radioButton_LabelPosBelow_Click(object sender, EventArgs e)
        {
            if (this.eventsPaused)
            {
                return;
            }
            // Sets both buttons by hand so the pair always shows exactly one choice.
            this.radioButton_LabelPosCenter.Checked = false;
            this.radioButton_LabelPosBelow.Checked = true;
            // Raises the event only when the saved position differs. Clicking Below again when
            // Below is already saved stays silent.
            if (this.displaySettings.TextPosition != MarkerTextPositionOption.Below)
            {
                DisplaySettingsChanged?.Invoke(this, new EventArgs());
            }
        }

        /// <summary>
        /// Label center selected.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void radioButton_LabelPosCenter_Click(object sender, EventArgs e)
        {
            if (this.eventsPaused)
            {
                return;
            }
            // When Center is already the saved position, the only step needed is to uncheck Below.
            // Otherwise listeners are told the position changed.
            this.radioButton_LabelPosCenter.Checked = true;
            if (this.displaySettings.TextPosition == MarkerTextPositionOption.Center)
            {
                this.radioButton_LabelPosBelow.Checked = false;
            }
            else
            {
                DisplaySettingsChanged?.Invoke(this, new EventArgs());
            }
        }

        /// <summary>
        /// Save the UI to the display settings.
        /// </summary>
        public void SaveDisplaySettingsFromUi()
        {
            //Validate.
            if (this.comboBoxSize.SelectedIndex < 0)
            {
                // The checks run in this order: size, font family, font size text, number format
                // and range, then font style. Each one throws before any field is assigned, so a
                // failed save leaves the stored settings untouched.
                throw new Exception("Please select a size option.");
            }

            string fontSizeString = this.textBox_FontSize.Text;

            if (String.IsNullOrEmpty(this.textBox_FontFamily.Text))
            {
                throw new Exception("");
            }
            else if (String.IsNullOrEmpty(fontSizeString))
            {
                throw new Exception("");
            }
            else
            {
                // The range is inclusive. For example, "5" parses but fails because 5 < 6, "72"
                // passes, and "abc" fails the TryParse.
                int fontSizeMin = 6;
                int fontSizeMax = 72;
                int fontSize;
                if (Int32.TryParse(fontSizeString, out fontSize) == false)
                {
                    throw new Exception("Font size must be between " + fontSizeMin.ToString() + "." + fontSizeMax.ToString());
                }
                if (fontSize < fontSizeMin || fontSize > fontSizeMax)
                {
                    throw new Exception("Font size must be between " + fontSizeMin.ToString() + "." + fontSizeMax.ToString());
                }
            }

            if (this.comboBoxFonyStyle.SelectedIndex < 0)
            {
                throw new Exception("Please select font style.");
            }

            //Set.
            this.displaySettings.Size = (MarkerSizeOption)this.comboBoxSize.SelectedIndex;
            // Each color picker's Color is converted into the settings' own color type.
            this.displaySettings.BorderColor = CalvobexColor.ConvertFrom(this.colorPicker_Border.Color);
            this.displaySettings.FillColor = CalvobexColor.ConvertFrom(this.colorPicker_Fill.Color);
            // Any state other than Center checked, including neither button being checked, is
            // saved as Below.
            this.displaySettings.TextPosition = this.radioButton_LabelPosCenter.Checked ? MarkerTextPositionOption.Center : MarkerTextPositionOption.Below;
            this.displaySettings.TextColor = CalvobexColor.ConvertFrom(this.colorPicker_DrawingTextColor.Color);
            this.displaySettings.TextFontFamily = this.textBox_FontFamily.Text;
            this.displaySettings.TextFontStyle = this.getFontStyle();
            // Parses the text again. It was already checked above to be an integer from 6 to 72,
            // so this conversion succeeds.
            this.displaySettings.TextFontSize = Convert.ToInt32(this.textBox_FontSize.Text);
        }
    }
}
