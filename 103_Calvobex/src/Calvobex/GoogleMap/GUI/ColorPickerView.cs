/*
 * A modal dialog for editing one colour as four 0–255 text fields (red, green, blue, alpha), with
 * a preview label and an error label. Two colours are kept: a working colour that follows the text
 * boxes and drives the preview, and a committed colour that is exposed to callers and replaced
 * only when OK succeeds. Setting SelectedColor pushes the committed colour into the boxes. The
 * handlers re-parse every box on each call, and the _inError flag makes them ignore text the form
 * writes itself.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Mapping.GoogleMap.GoogleData;

namespace Calvobex.GoogleMap.GUI
{
    public partial class ColorPickerView : Form
    {
        /// <summary>
        /// While true, the four Validate handlers return at once, so text the form writes
        /// programmatically is not re-validated.
        /// </summary>
        private bool _inError;
        /// <summary>
        /// Working colour: rebuilt channel by channel from the text boxes and shown in the preview
        /// label.
        /// </summary>
        private Color _color;
        /// <summary>
        /// Committed colour: returned by SelectedColor and overwritten only by a successful OK
        /// click.
        /// </summary>
        private Color _color2;
        /// <summary>
        /// A single instance, refilled from the committed colour on every read of SelectedRgba, so
        /// callers share one mutable object.
        /// </summary>
        private readonly Rgba _rgba;
        private IContainer _components = null;
        private GroupBox _colorGroup;
        private Label _label1;
        private Label _label2;
        private Label _label3;
        private Label _label4;
        private TextBox _redBox;
        private TextBox _greenBox;
        private TextBox _alphaBox;
        private TextBox _blueBox;
        private Button _okButton;
        private Button _cancelButton;
        private Label _colorPreview;
        private Label _error;

        /// <summary>
        /// The setter also rewrites all four boxes and resets the working colour and preview to the
        /// new value.
        /// </summary>
        public Color SelectedColor { get { return _color2; } set { _color2 = value; UpdateValues(); } }
        public Rgba SelectedRgba
        {
            get
            {
                _rgba.Red = _color2.R;
                _rgba.Green = _color2.G;
                _rgba.Blue = _color2.B;
                // Alpha is scaled from 0–255 down to 0–1, so 255 becomes 1.0 and 128 becomes about
                // 0.502.
                _rgba.Alpha = _color2.A / 255f;
                return _rgba;
            }
        }
        public ColorPickerView()
        {
            // Both colours start as opaque blue (A=255, B=255), which matches the Rgba of (0, 0,
            // 255, 1).
            _inError = false;
            _color = Color.FromArgb(255, 0, 0, 255);
            _color2 = Color.FromArgb(255, 0, 0, 255);
            _rgba = new Rgba(0, 0, 255, 1f);
            InitializeComponent();
            // The flag is raised around UpdateValues so that filling the boxes with their initial
            // text does not run validation.
            _inError = true;
            UpdateValues();
            _inError = false;
        }

        private void UpdateColorPreview()
        {
            this._colorPreview.BackColor = this._color;
        }

        /// <summary>
        /// Copies the committed colour into the boxes as decimal text, then makes it the working
        /// colour so the preview matches.
        /// </summary>
        private void UpdateValues()
        {
            this._redBox.Text = this._color2.R.ToString();
            this._greenBox.Text = this._color2.G.ToString();
            this._blueBox.Text = this._color2.B.ToString();
            this._alphaBox.Text = this._color2.A.ToString();
            this._color = this._color2;
            UpdateColorPreview();
        }

        /// <summary>
        /// Parses the boxes in the order red, green, blue, alpha and folds each parsed value into
        /// the working colour. It stops at the first bad box and returns false, so channels already
        /// parsed stay applied and later ones are left as they were. Returns true only when all
        /// four parse.
        /// </summary>
        private bool UpdateColor()
        {
            // Clears any earlier message, so a fully valid pass leaves the error label empty.
            this._error.Text = "";
            bool valid = !String.IsNullOrEmpty(this._redBox.Text);
            if (!valid)
            {
                this._error.Text = "INVALID - Red";
                // The flag is raised while the box text is replaced so the write does not trigger
                // validation again.
                this._inError = true;
                this._redBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, 0, this._color.G, this._color.B);
                this._inError = false;
                return false;
            }
            byte xRed;
            // Byte.TryParse rejects anything outside 0–255 or not an integer: "300", "-1" and "ab"
            // all fail here, while "128" gives 128.
            bool valid2 = Byte.TryParse(this._redBox.Text, out xRed);
            if (!valid2)
            {
                this._error.Text = "INVALID - Red";
                this._inError = true;
                this._redBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, 0, this._color.G, this._color.B);
                this._inError = false;
                return false;
            }
            bool valid3 = xRed >= 0 && xRed <= 255;
            if (!valid3)
            {
                this._error.Text = "INVALID - Red";
                this._inError = true;
                this._redBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, 0, this._color.G, this._color.B);
                this._inError = false;
                return false;
            }
            // Rewrites the box with the parsed value's canonical text, so "007" becomes "7".
            this._redBox.Text = xRed.ToString();
            // Each new Color is built from the current working colour with only one channel
            // replaced, so the other three channels carry over.
            this._color = Color.FromArgb(this._color.A, (int)xRed, (int)this._color.G, (int)this._color.B);
            bool valid4 = !String.IsNullOrEmpty(this._greenBox.Text);
            if (!valid4)
            {
                this._error.Text = "INVALID - Green";
                this._inError = true;
                this._greenBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, this._color.R, 0, this._color.B);
                this._inError = false;
                return false;
            }
            byte xGreen;
            bool valid5 = Byte.TryParse(this._greenBox.Text, out xGreen);
            if (!valid5)
            {
                this._error.Text = "INVALID - Green";
                this._inError = true;
                this._greenBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, this._color.R, 0, this._color.B);
                this._inError = false;
                return false;
            }
            bool valid6 = xGreen >= 0 && xGreen <= 255;
            if (!valid6)
            {
                this._error.Text = "INVALID - Green";
                this._inError = true;
                this._greenBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, this._color.R, 0, this._color.B);
                this._inError = false;
                return false;
            }
            this._greenBox.Text = xGreen.ToString();
            this._color = Color.FromArgb(this._color.A, (int)this._color.R, (int)xGreen, (int)this._color.B);
            bool valid7 = !String.IsNullOrEmpty(this._blueBox.Text);
            if (!valid7)
            {
                this._error.Text = "INVALID - Blue";
                this._inError = true;
                this._blueBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, this._color.R, this._color.G, 0);
                this._inError = false;
                return false;
            }
            byte xBlue;
            bool valid8 = Byte.TryParse(this._blueBox.Text, out xBlue);
            if (!valid8)
            {
                this._error.Text = "INVALID - Blue";
                this._inError = true;
                this._blueBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, this._color.R, this._color.G, 0);
                this._inError = false;
                return false;
            }
            bool valid9 = xBlue >= 0 && xBlue <= 255;
            if (!valid9)
            {
                this._error.Text = "INVALID - Blue";
                this._inError = true;
                this._blueBox.Text = "255";
                this._color = Color.FromArgb(this._color.A, this._color.R, this._color.G, 0);
                this._inError = false;
                return false;
            }
            this._blueBox.Text = xBlue.ToString();
            this._color = Color.FromArgb(this._color.A, (int)this._color.R, (int)this._color.G, (int)xBlue);
            bool valid10 = !String.IsNullOrEmpty(this._alphaBox.Text);
            if (!valid10)
            {
                this._error.Text = "INVALID - Alpha";
                this._inError = true;
                this._alphaBox.Text = "255";
                // When the alpha box is empty or bad, the working colour is made fully opaque.
                this._color = Color.FromArgb(255, this._color.R, this._color.G, this._color.B);
                this._inError = false;
                return false;
            }
            byte xAlpha;
            bool valid11 = Byte.TryParse(this._alphaBox.Text, out xAlpha);
            if (!valid11)
            {
                this._error.Text = "INVALID - Alpha";
                this._inError = true;
                this._alphaBox.Text = "255";
                this._color = Color.FromArgb(255, this._color.R, this._color.G, this._color.B);
                this._inError = false;
                return false;
            }
            bool valid12 = xAlpha >= 0 && xAlpha <= 255;
            if (!valid12)
            {
                this._error.Text = "INVALID - Alpha";
                this._inError = true;
                this._alphaBox.Text = "255";
                this._color = Color.FromArgb(255, this._color.R, this._color.G, this._color.B);
                this._inError = false;
                return false;
            }
            // The alpha box is not rewritten with the parsed value, unlike the three colour boxes.
            this._color = Color.FromArgb((int)xAlpha, (int)this._color.R, (int)this._color.G, (int)this._color.B);
            return true;
        }

        /// <summary>
        /// The four Validate handlers are identical: each re-parses all boxes, not just its own,
        /// then refreshes the preview, ignoring the returned result.
        /// </summary>
        private void ValidateRed(object a, EventArgs b)
        {
            if (this._inError)
            {
                return;
            }
            UpdateColor();
            UpdateColorPreview();
        }

        private void ValidateGreen(object a, EventArgs b)
        {
            if (this._inError)
            {
                return;
            }
            UpdateColor();
            UpdateColorPreview();
        }

        private void ValidateBlue(object a, EventArgs b)
        {
            if (this._inError)
            {
                return;
            }
            UpdateColor();
            UpdateColorPreview();
        }

        private void ValidateAlpha(object a, EventArgs b)
        {
            if (this._inError)
            {
                return;
            }
            UpdateColor();
            UpdateColorPreview();
        }

        private void UpdateColorClick(object a, EventArgs b)
        {
            // If any box is invalid, no DialogResult is set and the dialog stays open with the
            // error shown.
            if (!this.UpdateColor())
            {
                return;
            }
            // Commits the working colour, which SelectedColor and SelectedRgba will return from
            // now on.
            this._color2 = this._color;
            DialogResult = DialogResult.OK;
        }

        private void CancelClick(object a, EventArgs b)
        {
            // The committed colour is not touched, so after Cancel the caller still reads the
            // value it had before the dialog opened.
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Disposes the components container when one was created, then the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this._components != null)
            {
                this._components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
