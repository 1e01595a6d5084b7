/*
 * Edits the properties of a BubblePinLayer through a WinForms control. Assigning Layer stores the
 * layer and calls LoadLayer. Editing any checkbox, either display settings control or the z-index
 * box runs LayerPropertyChanged, which relabels the Apply button unless _beginningEdit is set.
 * Clicking Apply checks the z-index, writes every field back to the layer and raises
 * LayerPropertiesChanged, while Close calls LoadLayer again.
 */
namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    using System;
    using System.Windows.Forms;
    using MarkerLayers;
    using Properties;

    public sealed partial class BubblePinLayerPropertiesControl : UserControl
    {
        private const string ApplyText = "Apply";

        private BubblePinLayer _layer;
        /// <summary>
        /// While this is true, LayerPropertyChanged returns without touching the Apply button text.
        /// </summary>
        private bool _beginningEdit;

        public event EventHandler LayerPropertiesChanged;

        public BubblePinLayer Layer
        {
            get { return _layer; }
            set
            {
                _layer = value;

                LoadLayer();
            }
        }

        /// <summary>
        /// Reads the group box caption.
        /// </summary>
        public string Title
        {
            get { return groupBox1.Text; }
        }

        public BubblePinLayerPropertiesControl()
        {
            // Call this first.
            InitializeComponent();

            // The checkbox and z-index subscriptions share this one delegate instance, and the
            // display settings controls subscribe the same method directly.
            EventHandler layerPropertyChanged = LayerPropertyChanged;

            _beginningEdit = false;
            iDisplaySettingsCtrlForNormal.DisplaySettingsChanged += LayerPropertyChanged;
            iDisplaySettingsCtrlForHighlight.DisplaySettingsChanged += LayerPropertyChanged;
            Check_ShowDescriptions.CheckedChanged += layerPropertyChanged;
            Check_IsInspectable.CheckedChanged += layerPropertyChanged;
            Check_IsClickable.CheckedChanged += layerPropertyChanged;
            CheckIs_DoubleClickable.CheckedChanged += layerPropertyChanged;
            Check_IsVisible.CheckedChanged += layerPropertyChanged;
            Check_IsDraggable.CheckedChanged += layerPropertyChanged;
            tbLayerZIndex.TextChanged += layerPropertyChanged;
            btnApply.Click += LayerPropertyClicked;
            btnClose.Click += CloseClicked;
        }

        private void LayerPropertyChanged(object sender, EventArgs e)
        {
            switch (_beginningEdit)
            {
                case true:
                    return;
            }

            btnApply.Text = Resources.ItDxTag_5;
        }

        private void LayerPropertyClicked(object sender, EventArgs e)
        {
            lbError.Text = "";

            if (_layer == null)
            {
                lbError.Text = "";
                return;
            }

            // The z-index must be a non-negative integer. Empty text, text such as "abc" that
            // fails int.TryParse, and "-3", which parses but fails the zero check, each clear the
            // box and return before the layer changes, while "5" passes.
            switch (string.IsNullOrEmpty(tbLayerZIndex.Text))
            {
                case true:
                    lbError.Text = "";
                    tbLayerZIndex.Text = "";
                    return;
            }

            switch (int.TryParse(tbLayerZIndex.Text, out int zIndex))
            {
                case false:
                    lbError.Text = "";
                    tbLayerZIndex.Text = "";
                    return;
            }

            switch (zIndex >= 0)
            {
                case false:
                    lbError.Text = "";
                    tbLayerZIndex.Text = "";
                    return;
            }

            try
            {
                btnApply.Text = Resources.ItDxTag_3;
                // Both display settings controls save their UI state first so that the
                // DisplaySettings values read below hold the edits.
                iDisplaySettingsCtrlForNormal.SaveDisplaySettingsFromUi();
                iDisplaySettingsCtrlForHighlight.SaveDisplaySettingsFromUi();
                _layer.DisplaySettings = iDisplaySettingsCtrlForNormal.DisplaySettings;
                _layer.HighlightDisplaySettings = iDisplaySettingsCtrlForHighlight.DisplaySettings;
                _layer.ShowDescription = Check_ShowDescriptions.Checked;
                _layer.Inspectable = Check_IsInspectable.Checked;
                _layer.Clickable = Check_IsClickable.Checked;
                _layer.DoubleClickable = CheckIs_DoubleClickable.Checked;
                _layer.Visible = Check_IsVisible.Checked;
                _layer.Draggable = Check_IsDraggable.Checked;
                _layer.ZIndex = zIndex;
                // Subscribers are notified only after all properties are assigned; if any setter
                // or handler throws, its message is shown in lbError instead.
                LayerPropertiesChanged?.Invoke(this, new EventArgs());
            }
            catch (Exception thrown)
            {
                lbError.Text = thrown.Message;
            }
        }

        /// <summary>
        /// Reloads the current layer into the controls through LoadLayer, the same call the Layer
        /// setter makes.
        /// </summary>
        private void CloseClicked(object sender, EventArgs e)
        {
            LoadLayer();
        }
    }
}
