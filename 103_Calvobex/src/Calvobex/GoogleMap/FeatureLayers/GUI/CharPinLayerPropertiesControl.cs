/*
 * Hosts the editing controls for a CharPinLayer. The constructor builds the designer layout, then
 * attaches all six checkboxes, the description box and both display-settings controls to
 * ApplyButtonUpdateRequest. Any edit therefore resets the apply button's caption, unless
 * _trackApplyChanges is true.
 */
using System;
using System.Windows.Forms;

using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    public sealed partial class CharPinLayerPropertiesControl : UserControl
    {
        /// <summary>
        /// Caption written back to the apply button each time an edit is detected.
        /// </summary>
        private const string ApplyButtonText = "Apply";

        private CharPinLayer _layer;
        /// <summary>
        /// While true, edit events leave the apply button's caption unchanged; the constructor
        /// starts it as false.
        /// </summary>
        private bool _trackApplyChanges;

        public event EventHandler LayerPropertiesChanged;

        #region Public Properties

        public CharPinLayer Layer
        {
            get { return _layer; }
            // Assigning a layer also runs the apply-button update.
            set { _layer = value; ApplyButtonUpdateRequest(); }
        }

        public string Title
        {
            get { return grpCharPinLayerProperties.Text; }
            // The title is stored as the group box caption, so it appears as the frame heading.
            set { grpCharPinLayerProperties.Text = value; }
        }

        #endregion

        #region Public Constructors

        public CharPinLayerPropertiesControl()
        {
            // Must run first, because the handlers below attach to controls that it creates.
            InitializeComponent();

            chkVisible.CheckedChanged += ApplyButtonUpdateRequest;
            chkInteractive.CheckedChanged += ApplyButtonUpdateRequest;
            chkCursorVisible.CheckedChanged += ApplyButtonUpdateRequest;
            chkLabelVisible.CheckedChanged += ApplyButtonUpdateRequest;
            chkDraggable.CheckedChanged += ApplyButtonUpdateRequest;
            chkRestrictToWorldExtent.CheckedChanged += ApplyButtonUpdateRequest;

            btnApplyChanges.Click += btnApplyChanges_Click;
            btnTrackApplyChangesIcon.Click += btnTrackApplyChangesIcon_Click;

            _trackApplyChanges = false;

            txtDesc.TextChanged += ApplyButtonUpdateRequest;

            charPinDisplaySettingsControl1.DisplaySettingsChanged += ApplyButtonUpdateRequest;
            charPinDisplaySettingsControl2.DisplaySettingsChanged += ApplyButtonUpdateRequest;
        }

        #endregion

        #region Public Methods

        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on explicit disposal, before the base
            // cleanup runs.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Private Methods

        private void ApplyButtonUpdateRequest(Object sender, EventArgs e)
        {
            // Early return keeps the current caption while tracking is on.
            if (_trackApplyChanges) return;
            btnApplyChanges.Text = ApplyButtonText;
        }
        #endregion

        private void btnTrackApplyChangesIcon_Click(Object sender, EventArgs e)
        {
            ApplyButtonUpdateRequest();
        }
    }
}
