/*
 * Hosts the editing controls for a CircleLayer's properties and tracks pending edits. Assigning
 * Layer stores the layer and refreshes the controls through UpdateView, which Revert also calls.
 * Each checkbox, the title box and both display-settings editors feed UpdateDirty, which marks the
 * Apply button with an asterisk.
 */
using System;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	public partial class CircleLayerPropertiesControl : UserControl
	{
		#region --  Members --

		private CircleLayer _CircleLayer;
		/// <summary>
		/// Read by UpdateDirty: while it is false, each edit sets the Apply button text to
		/// "Apply*".
		/// </summary>
		private bool _ApplyStatusChanged;

		private const string ApplyStatus = "Apply";

		#endregion

		#region -- Events --

		public event EventHandler LayerPropertiesChanged;

		#endregion

		#region -- Encapsulated Properties --

		public CircleLayer Layer {
			get { return _CircleLayer; }
			set {
				_CircleLayer = value;
				// The refresh runs after the field is stored, so it sees the new layer.
				UpdateView();
			}
		}
		public string Title {
			get { return grpLayer.Text; }
			set { grpLayer.Text = value; }
		}

		#endregion

		#region -- Construction --

		public CircleLayerPropertiesControl() {
			InitializeComponent();
			// Subscribed after InitializeComponent, because the controls exist only once it has
			// run.
			chkShowFill.CheckedChanged += UpdateDirty;
			chkShowFillInLegend.CheckedChanged += UpdateDirty;
			chkShowSelected.CheckedChanged += UpdateDirty;
			chkLabel.CheckedChanged += UpdateDirty;
			fillDisplaySettings.DisplaySettingsChanged += UpdateDirty;
			selectedFillDisplaySettings.DisplaySettingsChanged += UpdateDirty;
			chkShowTitleInLegend.CheckedChanged += UpdateDirty;
			chkShowSelectedInLegend.CheckedChanged += UpdateDirty;

			btnApply.Click += HandleApplyButtonClicked;
			btnRevert.Click += HandleRevertButtonClicked;
			txtTitle.TextChanged += UpdateDirty;
		}

		/// <summary>
		/// Reverting reruns the same refresh that assigning Layer does.
		/// </summary>
		void HandleRevertButtonClicked(object sender, EventArgs e) {
			UpdateView();
		}

		private void UpdateDirty(object sender, EventArgs e) {
			if (!_ApplyStatusChanged) {
				btnApply.Text = ApplyStatus + '*';
			}
		}
		#endregion
	}

}
