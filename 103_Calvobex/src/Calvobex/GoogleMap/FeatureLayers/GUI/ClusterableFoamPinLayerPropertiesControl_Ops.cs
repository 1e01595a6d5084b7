/*
 * Binds a ClusterableFoamPinLayer to the editors built in InitializeComponent. Setting Layer
 * stores it and calls InitialiseController, and the constructor wires each check box, each
 * settings editor and the z-index box to a handler that only marks the commit button caption
 * "Apply *". Clicking addIconButton validates the z-index, copies cluster and marker settings plus
 * the flags into the layer, then raises LayerPropertiesChanged; applyButton reruns
 * InitialiseController. The two headers collapse or expand their tab controls and resize this
 * control by that tab control's height.
 */
using System;
using System.Windows.Forms;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    public partial class ClusterableFoamPinLayerPropertiesControl : UserControl
    {
        /// <summary>
        /// Raised after a commit has written every value to the layer; not raised when validation
        /// fails or an assignment throws.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;

        private const string CopyPropertiesCaption = "Apply";

        private ClusterableFoamPinLayer _layer;

        /// <summary>
        /// While true, edits to the controls do not add the pending-changes marker to the commit
        /// caption.
        /// </summary>
        private bool _doNotHandleChanges;

        public ClusterableFoamPinLayer Layer
        {
            get { return _layer; }
            set
            {
                // The layer must be stored before InitialiseController runs so that the call sees
                // the new layer.
                _layer = value;
                InitialiseController();
            }
        }

        #region Constructors

        public ClusterableFoamPinLayerPropertiesControl()
        {
            InitializeComponent();

            // Hidden without adjusting Height; only HandleContentChanged resizes the control when
            // it toggles.
            generalPropertiesTabControl.Visible = false;
            clusterSettingsContentControl.SetContent(false);
            _doNotHandleChanges = false;

            generalPropertiesContentControl.ContentChanged += HandleContentChanged;
            clusterSettingsContentControl.ContentChanged += HandleClusterContentChanged;

            visibleCheckBox.CheckedChanged += HandleControlStateChanged;

            inspectableCheckBox.CheckedChanged += HandleControlStateChanged;

            doubleClickableCheckBox.CheckedChanged += HandleControlStateChanged;

            showDescriptionCheckBox.CheckedChanged += HandleControlStateChanged;

            draggableCheckBox.CheckedChanged += HandleControlStateChanged;

            markerDisplaySettingsControl1.DisplaySettingsChanged += HandleControlStateChanged;

            markerDisplaySettingsControl2.DisplaySettingsChanged += HandleControlStateChanged;

            defaultDisplaySettingsControl.DisplaySettingsChanged += HandleControlStateChanged;
            clusterInspectableCheckBox.CheckedChanged += HandleControlStateChanged;

            clickableCheckBox.CheckedChanged += HandleControlStateChanged;

            clusterClickableCheckBox.CheckedChanged += HandleControlStateChanged;

            highlightDisplaySettingsControl.DisplaySettingsChanged += HandleControlStateChanged;

            zIndexTextBox.TextChanged += HandleControlStateChanged;
            addIconButton.Click += HandleAddButtonClicked;

            applyButton.Click += HandleApplyButtonClicked;
        }

        #endregion

        private void HandleContentChanged(object sender, ContentChangedEventArgs e)
        {
            if (!e.Added)
            {
                // Height is read before hiding so the control shrinks by the tab control's full
                // height, e.g. 301 − 274 = 27.
                var dy = generalPropertiesTabControl.Height;
                Height -= dy;
                generalPropertiesTabControl.Visible = e.Added;
            }
            else
            {
                // Shown first, then its height is added back to this control.
                generalPropertiesTabControl.Visible = e.Added;
                var dy = generalPropertiesTabControl.Height;
                Height += dy;
            }
        }

        private void HandleClusterContentChanged(object sender, ContentChangedEventArgs e)
        {
            if (!e.Added)
            {
                clusterSettingsTabControl.Visible = e.Added;
                int dy = clusterSettingsTabControl.Height ;
                Height -= dy;
            }
            else
            {
                clusterSettingsTabControl.Visible = e.Added;
                int dy = clusterSettingsTabControl.Height ;
                Height += dy;
            }
        }

        /// <summary>
        /// Appends " *" to the commit caption, e.g. "Apply *", to flag edits that are not yet in
        /// the layer.
        /// </summary>
        private void HandleControlStateChanged(object sender, EventArgs e)
        {
            if (_doNotHandleChanges)
            {
                return;
            }
            addIconButton.Text = CopyPropertiesCaption + " *";
        }

        /// <summary>
        /// Checks run in order: a layer must be set, then the z-index must be non-empty, parse as
        /// an int and be at least 0. For example, "12" gives z = 12, while "-3" parses but is
        /// rejected and "abc" fails TryParse.
        /// </summary>
        private void HandleAddButtonClicked(object sender, EventArgs e)
        {
            errorLabel.Text = "";

            if (_layer == null)
            {
                errorLabel.Text = "No layer is selected";
                return;
            }
            if (string.IsNullOrEmpty(zIndexTextBox.Text))
            {
                errorLabel.Text = "Please enter the Z - Index";
                // Clearing the box raises TextChanged, which re-marks the caption as pending
                // unless changes are suppressed.
                zIndexTextBox.Text = "";
                return;
            }

            int z;
            // Uses the current culture, so leading and trailing whitespace and a sign are
            // accepted.
            if (int.TryParse(zIndexTextBox.Text, out z) != true)
            {
                errorLabel.Text = "Z - Index is not an integer";
                zIndexTextBox.Text = "";
                return;
            }
            if(z < 0)
            {
                errorLabel.Text = "Z - Index is not an integer";
                zIndexTextBox.Text = "";
                return;
            }
            try
            {
                // The caption is reset before saving; if a later step throws, the caption stays
                // reset.
                addIconButton.Text = CopyPropertiesCaption;

                // Each editor must copy its UI into its DisplaySettings before that object is
                // handed to the layer, or stale values would be assigned.
                defaultDisplaySettingsControl.SaveDisplaySettingsFromUi();

                highlightDisplaySettingsControl.SaveDisplaySettingsFromUi();

                _layer.ClusterDisplaySettings = defaultDisplaySettingsControl.DisplaySettings;

                _layer.ClusterHighlightDisplaySettings = highlightDisplaySettingsControl.DisplaySettings;

                _layer.ClusterInspectable = clusterInspectableCheckBox.Checked;

                _layer.ClusterClickable = clusterClickableCheckBox.Checked;

                markerDisplaySettingsControl1.SaveDisplaySettingsFromUi();

                markerDisplaySettingsControl2.SaveDisplaySettingsFromUi();

                _layer.DisplaySettings = markerDisplaySettingsControl1.DisplaySettings;

                _layer.HighlightDisplaySettings = markerDisplaySettingsControl2.DisplaySettings;

                _layer.ShowDescription = showDescriptionCheckBox.Checked;

                _layer.Inspectable = inspectableCheckBox.Checked;

                _layer.Clickable = clickableCheckBox.Checked;

                _layer.DoubleClickable = doubleClickableCheckBox.Checked;

                _layer.Visible = visibleCheckBox.Checked;

                _layer.Draggable = draggableCheckBox.Checked;

                _layer.ZIndex = z;

                // Skips raising the event when no handler is attached.
                if (LayerPropertiesChanged == null) return;
                LayerPropertiesChanged(this, new EventArgs());
            }
            catch (Exception ex)
            {
                // Properties assigned before the exception keep their new values; only the message
                // is shown.
                errorLabel.Text = ex.Message;
            }
        }

        private void HandleApplyButtonClicked(object sender, EventArgs e)
        {
            InitialiseController();
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only for managed disposal and when it exists, then
            // lets the base release the rest.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
