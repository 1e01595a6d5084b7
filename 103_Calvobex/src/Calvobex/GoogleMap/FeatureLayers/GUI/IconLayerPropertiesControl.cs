/*
 * An editing panel for an IconLayer: it copies the layer's settings into checkboxes, a z-index
 * text box and two icon display settings editors, then writes them back on Apply. Setting Layer or
 * clicking Properties runs UpdateUi, which fills the controls while _updatingUi keeps OnChange
 * silent. Any later user edit puts an asterisk on the Apply caption. Apply validates the z-index,
 * saves both display settings editors, writes each field to the layer and raises
 * LayerPropertiesChanged. Validation failures and thrown exceptions are shown in the red info
 * label.
 */
using System;
using System.Windows.Forms;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    public partial class IconLayerPropertiesControl : UserControl
    {
        /// <summary>
        /// True only while UpdateUi writes into the controls, so the change events that this
        /// writing raises do not mark the panel as edited.
        /// </summary>
        private bool _updatingUi;
        private IconLayer _iconLayer;
        private const string ApplyText = "Apply";

        public event EventHandler LayerPropertiesChanged;

        public IconLayerPropertiesControl()
        {
            InitializeComponent();

            chkVisible.CheckedChanged += OnChange;
            chkShowDescription.CheckedChanged += OnChange;
            chkInspectable.CheckedChanged += OnChange;
            chkClickable.CheckedChanged += OnChange;
            chkDraggable.CheckedChanged += OnChange;
            chkDoubleClickable.CheckedChanged += OnChange;
            txtZIndex.TextChanged += OnChange;

            iconDisplaySettingsControl.DisplaySettingsChanged += OnChange;
            iconHighlightDisplaySettingsControl.DisplaySettingsChanged += OnChange;

            btnApply.Click += BtnApply_Click;
            btnLayerProperties.Click += BtnLayerProperties_Click;
        }

        /// <summary>
        /// Assigning a layer refreshes the controls at once. Assigning null only clears the info
        /// label, so the controls keep showing the previous layer's values.
        /// </summary>
        public IconLayer Layer
        {
            set
            {
                _iconLayer = value;
                UpdateUi();
            }

            get { return _iconLayer; }
        }

        public string Title
        {
            get { return groupBox.Text; }
        }

        private void UpdateUi()
        {
            if (_iconLayer == null)
            {
                labelInfo.Text = "";
                return;
            }

            _updatingUi = true;

            iconHighlightDisplaySettingsControl.DisplaySettings = _iconLayer.HighlightDisplaySettings;
            chkVisible.Checked = _iconLayer.Visible;
            chkInspectable.Checked = _iconLayer.Inspectable;
            chkClickable.Checked = _iconLayer.Clickable;
            iconDisplaySettingsControl.DisplaySettings = _iconLayer.DisplaySettings;
            txtZIndex.Text = _iconLayer.ZIndex.ToString();
            chkShowDescription.Checked = _iconLayer.ShowDescription;
            btnApply.Text = ApplyText;
            chkDraggable.Checked = _iconLayer.Draggable;
            chkDoubleClickable.Checked = _iconLayer.DoubleClickable;

            labelInfo.Text = "";

            _updatingUi = false;
        }

        private void BtnApply_Click(object sender, EventArgs e)
        {
            ApplyUiToLayer();
        }

        private void OnChange(object sender, EventArgs e)
        {
            if (_updatingUi)
            {
                return;
            }

            // The caption is rebuilt from ApplyText each time, so repeated edits still give
            // "*Apply" and never "**Apply".
            btnApply.Text = "*" + ApplyText;
        }

        private void BtnLayerProperties_Click(object sender, EventArgs e)
        {
            // Reloads the controls from the layer, which discards unapplied edits and restores the
            // plain Apply caption.
            UpdateUi();
        }

        private void ApplyUiToLayer()
        {
            labelInfo.Text = "";

            if (_iconLayer == null)
            {
                labelInfo.Text = "Invalid Icon Layer";
                return;
            }

            // Each failed check puts the layer's current ZIndex back into the box and stops before
            // anything is written. For example, "abc" fails TryParse, "-1" fails the sign check,
            // and "0" passes.
            if (string.IsNullOrEmpty(txtZIndex.Text))
            {
                txtZIndex.Text = _iconLayer.ZIndex.ToString();
                labelInfo.Text = "Z Order can not be empty";
                return;
            }

            if (int.TryParse(txtZIndex.Text, out var i) == false)
            {
                labelInfo.Text = "Z Order has to be an integer";
                txtZIndex.Text = _iconLayer.ZIndex.ToString();
                return;
            }

            if (i < 0)
            {
                labelInfo.Text = "Z Order has to be larger than zero";
                txtZIndex.Text = _iconLayer.ZIndex.ToString();
                return;
            }

            try
            {
                btnApply.Text = "Applying";

                // The editor's pending UI values are saved into its DisplaySettings before that
                // object is read and assigned to the layer. The same order is used for the normal
                // display settings below.
                iconHighlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                _iconLayer.Inspectable = chkInspectable.Checked;

                _iconLayer.HighlightDisplaySettings = iconHighlightDisplaySettingsControl.DisplaySettings;
                _iconLayer.Visible = chkVisible.Checked;
                _iconLayer.Draggable = chkDraggable.Checked;
                iconDisplaySettingsControl.SaveDisplaySettingsFromUi();
                _iconLayer.ZIndex = i;
                _iconLayer.ShowDescription = chkShowDescription.Checked;
                _iconLayer.DisplaySettings = iconDisplaySettingsControl.DisplaySettings;
                _iconLayer.Clickable = chkClickable.Checked;
                _iconLayer.DoubleClickable = chkDoubleClickable.Checked;

                // This is reached only if every assignment succeeded. If a setter throws, the
                // assignments already made stay on the layer, no event fires and the caption
                // remains "Applying".
                LayerPropertiesChanged?.Invoke(this, new EventArgs());
            }
            catch (Exception ex)
            {
                labelInfo.Text = ex.Message;
            }
        }
    }
}
