/*
 * This is a Windows Forms user control for editing an IconPinDisplaySettings value. It shows a
 * combo box listing every PinStyleOption and two color pickers, one for the fill color and one for
 * the star fill color. Assigning DisplaySettings copies the values into a private instance and
 * loads them into the controls with events suppressed. User edits then raise
 * DisplaySettingsChanged, but they stay only in the controls until SaveDisplaySettingsFromUi
 * writes them back into that same instance, which the getter returns. The eventsEnabled flag
 * separates programmatic loading from user edits.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.GUI;
using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.Utilities;


namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
    public class IconPinDisplaySettingsControl : UserControl
    {
        #region Properties

        /// <summary>
        /// This is raised with empty EventArgs when the user picks a different style or changes
        /// either color. It is not raised while UpdateUi loads values, and not before
        /// DisplaySettings has been assigned once, because the constructor leaves events off.
        /// </summary>
        public event EventHandler DisplaySettingsChanged;

        public string Title
        {
            get { return groupBox.Text; }
            set { groupBox.Text = value; }
        }

        public IconPinDisplaySettings DisplaySettings
        {
            get { return displaySettings; }
            set
            {
                // The values are copied into the owned instance instead of keeping the caller's
                // reference, so later saves leave the caller's object unchanged.
                displaySettings.CopyFrom(value);
                UpdateUi();
            }
        }

        #endregion
        #region Variables



        private readonly IconPinDisplaySettings displaySettings = new IconPinDisplaySettings();
        private bool eventsEnabled = true;
        /// <summary>
        /// This holds the last style index seen, so a SelectedIndexChanged that lands on the same
        /// index raises no event.
        /// </summary>
        private int selectedStyleIndex;

        #endregion
        #region Constructor

        public IconPinDisplaySettingsControl()
        {
            InitializeComponent();
            // These lines override the true values that InitializeComponent sets on both pickers.
            this.fillColorPicker.AlphaBindingEnable = false;
            this.starFillColorPicker.AlphaBindingEnable = false;
            foreach (PinStyleOption style in Enum.GetValues(typeof(PinStyleOption)))
            {
                this.styleComboBox.Items.Add(style.ToDisplayString());
            }

            this.selectedStyleIndex = 0;
            this.styleComboBox.SelectedIndexChanged += OnStyleSelectedIndexChanged;
            this.fillColorPicker.ColorChanged += OnColorChanged;
            this.starFillColorPicker.ColorChanged += OnColorChanged;
            // Setting the index from -1 to 0 fires SelectedIndexChanged while events are on, but
            // selectedStyleIndex is already 0, so nothing is raised. Events are then switched off
            // until UpdateUi turns them back on.
            this.styleComboBox.SelectedIndex = 0;
            this.eventsEnabled = false;
        }

        private void InitializeComponent()
        {
            this.groupBox = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.starFillColorLabel = new System.Windows.Forms.Label();
            this.fillColorLabel = new System.Windows.Forms.Label();
            this.styleLabel = new System.Windows.Forms.Label();
            this.styleComboBox = new System.Windows.Forms.ComboBox();
            this.fillColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.starFillColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
            this.groupBox.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            this.groupBox.Controls.Add(this.tableLayoutPanel);
            this.groupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox.Location = new System.Drawing.Point(0, 0);
            this.groupBox.Margin = new System.Windows.Forms.Padding(4);
            this.groupBox.Name = "gdh";
            this.groupBox.Padding = new System.Windows.Forms.Padding(15, 12, 15, 12);
            this.groupBox.Size = new System.Drawing.Size(496, 497);
            this.groupBox.TabIndex = 1;
            this.groupBox.TabStop = false;
            this.groupBox.Text = "Marker Style";
            this.tableLayoutPanel.ColumnCount = 2;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Controls.Add(this.fillColorLabel, 0, 1);
            this.tableLayoutPanel.Controls.Add(this.styleLabel, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.styleComboBox, 1, 0);
            this.tableLayoutPanel.Controls.Add(this.fillColorPicker, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.starFillColorLabel, 0, 2);
            this.tableLayoutPanel.Controls.Add(this.starFillColorPicker, 1, 2);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(15, 38);
            this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel.Name = "gdi";
            this.tableLayoutPanel.RowCount = 5;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.Size = new System.Drawing.Size(498, 499);
            this.tableLayoutPanel.TabIndex = 2;
            this.starFillColorLabel.AutoSize = true;
            this.starFillColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.starFillColorLabel.Location = new System.Drawing.Point(4, 124);
            this.starFillColorLabel.Margin = new System.Windows.Forms.Padding(4);
            this.starFillColorLabel.Name = "gio";
            this.starFillColorLabel.Size = new System.Drawing.Size(133, 51);
            this.starFillColorLabel.TabIndex = 15;
            this.starFillColorLabel.Text = "Star Fill Color:";
            this.starFillColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.fillColorLabel.AutoSize = true;
            this.fillColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fillColorLabel.Location = new System.Drawing.Point(4, 50);
            this.fillColorLabel.Margin = new System.Windows.Forms.Padding(4);
            this.fillColorLabel.Name = "gin";
            this.fillColorLabel.Size = new System.Drawing.Size(133, 51);
            this.fillColorLabel.TabIndex = 5;
            this.fillColorLabel.Text = "Fill Color:";
            this.fillColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.styleLabel.AutoSize = true;
            this.styleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.styleLabel.Location = new System.Drawing.Point(4, 4);
            this.styleLabel.Margin = new System.Windows.Forms.Padding(4);
            this.styleLabel.Name = "label6";
            this.styleLabel.Size = new System.Drawing.Size(133, 40);
            this.styleLabel.TabIndex = 5;
            this.styleLabel.Text = "Style:";
            this.styleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.styleComboBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.styleComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.styleComboBox.FormattingEnabled = true;
            this.styleComboBox.Location = new System.Drawing.Point(463, 4);
            this.styleComboBox.Margin = new System.Windows.Forms.Padding(4);
            this.styleComboBox.Name = "gim";
            this.styleComboBox.Size = new System.Drawing.Size(500, 40);
            this.styleComboBox.TabIndex = 4;
            this.fillColorPicker.AlphaBindingEnable = true;
            this.fillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 128);
            this.fillColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fillColorPicker.Location = new System.Drawing.Point(463, 50);
            this.fillColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.fillColorPicker.Name = "jio";
            this.fillColorPicker.Size = new System.Drawing.Size(500, 51);
            this.fillColorPicker.TabIndex = 12;
            this.starFillColorPicker.AlphaBindingEnable = true;
            this.starFillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, 128);
            this.starFillColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
            this.starFillColorPicker.Location = new System.Drawing.Point(463, 124);
            this.starFillColorPicker.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.starFillColorPicker.Name = "kio";
            this.starFillColorPicker.Size = new System.Drawing.Size(500, 51);
            this.starFillColorPicker.TabIndex = 14;
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox);
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "gib";
            this.Size = new System.Drawing.Size(496, 497);
            this.groupBox.ResumeLayout(false);
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
        }



        #endregion
        #region Private Methods



        private void UpdateUi()
        {
            // Events are turned off so that the programmatic assignments below do not raise
            // DisplaySettingsChanged.
            this.eventsEnabled = false;
            // The cast assumes the enum values run 0, 1, 2… in the order Enum.GetValues listed
            // them in the constructor. For example, a PinStyle of value 2 selects the third item.
            this.styleComboBox.SelectedIndex = (int)this.displaySettings.PinStyle;
            this.selectedStyleIndex = this.styleComboBox.SelectedIndex;
            this.fillColorPicker.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.FillColor);
            this.starFillColorPicker.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.StarFillColor);
            this.eventsEnabled = true;
        }

        private void OnStyleSelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.eventsEnabled == false)
            {
                return;
            }

            if (this.selectedStyleIndex != this.styleComboBox.SelectedIndex)
            {
                this.selectedStyleIndex = this.styleComboBox.SelectedIndex;
                this.DisplaySettingsChanged?.Invoke(this, new EventArgs());
            }
        }
        private void OnColorChanged(object sender, ColorChangedEventArgs e)
        {
            if (this.eventsEnabled == false)
            {
                return;
            }

            this.DisplaySettingsChanged?.Invoke(this, new EventArgs());
        }

        #endregion
        #region Public Methods

        /// <summary>
        /// This writes the current control values into the owned settings instance, using the
        /// reverse of the conversions in UpdateUi.
        /// </summary>
        public void SaveDisplaySettingsFromUi()
        {
            // An index of -1 means no item is selected, and casting it would give a value outside
            // the listed styles.
            if (this.styleComboBox.SelectedIndex < 0)
            {
                throw new Exception("Selected index out of range");
            }

            this.displaySettings.PinStyle = (PinStyleOption)this.styleComboBox.SelectedIndex;
            this.displaySettings.FillColor = CalvobexColor.ConvertFrom(this.fillColorPicker.Color);
            this.displaySettings.StarFillColor = CalvobexColor.ConvertFrom(this.starFillColorPicker.Color);
        }

        #endregion
        #region Dispose

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null)) {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion
        #region Components

        private IContainer components = null;
        #endregion
        #region Windows Form Designer generated code


        private GroupBox groupBox;
        private GoogleMap.GUI.ColorPicker fillColorPicker;
        private GoogleMap.GUI.ColorPicker starFillColorPicker;
        private TableLayoutPanel tableLayoutPanel;
        private Label starFillColorLabel;
        private Label fillColorLabel;
        private Label styleLabel;
        private ComboBox styleComboBox;

        #endregion
    }
}
