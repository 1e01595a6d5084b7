/*
 * A small user control pairs a title label with a toggle button in a two-column layout. Each click
 * flips a held flag, swaps the button image and raises ContentChanged with the flag's value from
 * before the click. SetContent sets the flag and image without raising the event.
 */
using Calvobex.GoogleMap.Properties;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.GUI
{
	public class ContentControl : UserControl
	{
		/// <summary>
		/// The button image follows this flag: BitmapResourceOne when true, BitmapResourceFive when
		/// false.
		/// </summary>
		private bool isAdded;
		private IContainer components = null;
		private TableLayoutPanel mainLayoutPanel;
		private Label titleLabel;
		private Button stateButton;

		public event EventHandler<Events.ContentChangedEventArgs> ContentChanged;

		public string Title => titleLabel.Text;

		public void SetContent(bool added) {
			isAdded = added;
			stateButton.Image = added ? Resources.BitmapResourceOne : Resources.BitmapResourceFive;
		}
		
		public ContentControl()
		{
			InitializeComponent();

			isAdded = true;
			stateButton.Image = Resources.BitmapResourceOne;
			stateButton.Click += OnStateButtonClick;
		}

		/// <summary>
		/// The button is disabled until handlers return. The flag and image change before the event
		/// is raised, so handlers already see the new state. For example, if the flag is true, a
		/// click sets it to false and passes true.
		/// </summary>
		private void OnStateButtonClick(object sender, EventArgs args) {
			stateButton.Enabled = false;
			bool e = isAdded;
			if (e) {
				isAdded = false;
				stateButton.Image = Resources.BitmapResourceFive;
				EventHandler<Events.ContentChangedEventArgs> handler = ContentChanged;
				if (handler != null) handler(this, new Events.ContentChangedEventArgs(true));
			} else {
				stateButton.Image = Resources.BitmapResourceOne;
				isAdded = true;
				EventHandler<Events.ContentChangedEventArgs> handler = ContentChanged;
				if (handler != null) handler(this, new Events.ContentChangedEventArgs(false));
			}
			stateButton.Enabled = true;
		}
		
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Row 0 is a fixed 25-pixel strip holding the label and the button, whose column is also
		/// 25 pixels wide. The label's column and row 1 take the remaining space.
		/// </summary>
		private void InitializeComponent() {
			mainLayoutPanel = new TableLayoutPanel();
			titleLabel = new Label();
			stateButton = new Button();
			mainLayoutPanel.SuspendLayout();
			SuspendLayout();
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			AutoScaleMode = AutoScaleMode.Font;
			Controls.Add(mainLayoutPanel);
			Name = "ContentControl";
			Size = new System.Drawing.Size(90, 65);
			mainLayoutPanel.ColumnCount = 2;
			mainLayoutPanel.RowCount = 2;
			mainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 1F));
			mainLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
			mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 25F));
			mainLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, 1F));
			mainLayoutPanel.Controls.Add(titleLabel, 0, 0);
			mainLayoutPanel.Controls.Add(stateButton, 1, 0);
			mainLayoutPanel.Dock = DockStyle.Fill;
			mainLayoutPanel.Location = new System.Drawing.Point(0, 0);
			mainLayoutPanel.Name = "MainLayoutPanel";
			mainLayoutPanel.Size = new System.Drawing.Size(90, 65);
			mainLayoutPanel.TabIndex = 1;
			titleLabel.AutoSize = true;
			titleLabel.Dock = DockStyle.Fill;
			titleLabel.Location = new System.Drawing.Point(4, 4);
			titleLabel.Margin = new Padding(4);
			titleLabel.Name = "TitleLabel";
			titleLabel.Size = new System.Drawing.Size(91, 43);
			titleLabel.TabIndex = 2;
			titleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			stateButton.Dock = DockStyle.Fill;
			stateButton.Image = Resources.BitmapResourceOne;
			stateButton.Location = new System.Drawing.Point(92, 4);
			stateButton.Margin = new Padding(4);
			stateButton.Name = "StateButton";
			stateButton.Size = new System.Drawing.Size(43, 43);
			stateButton.TabIndex = 5;
			stateButton.UseVisualStyleBackColor = true;
			mainLayoutPanel.ResumeLayout(false);
			mainLayoutPanel.PerformLayout();
			ResumeLayout(false);
		}
	}
}
