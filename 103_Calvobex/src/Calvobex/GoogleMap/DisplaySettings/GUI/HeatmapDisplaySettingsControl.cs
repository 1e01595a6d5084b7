/*
 * Lets a user edit heatmap display settings: a list of gradient colors, an opacity value and a
 * maximum radius. Assigning DisplaySettings copies the values into one private instance and
 * refreshes the controls. Edits only raise DisplaySettingsChanged and do not write anything back.
 * Callers must call SaveDisplaySettingsFromUi to validate the text boxes and store the gradient,
 * radius and opacity before reading DisplaySettings.
 */
using Mapping.GoogleMap.GoogleData.GUI;
using Calvobex.GoogleMap.GUI;
using System;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public partial class HeatmapDisplaySettingsControl : UserControl
    {
        /// <summary>
        /// Created once in the constructor and changed in place, so the getter always returns the
        /// same object.
        /// </summary>
        private readonly HeatmapDisplaySettings _displaySettings;

        private bool _onStartup;

        public event EventHandler DisplaySettingsChanged;

        public string Title => GroupBox.Text;

        public HeatmapDisplaySettings DisplaySettings
        {
            set
            {
                // Fills the existing readonly instance through CopyFrom instead of replacing it.
                _displaySettings.CopyFrom(value);
                SetUi();
            }

            get => _displaySettings;
        }

        public HeatmapDisplaySettingsControl()
        {
            InitializeComponent();
            _displaySettings = new HeatmapDisplaySettings();
            _onStartup = false;
            AddButton.Click += AddButtonOnClick;
            RemoveButton.Click += RemoveButtonOnClick;
            TextBox.TextChanged += OnUiChanged;
            MaxRadiusTextBox.TextChanged += OnUiChanged;
            SetUi();
        }

        private void RemoveButtonOnClick(object sender, EventArgs e)
        {
            // An empty list is ignored with no message. A non-empty list with no selection shows a
            // message instead.
            if (ColorItemListBox.GetItemCount() <= 0) return;

            if (ColorItemListBox.SelectedIndex < 0)
            {
                MessageBox.Show("No item selected.", Title);
                return;
            }

            ColorItemListBox.RemoveItem(ColorItemListBox.SelectedIndex);

            DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        private void OnUiChanged(object sender, EventArgs e)
        {
            // While _onStartup is true, text changes do not raise DisplaySettingsChanged.
            if (_onStartup) return;

            DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        public void SaveDisplaySettingsFromUi()
        {
            // All checks run before any field is assigned, so a thrown exception leaves
            // _displaySettings unchanged. Clearing a box fires TextChanged, so
            // DisplaySettingsChanged is raised before the throw. For example, an opacity of "0"
            // fails and clears its box. A radius of "250" fails, while "0" and "200" pass.
            if (string.IsNullOrEmpty(TextBox.Text))
            {
                throw new Exception("Empty Opacity Value");
            }
            if (!double.TryParse(TextBox.Text, out var opacity))
            {
                TextBox.Text = "";
                throw new Exception("Invalid Opacity Value");
            }
            if (opacity <= 0.0)
            {
                TextBox.Text = "";
                throw new Exception("Invalid Opacity Value");
            }

            if (string.IsNullOrEmpty(MaxRadiusTextBox.Text))
            {
                throw new Exception("Empty Max Radius Value");
            }
            if (!double.TryParse(MaxRadiusTextBox.Text, out var maxRadius))
            {
                MaxRadiusTextBox.Text = "";
                throw new Exception("Invalid Max Radius Value");
            }
            if (maxRadius < 0.0 || maxRadius > 200.0)
            {
                MaxRadiusTextBox.Text = "";
                throw new Exception("Invalid Max Radius Value");
            }

            // Rebuilt in list order, so item 0 becomes the first gradient entry.
            _displaySettings.Gradient.Clear();
            for (var i = 0; i < ColorItemListBox.GetItemCount(); ++i) _displaySettings.Gradient.Add(ColorItemListBox.GetItem(i));

            _displaySettings.Radius = maxRadius;
            _displaySettings.Opacity = opacity;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
