/*
 * Lets the user edit a ClusterableCharPinLayer's settings, its visibility, Z-index, interaction
 * flags and normal and highlighted display settings for both markers and clusters.
 * LoadLayerProperties copies the layer's values into the controls, and ApplyButton_Click validates
 * the Z-index and writes them back, raising LayerPropertiesChanged once every assignment has
 * succeeded. The isLoading flag is shared between loading and OnPropertyValueChanged so that
 * filling the controls does not count as a user edit. Two ContentControls collapse or expand the
 * cluster and marker tab controls, and the user control's height is resized to match.
 */
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI.Events;
using System;
using System.Linq;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    /// <summary>
    /// Provides a user control to edit a <see cref="ClusterableCharPinLayer"/>'s properties.
    /// </summary>
    public partial class ClusterableCharPinLayerPropertiesControl : UserControl
    {
        /// <summary>
        /// The title of the user control.
        /// </summary>
        public string Title
        {
            get { return detailsGroupBox.Text; }
            set { detailsGroupBox.Text = value; }
        }


        /// <summary>
        /// Occurs when the layer's properties have changed.
        /// </summary>
        public event System.EventHandler LayerPropertiesChanged;

        /// <summary>
        /// Not referenced below; the button texts are written as literals.
        /// </summary>
        private const string ApplyText = "Apply";

        /// <summary>
        /// When null, LoadLayerProperties and ApplyButton_Click do nothing but show a message.
        /// </summary>
        ClusterableCharPinLayer layer = null;
        /// <summary>
        /// True only while LoadLayerProperties fills the controls, so the change handlers can tell
        /// programmatic updates from user edits.
        /// </summary>
        bool isLoading = false;

        /// <summary>
        /// Initiates an instance of <see cref="ClusterableCharPinLayerPropertiesControl"/>.
        /// </summary>
        public ClusterableCharPinLayerPropertiesControl()
        {
            // Must run first, because every control subscribed below is created there.
            InitializeComponent();

            displaySettingsControl.DisplaySettingsChanged += OnPropertyValueChanged;
            highlightDisplaySettingsControl.DisplaySettingsChanged += OnPropertyValueChanged;

            clusterDisplaySettingsControl.DisplaySettingsChanged += OnPropertyValueChanged;
            clusterHighlightDisplaySettingsControl.DisplaySettingsChanged += OnPropertyValueChanged;

            clusterSettingsContentControl.ContentChanged += ClusterSettingsContentChanged;
            markerSettingsContentControl.ContentChanged += MarkerSettingsContentChanged;

            // The cluster tab control starts hidden, so ClusterSettingsContentChanged must see
            // Added true before it grows the control and shows the tabs.
            clusterDisplaySettingsTabControl.Visible = false;

            zIndexTextBox.TextChanged += OnPropertyValueChanged;

            draggableCheckBox.CheckedChanged += OnPropertyValueChanged;
            inspectableCheckBox.CheckedChanged += OnPropertyValueChanged;
            clickableCheckBox.CheckedChanged += OnPropertyValueChanged;
            doubleClickableCheckBox.CheckedChanged += OnPropertyValueChanged;
            showDescriptionCheckBox.CheckedChanged += OnPropertyValueChanged;
            visibleCheckBox.CheckedChanged += OnPropertyValueChanged;
            clusterInspectableCheckBox.CheckedChanged += OnPropertyValueChanged;
            clusterClickableCheckBox.CheckedChanged += OnPropertyValueChanged;

            applyButton.Click += ApplyButton_Click;
            reloadButton.Click += ReloadButton_Click;

            isLoading = false;

            // Called last, after MarkerSettingsContentChanged is attached, so any ContentChanged
            // this raises already resizes the control.
            markerSettingsContentControl.SetContent(false);
        }


        /// <summary>
        /// Copies every layer property into its control, which discards unsaved edits.
        /// </summary>
        private void LoadLayerProperties()
        {
            if ((layer == null) == false)
            {
                messageLabel.Text = "";

                applyButton.Text = "Apply";
                // While true, each CheckedChanged, TextChanged or DisplaySettingsChanged raised by
                // the assignments below is ignored by OnPropertyValueChanged.
                isLoading = true;

                visibleCheckBox.Checked = layer.Visible;
                zIndexTextBox.Text = layer.ZIndex.ToString();

                displaySettingsControl.DisplaySettings = layer.DisplaySettings;
                highlightDisplaySettingsControl.DisplaySettings = layer.HighlightDisplaySettings;

                clusterDisplaySettingsControl.DisplaySettings = layer.ClusterDisplaySettings;
                clusterHighlightDisplaySettingsControl.DisplaySettings = layer.ClusterHighlightDisplaySettings;

                clickableCheckBox.Checked = layer.Clickable;
                doubleClickableCheckBox.Checked = layer.DoubleClickable;
                draggableCheckBox.Checked = layer.Draggable;
                showDescriptionCheckBox.Checked = layer.ShowDescription;
                inspectableCheckBox.Checked = layer.Inspectable;

                clusterClickableCheckBox.Checked = layer.ClusterClickable;
                clusterInspectableCheckBox.Checked = layer.ClusterInspectable;

                isLoading = false;
            }
            else
            {
                messageLabel.Text = "No feature. Please select one!";
            }
        }

        /// <summary>
        /// Shows or hides the cluster tab control and changes this control's height by that tab
        /// control's Height, so a collapse then an expand restores the original size. For example,
        /// with the designer sizes, 295 minus 242 gives 53.
        /// </summary>
        private void ClusterSettingsContentChanged(object sender, ContentChangedEventArgs e)
        {
            int b;
            bool y = e.Added;

            if (y == true)
            {
                b = 1;
            }
            else
            {
                b = 0;
            }

            // On removal the tabs are hidden before the height shrinks, and on addition the height
            // grows before they are shown.
            if (b == 0)
            {
                clusterDisplaySettingsTabControl.Visible = e.Added;

                this.Height -= clusterDisplaySettingsTabControl.Height;
            }
            else
            {
                this.Height += clusterDisplaySettingsTabControl.Height;

                clusterDisplaySettingsTabControl.Visible = e.Added;
            }
        }

        /// <summary>
        /// Same collapse and expand logic as ClusterSettingsContentChanged, applied to the marker
        /// tab control.
        /// </summary>
        private void MarkerSettingsContentChanged(object sender, ContentChangedEventArgs e)
        {
            int c;
            bool y = e.Added;

            if (y == true)
            {
                c = 1;
            }
            else
            {
                c = 0;
            }

            if (c == 0)
            {
                markerDisplaySettingsTabControl.Visible = e.Added;

                this.Height -= markerDisplaySettingsTabControl.Height;
            }
            else
            {
                this.Height += markerDisplaySettingsTabControl.Height;

                markerDisplaySettingsTabControl.Visible = e.Added;
            }
        }

        /// <summary>
        /// Any user edit relabels the button back to "Apply", undoing the "Disable" label that a
        /// successful apply leaves.
        /// </summary>
        private void OnPropertyValueChanged(object sender, EventArgs e)
        {
            bool y = isLoading;

            int c;
            if (y == true)
            {
                c = 1;
            }
            else
            {
                c = 0;
            }

            if (c == 1)
            {
                return;
            }

            applyButton.Text = "Apply";
        }

        /// <summary>
        /// Validates the Z-index, then writes every control value to the layer.
        /// </summary>
        private void ApplyButton_Click(object sender, EventArgs e)
        {
            if ((layer == null) == false)
            {
                messageLabel.Text = "";

                // Rejected inputs clear the box and return before anything is written to the
                // layer.
                if (zIndexTextBox.Text == "")
                {
                    messageLabel.Text = "Please specify a value for the Z-Index! Cannot be empty!";

                    zIndexTextBox.Text = "";

                    return;
                }

                // TryParse rejects text such as "abc", "1.5" or a value outside the int range.
                if (int.TryParse(zIndexTextBox.Text, out int zIndexAsInt) == false)
                {
                    messageLabel.Text = "Please specify a whole number for the Z-Index! Your input is not a number at all!";

                    zIndexTextBox.Text = "";

                    return;
                }

                // Zero passes this check, and only values such as "-3" are rejected.
                if (zIndexAsInt < 0)
                {
                    messageLabel.Text = "Please specify a whole number for the Z-Index! Numbers must be positive!";

                    zIndexTextBox.Text = "";

                    return;
                }


                // Set before the try block, so the label stays "Disable" even if an assignment
                // below throws.
                applyButton.Text = "Disable";

                try
                {
                    // Each settings control saves its UI into its DisplaySettings object before
                    // that object is read and assigned to the layer.
                    clusterHighlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                    layer.ClusterHighlightDisplaySettings = clusterHighlightDisplaySettingsControl.DisplaySettings;

                    clusterDisplaySettingsControl.SaveDisplaySettingsFromUi();
                    layer.ClusterDisplaySettings = clusterDisplaySettingsControl.DisplaySettings;

                    displaySettingsControl.SaveDisplaySettingsFromUi();
                    layer.DisplaySettings = displaySettingsControl.DisplaySettings;

                    highlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                    layer.HighlightDisplaySettings = highlightDisplaySettingsControl.DisplaySettings;


                    layer.Visible = visibleCheckBox.Checked;

                    layer.ZIndex = zIndexAsInt;


                    layer.Clickable = clickableCheckBox.Checked;
                    layer.DoubleClickable = doubleClickableCheckBox.Checked;
                    layer.Draggable = draggableCheckBox.Checked;
                    layer.ShowDescription = showDescriptionCheckBox.Checked;
                    layer.Inspectable = inspectableCheckBox.Checked;

                    layer.ClusterClickable = clusterClickableCheckBox.Checked;
                    layer.ClusterInspectable = clusterInspectableCheckBox.Checked;


                    // A local copy of the delegate is taken so the null check and the call see the
                    // same handler list.
                    var externalResult = LayerPropertiesChanged;

                    if (!(externalResult == null))
                    {
                        // Reached only if every assignment above succeeded.
                        externalResult(this, new System.EventArgs());
                    }
                }
                catch (Exception ex1)
                {
                    // Assignments made before the failing one are not rolled back, so the layer
                    // can be left partly updated.
                    messageLabel.Text = ex1.Message;
                }
            }
            else
            {
                messageLabel.Text = "No feature selected (for change). Please select one from the 'Annotation features' above or 'Annotations' pane below!";
            }
        }

        /// <summary>
        /// Reloads from the layer, which replaces any unapplied edits in the controls.
        /// </summary>
        private void ReloadButton_Click(object sender, EventArgs e)
        {
            LoadLayerProperties();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            var components = this.components;

            bool y;
            // The container is disposed only on an explicit Dispose call and only if it exists.
            if (disposing == true)
            {
                y = (!(components == null));
            }
            else
            {
                y = false;
            }

            if (y == true)
            {
                components.Dispose();
            }

            // Always called, so the base UserControl releases its own resources in both cases.
            base.Dispose(disposing);
        }
    }
}
