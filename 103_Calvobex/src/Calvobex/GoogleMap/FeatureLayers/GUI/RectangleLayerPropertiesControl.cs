/*
 * A WinForms user control that edits a rectangle layer's default and highlight display settings,
 * six on/off flags and its z-index. Every input (both display-settings controls, each checkbox and
 * the z-index box) feeds one handler that relabels the save button "Apply". Saving validates the
 * z-index, makes both display-settings controls write their UI into their settings, then copies
 * settings, flags and z-index onto the layer and raises LayerPropertiesChanged. Failures show as
 * text in errorLabel.
 */
using System;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings;

namespace Calvobex.GoogleMap.FeatureLayers.GUI {
    public partial class RectangleLayerPropertiesControl : UserControl {
        /// <summary>
        /// Layer that saving writes into; while it is null, saving only reports "No marker layer".
        /// </summary>
        private RectangleLayer _featureLayer;
        private const string TextApply = "Apply";
        private bool _displayChanged;

        #region ************ Event ************

        /// <summary>Occurs when the layer properties changed </summary>
        public event EventHandler LayerPropertiesChanged;

        #endregion

        #region ************ Properties ************

        /// <summary>Gets or sets the title . </summary>
        /// <value>The title . </value>
        public string Title {
            get => titleGroupBox.Text;
            set {
                titleGroupBox.Text = value;
            }
        }

        #endregion

        #region ************ Construction ************

        public RectangleLayerPropertiesControl() {
            InitializeComponent();

            // All change sources share OnDisplaySettingsChanged, so a new input only needs one
            // more subscription here.
            defaultDisplaySettingsControl.DisplaySettingsChanged += OnDisplaySettingsChanged;
            highlightDisplaySettingsControl.DisplaySettingsChanged += OnDisplaySettingsChanged;

            draggableCheckBox.CheckedChanged += OnDisplaySettingsChanged;
            editableCheckBox.CheckedChanged += OnDisplaySettingsChanged;
            visibleCheckBox.CheckedChanged += OnDisplaySettingsChanged;
            doubleClickableCheckBox.CheckedChanged += OnDisplaySettingsChanged;
            clickableCheckBox.CheckedChanged += OnDisplaySettingsChanged;
            inspectableCheckBox.CheckedChanged += OnDisplaySettingsChanged;
            zIndexTextBox.TextChanged += OnDisplaySettingsChanged;

            refreshButton.Click += OnRefreshButtonClick;
            saveButton.Click += OnSaveButton_Click;
        }

        /// <summary>
        /// Returns early while _displayChanged is set, leaving the button text as it is.
        /// </summary>
        private void OnDisplaySettingsChanged(object sender, EventArgs e) {
            if (_displayChanged) {
                return;
            }
            saveButton.Text = TextApply;
        }

        #endregion

        #region ************ Implement IDisposable ************

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Checks run in order (layer, empty, parse, negative), and each failure returns before the
        /// layer is touched. For example, "-3" parses to -3, fails p &lt; 0, and the box is reset
        /// to "0". That reset fires TextChanged, which relabels the button.
        /// </summary>
        private void OnSaveButton_Click(object sender, EventArgs e) {
            errorLabel.Text = "";
            if (_featureLayer == null) {
                errorLabel.Text = "No marker layer";
                return;
            }

            if (string.IsNullOrEmpty(zIndexTextBox.Text)) {
                zIndexTextBox.Text = "0";
                errorLabel.Text = "ZIndex can't be empty";
                return;
            }
            if (!int.TryParse(zIndexTextBox.Text, out var p)) {
                errorLabel.Text = "Invalid ZIndex";
                zIndexTextBox.Text = "0";
                return;
            }
            if (p < 0) {
                errorLabel.Text = "Invalid ZIndex";
                zIndexTextBox.Text = "0";
                return;
            }

            try {
                saveButton.Text = TextApply;
                // Both controls must copy their UI into DisplaySettings here, or the next two
                // lines would hand the layer stale values.
                highlightDisplaySettingsControl.SaveDisplaySettingsFromUi();  //update display settings from ui
                defaultDisplaySettingsControl.SaveDisplaySettingsFromUi();  //update display settings from ui
                _featureLayer.DisplaySettings = defaultDisplaySettingsControl.DisplaySettings;
                _featureLayer.HighlightDisplaySettings = highlightDisplaySettingsControl.DisplaySettings;

                _featureLayer.Visible = visibleCheckBox.Checked;
                _featureLayer.Clickable = clickableCheckBox.Checked;
                _featureLayer.Draggable = draggableCheckBox.Checked;
                _featureLayer.Editable = editableCheckBox.Checked;
                _featureLayer.DoubleClickable = doubleClickableCheckBox.Checked;
                _featureLayer.Inspectable = inspectableCheckBox.Checked;

                _featureLayer.ZIndex = p;

                // Raised only after every assignment succeeds; an exception from any setter skips
                // it and shows its message instead.
                LayerPropertiesChanged?.Invoke(this, new EventArgs());
            } catch (Exception ex) {
                errorLabel.Text = ex.Message;
            }
        }

        private void OnRefreshButtonClick(object sender, EventArgs e) {
            RefreshUi();
        }
    }
}
