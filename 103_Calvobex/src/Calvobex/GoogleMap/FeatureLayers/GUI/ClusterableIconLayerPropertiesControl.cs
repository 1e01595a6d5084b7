/*
 * Edits one ClusterableIconLayer through a WinForms panel of check boxes, a z-index text box and
 * nested display-settings and content controls. Assigning Layer copies the layer's values into the
 * controls under an isLoading guard. Later edits in the controls only relabel the apply button,
 * and nothing reaches the layer until ApplyChanges runs, either from the apply button or from a
 * change in the additional content control. ApplyChanges validates the z-index, writes the control
 * values back to the layer and then raises LayerPropertiesChanged. Reset reloads from the layer
 * and discards unapplied edits.
 */
using System;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.GUI.Events;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
    public partial class ClusterableIconLayerPropertiesControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Raised only after ApplyChanges has written the values to the layer without an exception;
        /// it is not raised when the z-index is rejected or when a property assignment throws.
        /// </summary>
        public event EventHandler LayerPropertiesChanged;

        private const string SAVE_BUTTON_TEXT = "Apply";

        /// <summary>
        /// The layer being edited. It stays null until Layer is assigned, and while it is null both
        /// ApplyChanges and LoadLayerProperties return without reading or writing any layer.
        /// </summary>
        private ClusterableIconLayer layer;

        /// <summary>
        /// True only while LoadLayerProperties is pushing layer values into the controls, so the
        /// change events those assignments raise do not mark the form as edited.
        /// </summary>
        private bool isLoading;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox layerGroupBox;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.TabControl clusterTabControl;
        private System.Windows.Forms.TabPage clusterTabPage;
        private Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl clusterDisplaySettingsControl;
        private System.Windows.Forms.TabPage clusterHighlightTabPage;
        private Calvobex.GoogleMap.DisplaySettings.GUI.ClusterDisplaySettingsControl clusterHighlightDisplaySettingsControl;
        private System.Windows.Forms.Label draggableLabel;
        private System.Windows.Forms.CheckBox draggableCheckBox;
        private System.Windows.Forms.Label visibleLabel;
        private System.Windows.Forms.CheckBox visibleCheckBox;
        private System.Windows.Forms.Label zIndexLabel;
        private System.Windows.Forms.Label showDescriptionLabel;
        private System.Windows.Forms.CheckBox showDescriptionCheckBox;
        private System.Windows.Forms.Label inspectableLabel;
        private System.Windows.Forms.CheckBox inspectableCheckBox;
        private System.Windows.Forms.Label clickableLabel;
        private System.Windows.Forms.CheckBox clickableCheckBox;
        private System.Windows.Forms.Label doubleClickableLabel;
        private System.Windows.Forms.CheckBox doubleClickableCheckBox;
        private System.Windows.Forms.Button applyButton;
        private System.Windows.Forms.Label statusLabel;
        private System.Windows.Forms.TabControl displaySettingsTabControl;
        private System.Windows.Forms.TabPage displaySettingsTabPage;
        private System.Windows.Forms.TabPage highlightDisplaySettingsTabPage;
        private System.Windows.Forms.TextBox zIndexTextBox;
        private System.Windows.Forms.Button resetButton;
        private System.Windows.Forms.Label clusterInspectableLabel;
        private System.Windows.Forms.Label clusterClickableLabel;
        private System.Windows.Forms.CheckBox clusterInspectableCheckBox;
        private System.Windows.Forms.CheckBox clusterClickableCheckBox;
        private Calvobex.GoogleMap.GUI.ContentControl contentControl;
        private Calvobex.GoogleMap.GUI.ContentControl additionalContentControl;
        private Calvobex.GoogleMap.DisplaySettings.GUI.IconDisplaySettingsControl highlightDisplaySettingsControl;
        private Calvobex.GoogleMap.DisplaySettings.GUI.IconDisplaySettingsControl displaySettingsControl;

        public ClusterableIconLayer Layer
        {
            get
            {
                return this.layer;
            }
            set
            {
                // Setting the layer refreshes the controls from it right away, which replaces any
                // unapplied edits; setting null leaves the controls showing their previous values.
                this.layer = value;
                this.LoadLayerProperties();
            }
        }

        public string Title
        {
            get
            {
                return this.layerGroupBox.Text;
            }
        }

        public ClusterableIconLayerPropertiesControl()
        {
            // Handlers are attached after InitializeComponent, so the initial control values set
            // there do not fire them.
            this.InitializeComponent();
            this.isLoading = false;
            this.draggableCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.zIndexTextBox.TextChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.visibleCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.clusterDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.clusterInspectableCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            // A change in the additional content applies the whole form at once, instead of only
            // marking it as edited like the other controls do.
            this.additionalContentControl.ContentChanged += new EventHandler<ContentChangedEventArgs>(this.ApplyChanges);
            this.contentControl.ContentChanged += new EventHandler<ContentChangedEventArgs>(this.OnLayerPropertyChanged);
            // The content control has two handlers: the one above marks the form as edited, and
            // this one shows or hides the cluster tabs.
            this.contentControl.ContentChanged += new EventHandler<ContentChangedEventArgs>(this.OnClusterContentChanged);
            this.showDescriptionCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.clusterHighlightDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.highlightDisplaySettingsControl.DisplaySettingsChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.displaySettingsControl.DisplaySettingsChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.clickableCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.applyButton.Click += new EventHandler(this.ApplyChanges);
            this.clusterClickableCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.resetButton.Click += new EventHandler(this.OnResetClick);
            this.inspectableCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            this.doubleClickableCheckBox.CheckedChanged += new EventHandler(this.OnLayerPropertyChanged);
            // The cluster tabs start hidden; OnClusterContentChanged shows them when content is
            // added.
            this.clusterTabControl.Visible = false;
            this.additionalContentControl.SetContent(false);
            this.ApplyChanges();
        }

        private void LoadLayerProperties()
        {
            this.statusLabel.Text = "";
            if (this.layer == null)
            {
                this.statusLabel.Text = "";
                return;
            }
            // Each assignment below fires that control's change event, and this flag makes
            // OnLayerPropertyChanged ignore those events.
            this.isLoading = true;
            this.applyButton.Text = "";
            this.visibleCheckBox.Checked = this.layer.Visible;
            this.inspectableCheckBox.Checked = this.layer.Inspectable;
            this.clickableCheckBox.Checked = this.layer.Clickable;
            this.clusterDisplaySettingsControl.DisplaySettings = this.layer.ClusterDisplaySettings;
            this.displaySettingsControl.DisplaySettings = this.layer.DisplaySettings;
            this.highlightDisplaySettingsControl.DisplaySettings = this.layer.HighlightDisplaySettings;
            this.clusterHighlightDisplaySettingsControl.DisplaySettings = this.layer.ClusterHighlightDisplaySettings;
            this.clusterInspectableCheckBox.Checked = this.layer.ClusterInspectable;
            this.clusterClickableCheckBox.Checked = this.layer.ClusterClickable;
            this.showDescriptionCheckBox.Checked = this.layer.ShowDescription;
            this.doubleClickableCheckBox.Checked = this.layer.DoubleClickable;
            this.draggableCheckBox.Checked = this.layer.Draggable;
            // ZIndex is shown as its decimal string, which ApplyChanges later parses back with
            // Int32.TryParse.
            this.zIndexTextBox.Text = this.layer.ZIndex.ToString();
            this.isLoading = false;
        }

        private void OnClusterContentChanged(object sender, ContentChangedEventArgs e)
        {
            // Grows or shrinks the whole control by the tab control's height so the surrounding
            // layout makes room. It expects added and removed notifications to alternate, because
            // two Added events in a row would add the height twice.
            this.clusterTabControl.Visible = e.Added;
            if (e.Added)
            {
                this.Height += this.clusterTabControl.Height;
            }
            else
            {
                this.Height -= this.clusterTabControl.Height;
            }
        }

        private void OnLayerPropertyChanged(object sender, EventArgs e)
        {
            // Skips events raised by LoadLayerProperties; any other edit relabels the apply button
            // to show that there are unapplied changes.
            if (this.isLoading)
            {
                return;
            }
            this.applyButton.Text = "Apply";
        }

        private void ApplyChanges(object sender, EventArgs e)
        {
            this.statusLabel.Text = "";
            if (this.layer == null)
            {
                this.statusLabel.Text = "";
                return;
            }
            // The z-index is checked before any property is written, so a rejected value leaves
            // the layer untouched. For example, "abc" fails TryParse and "-3" parses but is below
            // zero. Each case clears the text box, which itself raises TextChanged and so relabels
            // the apply button.
            if (System.String.IsNullOrEmpty(this.zIndexTextBox.Text))
            {
                this.statusLabel.Text = "";
                this.zIndexTextBox.Text = "";
                return;
            }
            int zIndex;
            if (!System.Int32.TryParse(this.zIndexTextBox.Text, out zIndex))
            {
                this.statusLabel.Text = "";
                this.zIndexTextBox.Text = "";
                return;
            }
            if (zIndex < 0)
            {
                this.statusLabel.Text = "";
                this.zIndexTextBox.Text = "";
                return;
            }
            // Properties are assigned one at a time. If a setter throws, the ones assigned before
            // it stay on the layer, LayerPropertiesChanged is not raised, and the exception
            // message is shown in the status label.
            try
            {
                this.applyButton.Text = "Applying...";
                this.layer.ClusterInspectable = this.clusterInspectableCheckBox.Checked;
                this.layer.ClusterClickable = this.clusterClickableCheckBox.Checked;
                this.layer.Clickable = this.clickableCheckBox.Checked;
                this.layer.Inspectable = this.inspectableCheckBox.Checked;
                this.layer.DisplaySettings = this.displaySettingsControl.DisplaySettings;
                this.layer.HighlightDisplaySettings = this.highlightDisplaySettingsControl.DisplaySettings;
                this.layer.ShowDescription = this.showDescriptionCheckBox.Checked;
                this.layer.Draggable = this.draggableCheckBox.Checked;
                this.layer.DoubleClickable = this.doubleClickableCheckBox.Checked;
                this.layer.Visible = this.visibleCheckBox.Checked;
                this.layer.ClusterDisplaySettings = this.clusterDisplaySettingsControl.DisplaySettings;
                this.layer.ClusterHighlightDisplaySettings = this.clusterHighlightDisplaySettingsControl.DisplaySettings;
                this.clusterDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.clusterHighlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.highlightDisplaySettingsControl.SaveDisplaySettingsFromUi();
                this.displaySettingsControl.SaveDisplaySettingsFromUi();
                // ZIndex is written last among the properties, using the value parsed during
                // validation rather than re-reading the text box.
                this.layer.ZIndex = zIndex;
                // Copying the delegate to a local before the null check keeps a handler that is
                // removed between the test and the call from causing a null invocation.
                EventHandler handler = this.LayerPropertiesChanged;
                if (handler != null)
                {
                    handler(this, new EventArgs());
                }
            }
            catch (Exception ex)
            {
                this.statusLabel.Text = ex.Message;
            }
        }

        private void OnResetClick(object sender, EventArgs e)
        {
            // Discards unapplied edits by reloading from the layer; with no layer assigned, it
            // only clears the status label.
            this.LoadLayerProperties();
        }

        protected override void Dispose(bool disposing)
        {
            // Only the designer component container is disposed here, and only on an explicit
            // dispose; the base class handles the child controls.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
