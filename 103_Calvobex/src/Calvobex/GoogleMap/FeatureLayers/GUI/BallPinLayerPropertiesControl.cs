/*
 * Edits the properties of a BallPinLayer through a Windows Forms panel with two display-settings
 * editors on tabs, six check boxes and a Z index box. Any edit relabels the save button "Apply".
 * Clicking it checks the Z index, copies every value onto the layer, relabels the button "Save"
 * and raises LayerPropertiesChanged. Both assigning Layer and clicking Reset call InitControls.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Properties;


namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	public sealed partial class BallPinLayerPropertiesControl : UserControl
	{
		/// <summary>
		/// Caption shown whenever an editor changes, marking edits not yet written to the layer.
		/// </summary>
		private const string CaptionApply = "Apply";

		public event EventHandler LayerPropertiesChanged;

		private BallPinLayer m_Layer;

		/// <summary>
		/// While true, edits leave the save button caption alone; the constructor sets it false.
		/// </summary>
		private bool m_FirstTime;

		/// <summary>
		/// Write-only; each assignment calls InitControls.
		/// </summary>
		public BallPinLayer Layer
		{
			set
			{
				m_Layer = value;
				InitControls();
			}
		}

		public string Title
		{
			get
			{
				return grpLayer.Text;
			}
		}

		public BallPinLayerPropertiesControl()
		{
			components = null;
			InitializeComponent();
			m_FirstTime = false;
			btnDefaultDisplaySettings.DisplaySettingsChanged += OnLayerPropertiesChanged;
			btnHighlightDisplaySettings.DisplaySettingsChanged += OnLayerPropertiesChanged;
			chkShowDescription.CheckedChanged += OnLayerPropertiesChanged;
			chkInspectable.CheckedChanged += OnLayerPropertiesChanged;
			chkClickable.CheckedChanged += OnLayerPropertiesChanged;
			chkDoubleClickable.CheckedChanged += OnLayerPropertiesChanged;
			chkShowLayer.CheckedChanged += OnLayerPropertiesChanged;
			chkDraggable.CheckedChanged += OnLayerPropertiesChanged;
			txtZIndex.TextChanged += OnLayerPropertiesChanged;
			btnSave.Click += OnSave;
			btnReset.Click += OnInitDisplaySettings;
		}

		/// <summary>
		/// Shared handler for every editor's change event; it only relabels the button and never
		/// touches the layer.
		/// </summary>
		private void OnLayerPropertiesChanged(object sender, EventArgs e)
		{
			if (m_FirstTime)
			{
				return;
			}
			btnSave.Text = CaptionApply;
		}

		private void OnSave(object sender, EventArgs e)
		{
			lblStatus.Text = "";
			if (m_Layer == null)
			{
				lblStatus.Text = "No layer selected.";
				return;
			}
			// Each rejected Z index sets the box to "0" and returns before any layer property is
			// written; for example "-3" parses but fails the sign check. Changing the text raises
			// TextChanged, so the caption becomes "Apply" again.
			if (string.IsNullOrEmpty(txtZIndex.Text))
			{
				lblStatus.Text = "Z index cannot be blank.";
				txtZIndex.Text = "0";
				return;
			}
			int zIndex;
			if (!int.TryParse(txtZIndex.Text, out zIndex))
			{
				lblStatus.Text = "Z index is invalid.";
				txtZIndex.Text = "0";
				return;
			}
			if (zIndex < 0)
			{
				lblStatus.Text = "Z index is invalid.";
				txtZIndex.Text = "0";
				return;
			}

			try
			{
				btnSave.Text = "Save";

				// Each editor first saves its UI into its DisplaySettings, which is then assigned
				// to the layer.
				btnDefaultDisplaySettings.SaveDisplaySettingsFromUi();
				btnHighlightDisplaySettings.SaveDisplaySettingsFromUi();
				m_Layer.DisplaySettings = btnDefaultDisplaySettings.DisplaySettings;
				m_Layer.HighlightDisplaySettings = btnHighlightDisplaySettings.DisplaySettings;

				m_Layer.ShowDescription = chkShowDescription.Checked;
				m_Layer.Inspectable = chkInspectable.Checked;
				m_Layer.Clickable = chkClickable.Checked;
				m_Layer.DoubleClickable = chkDoubleClickable.Checked;
				m_Layer.Visible = chkShowLayer.Checked;
				m_Layer.Draggable = chkDraggable.Checked;
				m_Layer.ZIndex = zIndex;

				// The event fires only after every property is assigned. An exception from a
				// setter or handler stops the remaining steps and shows its message, and
				// assignments already made stay on the layer.
				if (LayerPropertiesChanged == null)
				{
					return;
				}
				LayerPropertiesChanged(this, new EventArgs());
			}
			catch (Exception exception)
			{
				lblStatus.Text = exception.Message;
			}
		}

		private void OnInitDisplaySettings(object sender, EventArgs e)
		{
			InitControls();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Builds an 11-row table with the display tabs in row 0, check boxes in rows 1 to 6, Z
		/// index in row 7, status in row 8, a stretching row 9 and the buttons in row 10. Both
		/// editors start from equal settings.
		/// </summary>
		private void InitializeComponent()
		{
			var highlightDisplaySettings = new BallPinDisplaySettings();
			var defaultDisplaySettings = new BallPinDisplaySettings();
			lblZIndex = new System.Windows.Forms.Label();
			tpHighlightDisplaySettings = new System.Windows.Forms.TabPage();
			btnHighlightDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.GUI.BallPinDisplaySettingsControl();
			tpDefaultDisplaySettings = new System.Windows.Forms.TabPage();
			btnDefaultDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.GUI.BallPinDisplaySettingsControl();
			chkDraggable = new System.Windows.Forms.CheckBox();
			lblDraggable = new System.Windows.Forms.Label();
			tlpMain = new TableLayoutPanel();
			chkShowLayer = new System.Windows.Forms.CheckBox();
			lblVisible = new System.Windows.Forms.Label();
			lblDescription = new System.Windows.Forms.Label();
			chkShowDescription = new System.Windows.Forms.CheckBox();
			lblInspectable = new System.Windows.Forms.Label();
			chkInspectable = new System.Windows.Forms.CheckBox();
			lblClickable = new System.Windows.Forms.Label();
			chkClickable = new System.Windows.Forms.CheckBox();
			lblDoubleClickable = new System.Windows.Forms.Label();
			chkDoubleClickable = new System.Windows.Forms.CheckBox();
			lblStatus = new System.Windows.Forms.Label();
			tcContainer = new System.Windows.Forms.TabControl();
			txtZIndex = new System.Windows.Forms.TextBox();
			btnSave = new System.Windows.Forms.Button();
			btnReset = new System.Windows.Forms.Button();
			grpLayer = new System.Windows.Forms.GroupBox();
			tpHighlightDisplaySettings.SuspendLayout();
			tpDefaultDisplaySettings.SuspendLayout();
			tlpMain.SuspendLayout();
			tcContainer.SuspendLayout();
			grpLayer.SuspendLayout();
			SuspendLayout();
			// 
			// lblZIndex
			// 
			lblZIndex.AutoSize = true;
			lblZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
			lblZIndex.Location = new System.Drawing.Point(11, 457);
			lblZIndex.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblZIndex.Name = "lblZIndex";
			lblZIndex.Size = new System.Drawing.Size(175, 30);
			lblZIndex.TabIndex = 26;
			lblZIndex.Text = "Z index:";
			lblZIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tpHighlightDisplaySettings
			// 
			tpHighlightDisplaySettings.BackColor = System.Drawing.SystemColors.Control;
			tpHighlightDisplaySettings.Controls.Add(btnHighlightDisplaySettings);
			tpHighlightDisplaySettings.Location = new System.Drawing.Point(4, 23);
			tpHighlightDisplaySettings.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
			tpHighlightDisplaySettings.Name = "tpHighlightDisplaySettings";
			tpHighlightDisplaySettings.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
			tpHighlightDisplaySettings.Size = new System.Drawing.Size(311, 186);
			tpHighlightDisplaySettings.TabIndex = 1;
			tpHighlightDisplaySettings.Text = "Highlight";
			// 
			// btnHighlightDisplaySettings
			// 
			highlightDisplaySettings.Size = MarkerSizeOption.Smallest;
			highlightDisplaySettings.TextFontFamily = "Tahoma";
			highlightDisplaySettings.TextFontSize = 12;
			highlightDisplaySettings.TextFontStyle = FontStyle.Regular;
			highlightDisplaySettings.TextPosition = MarkerTextPositionOption.AboveMarker;
			btnHighlightDisplaySettings.DisplaySettings = highlightDisplaySettings;
			btnHighlightDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
			btnHighlightDisplaySettings.Location = new System.Drawing.Point(0, 4);
			btnHighlightDisplaySettings.Margin = new System.Windows.Forms.Padding(4);
			btnHighlightDisplaySettings.Name = "btnHighlightDisplaySettings";
			btnHighlightDisplaySettings.Size = new System.Drawing.Size(311, 178);
			btnHighlightDisplaySettings.TabIndex = 13;
			btnHighlightDisplaySettings.Title = "";
			// 
			// tpDefaultDisplaySettings
			// 
			tpDefaultDisplaySettings.BackColor = System.Drawing.SystemColors.Control;
			tpDefaultDisplaySettings.Controls.Add(btnDefaultDisplaySettings);
			tpDefaultDisplaySettings.Location = new System.Drawing.Point(4, 23);
			tpDefaultDisplaySettings.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
			tpDefaultDisplaySettings.Name = "tpDefaultDisplaySettings";
			tpDefaultDisplaySettings.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
			tpDefaultDisplaySettings.Size = new System.Drawing.Size(311, 186);
			tpDefaultDisplaySettings.TabIndex = 0;
			tpDefaultDisplaySettings.Text = "Default";
			// 
			// btnDefaultDisplaySettings
			// 
			defaultDisplaySettings.Size = MarkerSizeOption.Smallest;
			defaultDisplaySettings.TextFontFamily = "Tahoma";
			defaultDisplaySettings.TextFontSize = 12;
			defaultDisplaySettings.TextFontStyle = FontStyle.Regular;
			defaultDisplaySettings.TextPosition = MarkerTextPositionOption.AboveMarker;
			btnDefaultDisplaySettings.DisplaySettings = defaultDisplaySettings;
			btnDefaultDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
			btnDefaultDisplaySettings.Location = new System.Drawing.Point(0, 4);
			btnDefaultDisplaySettings.Margin = new System.Windows.Forms.Padding(4);
			btnDefaultDisplaySettings.Name = "btnDefaultDisplaySettings";
			btnDefaultDisplaySettings.Size = new System.Drawing.Size(311, 178);
			btnDefaultDisplaySettings.TabIndex = 4;
			btnDefaultDisplaySettings.Title = "";
			// 
			// chkDraggable
			// 
			chkDraggable.AutoSize = true;
			tlpMain.SetColumnSpan(chkDraggable, 2);
			chkDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
			chkDraggable.Location = new System.Drawing.Point(201, 419);
			chkDraggable.Margin = new System.Windows.Forms.Padding(4);
			chkDraggable.Name = "chkDraggable";
			chkDraggable.Size = new System.Drawing.Size(184, 30);
			chkDraggable.TabIndex = 40;
			chkDraggable.Text = "";
			chkDraggable.UseVisualStyleBackColor = true;
			// 
			// lblDraggable
			// 
			lblDraggable.AutoSize = true;
			lblDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
			lblDraggable.Location = new System.Drawing.Point(11, 419);
			lblDraggable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblDraggable.Name = "lblDraggable";
			lblDraggable.Size = new System.Drawing.Size(175, 30);
			lblDraggable.TabIndex = 16;
			lblDraggable.Text = "Draggable:";
			lblDraggable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tlpMain
			// 
			tlpMain.ColumnCount = 3;
			tlpMain.ColumnStyles.Add(new ColumnStyle());
			tlpMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			tlpMain.ColumnStyles.Add(new ColumnStyle());
			tlpMain.Controls.Add(lblZIndex, 0, 7);
			tlpMain.Controls.Add(chkDraggable, 1, 6);
			tlpMain.Controls.Add(lblDraggable, 0, 6);
			tlpMain.Controls.Add(chkShowLayer, 1, 5);
			tlpMain.Controls.Add(lblVisible, 0, 5);
			tlpMain.Controls.Add(lblDescription, 0, 1);
			tlpMain.Controls.Add(chkShowDescription, 1, 1);
			tlpMain.Controls.Add(lblInspectable, 0, 2);
			tlpMain.Controls.Add(chkInspectable, 1, 2);
			tlpMain.Controls.Add(lblClickable, 0, 3);
			tlpMain.Controls.Add(chkClickable, 1, 3);
			tlpMain.Controls.Add(lblDoubleClickable, 0, 4);
			tlpMain.Controls.Add(chkDoubleClickable, 1, 4);
			tlpMain.Controls.Add(lblStatus, 0, 8);
			tlpMain.Controls.Add(tcContainer, 0, 0);
			tlpMain.Controls.Add(txtZIndex, 1, 7);
			tlpMain.Controls.Add(btnSave, 1, 10);
			tlpMain.Controls.Add(btnReset, 2, 10);
			tlpMain.Dock = System.Windows.Forms.DockStyle.Fill;
			tlpMain.Location = new System.Drawing.Point(0, 17);
			tlpMain.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
			tlpMain.Name = "tlpMain";
			tlpMain.RowCount = 11;
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			tlpMain.RowStyles.Add(new RowStyle());
			tlpMain.Size = new System.Drawing.Size(319, 242);
			tlpMain.TabIndex = 2;
			// 
			// chkShowLayer
			// 
			chkShowLayer.AutoSize = true;
			tlpMain.SetColumnSpan(chkShowLayer, 2);
			chkShowLayer.Dock = System.Windows.Forms.DockStyle.Fill;
			chkShowLayer.Location = new System.Drawing.Point(201, 381);
			chkShowLayer.Margin = new System.Windows.Forms.Padding(4);
			chkShowLayer.Name = "chkShowLayer";
			chkShowLayer.Size = new System.Drawing.Size(184, 30);
			chkShowLayer.TabIndex = 34;
			chkShowLayer.Text = "";
			chkShowLayer.UseVisualStyleBackColor = true;
			// 
			// lblVisible
			// 
			lblVisible.AutoSize = true;
			lblVisible.Dock = System.Windows.Forms.DockStyle.Fill;
			lblVisible.Location = new System.Drawing.Point(11, 381);
			lblVisible.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblVisible.Name = "lblVisible";
			lblVisible.Size = new System.Drawing.Size(175, 30);
			lblVisible.TabIndex = 33;
			lblVisible.Text = "Visible:";
			lblVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblDescription
			// 
			lblDescription.AutoSize = true;
			lblDescription.Dock = System.Windows.Forms.DockStyle.Fill;
			lblDescription.Location = new System.Drawing.Point(11, 229);
			lblDescription.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblDescription.Name = "lblDescription";
			lblDescription.Size = new System.Drawing.Size(175, 30);
			lblDescription.TabIndex = 6;
			lblDescription.Text = "Description:";
			lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkShowDescription
			// 
			chkShowDescription.AutoSize = true;
			tlpMain.SetColumnSpan(chkShowDescription, 2);
			chkShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
			chkShowDescription.Location = new System.Drawing.Point(201, 229);
			chkShowDescription.Margin = new System.Windows.Forms.Padding(4);
			chkShowDescription.Name = "chkShowDescription";
			chkShowDescription.Size = new System.Drawing.Size(184, 30);
			chkShowDescription.TabIndex = 7;
			chkShowDescription.Text = "";
			chkShowDescription.UseVisualStyleBackColor = true;
			// 
			// lblInspectable
			// 
			lblInspectable.AutoSize = true;
			lblInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
			lblInspectable.Location = new System.Drawing.Point(11, 267);
			lblInspectable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblInspectable.Name = "lblInspectable";
			lblInspectable.Size = new System.Drawing.Size(175, 30);
			lblInspectable.TabIndex = 8;
			lblInspectable.Text = "Inspectable:";
			lblInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkInspectable
			// 
			chkInspectable.AutoSize = true;
			tlpMain.SetColumnSpan(chkInspectable, 2);
			chkInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
			chkInspectable.Location = new System.Drawing.Point(201, 267);
			chkInspectable.Margin = new System.Windows.Forms.Padding(4);
			chkInspectable.Name = "chkInspectable";
			chkInspectable.Size = new System.Drawing.Size(184, 30);
			chkInspectable.TabIndex = 29;
			chkInspectable.Text = "";
			chkInspectable.UseVisualStyleBackColor = true;
			// 
			// lblClickable
			// 
			lblClickable.AutoSize = true;
			lblClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			lblClickable.Location = new System.Drawing.Point(11, 305);
			lblClickable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblClickable.Name = "lblClickable";
			lblClickable.Size = new System.Drawing.Size(175, 30);
			lblClickable.TabIndex = 10;
			lblClickable.Text = "Clickable:";
			lblClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkClickable
			// 
			chkClickable.AutoSize = true;
			tlpMain.SetColumnSpan(chkClickable, 2);
			chkClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			chkClickable.Location = new System.Drawing.Point(201, 305);
			chkClickable.Margin = new System.Windows.Forms.Padding(4);
			chkClickable.Name = "chkClickable";
			chkClickable.Size = new System.Drawing.Size(184, 30);
			chkClickable.TabIndex = 11;
			chkClickable.Text = "";
			chkClickable.UseVisualStyleBackColor = true;
			// 
			// lblDoubleClickable
			// 
			lblDoubleClickable.AutoSize = true;
			lblDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			lblDoubleClickable.Location = new System.Drawing.Point(11, 343);
			lblDoubleClickable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
			lblDoubleClickable.Name = "lblDoubleClickable";
			lblDoubleClickable.Size = new System.Drawing.Size(175, 30);
			lblDoubleClickable.TabIndex = 12;
			lblDoubleClickable.Text = "Double-clickable:";
			lblDoubleClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// chkDoubleClickable
			// 
			chkDoubleClickable.AutoSize = true;
			tlpMain.SetColumnSpan(chkDoubleClickable, 2);
			chkDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
			chkDoubleClickable.Location = new System.Drawing.Point(201, 343);
			chkDoubleClickable.Margin = new System.Windows.Forms.Padding(4);
			chkDoubleClickable.Name = "chkDoubleClickable";
			chkDoubleClickable.Size = new System.Drawing.Size(184, 30);
			chkDoubleClickable.TabIndex = 31;
			chkDoubleClickable.Text = "";
			chkDoubleClickable.UseVisualStyleBackColor = true;
			// 
			// lblStatus
			// 
			lblStatus.AutoSize = true;
			tlpMain.SetColumnSpan(lblStatus, 3);
			lblStatus.Dock = System.Windows.Forms.DockStyle.Fill;
			lblStatus.ForeColor = System.Drawing.Color.Red;
			lblStatus.Location = new System.Drawing.Point(11, 495);
			lblStatus.Margin = new System.Windows.Forms.Padding(11, 4, 8, 4);
			lblStatus.Name = "lblStatus";
			lblStatus.Size = new System.Drawing.Size(300, 30);
			lblStatus.TabIndex = 37;
			lblStatus.Text = "";
			lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tcContainer
			// 
			tlpMain.SetColumnSpan(tcContainer, 3);
			tcContainer.Controls.Add(tpDefaultDisplaySettings);
			tcContainer.Controls.Add(tpHighlightDisplaySettings);
			tcContainer.Dock = System.Windows.Forms.DockStyle.Fill;
			tcContainer.Location = new System.Drawing.Point(0, 4);
			tcContainer.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
			tcContainer.Name = "tcContainer";
			tcContainer.SelectedIndex = 0;
			tcContainer.ShowToolTips = true;
			tcContainer.Size = new System.Drawing.Size(319, 213);
			tcContainer.TabIndex = 3;
			// 
			// txtZIndex
			// 
			tlpMain.SetColumnSpan(txtZIndex, 2);
			txtZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
			txtZIndex.Location = new System.Drawing.Point(201, 457);
			txtZIndex.Margin = new System.Windows.Forms.Padding(4);
			txtZIndex.Name = "txtZIndex";
			txtZIndex.Size = new System.Drawing.Size(184, 30);
			txtZIndex.TabIndex = 36;
			txtZIndex.Text = "";
			// 
			// btnSave
			// 
			btnSave.Dock = System.Windows.Forms.DockStyle.Right;
			btnSave.Image = Resources.BitmapResourceTwo;
			btnSave.Location = new System.Drawing.Point(193, 224);
			btnSave.Margin = new System.Windows.Forms.Padding(4);
			btnSave.Name = "btnSave";
			btnSave.Size = new System.Drawing.Size(98, 34);
			btnSave.TabIndex = 38;
			btnSave.Text = "";
			btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			btnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			btnSave.UseVisualStyleBackColor = true;
			// 
			// btnReset
			// 
			btnReset.Dock = System.Windows.Forms.DockStyle.Fill;
			btnReset.Image = Resources.BitmapResourceFive;
			btnReset.Location = new System.Drawing.Point(299, 224);
			btnReset.Margin = new System.Windows.Forms.Padding(4);
			btnReset.Name = "btnReset";
			btnReset.Size = new System.Drawing.Size(98, 34);
			btnReset.TabIndex = 39;
			btnReset.Text = "Reset";
			btnReset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			btnReset.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
			btnReset.UseVisualStyleBackColor = true;
			// 
			// grpLayer
			// 
			grpLayer.Controls.Add(tlpMain);
			grpLayer.Dock = System.Windows.Forms.DockStyle.Fill;
			grpLayer.Location = new System.Drawing.Point(0, 0);
			grpLayer.Margin = new System.Windows.Forms.Padding(0, 4, 0, 4);
			grpLayer.Name = "grpLayer";
			grpLayer.Padding = new System.Windows.Forms.Padding(0, 4, 0, 4);
			grpLayer.Size = new System.Drawing.Size(319, 263);
			grpLayer.TabIndex = 1;
			grpLayer.TabStop = false;
			grpLayer.Text = "Point layer";
			// 
			// BallPinLayerPropertiesControl
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(grpLayer);
			Name = "BallPinLayerPropertiesControl";
			Size = new System.Drawing.Size(319, 263);
			tpHighlightDisplaySettings.ResumeLayout(false);
			tpDefaultDisplaySettings.ResumeLayout(false);
			tlpMain.ResumeLayout(false);
			tlpMain.PerformLayout();
			tcContainer.ResumeLayout(false);
			grpLayer.ResumeLayout(false);
			ResumeLayout(false);
		}

		private IContainer components;

		private System.Windows.Forms.Label lblZIndex;

		private TabPage tpHighlightDisplaySettings;

		private TabPage tpDefaultDisplaySettings;

		private CheckBox chkDraggable;

		private TableLayoutPanel tlpMain;

		private Label lblDraggable;

		private CheckBox chkShowLayer;

		private Label lblVisible;

		private Label lblDescription;

		private CheckBox chkShowDescription;

		private Label lblInspectable;

		private CheckBox chkInspectable;

		private Label lblClickable;

		private CheckBox chkClickable;

		private Label lblDoubleClickable;

		private CheckBox chkDoubleClickable;

		private Label lblStatus;

		private TabControl tcContainer;

		private TextBox txtZIndex;

		private Button btnSave;

		private Button btnReset;

		private GroupBox grpLayer;

		private BallPinDisplaySettingsControl btnDefaultDisplaySettings;

		private BallPinDisplaySettingsControl btnHighlightDisplaySettings;
	}
}
