/*
 * A Windows Forms control for editing dot pin display settings, with a pin style drop-down and
 * three color pickers (dot, fill, star fill). Assigning DisplaySettings loads values into a
 * control-owned settings object and pushes them to the widgets through Ui. User edits raise
 * DisplaySettingsChanged but leave that object untouched until SaveDisplaySettingsFromUi copies
 * the widget values back. The suppressEvents flag keeps changes made from code from raising the
 * event.
 */
using Calvobex.GoogleMap.Features.FeatureProperties;
using Calvobex.GoogleMap.GUI;

using System;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public sealed partial class DotPinDisplaySettingsControl : UserControl
    {
        /// <summary>
        /// Raised only for edits made while suppressEvents is false; the settings object is not
        /// updated until SaveDisplaySettingsFromUi is called.
        /// </summary>
        public event System.EventHandler DisplaySettingsChanged;

        public string Title
        {
            set => groupBox.Text = value;
            get => groupBox.Text;
        }
        public DotPinDisplaySettings DisplaySettings
        {
            set
            {
                // Values go into the control's own instance through CopyFrom, and the getter
                // returns that same instance.
                displaySettings.CopyFrom(value);
                Ui();
            }
            get => displaySettings;
        }
        //=============================== Constructors =============================
        public DotPinDisplaySettingsControl()
        {
            InitializeComponent();
            dotColorPicker.AlphaBindingEnable = false;
            fillColorPicker.AlphaBindingEnable = false;
            starFillColorPicker.AlphaBindingEnable = false;
            // Items are added in Enum.GetValues order, so combo index i is treated as the enum's
            // integer value by the casts in Ui and SaveDisplaySettingsFromUi.
            foreach (Features.Markers.PinStyleOption x in Enum.GetValues(typeof(Features.Markers.PinStyleOption)))
            {
                pinStyleComboBox.Items.Add(PinLookupTable.ToName(x));
            }
            // suppressEvents is still true from its initializer and the handlers are attached only
            // afterwards, so this initial selection raises nothing.
            selectedPinStyleIndex = 0;
            pinStyleComboBox.SelectedIndex = 0;
            suppressEvents = false;
            // Event
            pinStyleComboBox.SelectedIndexChanged += new System.EventHandler(OnSettingChanged);
            dotColorPicker.ColorChanged += new System.EventHandler<ColorChangedEventArgs>(OnSettingChanged);
            fillColorPicker.ColorChanged += new System.EventHandler<ColorChangedEventArgs>(OnSettingChanged);
            starFillColorPicker.ColorChanged += new System.EventHandler<ColorChangedEventArgs>(OnSettingChanged);
        }

        //============================= Methods =============================
        void Ui()
        {
            // Setting the widgets below fires their change events, which this flag makes the
            // handlers ignore.
            suppressEvents = true;
            pinStyleComboBox.SelectedIndex = (int)displaySettings.PinStyle;
            dotColorPicker.Color = CalvobexColor.ConvertToDrawingColor(displaySettings.DotColor);
            fillColorPicker.Color = CalvobexColor.ConvertToDrawingColor(displaySettings.FillColor);
            starFillColorPicker.Color = CalvobexColor.ConvertToDrawingColor(displaySettings.StarFillColor);
            suppressEvents = false;
        }
        void OnSettingChanged(object sender, System.EventArgs e)
        {
            if (suppressEvents) { return; }
            // Compares against the last index seen here, so re-selecting the same style raises no
            // event.
            if (selectedPinStyleIndex != pinStyleComboBox.SelectedIndex)
            {
                selectedPinStyleIndex = pinStyleComboBox.SelectedIndex;
                if (DisplaySettingsChanged != null) DisplaySettingsChanged(this, new EventArgs());
            }
        }
        void OnSettingChanged(object sender, ColorChangedEventArgs e)
        {
            if (suppressEvents) { return; }
            if (DisplaySettingsChanged != null) DisplaySettingsChanged(this, new EventArgs());
        }
        public void SaveDisplaySettingsFromUi()
        {
            // A negative index means no style is selected; casting it would give an undefined pin
            // style.
            if (pinStyleComboBox.SelectedIndex < 0) throw new Exception("DotPinDisplaySettingsControl.cs SaveDisplaySettingsFromUi() PinStyleOption.Empty error!");
            displaySettings.PinStyle = (Features.Markers.PinStyleOption)pinStyleComboBox.SelectedIndex;
            displaySettings.DotColor = CalvobexColor.ConvertFrom(dotColorPicker.Color);
            displaySettings.FillColor = CalvobexColor.ConvertFrom(fillColorPicker.Color);
            displaySettings.StarFillColor = CalvobexColor.ConvertFrom(starFillColorPicker.Color);
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
