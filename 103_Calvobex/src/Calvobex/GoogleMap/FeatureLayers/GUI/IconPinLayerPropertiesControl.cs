/*
 * Edits an icon pin layer through a WinForms control. Assigning Layer fills the controls from the
 * layer, and edits to the checkboxes, the z-index box or either display-settings control go to one
 * change handler. Clicking apply checks the z-index, copies the settings onto the layer and raises
 * LayerPropertiesChanged. Revert reloads the UI from the layer, which discards edits not yet
 * applied.
 */
using System;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    /// <summary>
    /// A user control to edit the view and setting properties of a <see cref="IconPinLayer"/>.
    /// </summary>
    public partial class IconPinLayerPropertiesControl : UserControl
    {

        private const string ApplyText = "Apply";

        /// <summary>
        /// Null until the Layer setter runs, so OnApplyClick checks it before writing anything.
        /// </summary>
        private IconPinLayer layer;

        /// <summary>
        /// While true, OnSettingChanged returns at once, so UI updates made in code are not treated
        /// as user edits.
        /// </summary>
        private bool isUpdatingUi;

        #region Events

        /// <summary>
        /// Raised when a property configurable by this control changed on the layer feature.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;

        #endregion

        #region Ctor

        /// <summary>
        /// Constructor for a <see cref="IconPinLayerPropertiesControl"/>
        /// </summary>
        public IconPinLayerPropertiesControl()
        {
            // InitializeComponent must run first: it creates the controls that the handlers below
            // subscribe to, and subscribing before it would throw on null fields.
            InitializeComponent();

            this.isUpdatingUi = false;

            this.visibleCheckBox.CheckedChanged += this.OnSettingChanged;
            this.showDescriptionCheckBox.CheckedChanged += this.OnSettingChanged;
            this.doubleClickableCheckBox.CheckedChanged += this.OnSettingChanged;
            this.draggableCheckBox.CheckedChanged += this.OnSettingChanged;
            this.inspectableCheckBox.CheckedChanged += this.OnSettingChanged;
            this.clickableCheckBox.CheckedChanged += this.OnSettingChanged;
            this.displaySettingsControl.DisplaySettingsChanged += this.OnSettingChanged;
            this.highlightDisplaySettingsControl.DisplaySettingsChanged += this.OnSettingChanged;
            this.applyButton.Click += this.OnApplyClick;
            this.zIndexTextBox.TextChanged += this.OnSettingChanged;
            this.revertButton.Click += this.OnRevertClick;
        }

        #endregion

        #region Private methods

        // Mark the apply button when a setting was changed in the UI.
        private void OnSettingChanged(object sender, EventArgs e)
        {
            if (this.isUpdatingUi)
                return;
            this.applyButton.Text = ApplyText;
        }

        private void OnApplyClick(object sender, EventArgs e)
        {
            // Clears any earlier message, so a successful apply leaves the label empty.
            this.errorLabel.Text = "";

            if (this.layer == null)
            {
                this.errorLabel.Text = "You must set the Layer property first";
                return;
            }

            // An empty, unparsable or negative z-index each shows a message, resets the box to "0"
            // and returns before the layer is touched. For example, "-3" parses to -3 and is
            // stopped by the zIndex < 0 check.
            if (string.IsNullOrEmpty(this.zIndexTextBox.Text))
            {
                this.errorLabel.Text = "You must enter ZIndex";
                this.zIndexTextBox.Text = "0";
                return;
            }

            // TryParse accepts whole numbers only: "12" gives 12, while "1.5" or "abc" return
            // false.
            if (Int32.TryParse(this.zIndexTextBox.Text, out int zIndex) == false)
            {
                this.errorLabel.Text = "ZIndex can not be parsed as a valid integer";
                this.zIndexTextBox.Text = "0";
                return;
            }

            if (zIndex < 0)
            {
                this.errorLabel.Text = "ZIndex can not be parsed as a valid integer";
                this.zIndexTextBox.Text = "0";
                return;
            }

            // If a layer setter throws, its message goes to errorLabel and the event is not
            // raised. Properties assigned before the throw keep their new values.
            try
            {
                this.applyButton.Text = ApplyText;

                this.layer.HighlightDisplaySettings = this.highlightDisplaySettingsControl.DisplaySettings;
                this.layer.DisplaySettings = this.displaySettingsControl.DisplaySettings;

                // Each display-settings control saves its UI after the layer has been given that
                // control's DisplaySettings object.
                this.displaySettingsControl.SaveDisplaySettingsFromUi();
                this.highlightDisplaySettingsControl.SaveDisplaySettingsFromUi();

                this.layer.Visible = this.visibleCheckBox.Checked;
                this.layer.Clickable = this.clickableCheckBox.Checked;
                this.layer.ShowDescription = this.showDescriptionCheckBox.Checked;
                this.layer.DoubleClickable = this.doubleClickableCheckBox.Checked;
                this.layer.Draggable = this.draggableCheckBox.Checked;

                this.layer.Inspectable = this.inspectableCheckBox.Checked;

                this.layer.ZIndex = zIndex;

                // Flag that the layer changed its settings for someone to save the changes
                this.LayerPropertiesChanged?.Invoke(this, new EventArgs());
            }

            catch (Exception x)
            {
                this.errorLabel.Text = x.Message;
            }
        }

        private void OnRevertClick(object sender, EventArgs e)
        {
            this.UpdateUiFromLayer();
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Set the layer to edit in this control.
        /// You must also set the <see cref="Title"/> property.
        /// </summary>
        public IconPinLayer Layer
        {
            // The property is write-only. Each assignment stores the layer and immediately
            // refreshes every control from it.
            set
            {
                this.layer = value;
                UpdateUiFromLayer();
            }
        }

        /// <summary>
        /// Get or set the title used in the titlebox of this control.
        /// </summary>
        public string Title
        {
            get => this.titleGroupBox.Text;
            set => this.titleGroupBox.Text = value;
        }

        #endregion

        #region Protected methods

        /// <inheritdoc />
        protected override void Dispose(bool disposing)
        {
            // The designer components are disposed only on an explicit dispose, not when
            // finalizing.
            if (disposing && (components != null))
                this.components.Dispose();

            base.Dispose(disposing);
        }

        #endregion

    }
}
