/*
 * A Windows Forms control for choosing an image file: it shows the image as a thumbnail, shows the
 * file name in a read-only text box with the full path as its tooltip, and has a browse button.
 * Setting ImagePath turns null into an empty string and refreshes all three views through
 * UpdateToolTip. Picking a different file in the dialog does the same, then raises
 * ImagePathChanged. The layout puts the picture, text box and button in one row, and the middle
 * column takes the remaining width.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Calvobex.GoogleMap.GUI.Events;
using Calvobex.GoogleMap.Properties;

namespace Calvobex.GoogleMap.GUI
{
    /// <summary>
    ///     Allows to pick an image for this map icon.
    /// </summary>
    public class ImagePicker : UserControl
    {
        /// <summary>
        ///     Raised when the image path has changed.
        /// </summary>
        public event EventHandler<ImagePathChangedEventArgs> ImagePathChanged;

        private readonly ToolTip _toolTip;
        private string _imagePath;
        private bool _trackToolTip;

        private System.ComponentModel.IContainer components;
        private TableLayoutPanel tableLayoutPanelMain;
        private PictureBox pictureBox;
        private TextBox textBoxFilePath;
        private Button buttonBrowse;

        /// <summary>
        ///     Sets the image path.
        /// </summary>
        public string ImagePath
        {
            set
            {
                // Storing "" instead of null gives the Path calls and IsNullOrEmpty checks later
                // on a string to work with.
                _imagePath = string.IsNullOrEmpty(value) ? "" : value;
                UpdateToolTip();
            }
        }

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        public ImagePicker()
        {
            components = null;
            // With an AutoPopDelay of 30000 ms, the full-path tooltip stays up for 30 seconds,
            // long enough to read a long path.
            _toolTip = new ToolTip()
            {
                AutoPopDelay = 30000,
                InitialDelay = 500,
                ReshowDelay = 500
            };

            _imagePath = "";
            _trackToolTip = false;
            InitializeComponent();
            // The handler is attached after InitializeComponent, because buttonBrowse is still
            // null before that call creates it.
            buttonBrowse.Click += Brows;
        }

        private void UpdateToolTip()
        {
            _trackToolTip = true;
            pictureBox.ImageLocation = _imagePath;
            // Only the file name is shown here: for example, "C:\icons\pin.png" appears as
            // "pin.png", while the tooltip holds the whole path.
            textBoxFilePath.Text = Path.GetFileName(_imagePath);
            _toolTip.SetToolTip(textBoxFilePath, _imagePath);
            _trackToolTip = false;
        }

        private void Brows(object sender, EventArgs e)
        {
            // With no path chosen yet, InitialDirectory is left empty, so the dialog opens in its
            // own default folder.
            var dlg = new OpenFileDialog
            {
                InitialDirectory = string.IsNullOrEmpty(_imagePath) ? "" : Path.GetDirectoryName(_imagePath),
                Filter =
                    "Image File (*.png)|*.png|Lossless JPEG 2000 Image (*.jp2)|*.jp2"
            };

            if (dlg.ShowDialog() != DialogResult.OK) return;
            // Choosing the same file again leaves the control unchanged and raises no event.
            if (_imagePath == dlg.FileName) return;
            // ReSharper disable once PossibleNullReferenceException
            ImagePath = dlg.FileName;
            UpdateToolTip();
            ImagePathChanged?.Invoke(this, new ImagePathChangedEventArgs(_imagePath));
        }

        /// <summary>
        /// Releases all resources used by this control.
        /// </summary>
        /// <param name="disposing">Whether to release managed resources.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
                components.Dispose();
            base.Dispose(disposing);
        }

        #region Designer

        private void InitializeComponent()
        {
            tableLayoutPanelMain = new TableLayoutPanel();
            pictureBox = new PictureBox();
            textBoxFilePath = new TextBox();
            buttonBrowse = new Button();
            tableLayoutPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)pictureBox).BeginInit();
            SuspendLayout();
            // 
            // tableLayoutPanelMain
            // 
            tableLayoutPanelMain.ColumnCount = 3;
            tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanelMain.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanelMain.Controls.Add(pictureBox, 0, 0);
            tableLayoutPanelMain.Controls.Add(textBoxFilePath, 1, 0);
            tableLayoutPanelMain.Controls.Add(buttonBrowse, 2, 0);
            tableLayoutPanelMain.Dock = DockStyle.Fill;
            tableLayoutPanelMain.Location = new System.Drawing.Point(0, 0);
            tableLayoutPanelMain.Margin = new Padding(4);
            tableLayoutPanelMain.Name = "tableLayoutPanelMain";
            tableLayoutPanelMain.RowCount = 1;
            tableLayoutPanelMain.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanelMain.Size = new System.Drawing.Size(114, 51);
            tableLayoutPanelMain.TabIndex = 1;
            // 
            // pictureBox
            // 
            pictureBox.BorderStyle = BorderStyle.Fixed3D;
            pictureBox.Dock = DockStyle.Fill;
            pictureBox.Location = new System.Drawing.Point(5, 4);
            pictureBox.Margin = new Padding(5, 4, 5, 4);
            pictureBox.Name = "pictureBox";
            pictureBox.Size = new System.Drawing.Size(46, 44);
            pictureBox.SizeMode = PictureBoxSizeMode.StretchImage;
            pictureBox.TabIndex = 0;
            pictureBox.TabStop = false;
            // 
            // textBoxFilePath
            // 
            textBoxFilePath.Dock = DockStyle.Fill;
            textBoxFilePath.Location = new System.Drawing.Point(4, 12);
            textBoxFilePath.Margin = new Padding(4, 12, 4, 12);
            textBoxFilePath.Name = "textBoxFilePath";
            textBoxFilePath.ReadOnly = true;
            textBoxFilePath.Size = new System.Drawing.Size(115, 23);
            textBoxFilePath.TabIndex = 2;
            // 
            // buttonBrowse
            // 
            buttonBrowse.Dock = DockStyle.Fill;
            buttonBrowse.Image = Resources.BitmapResourceSix;
            buttonBrowse.Location = new System.Drawing.Point(66, 4);
            buttonBrowse.Margin = new Padding(5, 4, 5, 4);
            buttonBrowse.Name = "buttonBrowse";
            buttonBrowse.Size = new System.Drawing.Size(47, 44);
            buttonBrowse.TabIndex = 3;
            buttonBrowse.UseVisualStyleBackColor = true;
            // 
            // ImagePicker
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(tableLayoutPanelMain);
            Margin = new Padding(4);
            Name = "ImagePicker";
            Size = new System.Drawing.Size(114, 51);
            tableLayoutPanelMain.ResumeLayout(false);
            tableLayoutPanelMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)pictureBox).EndInit();
            ResumeLayout(false);
        }

        #endregion
    }
}
