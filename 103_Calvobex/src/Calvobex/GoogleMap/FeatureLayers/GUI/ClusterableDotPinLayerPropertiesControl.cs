/*
 * Edits the properties of a ClusterableDotPinLayer through a WinForms panel of check boxes, a
 * z-index text box and four display-settings editors for normal and highlighted clusters and
 * markers. UpdateUi copies the layer's values into the controls under the m_Updating_Ui guard.
 * After that, any edit to a registered control puts an asterisk in front of the Apply button text.
 * ApplyButton_Click validates the z-index, writes the controls back into the layer and then raises
 * LayerPropertiesChanged, while Reset reloads the layer and drops unapplied edits. Two content
 * headers show or hide the cluster and marker tab controls, and the whole control grows or shrinks
 * by that tab control's height.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.Properties;


namespace Calvobex.GoogleMap.FeatureLayers.GUI
{

    public class ClusterableDotPinLayerPropertiesControl
    : UserControl
    {

        /// <summary>
        /// Raised only at the end of a successful Apply, after every value has been written into
        /// the layer; a rejected z-index or an exception during the writes prevents it.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;


        /// <summary>
        /// Base text of the Apply button. ApplyOutstanding_MarkAsChanged prefixes it with an
        /// asterisk, so "*Apply" means edits are waiting, and both UpdateUi and Apply restore the
        /// plain text.
        /// </summary>
        private const string m_Default_Apply_Outstanding_Message = @"Apply";

        /// <summary>
        /// Shown in the error label when UpdateUi or Apply runs while m_Layer is null; both then
        /// return without touching any other control.
        /// </summary>
        private const string m_No_Layer_Message = @"No layer has been set.";

        /// <summary>
        /// Layer being edited; UpdateUi reads from it and ApplyButton_Click writes to it.
        /// </summary>
        private ClusterableDotPinLayer m_Layer = null;
        /// <summary>
        /// True only while UpdateUi copies layer values into the controls, so the change events
        /// those assignments fire do not mark Apply as outstanding.
        /// </summary>
        private bool m_Updating_Ui;

        /// <summary>
        /// Designer component container, disposed in Dispose when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private GroupBox m_GroupBox;
        private TableLayoutPanel m_TableLayoutPanel;
        private TabControl m_ClusterTabControl;
        private TabPage m_ClusterNormalTabPage;
        private ClusterDisplaySettingsControl m_ClusterDisplaySettingsControl;
        private TabPage m_ClusterHighlightTabPage;
        private ClusterDisplaySettingsControl m_ClusterHighlightDisplaySettingsControl;
        private Label m_ZIndexLabel;
        private CheckBox m_DraggableCheckBox;
        private Label m_DraggableLabel;
        private CheckBox m_VisibleCheckBox;
        private Label m_VisibleLabel;
        private Label m_ShowDescriptionLabel;
        private CheckBox m_ShowDescriptionCheckBox;
        private Label m_InspectableLabel;
        private CheckBox m_InspectableCheckBox;
        private Label m_ClickableLabel;
        private CheckBox m_ClickableCheckBox;
        private Label m_DoubleClickableLabel;
        private CheckBox m_DoubleClickableCheckBox;
        private Label m_ErrorLabel;
        private TabControl m_MarkerTabControl;
        private TabPage m_MarkerNormalTabPage;
        private TabPage m_MarkerHighlightTabPage;
        private TextBox m_ZIndexTextBox;
        private Label m_ClusterInspectableLabel;
        private Label m_ClusterClickableLabel;
        private CheckBox m_ClusterInspectableCheckBox;
        private CheckBox m_ClusterClickableCheckBox;
        private ContentControl m_ClusterContentControl;
        private ContentControl m_MarkerContentControl;
        private DotPinDisplaySettingsControl m_MarkerDisplaySettingsControl;
        private DotPinDisplaySettingsControl m_MarkerHighlightDisplaySettingsControl;
        private Button m_ApplyButton;
        private Button m_ResetButton;

        public ClusterableDotPinLayer Layer
        {
            get { return m_Layer; }
        }


        public ClusterableDotPinLayerPropertiesControl()
        {
            InitializeComponent();

            // Handlers are attached only after InitializeComponent, so the designer's initial
            // values never mark the Apply button.
            ApplyOutstanding_RegisterControlChanges();

            // The cluster header's ContentChanged has two subscribers: this one resizes the
            // control, and the one registered above marks Apply as outstanding.
            this.m_ClusterContentControl.ContentChanged += ClusterContent_ContentChanged;

            this.m_MarkerContentControl.ContentChanged += MarkerContent_ContentChanged;

            this.m_ApplyButton.Click += ApplyButton_Click;

            this.m_ResetButton.Click += ResetButton_Click;

            // Runs after the handlers are attached, so any ContentChanged raised by SetContent
            // reaches MarkerContent_ContentChanged.
            this.m_MarkerContentControl.SetContent(false);
            // Setting Visible directly raises no ContentChanged, so this.Height is not reduced
            // here; the cluster header's first Added event adds the tab control's height.
            this.m_ClusterTabControl.Visible = false;

            m_Updating_Ui = false;
        }


        /// <summary>
        /// Every editor that ApplyButton_Click reads is hooked here, plus the cluster header. A
        /// control added to the panel must also be registered here before its edits can mark Apply.
        /// </summary>
        private void ApplyOutstanding_RegisterControlChanges()
        {
            this.m_ClusterContentControl.ContentChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ClusterDisplaySettingsControl.DisplaySettingsChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ClusterHighlightDisplaySettingsControl.DisplaySettingsChanged += ApplyOutstanding_MarkAsChanged;

            this.m_DraggableCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ShowDescriptionCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_VisibleCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ZIndexTextBox.TextChanged += ApplyOutstanding_MarkAsChanged;

            this.m_InspectableCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ClickableCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ClusterInspectableCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_ClusterClickableCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

            this.m_MarkerDisplaySettingsControl.DisplaySettingsChanged += ApplyOutstanding_MarkAsChanged;

            this.m_MarkerHighlightDisplaySettingsControl.DisplaySettingsChanged += ApplyOutstanding_MarkAsChanged;

            this.m_DoubleClickableCheckBox.CheckedChanged += ApplyOutstanding_MarkAsChanged;

        }

        private void ApplyOutstanding_MarkAsChanged(object sender,
                                                    EventArgs e)
        {
            // Skipped while UpdateUi is loading values, so reloading the layer does not look like
            // a user edit.
            if (m_Updating_Ui)
            {
                return;
            }

            this.m_ApplyButton.Text = $@"*{m_Default_Apply_Outstanding_Message}";
        }


        /// <summary>
        /// The guard flag is set only after the null check, so a null layer leaves it false. The
        /// Apply text is reset because the controls now match the layer.
        /// </summary>
        private void UpdateUi()
        {
            this.m_ErrorLabel.Text = "";

            if (this.m_Layer == null)
            {
                this.m_ErrorLabel.Text = m_No_Layer_Message;

                return;
            }

            m_Updating_Ui = true;

            this.m_ApplyButton.Text = m_Default_Apply_Outstanding_Message;

            this.m_ClusterClickableCheckBox.Checked = m_Layer.ClusterClickable;
            this.m_ZIndexTextBox.Text = m_Layer.ZIndex.ToString();
            this.m_DraggableCheckBox.Checked = m_Layer.Draggable;
            this.m_ShowDescriptionCheckBox.Checked = m_Layer.ShowDescription;

            // Any DisplaySettingsChanged these assignments fire is swallowed by the guard instead
            // of marking Apply.
            this.m_ClusterHighlightDisplaySettingsControl.DisplaySettings = m_Layer.ClusterHighlightDisplaySettings;
            this.m_MarkerHighlightDisplaySettingsControl.DisplaySettings = m_Layer.HighlightDisplaySettings;
            this.m_ClusterDisplaySettingsControl.DisplaySettings = m_Layer.ClusterDisplaySettings;
            this.m_DoubleClickableCheckBox.Checked = m_Layer.DoubleClickable;
            this.m_ClusterInspectableCheckBox.Checked = m_Layer.ClusterInspectable;
            this.m_ClickableCheckBox.Checked = m_Layer.Clickable;
            this.m_MarkerDisplaySettingsControl.DisplaySettings = m_Layer.DisplaySettings;
            this.m_InspectableCheckBox.Checked = m_Layer.Inspectable;
            this.m_VisibleCheckBox.Checked = m_Layer.Visible;

            m_Updating_Ui = false;
        }


        /// <summary>
        /// Shows the cluster tabs when the header reports Added and hides them otherwise, changing
        /// this.Height by the tab control's height read before the toggle. With a 300-pixel tab
        /// control, hiding takes the control from 1020 to 720 pixels and showing brings it back to
        /// 1020.
        /// </summary>
        private void ClusterContent_ContentChanged(object sender,
                                                   ContentChangedEventArgs e)
        {
            int height_difference;
            bool is_added;

            height_difference = this.m_ClusterTabControl.Height;

            is_added = e.Added;
            this.m_ClusterTabControl.Visible = e.Added;

            if (is_added == false)
            {
                this.Height -= height_difference;

                return;
            }

            this.Height += height_difference;
        }

        /// <summary>
        /// Same resizing for the marker tabs; with their 250-pixel design height, hiding takes 1020
        /// to 770.
        /// </summary>
        private void MarkerContent_ContentChanged(object sender,
                                                  ContentChangedEventArgs e)
        {
            int height_difference;
            bool is_added;

            height_difference = this.m_MarkerTabControl.Height;

            is_added = e.Added;
            this.m_MarkerTabControl.Visible = e.Added;

            if (is_added == false)
            {
                this.Height -= height_difference;

                return;
            }

            this.Height += height_difference;
        }

        /// <summary>
        /// The z-index is validated before any write, so a rejected value leaves the layer
        /// unchanged.
        /// </summary>
        private void ApplyButton_Click(object sender,
                                       EventArgs e)
        {
            this.m_ErrorLabel.Text = "";


            if (this.m_Layer == null)
            {
                this.m_ErrorLabel.Text = m_No_Layer_Message;

                return;
            }




            // Empty text, text that int.TryParse rejects (such as "abc" or a value beyond int
            // range) and negatives such as "-3" all show Err_InvalidZString and put the layer's
            // current z-index back; "7" passes as 7.
            if (String.IsNullOrEmpty(this.m_ZIndexTextBox.Text))
            {
                this.m_ErrorLabel.Text = Resources.Err_InvalidZString;
                // When this changes the text, TextChanged fires outside the guard, so Apply ends
                // up showing the asterisk.
                this.m_ZIndexTextBox.Text = m_Layer.ZIndex.ToString();

                return;
            }

            int new_z;
            bool is_valid_z = int.TryParse(this.m_ZIndexTextBox.Text,
                                           out new_z);
            if (!is_valid_z)
            {
                this.m_ErrorLabel.Text = Resources.Err_InvalidZString;
                this.m_ZIndexTextBox.Text = m_Layer.ZIndex.ToString();

                return;
            }

            if (new_z < 0)
            {
                this.m_ErrorLabel.Text = Resources.Err_InvalidZString;
                this.m_ZIndexTextBox.Text = m_Layer.ZIndex.ToString();

                return;
            }



            // Writes run in this order inside one try. If a setter or a save throws, its message
            // goes to the error label, values assigned before it stay on the layer, and Apply
            // already shows its plain text.
            try
            {
                this.m_ApplyButton.Text = m_Default_Apply_Outstanding_Message;


                this.m_Layer.ClusterClickable = this.m_ClusterClickableCheckBox.Checked;
                this.m_Layer.ClusterInspectable = this.m_ClusterInspectableCheckBox.Checked;

                this.m_Layer.Clickable = this.m_ClickableCheckBox.Checked;
                this.m_Layer.Inspectable = this.m_InspectableCheckBox.Checked;

                this.m_Layer.ZIndex = new_z;

                this.m_Layer.Draggable = this.m_DraggableCheckBox.Checked;
                this.m_Layer.DoubleClickable = this.m_DoubleClickableCheckBox.Checked;

                this.m_Layer.ShowDescription = this.m_ShowDescriptionCheckBox.Checked;
                this.m_Layer.Visible = this.m_VisibleCheckBox.Checked;

                // Each settings control's SaveDisplaySettingsFromUi runs before its
                // DisplaySettings is read and handed to the layer below.
                this.m_ClusterHighlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.m_MarkerHighlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.m_ClusterDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.m_MarkerDisplaySettingsControl.SaveDisplaySettingsFromUi();


                this.m_Layer.DisplaySettings = this.m_MarkerDisplaySettingsControl.DisplaySettings;
                this.m_Layer.HighlightDisplaySettings = this.m_MarkerHighlightDisplaySettingsControl.DisplaySettings;
                this.m_Layer.ClusterDisplaySettings = this.m_ClusterDisplaySettingsControl.DisplaySettings;
                this.m_Layer.ClusterHighlightDisplaySettings = this.m_ClusterHighlightDisplaySettingsControl.DisplaySettings;


                // The handler is copied to a local before the null check; with no subscribers the
                // method returns after the writes without raising anything.
                EventHandler handler = this.LayerPropertiesChanged;
                if (handler == null)
                {
                    return;
                }

                handler(this,
                        new EventArgs());
            }
            catch (Exception ex)
            {
                this.m_ErrorLabel.Text = ex.Message;
            }


        }

        /// <summary>
        /// Discards unapplied edits by reloading every control from the layer, which also clears
        /// the asterisk on Apply.
        /// </summary>
        private void ResetButton_Click(object sender,
                                       EventArgs e)
        {
            this.UpdateUi();

        }


        /// <summary>
        /// Disposes the designer container before the base UserControl disposes its child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                bool designer_instance_is_disposable;
                designer_instance_is_disposable = (this.components != null);
                if (designer_instance_is_disposable)
                {
                
                    this.components.Dispose();
                }
            }


            base.Dispose(disposing);
        }


        /// <summary>
        /// Designer layout: a three-column, 18-row table inside a docked group box. The headers,
        /// tab controls and error label span all three columns, and each check box and the z-index
        /// box span two. Apply and Reset sit in row 16, and row 14, a 100 percent row, takes the
        /// spare height. The four DisplaySettings built here, with the marker ones set to
        /// PinStyleOption.Dot, are the editors' values until UpdateUi assigns the layer's.
        /// </summary>
        private void InitializeComponent()
        {
            ClusterDisplaySettings clusterDisplaySettings = new ClusterDisplaySettings();
            ClusterDisplaySettings clusterHighlightDisplaySettings = new ClusterDisplaySettings();
            DotPinDisplaySettings dotPinDisplaySettings = new DotPinDisplaySettings();
            DotPinDisplaySettings dotPinHighlightDisplaySettings = new DotPinDisplaySettings();
            this.m_GroupBox = new GroupBox();
            this.m_TableLayoutPanel = new TableLayoutPanel();
            this.m_ClusterTabControl = new TabControl();
            this.m_ClusterNormalTabPage = new TabPage();
            this.m_ClusterDisplaySettingsControl = new ClusterDisplaySettingsControl();
            this.m_ClusterHighlightTabPage = new TabPage();
            this.m_ClusterHighlightDisplaySettingsControl = new ClusterDisplaySettingsControl();
            this.m_ZIndexLabel = new Label();
            this.m_DraggableCheckBox = new CheckBox();
            this.m_DraggableLabel = new Label();
            this.m_VisibleCheckBox = new CheckBox();
            this.m_VisibleLabel = new Label();
            this.m_ShowDescriptionLabel = new Label();
            this.m_ShowDescriptionCheckBox = new CheckBox();
            this.m_InspectableLabel = new Label();
            this.m_InspectableCheckBox = new CheckBox();
            this.m_ClickableLabel = new Label();
            this.m_ClickableCheckBox = new CheckBox();
            this.m_DoubleClickableLabel = new Label();
            this.m_DoubleClickableCheckBox = new CheckBox();
            this.m_ApplyButton = new Button();
            this.m_ErrorLabel = new Label();
            this.m_MarkerTabControl = new TabControl();
            this.m_MarkerNormalTabPage = new TabPage();
            this.m_MarkerDisplaySettingsControl = new DotPinDisplaySettingsControl();
            this.m_MarkerHighlightTabPage = new TabPage();
            this.m_MarkerHighlightDisplaySettingsControl = new DotPinDisplaySettingsControl();
            this.m_ZIndexTextBox = new TextBox();
            this.m_ResetButton = new Button();
            this.m_ClusterInspectableLabel = new Label();
            this.m_ClusterClickableLabel = new Label();
            this.m_ClusterInspectableCheckBox = new CheckBox();
            this.m_ClusterClickableCheckBox = new CheckBox();
            this.m_ClusterContentControl = new ContentControl();
            this.m_MarkerContentControl = new ContentControl();
            this.m_GroupBox.SuspendLayout();
            this.m_TableLayoutPanel.SuspendLayout();
            this.m_ClusterTabControl.SuspendLayout();
            this.m_ClusterNormalTabPage.SuspendLayout();
            this.m_ClusterHighlightTabPage.SuspendLayout();
            this.m_MarkerTabControl.SuspendLayout();
            this.m_MarkerNormalTabPage.SuspendLayout();
            this.m_MarkerHighlightTabPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // m_GroupBox
            // 
            this.m_GroupBox.Controls.Add(this.m_TableLayoutPanel);
            this.m_GroupBox.Dock = DockStyle.Fill;
            this.m_GroupBox.Location = new Point(0, 0);
            this.m_GroupBox.Margin = new Padding(4);
            this.m_GroupBox.Name = "m_GroupBox";
            this.m_GroupBox.Padding = new Padding(4);
            this.m_GroupBox.Size = new Size(380, 1020);
            this.m_GroupBox.TabIndex = 1;
            this.m_GroupBox.TabStop = false;
            this.m_GroupBox.Text = "Layer Properties";
            // 
            // m_TableLayoutPanel
            // 
            this.m_TableLayoutPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.m_TableLayoutPanel.ColumnCount = 3;
            this.m_TableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.m_TableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.m_TableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.m_TableLayoutPanel.Controls.Add(this.m_ClusterContentControl, 0, 0);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClusterTabControl, 0, 1);
            this.m_TableLayoutPanel.Controls.Add(this.m_MarkerContentControl, 0, 2);
            this.m_TableLayoutPanel.Controls.Add(this.m_MarkerTabControl, 0, 3);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClusterClickableLabel, 0, 4);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClusterClickableCheckBox, 1, 4);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClusterInspectableLabel, 0, 5);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClusterInspectableCheckBox, 1, 5);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClickableLabel, 0, 6);
            this.m_TableLayoutPanel.Controls.Add(this.m_ClickableCheckBox, 1, 6);
            this.m_TableLayoutPanel.Controls.Add(this.m_InspectableLabel, 0, 7);
            this.m_TableLayoutPanel.Controls.Add(this.m_InspectableCheckBox, 1, 7);
            this.m_TableLayoutPanel.Controls.Add(this.m_DoubleClickableLabel, 0, 8);
            this.m_TableLayoutPanel.Controls.Add(this.m_DoubleClickableCheckBox, 1, 8);
            this.m_TableLayoutPanel.Controls.Add(this.m_DraggableLabel, 0, 9);
            this.m_TableLayoutPanel.Controls.Add(this.m_DraggableCheckBox, 1, 9);
            this.m_TableLayoutPanel.Controls.Add(this.m_ZIndexLabel, 0, 10);
            this.m_TableLayoutPanel.Controls.Add(this.m_ZIndexTextBox, 1, 10);
            this.m_TableLayoutPanel.Controls.Add(this.m_VisibleLabel, 0, 11);
            this.m_TableLayoutPanel.Controls.Add(this.m_VisibleCheckBox, 1, 11);
            this.m_TableLayoutPanel.Controls.Add(this.m_ShowDescriptionLabel, 0, 12);
            this.m_TableLayoutPanel.Controls.Add(this.m_ShowDescriptionCheckBox, 1, 12);
            this.m_TableLayoutPanel.Controls.Add(this.m_ErrorLabel, 0, 13);
            this.m_TableLayoutPanel.Controls.Add(this.m_ApplyButton, 1, 16);
            this.m_TableLayoutPanel.Controls.Add(this.m_ResetButton, 2, 16);
            this.m_TableLayoutPanel.Dock = DockStyle.Fill;
            this.m_TableLayoutPanel.Location = new Point(4, 19);
            this.m_TableLayoutPanel.Margin = new Padding(4);
            this.m_TableLayoutPanel.Name = "m_TableLayoutPanel";
            this.m_TableLayoutPanel.RowCount = 18;
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle());
            this.m_TableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.m_TableLayoutPanel.Size = new Size(372, 997);
            this.m_TableLayoutPanel.TabIndex = 2;
            // 
            // m_ClusterContentControl
            // 
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ClusterContentControl, 3);
            this.m_ClusterContentControl.Dock = DockStyle.Fill;
            this.m_ClusterContentControl.Location = new Point(4, 4);
            this.m_ClusterContentControl.Margin = new Padding(4);
            this.m_ClusterContentControl.Name = "m_ClusterContentControl";
            this.m_ClusterContentControl.Size = new Size(364, 50);
            this.m_ClusterContentControl.TabIndex = 3;
            this.m_ClusterContentControl.Title = "Clusters";
            // 
            // m_ClusterTabControl
            // 
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ClusterTabControl, 3);
            this.m_ClusterTabControl.Controls.Add(this.m_ClusterNormalTabPage);
            this.m_ClusterTabControl.Controls.Add(this.m_ClusterHighlightTabPage);
            this.m_ClusterTabControl.Dock = DockStyle.Fill;
            this.m_ClusterTabControl.Location = new Point(4, 62);
            this.m_ClusterTabControl.Margin = new Padding(4);
            this.m_ClusterTabControl.Name = "m_ClusterTabControl";
            this.m_ClusterTabControl.SelectedIndex = 0;
            this.m_ClusterTabControl.ShowToolTips = true;
            this.m_ClusterTabControl.Size = new Size(364, 300);
            this.m_ClusterTabControl.TabIndex = 4;
            // 
            // m_ClusterNormalTabPage
            // 
            this.m_ClusterNormalTabPage.BackColor = SystemColors.Control;
            this.m_ClusterNormalTabPage.Controls.Add(this.m_ClusterDisplaySettingsControl);
            this.m_ClusterNormalTabPage.Location = new Point(4, 25);
            this.m_ClusterNormalTabPage.Margin = new Padding(4);
            this.m_ClusterNormalTabPage.Name = "m_ClusterNormalTabPage";
            this.m_ClusterNormalTabPage.Padding = new Padding(4);
            this.m_ClusterNormalTabPage.Size = new Size(356, 271);
            this.m_ClusterNormalTabPage.TabIndex = 0;
            this.m_ClusterNormalTabPage.Text = "Normal";
            // 
            // m_ClusterDisplaySettingsControl
            // 
            this.m_ClusterDisplaySettingsControl.DisplaySettings = clusterDisplaySettings;
            this.m_ClusterDisplaySettingsControl.Dock = DockStyle.Fill;
            this.m_ClusterDisplaySettingsControl.Location = new Point(4, 4);
            this.m_ClusterDisplaySettingsControl.Margin = new Padding(4);
            this.m_ClusterDisplaySettingsControl.Name = "m_ClusterDisplaySettingsControl";
            this.m_ClusterDisplaySettingsControl.Size = new Size(348, 263);
            this.m_ClusterDisplaySettingsControl.TabIndex = 5;
            this.m_ClusterDisplaySettingsControl.Title = "Cluster";
            // 
            // m_ClusterHighlightTabPage
            // 
            this.m_ClusterHighlightTabPage.BackColor = SystemColors.Control;
            this.m_ClusterHighlightTabPage.Controls.Add(this.m_ClusterHighlightDisplaySettingsControl);
            this.m_ClusterHighlightTabPage.Location = new Point(4, 25);
            this.m_ClusterHighlightTabPage.Margin = new Padding(4);
            this.m_ClusterHighlightTabPage.Name = "m_ClusterHighlightTabPage";
            this.m_ClusterHighlightTabPage.Padding = new Padding(4);
            this.m_ClusterHighlightTabPage.Size = new Size(356, 271);
            this.m_ClusterHighlightTabPage.TabIndex = 1;
            this.m_ClusterHighlightTabPage.Text = "Highlight";
            // 
            // m_ClusterHighlightDisplaySettingsControl
            // 
            this.m_ClusterHighlightDisplaySettingsControl.DisplaySettings = clusterHighlightDisplaySettings;
            this.m_ClusterHighlightDisplaySettingsControl.Dock = DockStyle.Fill;
            this.m_ClusterHighlightDisplaySettingsControl.Location = new Point(4, 4);
            this.m_ClusterHighlightDisplaySettingsControl.Margin = new Padding(4);
            this.m_ClusterHighlightDisplaySettingsControl.Name = "m_ClusterHighlightDisplaySettingsControl";
            this.m_ClusterHighlightDisplaySettingsControl.Size = new Size(348, 263);
            this.m_ClusterHighlightDisplaySettingsControl.TabIndex = 6;
            this.m_ClusterHighlightDisplaySettingsControl.Title = "Cluster highlight";
            // 
            // m_MarkerContentControl
            // 
            this.m_TableLayoutPanel.SetColumnSpan(this.m_MarkerContentControl, 3);
            this.m_MarkerContentControl.Dock = DockStyle.Fill;
            this.m_MarkerContentControl.Location = new Point(4, 370);
            this.m_MarkerContentControl.Margin = new Padding(4);
            this.m_MarkerContentControl.Name = "m_MarkerContentControl";
            this.m_MarkerContentControl.Size = new Size(364, 50);
            this.m_MarkerContentControl.TabIndex = 7;
            this.m_MarkerContentControl.Title = "Markers";
            // 
            // m_MarkerTabControl
            // 
            this.m_TableLayoutPanel.SetColumnSpan(this.m_MarkerTabControl, 3);
            this.m_MarkerTabControl.Controls.Add(this.m_MarkerNormalTabPage);
            this.m_MarkerTabControl.Controls.Add(this.m_MarkerHighlightTabPage);
            this.m_MarkerTabControl.Dock = DockStyle.Fill;
            this.m_MarkerTabControl.Location = new Point(4, 428);
            this.m_MarkerTabControl.Margin = new Padding(4);
            this.m_MarkerTabControl.Name = "m_MarkerTabControl";
            this.m_MarkerTabControl.SelectedIndex = 0;
            this.m_MarkerTabControl.Size = new Size(364, 250);
            this.m_MarkerTabControl.TabIndex = 8;
            // 
            // m_MarkerNormalTabPage
            // 
            this.m_MarkerNormalTabPage.BackColor = SystemColors.Control;
            this.m_MarkerNormalTabPage.Controls.Add(this.m_MarkerDisplaySettingsControl);
            this.m_MarkerNormalTabPage.Location = new Point(4, 25);
            this.m_MarkerNormalTabPage.Margin = new Padding(4);
            this.m_MarkerNormalTabPage.Name = "m_MarkerNormalTabPage";
            this.m_MarkerNormalTabPage.Padding = new Padding(4);
            this.m_MarkerNormalTabPage.Size = new Size(356, 221);
            this.m_MarkerNormalTabPage.TabIndex = 0;
            this.m_MarkerNormalTabPage.Text = "Normal";
            // 
            // m_MarkerDisplaySettingsControl
            // 
            dotPinDisplaySettings.PinStyle = PinStyleOption.Dot;
            this.m_MarkerDisplaySettingsControl.DisplaySettings = dotPinDisplaySettings;
            this.m_MarkerDisplaySettingsControl.Dock = DockStyle.Fill;
            this.m_MarkerDisplaySettingsControl.Location = new Point(4, 4);
            this.m_MarkerDisplaySettingsControl.Margin = new Padding(4);
            this.m_MarkerDisplaySettingsControl.Name = "m_MarkerDisplaySettingsControl";
            this.m_MarkerDisplaySettingsControl.Size = new Size(348, 213);
            this.m_MarkerDisplaySettingsControl.TabIndex = 9;
            this.m_MarkerDisplaySettingsControl.Title = "";
            // 
            // m_MarkerHighlightTabPage
            // 
            this.m_MarkerHighlightTabPage.BackColor = SystemColors.Control;
            this.m_MarkerHighlightTabPage.Controls.Add(this.m_MarkerHighlightDisplaySettingsControl);
            this.m_MarkerHighlightTabPage.Location = new Point(4, 25);
            this.m_MarkerHighlightTabPage.Margin = new Padding(4);
            this.m_MarkerHighlightTabPage.Name = "m_MarkerHighlightTabPage";
            this.m_MarkerHighlightTabPage.Padding = new Padding(4);
            this.m_MarkerHighlightTabPage.Size = new Size(356, 221);
            this.m_MarkerHighlightTabPage.TabIndex = 1;
            this.m_MarkerHighlightTabPage.Text = "Highlight";
            // 
            // m_MarkerHighlightDisplaySettingsControl
            // 
            dotPinHighlightDisplaySettings.PinStyle = PinStyleOption.Dot;
            this.m_MarkerHighlightDisplaySettingsControl.DisplaySettings = dotPinHighlightDisplaySettings;
            this.m_MarkerHighlightDisplaySettingsControl.Dock = DockStyle.Fill;
            this.m_MarkerHighlightDisplaySettingsControl.Location = new Point(4, 4);
            this.m_MarkerHighlightDisplaySettingsControl.Margin = new Padding(4);
            this.m_MarkerHighlightDisplaySettingsControl.Name = "m_MarkerHighlightDisplaySettingsControl";
            this.m_MarkerHighlightDisplaySettingsControl.Size = new Size(348, 213);
            this.m_MarkerHighlightDisplaySettingsControl.TabIndex = 10;
            this.m_MarkerHighlightDisplaySettingsControl.Title = "";
            // 
            // m_ClusterClickableLabel
            // 
            this.m_ClusterClickableLabel.AutoSize = true;
            this.m_ClusterClickableLabel.Dock = DockStyle.Fill;
            this.m_ClusterClickableLabel.Location = new Point(20, 686);
            this.m_ClusterClickableLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_ClusterClickableLabel.Name = "m_ClusterClickableLabel";
            this.m_ClusterClickableLabel.Size = new Size(130, 24);
            this.m_ClusterClickableLabel.TabIndex = 11;
            this.m_ClusterClickableLabel.Text = "Cluster clickable";
            this.m_ClusterClickableLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_ClusterClickableCheckBox
            // 
            this.m_ClusterClickableCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ClusterClickableCheckBox, 2);
            this.m_ClusterClickableCheckBox.Dock = DockStyle.Fill;
            this.m_ClusterClickableCheckBox.Location = new Point(174, 686);
            this.m_ClusterClickableCheckBox.Margin = new Padding(4);
            this.m_ClusterClickableCheckBox.Name = "m_ClusterClickableCheckBox";
            this.m_ClusterClickableCheckBox.Size = new Size(194, 24);
            this.m_ClusterClickableCheckBox.TabIndex = 12;
            this.m_ClusterClickableCheckBox.Text = "";
            this.m_ClusterClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_ClusterInspectableLabel
            // 
            this.m_ClusterInspectableLabel.AutoSize = true;
            this.m_ClusterInspectableLabel.Dock = DockStyle.Fill;
            this.m_ClusterInspectableLabel.Location = new Point(20, 718);
            this.m_ClusterInspectableLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_ClusterInspectableLabel.Name = "m_ClusterInspectableLabel";
            this.m_ClusterInspectableLabel.Size = new Size(130, 24);
            this.m_ClusterInspectableLabel.TabIndex = 13;
            this.m_ClusterInspectableLabel.Text = "Cluster inspectable";
            this.m_ClusterInspectableLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_ClusterInspectableCheckBox
            // 
            this.m_ClusterInspectableCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ClusterInspectableCheckBox, 2);
            this.m_ClusterInspectableCheckBox.Dock = DockStyle.Fill;
            this.m_ClusterInspectableCheckBox.Location = new Point(174, 718);
            this.m_ClusterInspectableCheckBox.Margin = new Padding(4);
            this.m_ClusterInspectableCheckBox.Name = "m_ClusterInspectableCheckBox";
            this.m_ClusterInspectableCheckBox.Size = new Size(194, 24);
            this.m_ClusterInspectableCheckBox.TabIndex = 14;
            this.m_ClusterInspectableCheckBox.Text = "";
            this.m_ClusterInspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_ClickableLabel
            // 
            this.m_ClickableLabel.AutoSize = true;
            this.m_ClickableLabel.Dock = DockStyle.Fill;
            this.m_ClickableLabel.Location = new Point(20, 750);
            this.m_ClickableLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_ClickableLabel.Name = "m_ClickableLabel";
            this.m_ClickableLabel.Size = new Size(130, 24);
            this.m_ClickableLabel.TabIndex = 15;
            this.m_ClickableLabel.Text = "Clickable";
            this.m_ClickableLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_ClickableCheckBox
            // 
            this.m_ClickableCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ClickableCheckBox, 2);
            this.m_ClickableCheckBox.Dock = DockStyle.Fill;
            this.m_ClickableCheckBox.Location = new Point(174, 750);
            this.m_ClickableCheckBox.Margin = new Padding(4);
            this.m_ClickableCheckBox.Name = "m_ClickableCheckBox";
            this.m_ClickableCheckBox.Size = new Size(194, 24);
            this.m_ClickableCheckBox.TabIndex = 16;
            this.m_ClickableCheckBox.Text = "";
            this.m_ClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_InspectableLabel
            // 
            this.m_InspectableLabel.AutoSize = true;
            this.m_InspectableLabel.Dock = DockStyle.Fill;
            this.m_InspectableLabel.Location = new Point(20, 782);
            this.m_InspectableLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_InspectableLabel.Name = "m_InspectableLabel";
            this.m_InspectableLabel.Size = new Size(130, 24);
            this.m_InspectableLabel.TabIndex = 17;
            this.m_InspectableLabel.Text = "Inspectable";
            this.m_InspectableLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_InspectableCheckBox
            // 
            this.m_InspectableCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_InspectableCheckBox, 2);
            this.m_InspectableCheckBox.Dock = DockStyle.Fill;
            this.m_InspectableCheckBox.Location = new Point(174, 782);
            this.m_InspectableCheckBox.Margin = new Padding(4);
            this.m_InspectableCheckBox.Name = "m_InspectableCheckBox";
            this.m_InspectableCheckBox.Size = new Size(194, 24);
            this.m_InspectableCheckBox.TabIndex = 18;
            this.m_InspectableCheckBox.Text = "";
            this.m_InspectableCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_DoubleClickableLabel
            // 
            this.m_DoubleClickableLabel.AutoSize = true;
            this.m_DoubleClickableLabel.Dock = DockStyle.Fill;
            this.m_DoubleClickableLabel.Location = new Point(20, 814);
            this.m_DoubleClickableLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_DoubleClickableLabel.Name = "m_DoubleClickableLabel";
            this.m_DoubleClickableLabel.Size = new Size(130, 24);
            this.m_DoubleClickableLabel.TabIndex = 19;
            this.m_DoubleClickableLabel.Text = "Double-clickable";
            this.m_DoubleClickableLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_DoubleClickableCheckBox
            // 
            this.m_DoubleClickableCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_DoubleClickableCheckBox, 2);
            this.m_DoubleClickableCheckBox.Dock = DockStyle.Fill;
            this.m_DoubleClickableCheckBox.Location = new Point(174, 814);
            this.m_DoubleClickableCheckBox.Margin = new Padding(4);
            this.m_DoubleClickableCheckBox.Name = "m_DoubleClickableCheckBox";
            this.m_DoubleClickableCheckBox.Size = new Size(194, 24);
            this.m_DoubleClickableCheckBox.TabIndex = 20;
            this.m_DoubleClickableCheckBox.Text = "";
            this.m_DoubleClickableCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_DraggableLabel
            // 
            this.m_DraggableLabel.AutoSize = true;
            this.m_DraggableLabel.Dock = DockStyle.Fill;
            this.m_DraggableLabel.Location = new Point(20, 846);
            this.m_DraggableLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_DraggableLabel.Name = "m_DraggableLabel";
            this.m_DraggableLabel.Size = new Size(130, 24);
            this.m_DraggableLabel.TabIndex = 21;
            this.m_DraggableLabel.Text = "Draggable";
            this.m_DraggableLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_DraggableCheckBox
            // 
            this.m_DraggableCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_DraggableCheckBox, 2);
            this.m_DraggableCheckBox.Dock = DockStyle.Fill;
            this.m_DraggableCheckBox.Location = new Point(174, 846);
            this.m_DraggableCheckBox.Margin = new Padding(4);
            this.m_DraggableCheckBox.Name = "m_DraggableCheckBox";
            this.m_DraggableCheckBox.Size = new Size(194, 24);
            this.m_DraggableCheckBox.TabIndex = 22;
            this.m_DraggableCheckBox.Text = "";
            this.m_DraggableCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_ZIndexLabel
            // 
            this.m_ZIndexLabel.AutoSize = true;
            this.m_ZIndexLabel.Dock = DockStyle.Fill;
            this.m_ZIndexLabel.Location = new Point(20, 878);
            this.m_ZIndexLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_ZIndexLabel.Name = "m_ZIndexLabel";
            this.m_ZIndexLabel.Size = new Size(130, 22);
            this.m_ZIndexLabel.TabIndex = 23;
            this.m_ZIndexLabel.Text = "Z-index";
            this.m_ZIndexLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_ZIndexTextBox
            // 
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ZIndexTextBox, 2);
            this.m_ZIndexTextBox.Dock = DockStyle.Fill;
            this.m_ZIndexTextBox.Location = new Point(174, 878);
            this.m_ZIndexTextBox.Margin = new Padding(4);
            this.m_ZIndexTextBox.Name = "m_ZIndexTextBox";
            this.m_ZIndexTextBox.Size = new Size(194, 22);
            this.m_ZIndexTextBox.TabIndex = 24;
            this.m_ZIndexTextBox.Text = "";
            // 
            // m_VisibleLabel
            // 
            this.m_VisibleLabel.AutoSize = true;
            this.m_VisibleLabel.Dock = DockStyle.Fill;
            this.m_VisibleLabel.Location = new Point(20, 908);
            this.m_VisibleLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_VisibleLabel.Name = "m_VisibleLabel";
            this.m_VisibleLabel.Size = new Size(130, 24);
            this.m_VisibleLabel.TabIndex = 25;
            this.m_VisibleLabel.Text = "Visible";
            this.m_VisibleLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_VisibleCheckBox
            // 
            this.m_VisibleCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_VisibleCheckBox, 2);
            this.m_VisibleCheckBox.Dock = DockStyle.Fill;
            this.m_VisibleCheckBox.Location = new Point(174, 908);
            this.m_VisibleCheckBox.Margin = new Padding(4);
            this.m_VisibleCheckBox.Name = "m_VisibleCheckBox";
            this.m_VisibleCheckBox.Size = new Size(194, 24);
            this.m_VisibleCheckBox.TabIndex = 26;
            this.m_VisibleCheckBox.Text = "";
            this.m_VisibleCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_ShowDescriptionLabel
            // 
            this.m_ShowDescriptionLabel.AutoSize = true;
            this.m_ShowDescriptionLabel.Dock = DockStyle.Fill;
            this.m_ShowDescriptionLabel.Location = new Point(20, 940);
            this.m_ShowDescriptionLabel.Margin = new Padding(20, 4, 20, 4);
            this.m_ShowDescriptionLabel.Name = "m_ShowDescriptionLabel";
            this.m_ShowDescriptionLabel.Size = new Size(130, 24);
            this.m_ShowDescriptionLabel.TabIndex = 27;
            this.m_ShowDescriptionLabel.Text = "Show description";
            this.m_ShowDescriptionLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_ShowDescriptionCheckBox
            // 
            this.m_ShowDescriptionCheckBox.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ShowDescriptionCheckBox, 2);
            this.m_ShowDescriptionCheckBox.Dock = DockStyle.Fill;
            this.m_ShowDescriptionCheckBox.Location = new Point(174, 940);
            this.m_ShowDescriptionCheckBox.Margin = new Padding(4);
            this.m_ShowDescriptionCheckBox.Name = "m_ShowDescriptionCheckBox";
            this.m_ShowDescriptionCheckBox.Size = new Size(194, 24);
            this.m_ShowDescriptionCheckBox.TabIndex = 28;
            this.m_ShowDescriptionCheckBox.Text = "";
            this.m_ShowDescriptionCheckBox.UseVisualStyleBackColor = true;
            // 
            // m_ErrorLabel
            // 
            this.m_ErrorLabel.AutoSize = true;
            this.m_TableLayoutPanel.SetColumnSpan(this.m_ErrorLabel, 3);
            this.m_ErrorLabel.Dock = DockStyle.Fill;
            this.m_ErrorLabel.ForeColor = Color.Red;
            this.m_ErrorLabel.Location = new Point(20, 972);
            this.m_ErrorLabel.Margin = new Padding(20, 4, 24, 4);
            this.m_ErrorLabel.Name = "m_ErrorLabel";
            this.m_ErrorLabel.Size = new Size(328, 17);
            this.m_ErrorLabel.TabIndex = 29;
            this.m_ErrorLabel.Text = "";
            this.m_ErrorLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // m_ApplyButton
            // 
            this.m_ApplyButton.Dock = DockStyle.Right;
            this.m_ApplyButton.Image = Resources.BitmapResourceTwo;
            this.m_ApplyButton.Location = new Point(130, 920);
            this.m_ApplyButton.Margin = new Padding(4);
            this.m_ApplyButton.Name = "m_ApplyButton";
            this.m_ApplyButton.RightToLeft = RightToLeft.No;
            this.m_ApplyButton.Size = new Size(100, 36);
            this.m_ApplyButton.TabIndex = 30;
            this.m_ApplyButton.Text = m_Default_Apply_Outstanding_Message;
            this.m_ApplyButton.TextAlign = ContentAlignment.MiddleRight;
            this.m_ApplyButton.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.m_ApplyButton.UseVisualStyleBackColor = true;
            // 
            // m_ResetButton
            // 
            this.m_ResetButton.Image = Resources.BitmapResourceFive;
            this.m_ResetButton.Location = new Point(238, 920);
            this.m_ResetButton.Margin = new Padding(4);
            this.m_ResetButton.Name = "m_ResetButton";
            this.m_ResetButton.Size = new Size(100, 36);
            this.m_ResetButton.TabIndex = 31;
            this.m_ResetButton.Text = "Reset";
            this.m_ResetButton.TextAlign = ContentAlignment.MiddleRight;
            this.m_ResetButton.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.m_ResetButton.UseVisualStyleBackColor = true;
            // 
            // ClusterableDotPinLayerPropertiesControl
            // 
            this.AutoScaleDimensions = new SizeF(8F, 16F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.m_GroupBox);
            this.Name = "ClusterableDotPinLayerPropertiesControl";
            this.Size = new Size(380, 1020);
            this.m_GroupBox.ResumeLayout(false);
            this.m_TableLayoutPanel.ResumeLayout(false);
            this.m_TableLayoutPanel.PerformLayout();
            this.m_ClusterTabControl.ResumeLayout(false);
            this.m_ClusterNormalTabPage.ResumeLayout(false);
            this.m_ClusterHighlightTabPage.ResumeLayout(false);
            this.m_MarkerTabControl.ResumeLayout(false);
            this.m_MarkerNormalTabPage.ResumeLayout(false);
            this.m_MarkerHighlightTabPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }

    }

}
