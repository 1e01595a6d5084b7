/*
 * A WinForms user control for editing a TextPinLayer. Assigning Layer copies the layer's main and
 * highlight display settings, flags and z-index into the child controls. Any later edit adds an
 * asterisk to the Apply button text. Clicking that button checks the z-index, writes every value
 * back to the layer and raises LayerPropertiesChanged. The second button reloads the controls from
 * the layer, and the _making_changes flag keeps that loading from counting as an edit.
 */
using System;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;



namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    
    public class TextPinLayerPropertiesControl : UserControl
    {
        #region EVENTS

        /// <summary>
        /// Raised only after every layer property has been assigned without an exception; it is not
        /// raised when z-index checking fails or a setter throws.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;

        #endregion EVENTS


        #region FIELDS

        private const string CV_APPLY_CHANGES_BUTTON_TEXT = "Apply";

        private TextPinLayer _textPinLayer;
        /// <summary>
        /// Is true while Load_from_layer fills the controls, so the change events those assignments
        /// fire do not mark edits; a nested Load_from_layer call also returns early.
        /// </summary>
        private bool _making_changes;

        #endregion FIELDS


        #region INITIALIZATION

        public TextPinLayerPropertiesControl() : base()
        {
            InitializeComponent();

            // Subscribed after InitializeComponent because the child controls exist only from then
            // on.
            _cblMainDisplaySettings.DisplaySettingsChanged += On_control_changed;
            _cblHighlightDisplaySettings.DisplaySettingsChanged += On_control_changed;
            _tbZIndex.TextChanged += On_control_changed;
            _cbVisible.CheckedChanged += On_control_changed;
            _cbClickable.CheckedChanged += On_control_changed;
            _cbDraggable.CheckedChanged += On_control_changed;
            _cbDoubleClickable.CheckedChanged += On_control_changed;
            _cbInspectable.CheckedChanged += On_control_changed;
            _cbShowDescription.CheckedChanged += On_control_changed;
            _btApplyChanges.Click += On_btApplyChanges_clicked;
            _btnApplyChanges.Click += _btnApplyChanges_Click;

            _making_changes = false;

        }

        #endregion INITIALIZATION

        #region PROPERTIES

        public TextPinLayer Layer
        {
            get { return _textPinLayer; }
            // Reloads the controls at once; a null layer only clears the error label and leaves
            // the controls showing their previous values.
            set
            {
                _textPinLayer = value;
                Load_from_layer();
            }
        }

        public string Title
        {
            get { return _gbPinLayerProperties.Text; }
            set { _gbPinLayerProperties.Text = value; }
        }

        #endregion PROPERTIES


        #region EVENT HANDLERS

        /// <summary>
        /// Sets the flag, copies each layer value into its control and resets the button text to
        /// plain "Apply"; the finally block clears the flag even if a layer getter throws, so later
        /// edits are still tracked.
        /// </summary>
        private void Load_from_layer()
        {
            if (_making_changes)
                return;

            if (_textPinLayer == null)
            {
                _lblErrorMessage.Text = "";
                return;
            }

            _making_changes = true;

            try
            {
                _cblMainDisplaySettings.DisplaySettings = _textPinLayer.DisplaySettings;
                _cblHighlightDisplaySettings.DisplaySettings = _textPinLayer.HighlightDisplaySettings;
                _cbVisible.Checked = _textPinLayer.Visible;
                _cbClickable.Checked = _textPinLayer.Clickable;
                _cbDraggable.Checked = _textPinLayer.Draggable;
                _cbDoubleClickable.Checked = _textPinLayer.DoubleClickable;
                _cbInspectable.Checked = _textPinLayer.Inspectable;
                _cbShowDescription.Checked = _textPinLayer.ShowDescription;
                _tbZIndex.Text = _textPinLayer.ZIndex.ToString();

                _btApplyChanges.Text = CV_APPLY_CHANGES_BUTTON_TEXT;
                
                _lblErrorMessage.Text = "";

                return;
            }
            finally
            {
                _making_changes = false;
            }
        }

        /// <summary>
        /// For example, ticking Visible after a load turns "Apply" into "Apply *", which stays
        /// until the next load.
        /// </summary>
        private void On_control_changed(object sender, EventArgs e)
        {
            if (_making_changes)
                return;

            _btApplyChanges.Text = CV_APPLY_CHANGES_BUTTON_TEXT + " *";
        }

        private void On_btApplyChanges_clicked(object sender, EventArgs e)
        {
            _lblErrorMessage.Text = "";

            if (_textPinLayer == null)
            {
                _lblErrorMessage.Text = "";
                return;
            }

            // Three checks reject the z-index and empty the box: empty text, text that does not
            // parse as an int (such as "abc"), and negative values (such as "-3", which parses to
            // -3); 0 and above pass.
            if (string.IsNullOrEmpty(_tbZIndex.Text))
            {
                _lblErrorMessage.Text = "Missing z-index";
                _tbZIndex.Text = "";
                return;
            }

            if (!int.TryParse(_tbZIndex.Text, out int zIndex))
            {
                _lblErrorMessage.Text = "Invalid z-index";
                _tbZIndex.Text = "";

                return;
            }

            if (zIndex < 0)
            {
                _lblErrorMessage.Text = "Invalid z-index";
                _tbZIndex.Text = "";
                return;
            }

            try
            {
                // The button text stays empty after this method, and Load_from_layer is the only
                // code that sets it back to "Apply".
                _btApplyChanges.Text = "";

                // Each settings control gets SaveDisplaySettingsFromUi before its DisplaySettings
                // is read and assigned to the layer.
                _cblMainDisplaySettings.SaveDisplaySettingsFromUi();
                _textPinLayer.DisplaySettings = _cblMainDisplaySettings.DisplaySettings;


                _textPinLayer.Inspectable = _cbInspectable.Checked;
                _textPinLayer.Visible = _cbVisible.Checked;
                _textPinLayer.ZIndex = zIndex;
                _cblHighlightDisplaySettings.SaveDisplaySettingsFromUi();
                _textPinLayer.HighlightDisplaySettings = _cblHighlightDisplaySettings.DisplaySettings;
                _textPinLayer.Draggable = _cbDraggable.Checked;
                _textPinLayer.ShowDescription = _cbShowDescription.Checked;
                _textPinLayer.Clickable = _cbClickable.Checked;
                _textPinLayer.DoubleClickable = _cbDoubleClickable.Checked;
                



                // If any setter above throws, the properties already assigned stay on the layer,
                // the exception message shows in the label and the event is skipped.
                LayerPropertiesChanged?.Invoke(this, new EventArgs());
            }
            catch (Exception ex)
            {
                _lblErrorMessage.Text = ex.Message;
            }
        }

        /// <summary>
        /// Overwrites unsaved edits with the layer's current values and clears the asterisk.
        /// </summary>
        private void _btnApplyChanges_Click(object sender, EventArgs e)
        {
            Load_from_layer();
        }

        #endregion EVENT HANDLERS

        #region HELPERS

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        #region INITIALIZATION

        /// <summary>
        /// Builds a group box holding an 11-row, 3-column table. Row 0 holds Main and Highlight
        /// tabs, each with a settings control seeded with font size 9, scale 1 and rotation 0. Rows
        /// 1–7 hold label and input pairs, and row 8 holds the error label. Row 9 takes the spare
        /// height, and row 10 holds both buttons.
        /// </summary>
        private void InitializeComponent()
        {
            Calvobex.GoogleMap.DisplaySettings.Markers.TextPinDisplaySettings mainDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.Markers.TextPinDisplaySettings();
            Calvobex.GoogleMap.DisplaySettings.Markers.TextPinDisplaySettings highlightDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.Markers.TextPinDisplaySettings();
            this._cbVisible = new System.Windows.Forms.CheckBox();
            this._tpContextMenuItems = new System.Windows.Forms.TabPage();
            this._cblMainDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.GUI.TextPinDisplaySettingsControl();
            this._lblVisible = new System.Windows.Forms.Label();
            this.layout_main = new System.Windows.Forms.TableLayoutPanel();
            this._lblShowDescription = new System.Windows.Forms.Label();
            this._cbShowDescription = new System.Windows.Forms.CheckBox();
            this._lblInspectable = new System.Windows.Forms.Label();
            this._cbInspectable = new System.Windows.Forms.CheckBox();
            this._lblClickable = new System.Windows.Forms.Label();
            this._cbClickable = new System.Windows.Forms.CheckBox();
            this._lblDoubleClickable = new System.Windows.Forms.Label();
            this._cbDoubleClickable = new System.Windows.Forms.CheckBox();
            this._btApplyChanges = new System.Windows.Forms.Button();
            this._lblErrorMessage = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabHighlight = new System.Windows.Forms.TabPage();
            this._cblHighlightDisplaySettings = new Calvobex.GoogleMap.DisplaySettings.GUI.TextPinDisplaySettingsControl();
            this._lblDraggable = new System.Windows.Forms.Label();
            this._cbDraggable = new System.Windows.Forms.CheckBox();
            this._lblZIndex = new System.Windows.Forms.Label();
            this._tbZIndex = new System.Windows.Forms.TextBox();
            this._btnApplyChanges = new System.Windows.Forms.Button();
            this._gbPinLayerProperties = new System.Windows.Forms.GroupBox();
            this._tpContextMenuItems.SuspendLayout();
            this.layout_main.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabHighlight.SuspendLayout();
            this._gbPinLayerProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // _cbVisible
            // 
            this._cbVisible.AutoSize = true;
            this.layout_main.SetColumnSpan(this._cbVisible, 2);
            this._cbVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cbVisible.Location = new System.Drawing.Point(128, 260);
            this._cbVisible.Margin = new System.Windows.Forms.Padding(4);
            this._cbVisible.Name = "_cbVisible";
            this._cbVisible.Size = new System.Drawing.Size(334, 24);
            this._cbVisible.TabIndex = 34;
            this._cbVisible.Text = "";
            this._cbVisible.UseVisualStyleBackColor = true;
            // 
            // _tpContextMenuItems
            // 
            this._tpContextMenuItems.BackColor = System.Drawing.SystemColors.Control;
            this._tpContextMenuItems.Controls.Add(this._cblMainDisplaySettings);
            this._tpContextMenuItems.Location = new System.Drawing.Point(4, 25);
            this._tpContextMenuItems.Margin = new System.Windows.Forms.Padding(4);
            this._tpContextMenuItems.Name = "_tpContextMenuItems";
            this._tpContextMenuItems.Padding = new System.Windows.Forms.Padding(4);
            this._tpContextMenuItems.Size = new System.Drawing.Size(450, 91);
            this._tpContextMenuItems.TabIndex = 0;
            this._tpContextMenuItems.Text = "Main";
            // 
            // _cblMainDisplaySettings
            // 
            mainDisplaySettings.FontBold = false;
            mainDisplaySettings.FontSize = 9;
            mainDisplaySettings.RotationDegree = 0;
            mainDisplaySettings.ScaleFactor = 1;
            this._cblMainDisplaySettings.DisplaySettings = mainDisplaySettings;
            this._cblMainDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cblMainDisplaySettings.Location = new System.Drawing.Point(4, 4);
            this._cblMainDisplaySettings.Margin = new System.Windows.Forms.Padding(5);
            this._cblMainDisplaySettings.Name = "_cblMainDisplaySettings";
            this._cblMainDisplaySettings.Size = new System.Drawing.Size(442, 83);
            this._cblMainDisplaySettings.TabIndex = 4;
            this._cblMainDisplaySettings.Title = "";
            // 
            // _lblVisible
            // 
            this._lblVisible.AutoSize = true;
            this._lblVisible.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblVisible.Location = new System.Drawing.Point(11, 260);
            this._lblVisible.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblVisible.Name = "_lblVisible";
            this._lblVisible.Size = new System.Drawing.Size(102, 24);
            this._lblVisible.TabIndex = 33;
            this._lblVisible.Text = "Visible:";
            this._lblVisible.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // layout_main
            // 
            this.layout_main.ColumnCount = 3;
            this.layout_main.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.layout_main.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layout_main.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.layout_main.Controls.Add(this.tabControl1, 0, 0);
            this.layout_main.Controls.Add(this._lblShowDescription, 0, 1);
            this.layout_main.Controls.Add(this._cbShowDescription, 1, 1);
            this.layout_main.Controls.Add(this._lblInspectable, 0, 2);
            this.layout_main.Controls.Add(this._cbInspectable, 1, 2);
            this.layout_main.Controls.Add(this._lblClickable, 0, 3);
            this.layout_main.Controls.Add(this._cbClickable, 1, 3);
            this.layout_main.Controls.Add(this._lblDoubleClickable, 0, 4);
            this.layout_main.Controls.Add(this._cbDoubleClickable, 1, 4);
            this.layout_main.Controls.Add(this._lblVisible, 0, 5);
            this.layout_main.Controls.Add(this._cbVisible, 1, 5);
            this.layout_main.Controls.Add(this._lblDraggable, 0, 6);
            this.layout_main.Controls.Add(this._cbDraggable, 1, 6);
            this.layout_main.Controls.Add(this._lblZIndex, 0, 7);
            this.layout_main.Controls.Add(this._tbZIndex, 1, 7);
            this.layout_main.Controls.Add(this._lblErrorMessage, 0, 8);
            this.layout_main.Controls.Add(this._btApplyChanges, 1, 10);
            this.layout_main.Controls.Add(this._btnApplyChanges, 2, 10);
            this.layout_main.Dock = System.Windows.Forms.DockStyle.Fill;
            this.layout_main.Location = new System.Drawing.Point(4, 23);
            this.layout_main.Margin = new System.Windows.Forms.Padding(4);
            this.layout_main.Name = "layout_main";
            this.layout_main.RowCount = 11;
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.layout_main.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.layout_main.Size = new System.Drawing.Size(466, 427);
            this.layout_main.TabIndex = 2;
            // 
            // _lblShowDescription
            // 
            this._lblShowDescription.AutoSize = true;
            this._lblShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblShowDescription.Location = new System.Drawing.Point(11, 132);
            this._lblShowDescription.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblShowDescription.Name = "_lblShowDescription";
            this._lblShowDescription.Size = new System.Drawing.Size(102, 24);
            this._lblShowDescription.TabIndex = 6;
            this._lblShowDescription.Text = "Show description:";
            this._lblShowDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // _cbShowDescription
            // 
            this._cbShowDescription.AutoSize = true;
            this.layout_main.SetColumnSpan(this._cbShowDescription, 2);
            this._cbShowDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cbShowDescription.Location = new System.Drawing.Point(128, 132);
            this._cbShowDescription.Margin = new System.Windows.Forms.Padding(4);
            this._cbShowDescription.Name = "_cbShowDescription";
            this._cbShowDescription.Size = new System.Drawing.Size(334, 24);
            this._cbShowDescription.TabIndex = 7;
            this._cbShowDescription.Text = "";
            this._cbShowDescription.UseVisualStyleBackColor = true;
            // 
            // _lblInspectable
            // 
            this._lblInspectable.AutoSize = true;
            this._lblInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblInspectable.Location = new System.Drawing.Point(11, 164);
            this._lblInspectable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblInspectable.Name = "_lblInspectable";
            this._lblInspectable.Size = new System.Drawing.Size(102, 24);
            this._lblInspectable.TabIndex = 8;
            this._lblInspectable.Text = "Inspectable:";
            this._lblInspectable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // _cbInspectable
            // 
            this._cbInspectable.AutoSize = true;
            this.layout_main.SetColumnSpan(this._cbInspectable, 2);
            this._cbInspectable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cbInspectable.Location = new System.Drawing.Point(128, 164);
            this._cbInspectable.Margin = new System.Windows.Forms.Padding(4);
            this._cbInspectable.Name = "_cbInspectable";
            this._cbInspectable.Size = new System.Drawing.Size(334, 24);
            this._cbInspectable.TabIndex = 9;
            this._cbInspectable.Text = "";
            this._cbInspectable.UseVisualStyleBackColor = true;
            // 
            // _lblClickable
            // 
            this._lblClickable.AutoSize = true;
            this._lblClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblClickable.Location = new System.Drawing.Point(11, 196);
            this._lblClickable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblClickable.Name = "_lblClickable";
            this._lblClickable.Size = new System.Drawing.Size(102, 24);
            this._lblClickable.TabIndex = 10;
            this._lblClickable.Text = "Clickable:";
            this._lblClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // _cbClickable
            // 
            this._cbClickable.AutoSize = true;
            this.layout_main.SetColumnSpan(this._cbClickable, 2);
            this._cbClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cbClickable.Location = new System.Drawing.Point(128, 196);
            this._cbClickable.Margin = new System.Windows.Forms.Padding(4);
            this._cbClickable.Name = "_cbClickable";
            this._cbClickable.Size = new System.Drawing.Size(334, 24);
            this._cbClickable.TabIndex = 11;
            this._cbClickable.Text = "";
            this._cbClickable.UseVisualStyleBackColor = true;
            // 
            // _lblDoubleClickable
            // 
            this._lblDoubleClickable.AutoSize = true;
            this._lblDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblDoubleClickable.Location = new System.Drawing.Point(11, 228);
            this._lblDoubleClickable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblDoubleClickable.Name = "_lblDoubleClickable";
            this._lblDoubleClickable.Size = new System.Drawing.Size(102, 24);
            this._lblDoubleClickable.TabIndex = 31;
            this._lblDoubleClickable.Text = "Double clickable:";
            this._lblDoubleClickable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // _cbDoubleClickable
            // 
            this._cbDoubleClickable.AutoSize = true;
            this.layout_main.SetColumnSpan(this._cbDoubleClickable, 2);
            this._cbDoubleClickable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cbDoubleClickable.Location = new System.Drawing.Point(128, 228);
            this._cbDoubleClickable.Margin = new System.Windows.Forms.Padding(4);
            this._cbDoubleClickable.Name = "_cbDoubleClickable";
            this._cbDoubleClickable.Size = new System.Drawing.Size(334, 24);
            this._cbDoubleClickable.TabIndex = 32;
            this._cbDoubleClickable.Text = "";
            this._cbDoubleClickable.UseVisualStyleBackColor = true;
            // 
            // _btApplyChanges
            // 
            this._btApplyChanges.Dock = System.Windows.Forms.DockStyle.Right;
            this._btApplyChanges.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
            this._btApplyChanges.Location = new System.Drawing.Point(212, 386);
            this._btApplyChanges.Margin = new System.Windows.Forms.Padding(4);
            this._btApplyChanges.Name = "_btApplyChanges";
            this._btApplyChanges.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this._btApplyChanges.Size = new System.Drawing.Size(122, 37);
            this._btApplyChanges.TabIndex = 38;
            this._btApplyChanges.Text = "Apply";
            this._btApplyChanges.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this._btApplyChanges.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this._btApplyChanges.UseVisualStyleBackColor = true;
            // 
            // _lblErrorMessage
            // 
            this._lblErrorMessage.AutoSize = true;
            this.layout_main.SetColumnSpan(this._lblErrorMessage, 3);
            this._lblErrorMessage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblErrorMessage.ForeColor = System.Drawing.Color.Red;
            this._lblErrorMessage.Location = new System.Drawing.Point(11, 354);
            this._lblErrorMessage.Margin = new System.Windows.Forms.Padding(11, 4, 8, 4);
            this._lblErrorMessage.Name = "_lblErrorMessage";
            this._lblErrorMessage.Size = new System.Drawing.Size(429, 20);
            this._lblErrorMessage.TabIndex = 37;
            this._lblErrorMessage.Text = "";
            this._lblErrorMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabControl1
            // 
            this.layout_main.SetColumnSpan(this.tabControl1, 3);
            this.tabControl1.Controls.Add(this._tpContextMenuItems);
            this.tabControl1.Controls.Add(this.tabHighlight);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(4, 4);
            this.tabControl1.Margin = new System.Windows.Forms.Padding(4);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(458, 120);
            this.tabControl1.TabIndex = 3;
            // 
            // tabHighlight
            // 
            this.tabHighlight.BackColor = System.Drawing.SystemColors.Control;
            this.tabHighlight.Controls.Add(this._cblHighlightDisplaySettings);
            this.tabHighlight.Location = new System.Drawing.Point(4, 25);
            this.tabHighlight.Margin = new System.Windows.Forms.Padding(4);
            this.tabHighlight.Name = "tabHighlight";
            this.tabHighlight.Padding = new System.Windows.Forms.Padding(4);
            this.tabHighlight.Size = new System.Drawing.Size(450, 91);
            this.tabHighlight.TabIndex = 1;
            this.tabHighlight.Text = "Highlight";
            // 
            // _cblHighlightDisplaySettings
            // 
            highlightDisplaySettings.FontBold = false;
            highlightDisplaySettings.FontSize = 9;
            highlightDisplaySettings.RotationDegree = 0;
            highlightDisplaySettings.ScaleFactor = 1;
            this._cblHighlightDisplaySettings.DisplaySettings = highlightDisplaySettings;
            this._cblHighlightDisplaySettings.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cblHighlightDisplaySettings.Location = new System.Drawing.Point(4, 4);
            this._cblHighlightDisplaySettings.Margin = new System.Windows.Forms.Padding(5);
            this._cblHighlightDisplaySettings.Name = "_cblHighlightDisplaySettings";
            this._cblHighlightDisplaySettings.Size = new System.Drawing.Size(442, 83);
            this._cblHighlightDisplaySettings.TabIndex = 5;
            this._cblHighlightDisplaySettings.Title = "";
            // 
            // _lblDraggable
            // 
            this._lblDraggable.AutoSize = true;
            this._lblDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblDraggable.Location = new System.Drawing.Point(11, 292);
            this._lblDraggable.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblDraggable.Name = "_lblDraggable";
            this._lblDraggable.Size = new System.Drawing.Size(102, 24);
            this._lblDraggable.TabIndex = 16;
            this._lblDraggable.Text = "Draggable:";
            this._lblDraggable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // _cbDraggable
            // 
            this._cbDraggable.AutoSize = true;
            this.layout_main.SetColumnSpan(this._cbDraggable, 2);
            this._cbDraggable.Dock = System.Windows.Forms.DockStyle.Fill;
            this._cbDraggable.Location = new System.Drawing.Point(128, 292);
            this._cbDraggable.Margin = new System.Windows.Forms.Padding(4);
            this._cbDraggable.Name = "_cbDraggable";
            this._cbDraggable.Size = new System.Drawing.Size(334, 24);
            this._cbDraggable.TabIndex = 35;
            this._cbDraggable.Text = "";
            this._cbDraggable.UseVisualStyleBackColor = true;
            // 
            // _lblZIndex
            // 
            this._lblZIndex.AutoSize = true;
            this._lblZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            this._lblZIndex.Location = new System.Drawing.Point(11, 324);
            this._lblZIndex.Margin = new System.Windows.Forms.Padding(11, 4, 11, 4);
            this._lblZIndex.Name = "_lblZIndex";
            this._lblZIndex.Size = new System.Drawing.Size(102, 22);
            this._lblZIndex.TabIndex = 20;
            this._lblZIndex.Text = "Z-index:";
            this._lblZIndex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // _tbZIndex
            // 
            this.layout_main.SetColumnSpan(this._tbZIndex, 2);
            this._tbZIndex.Dock = System.Windows.Forms.DockStyle.Fill;
            this._tbZIndex.Location = new System.Drawing.Point(128, 324);
            this._tbZIndex.Margin = new System.Windows.Forms.Padding(4);
            this._tbZIndex.Name = "_tbZIndex";
            this._tbZIndex.Size = new System.Drawing.Size(334, 22);
            this._tbZIndex.TabIndex = 36;
            this._tbZIndex.Text = "";
            // 
            // _btnApplyChanges
            // 
            this._btnApplyChanges.Dock = System.Windows.Forms.DockStyle.Fill;
            this._btnApplyChanges.Image = global::Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
            this._btnApplyChanges.Location = new System.Drawing.Point(341, 385);
            this._btnApplyChanges.Name = "_btnApplyChanges";
            this._btnApplyChanges.Size = new System.Drawing.Size(122, 26);
            this._btnApplyChanges.TabIndex = 22;
            this._btnApplyChanges.Text = "";
            this._btnApplyChanges.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this._btnApplyChanges.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this._btnApplyChanges.UseVisualStyleBackColor = true;
            // 
            // _gbPinLayerProperties
            // 
            this._gbPinLayerProperties.Controls.Add(this.layout_main);
            this._gbPinLayerProperties.Dock = System.Windows.Forms.DockStyle.Fill;
            this._gbPinLayerProperties.Location = new System.Drawing.Point(0, 0);
            this._gbPinLayerProperties.Margin = new System.Windows.Forms.Padding(4);
            this._gbPinLayerProperties.Name = "_gbPinLayerProperties";
            this._gbPinLayerProperties.Padding = new System.Windows.Forms.Padding(4);
            this._gbPinLayerProperties.Size = new System.Drawing.Size(474, 454);
            this._gbPinLayerProperties.TabIndex = 1;
            this._gbPinLayerProperties.TabStop = false;
            this._gbPinLayerProperties.Text = "Pin marker layer properties";
            // 
            // TextPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 14F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this._gbPinLayerProperties);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "TextPinLayerPropertiesControl";
            this.Size = new System.Drawing.Size(474, 454);
            this._tpContextMenuItems.ResumeLayout(false);
            this.layout_main.ResumeLayout(false);
            this.layout_main.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabHighlight.ResumeLayout(false);
            this._gbPinLayerProperties.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion INITIALIZATION

        /// <summary>
        /// Stays null unless components are added to it, which is why Dispose checks it first.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private CheckBox _cbVisible;
        private TabPage _tpContextMenuItems;
        private Label _lblVisible;
        private TableLayoutPanel layout_main;
        private Label _lblShowDescription;
        private CheckBox _cbShowDescription;
        private Label _lblInspectable;
        private CheckBox _cbInspectable;
        private Label _lblClickable;
        private CheckBox _cbClickable;
        private Label _lblDoubleClickable;
        private CheckBox _cbDoubleClickable;
        private Button _btApplyChanges;
        private Label _lblErrorMessage;
        private TabControl tabControl1;
        private TabPage tabHighlight;
        private GroupBox _gbPinLayerProperties;
        private TextPinDisplaySettingsControl _cblMainDisplaySettings;
        private TextPinDisplaySettingsControl _cblHighlightDisplaySettings;
        private Label _lblDraggable;
        private CheckBox _cbDraggable;
        private Label _lblZIndex;
        private TextBox _tbZIndex;
        private Button _btnApplyChanges;
        #endregion HELPERS
    }
}
