/*
 * Lets a user edit a polyline's stroke color, opacity, weight and line style, and reports edits as
 * a single DisplaySettingsChanged notification. The constructor fills the two style lists and
 * wires the inputs to handlers that raise the event unless isEventEnabled is false. It then
 * creates the settings object and calls UpdateUI. Values flow into the controls through the
 * DisplaySettings setter and back out only when SaveDisplaySettingsFromUi is called, which
 * validates the text boxes and writes into the same owned settings instance.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.Styles;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public partial class PolylineDisplaySettingsControl : UserControl
    {
        /// <summary>
        /// Raised with the control as sender and empty arguments, so listeners learn only that
        /// something changed and must read DisplaySettings themselves, after
        /// SaveDisplaySettingsFromUi if they want the edited values.
        /// </summary>
        public event EventHandler DisplaySettingsChanged;

        #region public

        /// <summary>
        /// Returns the group box caption, which the designer sets to "Settings".
        /// </summary>
        public string Title
        {
            get
            {
                return this.groupBox_MarkerCoordinateDisplaySettings.Text;
            }
        }

        /// <summary>
        /// The getter hands out the control's own instance, so callers see later saves; the setter
        /// copies values into that instance with CopyFrom instead of replacing it, then refreshes
        /// the controls.
        /// </summary>
        public PolylineDisplaySettings DisplaySettings
        {
            get
            {
                return this._PolylineDisplaySettings;
            }
            set
            {
                this._PolylineDisplaySettings.CopyFrom(value);
                this.UpdateUI();
            }
        }
        #endregion



        #region Constructors

        public PolylineDisplaySettingsControl()
        {
            InitializeComponent();

            #region Dash & Dash Style
            // Item order matters, because SaveDisplaySettingsFromUi casts the selected index
            // straight to DashStyleOption, so index 0 maps to the enum value 0.
            this.comboBox_DashStyleOption.Items.Add("Style 1");
            this.comboBox_DashStyleOption.Items.Add("Dash");
            this.comboBox_DashStyleOption.SelectedIndex = 0;
            this.radioButton_DashStyle.CheckedChanged += this.OnDisplaySettingsChanged;
            // Click, not CheckedChanged, drives the mutual exclusion between the two radio buttons
            // and the enabling of the matching combo box.
            this.radioButton_DashStyle.Click += this.OnRadioButtonDashLineStyle_Clicked;
            this.comboBox_DashStyleOption.SelectedIndexChanged += this.OnComboBoxDashStyleOption_SelectedIndexChanged;
            #endregion

            #region ArrowStyleOption
            // The same index-to-enum cast applies here, so these items must stay in the order
            // ArrowStyleOption values are numbered.
            this.comboBox_ArrowStyleOption.Items.Add(ArrowStyleOption.FORWARD_OPEN_ARROW.Name);
            this.comboBox_ArrowStyleOption.Items.Add(ArrowStyleOption.BACKWARD_OPEN_ARROW.Name);
            this.comboBox_ArrowStyleOption.Items.Add(ArrowStyleOption.FORWARD_CLOSED_ARROW.Name);
            this.comboBox_ArrowStyleOption.Items.Add(ArrowStyleOption.BACKWARD_CLOSED_ARROW.Name);
            this.comboBox_ArrowStyleOption.Items.Add("Style 5");
            this.comboBox_ArrowStyleOption.SelectedIndex = 0;
            this.radioButton_LineArrowStyle.CheckedChanged += this.OnDisplaySettingsChanged;
            this.radioButton_LineArrowStyle.Click += this.OnRadioButtonArrowLineStyle_Clicked;
            this.comboBox_ArrowStyleOption.SelectedIndexChanged += this.OnComboBoxArrowStyleOption_SelectedIndexChanged;
            #endregion

            // Stroke Opacity
            this.textBox_StrokeOpacity.TextChanged += this.OnDisplaySettingsChanged;

            // Stroke Color
            this.isEventEnabled = false;
            // The flag is cleared around the AlphaBindingEnable change so that any ColorChanged
            // raised meanwhile is ignored by the handler.
            this.colorPicker_StrokeColor.ColorChanged += this.OnDisplaySettingsChanged;
            this.colorPicker_StrokeColor.AlphaBindingEnable = false;
            this.isEventEnabled = true;

            // Stroke Weight
            this.textBox_StrokeWeight.TextChanged += this.OnDisplaySettingsChanged;

            // The field is readonly, so this is the only settings instance the control ever holds.
            this._PolylineDisplaySettings = new PolylineDisplaySettings();

            this.UpdateUI();
        }
        #endregion

        /// <summary>
        /// Overload matching ColorPicker.ColorChanged, whose argument type differs; it behaves like
        /// the EventArgs overload.
        /// </summary>
        private void OnDisplaySettingsChanged(object sender, ColorChangedEventArgs e)
        {
            if (!this.isEventEnabled)
            {
                return;
            }

            if (this.DisplaySettingsChanged != null)
            {
                this.DisplaySettingsChanged(this, new EventArgs());
            }
        }

        private void OnDisplaySettingsChanged(object sender, EventArgs e)
        {
            if (!this.isEventEnabled)
            {
                return;
            }

            if (this.DisplaySettingsChanged != null)
            {
                this.DisplaySettingsChanged(this, new EventArgs());
            }
        }

        /// <summary>
        /// A new dash option counts as a settings change only while dash mode is checked; otherwise
        /// the selection is kept silently.
        /// </summary>
        private void OnComboBoxDashStyleOption_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!this.isEventEnabled)
            {
                return;
            }

            if (this.radioButton_DashStyle.Checked == true)
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        private void OnComboBoxArrowStyleOption_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!this.isEventEnabled)
            {
                return;
            }

            if (this.radioButton_LineArrowStyle.Checked == true)
            {
                if (this.DisplaySettingsChanged != null)
                {
                    this.DisplaySettingsChanged(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Keeps the two modes exclusive and enables only the combo box of the checked mode; for
        /// example, with arrow checked, selected is true, dash is unchecked, the arrow list is
        /// enabled and the dash list disabled.
        /// </summary>
        private void OnRadioButtonArrowLineStyle_Clicked(object sender, EventArgs e)
        {
            if (!this.isEventEnabled)
            {
                return;
            }

            bool selected = this.radioButton_LineArrowStyle.Checked;

            this.radioButton_DashStyle.Checked = selected ? false : true;

            this.comboBox_ArrowStyleOption.Enabled = !selected ? false : true;
            this.comboBox_DashStyleOption.Enabled = selected ? false : true;
        }

        private void OnRadioButtonDashLineStyle_Clicked(object sender, EventArgs e)
        {
            if (!this.isEventEnabled)
            {
                return;
            }

            bool selected = this.radioButton_DashStyle.Checked;

            this.radioButton_LineArrowStyle.Checked = selected ? false : true;

            this.comboBox_ArrowStyleOption.Enabled = selected ? false : true;
            this.comboBox_DashStyleOption.Enabled = !selected ? false : true;
        }

        public void SaveDisplaySettingsFromUi()
        {
            bool isDash = default;

            // Stroke Opacity
            if (string.IsNullOrEmpty(this.textBox_StrokeOpacity.Text))
            {
                // Opacity is checked before weight, so the first bad field is reported; empty text
                // throws without clearing, while a failed parse or out-of-range value clears the
                // box first.
                throw new Exception("The stroke opacity should be number between[0.0, 1.0].");
            }

            double opacity;
                    // double.TryParse uses the current culture, so the decimal separator accepted
                    // depends on the user's locale.
                    bool parsing = double.TryParse(this.textBox_StrokeOpacity.Text, out opacity);
                    if (parsing == false)
                    {
                        this.textBox_StrokeOpacity.Text = "";
                        throw new Exception("The stroke opacity should be number between[0.0, 1.0].");
                    }
            // Bounds are inclusive: 0.0 and 1.0 pass, 1.01 throws.
            if (opacity < 0.0 || opacity > 1.0)
            {
                this.textBox_StrokeOpacity.Text = "";
                throw new Exception("The stroke opacity should be number between[0.0, 1.0].");
            }

            // Stroke Weight
            if (string.IsNullOrEmpty(this.textBox_StrokeWeight.Text))
            {
                throw new Exception("The stroke weight should be number between[0, 10].");
            }

            int weight;
             if (int.TryParse(this.textBox_StrokeWeight.Text, out weight) == false)
             {
                 this.textBox_StrokeWeight.Text = "";
                 throw new Exception("The stroke weight should be number between[0, 10].");
             }

                // Only whole numbers 1 through 10 pass; for example "0" or "11" clears the box and
                // throws.
                if (weight < 1 || weight > 10)
                {
                    this.textBox_StrokeWeight.Text = "";
                    throw new Exception("The stroke weight should be number between[0, 10].");
                }
            
            // Nothing is written until both fields pass, so any exception above leaves the
            // settings unchanged.
            this._PolylineDisplaySettings.StrokeColor = CalvobexColor.ConvertFrom(this.colorPicker_StrokeColor.Color);
            this._PolylineDisplaySettings.StrokeWeight = weight;
            this._PolylineDisplaySettings.StrokeOpacity = opacity;
            // If neither radio button is checked, isDash is false and the arrow style is stored.
            isDash = this.radioButton_DashStyle.Checked;

            if (isDash)
            {
                // For example, index 1 ("Dash") becomes DashStyleOption value 1.
                this._PolylineDisplaySettings.Style = new LineDashStyle((DashStyleOption)this.comboBox_DashStyleOption.SelectedIndex);
                return;
            }

            this._PolylineDisplaySettings.Style = new LineArrowStyle((ArrowStyleOption)this.comboBox_ArrowStyleOption.SelectedIndex);
        }

        private readonly PolylineDisplaySettings _PolylineDisplaySettings;
        /// <summary>
        /// Gates every handler; it starts false, so no events fire until the constructor sets it
        /// true.
        /// </summary>
        private bool isEventEnabled;
    }
}
