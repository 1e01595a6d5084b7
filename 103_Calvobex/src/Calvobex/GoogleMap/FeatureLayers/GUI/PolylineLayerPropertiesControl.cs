/*
 * Edits the settings of one PolylineLayer through a grouped form with checkboxes for interaction
 * flags, two display-settings editors for the normal and highlight styles, and a text box for the
 * layer index. Any edit adds an asterisk to the Apply button's caption. Apply checks the index,
 * copies each value onto the layer and then raises LayerPropertiesChanged. Assigning Layer and
 * pressing Cancel both call ui_Update. Errors appear in the red label below the index box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calvobex.GoogleMap.FeatureLayers.GUI
{
	public partial class PolylineLayerPropertiesControl : UserControl
	{		
		
		/// <summary>
		/// The attribute targets the compiler-generated delegate field, which hides it from the
		/// debugger's variable views.
		/// </summary>
		[field: System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		public event EventHandler LayerPropertiesChanged;


		private const string
			UPDATE_BUTTON_NOT_ENABLED_MEMO = "Apply";

		private PolylineLayer
			link_Layer;

		public PolylineLayer Layer { get { return link_Layer; } set { link_Layer = value; this.ui_Update(); } }

		public string Title { get { return ( gb_Body.Text ); } set { gb_Body.Text = value; } }

		/// <summary>
		/// When this is true, ui_Changed returns early and leaves the Apply caption unchanged. The
		/// constructor starts it as false.
		/// </summary>
		private bool
			boll_ApplyButtonEnabled;

		private System.ComponentModel.IContainer components = null;

		private GroupBox gb_Body;
		private TableLayoutPanel tableLayoutPanel1;
		private Label lb_2Caption;
		private CheckBox cb_Inspectable;
		private Label lb_10Caption;
		private CheckBox cb_Clickable;
		private Label lb_6Caption;
		private CheckBox cb_DoubleClickable;
		private TabControl tabControl1;
		private TabPage tabPage1;
		private TabPage tabPage2;
		private CheckBox cb_Visible;
		private Label lb_12Caption;
		private Label lb_15Caption;
		private CheckBox cb_Draggable;
		private Label lb_16Caption;
		private CheckBox cb_Editable;
		private DisplaySettings.GUI.PolylineDisplaySettingsControl dsc_ActualSettings;
		private DisplaySettings.GUI.PolylineDisplaySettingsControl dsc_DisplaySettings;
		private Label lb_17Caption;
		private TextBox tb_ZIndex;
		private Label lb_ZIndexWarning;
		private Button bt_Apply;
		private Button bt_Cancel;



		public PolylineLayerPropertiesControl()
		{
			// This must run before the handler wiring below, because every control field is null
			// until it is created here.
			InitializeComponent();

			//Event handlers
			cb_Visible.CheckedChanged += new EventHandler( ui_Changed );
			cb_Inspectable.CheckedChanged += new EventHandler( ui_Changed );
			cb_Clickable.CheckedChanged += new EventHandler( ui_Changed );
			dsc_ActualSettings.DisplaySettingsChanged += new EventHandler( ui_Changed );
			dsc_DisplaySettings.DisplaySettingsChanged += new EventHandler( ui_Changed );
			cb_Draggable.CheckedChanged += new EventHandler( ui_Changed );
			cb_DoubleClickable.CheckedChanged += new EventHandler( ui_Changed );
			tb_ZIndex.TextChanged += new EventHandler( ui_Changed );
			cb_Editable.CheckedChanged += new EventHandler( ui_Changed );
			bt_Apply.Click += new EventHandler( ui_ApplyChanges );
			bt_Cancel.Click += new EventHandler( ui_Cancel );

			//Default stuff
			boll_ApplyButtonEnabled = false;
		}

		private void ui_Changed( object a, EventArgs b )
		{
			if( boll_ApplyButtonEnabled == true ) return;

			bt_Apply.Text = "Apply *";

		}

		private void ui_ApplyChanges( object a, EventArgs b )
		{
			lb_ZIndexWarning.Text = "";

			if( this.Layer == null )
			{
				lb_ZIndexWarning.Text = "No layer";
				return;
			}

			//ZIndex error
			if( string.IsNullOrEmpty( tb_ZIndex.Text ) )
			{
				lb_ZIndexWarning.Text = "ZIndex can not be empty";
				// Clearing the box raises TextChanged, so ui_Changed puts the asterisk back on
				// Apply.
				tb_ZIndex.Text = "";

				return;
			}

			bool boll_SetZIndex = int.TryParse( tb_ZIndex.Text, out int int_ZIndex ) == true;
			if( boll_SetZIndex == false )
			{
				lb_ZIndexWarning.Text = "Not an integer";
				tb_ZIndex.Text = "";

				return;
			}
			
			// A value such as "-3" parses to -3 and is rejected here with the same message as
			// unparsable text.
			if( int_ZIndex < 0 )
			{
				lb_ZIndexWarning.Text = "Not an integer";
				tb_ZIndex.Text = "";

				return;
			}

			//Apply changes
			try
			{
				// The caption is reset before the saves, so an exception below leaves Apply
				// without its asterisk. Setters that ran before a throw keep their new values on
				// the layer.
				bt_Apply.Text = UPDATE_BUTTON_NOT_ENABLED_MEMO;

				dsc_ActualSettings.SaveDisplaySettingsFromUi();
				dsc_DisplaySettings.SaveDisplaySettingsFromUi();

				Layer.HighlightDisplaySettings = dsc_DisplaySettings.DisplaySettings;
				
				Layer.Draggable = cb_Draggable.Checked;
				Layer.DoubleClickable = cb_DoubleClickable.Checked;
				Layer.Clickable = cb_Clickable.Checked;
				Layer.Inspectable = cb_Inspectable.Checked;

				Layer.DisplaySettings = dsc_ActualSettings.DisplaySettings;
				
				Layer.ZIndex = int_ZIndex;
				
				Layer.Visible = cb_Visible.Checked;
				Layer.Editable = cb_Editable.Checked;

				//RaiseEvent
				EventHandler boll_ForEvent = this.LayerPropertiesChanged;

				// Copying the delegate to a local first means that a handler removed between the
				// check and the call cannot cause a null invocation.
				if( boll_ForEvent == null ) return;

				boll_ForEvent( this, new EventArgs() );
				
			}
			catch( Exception ecp )
			{
				lb_ZIndexWarning.Text = ecp.Message;
				return;
			}
		}

		private void ui_Cancel( object a, EventArgs b )
		{
			this.ui_Update();
		}


		
		protected override void Dispose( bool disposing )
		{
			if(disposing && (components != null))
			{
				components.Dispose();
			}

			base.Dispose( disposing );
		}


		#region Component Designer generated code
		
		/// <summary>
		/// Both display-settings editors start from new settings with stroke opacity 0.8 and weight
		/// 4. In the 11-row table only row 9 is percent-sized, so it absorbs the spare height and
		/// keeps the buttons in row 10 at the bottom.
		/// </summary>
		private void InitializeComponent()
		{
			var pcls_ActualSettings = new DisplaySettings.PolylineDisplaySettings();
			var pcls_DisplaySettings = new DisplaySettings.PolylineDisplaySettings();

			gb_Body = new GroupBox();
			tableLayoutPanel1 = new TableLayoutPanel();
			cb_Visible = new CheckBox();
			lb_12Caption = new Label();
			lb_2Caption = new Label();
			cb_Inspectable = new CheckBox();
			lb_10Caption = new Label();
			cb_Clickable = new CheckBox();
			lb_6Caption = new Label();
			cb_DoubleClickable = new CheckBox();
			tabControl1 = new TabControl();
			tabPage1 = new TabPage();
			dsc_ActualSettings = new DisplaySettings.GUI.PolylineDisplaySettingsControl();
			tabPage2 = new TabPage();
			dsc_DisplaySettings = new DisplaySettings.GUI.PolylineDisplaySettingsControl();
			lb_15Caption = new Label();
			cb_Draggable = new CheckBox();
			lb_16Caption = new Label();
			cb_Editable = new CheckBox();
			lb_17Caption = new Label();
			tb_ZIndex = new TextBox();
			lb_ZIndexWarning = new Label();
			bt_Apply = new Button();
			bt_Cancel = new Button();

			gb_Body.SuspendLayout();
			tableLayoutPanel1.SuspendLayout();
			tabControl1.SuspendLayout();
			tabPage1.SuspendLayout();
			tabPage2.SuspendLayout();
			this.SuspendLayout();
			// 
			// gb_Body
			// 
			gb_Body.Controls.Add( tableLayoutPanel1 );
			gb_Body.Dock = DockStyle.Fill;
			gb_Body.Location = new Point( 0, 4 );
			gb_Body.Margin = new Padding( 0, 4, 0, 4 );
			gb_Body.Name = "gb_Body";
			gb_Body.Padding = new Padding( 0, 4, 0, 4 );
			gb_Body.Size = new Size( 399, 406 );
			gb_Body.TabIndex = 0;
			gb_Body.TabStop = false;
			gb_Body.Text = "Polyline";
			// 
			// tableLayoutPanel1
			// 
			tableLayoutPanel1.ColumnCount = 3;
			tableLayoutPanel1.ColumnStyles.Add( new ColumnStyle() );
			tableLayoutPanel1.ColumnStyles.Add( new ColumnStyle( SizeType.Percent, 100F ) );
			tableLayoutPanel1.ColumnStyles.Add( new ColumnStyle() );
			tableLayoutPanel1.Controls.Add( cb_Visible, 1, 4 );
			tableLayoutPanel1.Controls.Add( lb_12Caption, 0, 4 );
			tableLayoutPanel1.Controls.Add( lb_2Caption, 0, 1 );
			tableLayoutPanel1.Controls.Add( cb_Inspectable, 1, 1 );
			tableLayoutPanel1.Controls.Add( tabControl1, 0, 0 );
			tableLayoutPanel1.Controls.Add( cb_Draggable, 1, 5 );
			tableLayoutPanel1.Controls.Add( lb_15Caption, 0, 5 );
			tableLayoutPanel1.Controls.Add( lb_10Caption, 0, 2 );
			tableLayoutPanel1.Controls.Add( lb_6Caption, 0, 3 );
			tableLayoutPanel1.Controls.Add( lb_17Caption, 0, 7 );
			tableLayoutPanel1.Controls.Add( cb_Editable, 1, 6 );
			tableLayoutPanel1.Controls.Add( cb_DoubleClickable, 1, 3 );
			tableLayoutPanel1.Controls.Add( tb_ZIndex, 1, 7 );
			tableLayoutPanel1.Controls.Add( cb_Clickable, 1, 2 );
			tableLayoutPanel1.Controls.Add( lb_16Caption, 0, 6 );
			tableLayoutPanel1.Controls.Add( lb_ZIndexWarning, 0, 8 );
			tableLayoutPanel1.Controls.Add( bt_Apply, 1, 10 );
			tableLayoutPanel1.Controls.Add( bt_Cancel, 2, 10 );
			tableLayoutPanel1.Dock = DockStyle.Fill;
			tableLayoutPanel1.Location = new Point( 0, 36 );
			tableLayoutPanel1.Margin = new Padding( 0, 4, 0, 4 );
			tableLayoutPanel1.Name = "tableLayoutPanel1";
			tableLayoutPanel1.RowCount = 11;
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.RowStyles.Add( new RowStyle( SizeType.Percent, 100F ) );
			tableLayoutPanel1.RowStyles.Add( new RowStyle() );
			tableLayoutPanel1.Size = new Size( 399, 368 );
			tableLayoutPanel1.TabIndex = 0;
			// 
			// cb_Visible
			// 
			cb_Visible.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( cb_Visible, 2 );
			cb_Visible.Dock = DockStyle.Fill;
			cb_Visible.Location = new Point( 199, 200 );
			cb_Visible.Margin = new Padding( 4 );
			cb_Visible.Name = "cb_Visible";
			cb_Visible.Size = new Size( 163, 38 );
			cb_Visible.TabIndex = 30;
			cb_Visible.UseVisualStyleBackColor = true;
			// 
			// lb_12Caption
			// 
			lb_12Caption.AutoSize = true;
			lb_12Caption.Dock = DockStyle.Fill;
			lb_12Caption.Location = new Point( 11, 200 );
			lb_12Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_12Caption.Name = "lb_12Caption";
			lb_12Caption.Size = new Size( 173, 38 );
			lb_12Caption.TabIndex = 23;
			lb_12Caption.Text = "Visible";
			lb_12Caption.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lb_2Caption
			// 
			lb_2Caption.AutoSize = true;
			lb_2Caption.Dock = DockStyle.Fill;
			lb_2Caption.Location = new Point( 11, 62 );
			lb_2Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_2Caption.Name = "lb_2Caption";
			lb_2Caption.Size = new Size( 173, 38 );
			lb_2Caption.TabIndex = 15;
			lb_2Caption.Text = "Inspectable";
			lb_2Caption.TextAlign = ContentAlignment.MiddleRight;
			// 
			// cb_Inspectable
			// 
			cb_Inspectable.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( cb_Inspectable, 2 );
			cb_Inspectable.Dock = DockStyle.Fill;
			cb_Inspectable.Location = new Point( 199, 62 );
			cb_Inspectable.Margin = new Padding( 4 );
			cb_Inspectable.Name = "cb_Inspectable";
			cb_Inspectable.Size = new Size( 163, 38 );
			cb_Inspectable.TabIndex = 28;
			cb_Inspectable.Text = "";
			cb_Inspectable.UseVisualStyleBackColor = true;
			// 
			// lb_10Caption
			// 
			lb_10Caption.AutoSize = true;
			lb_10Caption.Dock = DockStyle.Fill;
			lb_10Caption.Location = new Point( 11, 108 );
			lb_10Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_10Caption.Name = "lb_10Caption";
			lb_10Caption.Size = new Size( 173, 38 );
			lb_10Caption.TabIndex = 25;
			lb_10Caption.Text = "Clickable";
			lb_10Caption.TextAlign = ContentAlignment.MiddleRight;
			// 
			// cb_Clickable
			// 
			cb_Clickable.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( cb_Clickable, 2 );
			cb_Clickable.Dock = DockStyle.Fill;
			cb_Clickable.Location = new Point( 199, 108 );
			cb_Clickable.Margin = new Padding( 4 );
			cb_Clickable.Name = "cb_Clickable";
			cb_Clickable.Size = new Size( 163, 38 );
			cb_Clickable.TabIndex = 27;
			cb_Clickable.UseVisualStyleBackColor = true;
			// 
			// lb_6Caption
			// 
			lb_6Caption.AutoSize = true;
			lb_6Caption.Dock = DockStyle.Fill;
			lb_6Caption.Location = new Point( 11, 154 );
			lb_6Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_6Caption.Name = "lb_6Caption";
			lb_6Caption.Size = new Size( 173, 38 );
			lb_6Caption.TabIndex = 21;
			lb_6Caption.Text = "Double-clickable";
			lb_6Caption.TextAlign = ContentAlignment.MiddleRight;
			// 
			// cb_DoubleClickable
			// 
			cb_DoubleClickable.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( cb_DoubleClickable, 2 );
			cb_DoubleClickable.Dock = DockStyle.Fill;
			cb_DoubleClickable.Location = new Point( 199, 154 );
			cb_DoubleClickable.Margin = new Padding( 4 );
			cb_DoubleClickable.Name = "cb_DoubleClickable";
			cb_DoubleClickable.Size = new Size( 163, 38 );
			cb_DoubleClickable.TabIndex = 26;
			cb_DoubleClickable.UseVisualStyleBackColor = true;
			// 
			// tabControl1
			// 
			tableLayoutPanel1.SetColumnSpan( tabControl1, 3 );
			tabControl1.Controls.Add( tabPage1 );
			tabControl1.Controls.Add( tabPage2 );
			tabControl1.Dock = DockStyle.Fill;
			tabControl1.Location = new Point( 0, 4 );
			tabControl1.Margin = new Padding( 0, 4, 0, 4 );
			tabControl1.Name = "tabControl1";
			tabControl1.SelectedIndex = 0;
			tabControl1.Size = new Size( 399, 50 );
			tabControl1.TabIndex = 31;
			// 
			// tabPage1
			// 
			tabPage1.BackColor = SystemColors.Control;
			tabPage1.Controls.Add( dsc_ActualSettings );
			tabPage1.Location = new Point( 4, 41 );
			tabPage1.Margin = new Padding( 0, 4, 0, 4 );
			tabPage1.Name = "tabPage1";
			tabPage1.Padding = new Padding( 0, 4, 0, 4 );
			tabPage1.Size = new Size( 391, 5 );
			tabPage1.TabIndex = 0;
			tabPage1.Text = "Actual display";
			// 
			// dsc_ActualSettings
			// 
			pcls_ActualSettings.StrokeOpacity = 0.8;
			pcls_ActualSettings.StrokeWeight = 4;
			dsc_ActualSettings.DisplaySettings = pcls_ActualSettings;
			dsc_ActualSettings.Dock = DockStyle.Fill;
			dsc_ActualSettings.Location = new Point( 0, 4 );
			dsc_ActualSettings.Margin = new Padding( 4, 4, 4, 4 );
			dsc_ActualSettings.Name = "dsc_ActualSettings";
			dsc_ActualSettings.Size = new Size( 391, 3 );
			dsc_ActualSettings.TabIndex = 0;
			dsc_ActualSettings.Title = "";
			// 
			// tabPage2
			// 
			tabPage2.BackColor = SystemColors.Control;
			tabPage2.Controls.Add( dsc_DisplaySettings );
			tabPage2.Location = new Point( 4, 41 );
			tabPage2.Margin = new Padding( 0, 4, 0, 4 );
			tabPage2.Name = "tabPage2";
			tabPage2.Padding = new Padding( 0, 4, 0, 4 );
			tabPage2.Size = new Size( 391, 5 );
			tabPage2.TabIndex = 1;
			tabPage2.Text = "Highlight display";
			// 
			// dsc_PointDisplaySettings
			// 
			pcls_DisplaySettings.StrokeOpacity = 0.8;
			pcls_DisplaySettings.StrokeWeight = 4;
			dsc_DisplaySettings.DisplaySettings = pcls_DisplaySettings;
			dsc_DisplaySettings.Dock = DockStyle.Fill;
			dsc_DisplaySettings.Location = new Point( 0, 4 );
			dsc_DisplaySettings.Margin = new Padding( 4, 4, 4, 4 );
			dsc_DisplaySettings.Name = "dsc_PointDisplaySettings";
			dsc_DisplaySettings.Size = new Size( 391, 3 );
			dsc_DisplaySettings.TabIndex = 0;
			dsc_DisplaySettings.Title = "";
			// 
			// lb_15Caption
			// 
			lb_15Caption.AutoSize = true;
			lb_15Caption.Dock = DockStyle.Fill;
			lb_15Caption.Location = new Point( 11, 246 );
			lb_15Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_15Caption.Name = "lb_15Caption";
			lb_15Caption.Size = new Size( 173, 38 );
			lb_15Caption.TabIndex = 24;
			lb_15Caption.Text = "Draggable";
			lb_15Caption.TextAlign = ContentAlignment.MiddleRight;
			// 
			// cb_Draggable
			// 
			cb_Draggable.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( cb_Draggable, 2 );
			cb_Draggable.Dock = DockStyle.Fill;
			cb_Draggable.Location = new Point( 199, 246 );
			cb_Draggable.Margin = new Padding( 4 );
			cb_Draggable.Name = "cb_Draggable";
			cb_Draggable.Size = new Size( 163, 38 );
			cb_Draggable.TabIndex = 29;
			cb_Draggable.UseVisualStyleBackColor = true;
			// 
			// lb_16Caption
			// 
			lb_16Caption.AutoSize = true;
			lb_16Caption.Dock = DockStyle.Fill;
			lb_16Caption.Location = new Point( 11, 292 );
			lb_16Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_16Caption.Name = "lb_16Caption";
			lb_16Caption.Size = new Size( 173, 38 );
			lb_16Caption.TabIndex = 22;
			lb_16Caption.Text = "Editable";
			lb_16Caption.TextAlign = ContentAlignment.MiddleRight;
			// 
			// cb_Editable
			// 
			cb_Editable.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( cb_Editable, 2 );
			cb_Editable.Dock = DockStyle.Fill;
			cb_Editable.Location = new Point( 199, 292 );
			cb_Editable.Margin = new Padding( 4 );
			cb_Editable.Name = "cb_Editable";
			cb_Editable.Size = new Size( 163, 38 );
			cb_Editable.TabIndex = 33;
			cb_Editable.UseVisualStyleBackColor = true;
			// 
			// lb_17Caption
			// 
			lb_17Caption.AutoSize = true;
			lb_17Caption.Dock = DockStyle.Fill;
			lb_17Caption.Location = new Point( 11, 338 );
			lb_17Caption.Margin = new Padding( 11, 4, 11, 4 );
			lb_17Caption.Name = "lb_17Caption";
			lb_17Caption.Size = new Size( 173, 34 );
			lb_17Caption.TabIndex = 20;
			lb_17Caption.Text = "Layer index:";
			lb_17Caption.TextAlign = ContentAlignment.MiddleRight;
			// 
			// tb_ZIndex
			// 
			tableLayoutPanel1.SetColumnSpan( tb_ZIndex, 2 );
			tb_ZIndex.Dock = DockStyle.Fill;
			tb_ZIndex.Location = new Point( 199, 338 );
			tb_ZIndex.Margin = new Padding( 4 );
			tb_ZIndex.Name = "tb_ZIndex";
			tb_ZIndex.Size = new Size( 163, 34 );
			tb_ZIndex.TabIndex = 32;
			// 
			// lb_ZIndexWarning
			// 
			lb_ZIndexWarning.AutoSize = true;
			tableLayoutPanel1.SetColumnSpan( lb_ZIndexWarning, 3 );
			lb_ZIndexWarning.Dock = DockStyle.Fill;
			lb_ZIndexWarning.ForeColor = Color.Red;
			lb_ZIndexWarning.Location = new Point( 4, 384 );
			lb_ZIndexWarning.Margin = new Padding( 4 );
			lb_ZIndexWarning.Name = "lb_ZIndexWarning";
			lb_ZIndexWarning.Size = new Size( 391, 32 );
			lb_ZIndexWarning.TabIndex = 34;
			lb_ZIndexWarning.TextAlign = ContentAlignment.MiddleRight;
			// 
			// bt_Apply
			// 
			bt_Apply.Dock = DockStyle.Right;
			bt_Apply.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceTwo;
			bt_Apply.Location = new Point( 182, 315 );
			bt_Apply.Margin = new Padding( 4 );
			bt_Apply.Name = "bt_Apply";
			bt_Apply.Size = new Size( 134, 49 );
			bt_Apply.TabIndex = 35;
			bt_Apply.Text = "&Apply";
			bt_Apply.TextAlign = ContentAlignment.MiddleRight;
			bt_Apply.TextImageRelation = TextImageRelation.ImageBeforeText;
			bt_Apply.UseVisualStyleBackColor = true;
			// 
			// bt_Cancel
			// 
			bt_Cancel.Dock = DockStyle.Fill;
			bt_Cancel.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceFive;
			bt_Cancel.Location = new Point( 262, 315 );
			bt_Cancel.Margin = new Padding( 4 );
			bt_Cancel.Name = "bt_Cancel";
			bt_Cancel.Size = new Size( 134, 49 );
			bt_Cancel.TabIndex = 36;
			bt_Cancel.Text = "&Cancel";
			bt_Cancel.TextAlign = ContentAlignment.MiddleRight;
			bt_Cancel.TextImageRelation = TextImageRelation.ImageBeforeText;
			bt_Cancel.UseVisualStyleBackColor = true;
			// 
			// PolylineLayerPropertiesControl
			// 
			this.AutoScaleDimensions = new SizeF( 4F, 5F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add( gb_Body );
			this.Margin = new Padding( 0, 4, 0, 4 );
			this.Name = "PolylineLayerPropertiesControl";
			this.Padding = new Padding( 0, 4, 0, 4 );
			this.Size = new Size( 399, 416 );
			gb_Body.ResumeLayout( false );
			tableLayoutPanel1.ResumeLayout( false );
			tableLayoutPanel1.PerformLayout();
			tabControl1.ResumeLayout( false );
			tabPage1.ResumeLayout( false );
			tabPage2.ResumeLayout( false );
			this.ResumeLayout( false );

		}
		#endregion
	}
}
