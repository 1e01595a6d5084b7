/*
 * Lets a user edit the stroke and fill appearance of a circle through three text boxes and two
 * color pickers, backed by one CircleDisplaySettings instance that the control owns. Values reach
 * the widgets through UpdateUiFromDisplaySettings and go back into the settings only when a caller
 * invokes SaveDisplaySettingsFromUi, which checks every numeric field first. User edits raise
 * DisplaySettingsChanged, and the updatingUi flag stops refreshes made in code from raising it. A
 * caller therefore listens for the event and calls SaveDisplaySettingsFromUi to commit the values.
 */
using System;
using System.Windows.Forms;
namespace Calvobex.GoogleMap.DisplaySettings.GUI
{
	public class CircleDisplaySettingsControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Raised with empty EventArgs on each text or color edit made outside a UI refresh; it
		/// carries no values, so handlers must read the widgets or save.
		/// </summary>
		public event System.EventHandler DisplaySettingsChanged;
		private readonly CircleDisplaySettings displaySettings;
		/// <summary>
		/// True only while UpdateUiFromDisplaySettings writes to the widgets, so the change
		/// handlers ignore those writes.
		/// </summary>
		private bool updatingUi;
		private System.ComponentModel.IContainer components;
		private Calvobex.GoogleMap.GUI.ColorPicker fillColorPicker;
		private System.Windows.Forms.GroupBox groupBox;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
		private System.Windows.Forms.Label strokeColorLabel;
		private System.Windows.Forms.Label strokeOpacityLabel;
		private System.Windows.Forms.TextBox strokeOpacityTextBox;
		private Calvobex.GoogleMap.GUI.ColorPicker strokeColorPicker;
		private System.Windows.Forms.Label strokeWeightLabel;
		private System.Windows.Forms.TextBox strokeWeightTextBox;
		private System.Windows.Forms.Label fillColorLabel;
		private System.Windows.Forms.Label fillOpacityLabel;
		private System.Windows.Forms.TextBox fillOpacityTextBox;
		public string Title
		{
			get
			{
				return groupBox.Text;
			}
			set
			{
				groupBox.Text = value;
			}
		}
		/// <summary>
		/// The getter returns the owned instance itself, so changing it directly does not refresh
		/// the widgets; the setter copies the given values into that instance and then refreshes
		/// the UI.
		/// </summary>
		public CircleDisplaySettings DisplaySettings
		{
			get
			{
				return displaySettings;
			}
			set
			{
				displaySettings.CopyFrom(value);
				UpdateUiFromDisplaySettings();
			}
		}
		/// <summary>
		/// InitializeComponent must run first so the widgets exist before handlers attach; the
		/// first refresh runs after subscribing, and the updatingUi flag keeps it from raising the
		/// event.
		/// </summary>
		public CircleDisplaySettingsControl()
		{
			this.components = null;
			this.InitializeComponent();
			displaySettings = new CircleDisplaySettings();
			updatingUi = false;
			strokeOpacityTextBox.TextChanged += new System.EventHandler(this.InputTextChanged);
			strokeWeightTextBox.TextChanged += new System.EventHandler(this.InputTextChanged);
			fillOpacityTextBox.TextChanged += new System.EventHandler(this.InputTextChanged);
			fillColorPicker.ColorChanged += new System.EventHandler<Calvobex.GoogleMap.GUI.Events.ColorChangedEventArgs>(this.InputColorChanged);
			strokeColorPicker.ColorChanged += new System.EventHandler<Calvobex.GoogleMap.GUI.Events.ColorChangedEventArgs>(this.InputColorChanged);
			// These override the true values that InitializeComponent gives both pickers.
			fillColorPicker.AlphaBindingEnable = false;
			strokeColorPicker.AlphaBindingEnable = false;
			UpdateUiFromDisplaySettings();
		}
		/// <summary>
		/// Numbers are shown with default ToString formatting, which uses the current culture, as
		/// the parsing in SaveDisplaySettingsFromUi does, so shown values read back the same way.
		/// </summary>
		private void UpdateUiFromDisplaySettings()
		{
			this.updatingUi = true;
			this.strokeOpacityTextBox.Text = this.displaySettings.StrokeOpacity.ToString();
			this.strokeWeightTextBox.Text = this.displaySettings.StrokeWeight.ToString();
			this.fillOpacityTextBox.Text = this.displaySettings.FillOpacity.ToString();
			this.strokeColorPicker.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.StrokeColor);
			this.fillColorPicker.Color = CalvobexColor.ConvertToDrawingColor(this.displaySettings.FillColor);
			this.updatingUi = false;
		}
		/// <summary>
		/// The event arguments are ignored; the picker's color is read only when settings are
		/// saved.
		/// </summary>
		private void InputColorChanged(object sender, Calvobex.GoogleMap.GUI.Events.ColorChangedEventArgs e)
		{
			if (this.updatingUi)
			{
				return;
			}
			if (this.DisplaySettingsChanged != null)
			{
				this.DisplaySettingsChanged(this, new System.EventArgs());
			}
		}
		private void InputTextChanged(object sender, System.EventArgs e)
		{
			if (this.updatingUi)
			{
				return;
			}
			if (this.DisplaySettingsChanged != null)
			{
				this.DisplaySettingsChanged(this, new System.EventArgs());
			}
		}
		/// <summary>
		/// Checks stroke opacity, stroke weight and fill opacity in that order and throws on the
		/// first failure; the five values are written only after all pass, so a failure leaves
		/// displaySettings unchanged. Empty input throws without touching the box, while input that
		/// fails to parse or is out of range clears the box first; that clearing raises TextChanged
		/// and so DisplaySettingsChanged, because updatingUi is false here.
		/// </summary>
		public void SaveDisplaySettingsFromUi()
		{
			double val;
			int val_i;
			double val_ii;
			if (string.IsNullOrEmpty(this.strokeOpacityTextBox.Text))
			{
				throw new System.Exception(StringProvider.hyy("こそど┦めستॗؕतήֽًॿੵँؕढ़গপফزৃ\u0659ਵਟਅؒ\u06e1فॕतऽफૉ܉\u0753ਸྔ༉འࢧࠑࡣࡂࢵࢿॗ࠾೧൨\u0d40ටഹසไ๵็อଓࢩ\u0f2e", 60793));
			}
			// Parsing uses the current culture, which matches how UpdateUiFromDisplaySettings
			// formatted the value.
			if (double.TryParse(this.strokeOpacityTextBox.Text, out val) == false)
			{
				this.strokeOpacityTextBox.Text = "";
				throw new System.Exception(StringProvider.hyy("こそど┦めستॗؕतήֽًॿੵँؕढ़গপফزৃ\u0659ਵਟਅؒ\u06e1فॕतऽफૉ܉\u0753ਸྔ༉འࢧࠑࡣࡂࢵࢿॗ࠾೧൨\u0d40ටഹසไ๵็อଓࢩ\u0f2e", 62569));
			}
			// Both bounds come from ValueProvider and are inclusive, since only values strictly
			// outside them throw.
			if ((val < ValueProvider.iqr(4)) || (val > ValueProvider.iqr(2)))
			{
				this.strokeOpacityTextBox.Text = "";
				throw new System.Exception(StringProvider.hyy("こそど┦めستॗؕतήֽًॿੵँؕढ़गఅಹ\u0d54อಒॠৎটगଽૅॾ଻ஹହഗस৵ద༂དྷྲྀ๘྅ࠫزउஇਇञণरक׌\u070bॻॳψێߕؗطءڨ\u06f5ष\u0ae7ਙũywe\u07b0NɜИщѴԒ཮཭༮ҥЅрԴଦࣸडक\u0c78஼లຼ\u0d64൧଱ଶଗขຜຶฎ\u0e5eॺরফਈڪॠपஅїଲभध༫්මൈใิจީए", 62569));
			}
			if (string.IsNullOrEmpty(this.strokeWeightTextBox.Text))
			{
				throw new System.Exception(StringProvider.hyy("こそど┦めسؗकृožͰщүѢѵࣱฆၓཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཏ०ਖ͕੎жܔʄռִ֊իҡࣷीए஫౑ᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎᬎఫട\u0d62බขವॹॹॹॹॹयीछीञॉॖ" + "칱₦ࢂࢂࢂୢஇஇᣝ᬴᬴᬴᬴᬴᬴᬴ᣝ᬴இஇୢ᬴᬴ୢಢஇ᬴᬴ୢஇୢ᬴இୢୢࢂ៙ᕖ៙ឳࢂࢂ቙ិ᎚\u0866Ꮝት䬚噙฿ᨵ᳘ࢧྊӘԩܧҨᤋᐚලਜঙअरग֣ێឳ័㑝㣚扟㨚瘙脋䯲獙爨栱籙聣絰棱腳砳㕕愹惌幙襸௴ࠔࣅ㗔᭑䙢⡈⡈⡈⡈⡈⡈⡈⡈⡈ⳓ⡈⡈⡈ⳓⳓ⡈⡈⡈⡈แ䷹䰡䷠㉬㑟ठखटहघौौौखजओझरपഇॣᲿᲿᲿॣথह౹ΐథКїೡࢼЋћ၎मड़ॾ৻਴ʝ\u0b69စ෨ද\u0dc9ିଲூஞܘࠔ࣯࣠ࢽαࢼࡤݭʋڂᄅ\u0ab6ҲէඅⲲⲍ\u2132Ⲅԛрࠞयत௫టഺல൥ශ෇݆ٞమഽ๹຃༃༃༃༃༃༃༃፭ႌ" + "༲༃༲༃༲༲༲༲༲ᄷᄷᄷᆣᄷᄷᄷᄷၺ₢ʡͼπᢴ᭛ஔ᭛ࢼᣱઠᢪᒤᒤᒤᒤᒤᒤᒤᢪᣉᆆࠕࠕࠕࠕࠕࠕࠕኒഎffffffffffkfaᆣᨹ᫟ऄऄऄक्डऎयऀऀऀऄऄऄऄख़पप़०ऀऀऀऀऄऄऄऄऄऄऄऄऄऄऄऄऄऄऄऄऀ෌ඓඓඓ෾දෳһ⁄೒೒೒אଷଷଷଷඡඡඡඡඡෳදඡදඡදඡദଷദଷඡଷඡදଷദଷଷଷඡ೒೒೒೒೒̨AAAAɢȚʽʄͶLLLLͶGͶͶʽCǿ網卷ᐗʩʺʺʤڭڭگ̮ئۑۑۑۑۑۑۑۑۑݜ̜ުݥۑޅޅޅޅޅޅڡڡڶڶڶڶڶۑۑۑʩصޢޣޢޣޢǯޣޣʩѵ̜۵̫ײʠԐѵԐԐԐҥԐҥҥҥҥԐҥԐҥߨڡѵѵҥѵҥҥҥѢҥҥҥѢҥײެ߮߈߇߈߈߉߇࿚ǮƵ߇Г߫⺥ϗv", 61482));
			}
			// The weight must parse as an int, so "2.5" fails here, clears the box and throws; a
			// parsed value below 1 or above the ValueProvider bound does the same.
			if ((int.TryParse(this.strokeWeightTextBox.Text, out val_i) == false) || (val_i < 1) || (val_i > ValueProvider.hyq(11)))
			{
				this.strokeWeightTextBox.Text = "";
				throw new System.Exception(StringProvider.hyy("こそど┦めسؗकृožͰщүѢѵࣱฆၓཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཏष़ਘ਼۽واˏ҉ա֫סۢࢲॖ৮୸ย༫ʸĮ‰⅓ᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᙝᛲᒹᒶᒶᒶᒶᒶᒶᓱᓱᓱᓱᒶᒶᒶᒶᓱᓱᓱᓱᓱᓱᓱᓱ┶┶┶ͷ\u0891ࠁ" + "ᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᘎᒾᜮᜮᜮᜮᜮᜮᜮᜮᜮᜮᜮᜮᜮᜮᜮⷤⷤⷤⷤⷤⷤⷤⷤᚃ᚛ᳺ⸊ᩙᨸᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᓇᒼĳⵆⵯᔫᏬᥬᐛᏬᣕᵲŗᵲᬳᣕⵑᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲŗᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕲᕂ㍓Ꮟᘠᑳᑳᓓᑳᓡᓓᑳᓠᐧᑳᓡᓡᓡᑳŗᓡᓡᓡᓡᓡᓡᐧᓡᓠᓥᓡ㚳ነኜႹẗྶᎍᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧἮᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᐧᙂᐜᔀᔀᔀᔀᐜᐜᐜᕑᕑᙸᕑᕑᐜᐜᐜᐜᐜᐜᕑᕑᕑᐜᐜᐜᕑᕑᕑᕑᕑᕑᕑᕑᕑᕑᕓᕑᕑᕆᕆᕑᕑᕑᕑῺᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐪᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛᐛ¼ʆͽЪǩ͌ʡPͽAAAAAAAAAAŇAᴹᴴᴹᴹᴹᴹᴹᴹᴹᴙᴹᴹƏƏƏƏƏƏƏᴱᴱᴹᴱᴱᴱᴱᴹᴙᴹᴮᴨᴰᴗᴩᴮᴨᴵᴹᴵᴵᴵᴵᴮᴙᴹᴹᴮᴵᴵᴵᴵᴱᴵᴹᴱᴵᴵᴵᴨᴹᴱᴙᴵᴵᴙᴵᴵᴵᴵᴵᴵᴵᵊᴹᴙᴙᴵᴵᴵᴙᴵᴵᴵᴵᴵᴵᴵᴵᴙᴹᴹᴹᴵˤЕΕЕЕЕͤ" + "ͤͤћͤifincffϚ", 58152));
			}
			if (string.IsNullOrEmpty(this.fillOpacityTextBox.Text))
			{
				throw new System.Exception(StringProvider.hyy("こそど┦めسؗकृožͰщүѢѵࣱฆၓཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤ", 59380));
			}
			if (double.TryParse(this.fillOpacityTextBox.Text, out val_ii) == false)
			{
				this.fillOpacityTextBox.Text = "";
				throw new System.Exception(StringProvider.hyy("こそど┦めسؗकृožͰщүѢѵࣱฆၓཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤۿ\u0871݊ӑȷéऱހݩߦ\u08ceڊę罋趋뫮ꦦꉽ\uebac篬繐", 58429));
			}
			if ((val_ii < ValueProvider.iqr(4)) || (val_ii > ValueProvider.iqr(2)))
			{
				this.fillOpacityTextBox.Text = "";
				throw new System.Exception(StringProvider.hyy("こそど┦めسؗकृožͰщүѢѵࣱฆၓཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤཤۿ\u0871݊ӑȷéऱހݩߦ\u08ceڊę罋趋뫮ꦦꉽ\uebac篬繐गఅಹ\u0d54อಒॠৎටगଽૅॾ଻ஹହഗസ৵ద༂དྷྲྀ๘྅ࠫࣳॾंतஔۦէߧ\u05edꥪ羽ع\u0c49ोञଞଖએ஫ࢥ೸صॴड़৘\u0c5dഃaॏ਼֋ޅ\u0c74ਖ਼ଔঐচியྠศԄذ\u077fझ೨थળண໺\ua9ec\u0ba2ᢰ⹼ଊڪ\u07fbǬԳˏθͿ¯яएԀ½þ\u07b8™²ఐɦҾ͹ΗЅळने˙˳ч˻ cþजɋʏ\u0561\u058e\u058eȡȡʏཱcඔ䭛Ͽ氖ᐰՑ诨ݺञيʌ\u08b2ॾजग़उঊ੘ไคঐध\u0c78ఐᦀᯯ⻷⃙ड֋к￹ț䵞վ䑨᜖ءततੜ࿮ఁ࿸๓ذഴस୪࿼ট਀௜˽丮ڽ\u0a5aìLाः६ئÝ囷", 58429));
			}
			// Colors are not checked; whatever the pickers hold is converted as it is.
			this.displaySettings.StrokeColor = CalvobexColor.ConvertFrom(this.strokeColorPicker.Color);
			this.displaySettings.StrokeOpacity = val;
			this.displaySettings.StrokeWeight = val_i;
			this.displaySettings.FillColor = CalvobexColor.ConvertFrom(this.fillColorPicker.Color);
			this.displaySettings.FillOpacity = val_ii;
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// Layout is suspended while the group box, a two-column table and its labels, boxes and
		/// pickers are set up, then resumed; column 0 stretches to fill the width and holds the
		/// labels, and column 1 holds the inputs.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupBox = new System.Windows.Forms.GroupBox();
			this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			this.strokeColorLabel = new System.Windows.Forms.Label();
			this.strokeOpacityLabel = new System.Windows.Forms.Label();
			this.strokeOpacityTextBox = new System.Windows.Forms.TextBox();
			this.strokeColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
			this.strokeWeightLabel = new System.Windows.Forms.Label();
			this.strokeWeightTextBox = new System.Windows.Forms.TextBox();
			this.fillColorLabel = new System.Windows.Forms.Label();
			this.fillOpacityLabel = new System.Windows.Forms.Label();
			this.fillOpacityTextBox = new System.Windows.Forms.TextBox();
			this.fillColorPicker = new Calvobex.GoogleMap.GUI.ColorPicker();
			this.groupBox.SuspendLayout();
			this.tableLayoutPanel.SuspendLayout();
			this.SuspendLayout();
			this.groupBox.Controls.Add(this.tableLayoutPanel);
			this.groupBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.groupBox.Location = new System.Drawing.Point(0, 0);
			this.groupBox.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.groupBox.Name = StringProvider.hyy("こそど┦めستॗؕഖࡧҝѯҝ୽ӯ\u09b1՛७Ѫҗ", 61317);
			this.groupBox.Padding = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.groupBox.Size = new System.Drawing.Size(ValueProvider.hyq(113), ValueProvider.hyq(353));
			this.groupBox.TabIndex = 1;
			this.groupBox.TabStop = false;
			this.groupBox.Text = StringProvider.hyy("", 60023);
			this.tableLayoutPanel.ColumnCount = 2;
			this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanel.Controls.Add(this.strokeColorLabel, 0, 0);
			this.tableLayoutPanel.Controls.Add(this.strokeOpacityLabel, 0, 1);
			this.tableLayoutPanel.Controls.Add(this.strokeOpacityTextBox, 1, 1);
			this.tableLayoutPanel.Controls.Add(this.strokeColorPicker, 1, 0);
			this.tableLayoutPanel.Controls.Add(this.strokeWeightLabel, 0, 2);
			this.tableLayoutPanel.Controls.Add(this.strokeWeightTextBox, 1, 2);
			this.tableLayoutPanel.Controls.Add(this.fillColorLabel, 0, ValueProvider.hyq(5));
			this.tableLayoutPanel.Controls.Add(this.fillColorPicker, 1, ValueProvider.hyq(5));
			this.tableLayoutPanel.Controls.Add(this.fillOpacityLabel, 0, ValueProvider.hyq(4));
			this.tableLayoutPanel.Controls.Add(this.fillOpacityTextBox, 1, ValueProvider.hyq(4));
			this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanel.Location = new System.Drawing.Point(ValueProvider.hyq(4), ValueProvider.hyq(36));
			this.tableLayoutPanel.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.tableLayoutPanel.Name = StringProvider.hyy("", 63427);
			this.tableLayoutPanel.RowCount = ValueProvider.hyq(12);
			this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel.Size = new System.Drawing.Size(ValueProvider.hyq(486), ValueProvider.hyq(329));
			this.tableLayoutPanel.TabIndex = 2;
			this.strokeColorLabel.AutoSize = true;
			this.strokeColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.strokeColorLabel.Location = new System.Drawing.Point(ValueProvider.hyq(4), ValueProvider.hyq(4));
			this.strokeColorLabel.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.strokeColorLabel.Name = StringProvider.hyy("", 60929);
			this.strokeColorLabel.Size = new System.Drawing.Size(ValueProvider.hyq(487), ValueProvider.hyq(51));
			this.strokeColorLabel.TabIndex = ValueProvider.hyq(5);
			this.strokeColorLabel.Text = StringProvider.hyy("", 57356);
			this.strokeColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.strokeOpacityLabel.AutoSize = true;
			this.strokeOpacityLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.strokeOpacityLabel.Location = new System.Drawing.Point(ValueProvider.hyq(4), ValueProvider.hyq(63));
			this.strokeOpacityLabel.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.strokeOpacityLabel.Name = StringProvider.hyy("", 61667);
			this.strokeOpacityLabel.Size = new System.Drawing.Size(ValueProvider.hyq(487), ValueProvider.hyq(10));
			this.strokeOpacityLabel.TabIndex = 5;
			this.strokeOpacityLabel.Text = StringProvider.hyy("", 59178);
			this.strokeOpacityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.strokeOpacityTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.strokeOpacityTextBox.Location = new System.Drawing.Point(ValueProvider.hyq(220), ValueProvider.hyq(63));
			this.strokeOpacityTextBox.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.strokeOpacityTextBox.Name = StringProvider.hyy("", 60775);
			this.strokeOpacityTextBox.Size = new System.Drawing.Size(ValueProvider.hyq(196), ValueProvider.hyq(10));
			this.strokeOpacityTextBox.TabIndex = ValueProvider.hyq(12);
			this.strokeColorPicker.AlphaBindingEnable = true;
			this.strokeColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, ValueProvider.hyq(95));
			this.strokeColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
			this.strokeColorPicker.Location = new System.Drawing.Point(ValueProvider.hyq(220), ValueProvider.hyq(4));
			this.strokeColorPicker.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4), ValueProvider.hyq(4), ValueProvider.hyq(4), ValueProvider.hyq(4));
			this.strokeColorPicker.Name = StringProvider.hyy("", 63065);
			this.strokeColorPicker.Size = new System.Drawing.Size(ValueProvider.hyq(196), ValueProvider.hyq(51));
			this.strokeColorPicker.TabIndex = ValueProvider.hyq(4);
			this.strokeWeightLabel.AutoSize = true;
			this.strokeWeightLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.strokeWeightLabel.Location = new System.Drawing.Point(ValueProvider.hyq(4), ValueProvider.hyq(123));
			this.strokeWeightLabel.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.strokeWeightLabel.Name = StringProvider.hyy("", 58524);
			this.strokeWeightLabel.Size = new System.Drawing.Size(ValueProvider.hyq(487), ValueProvider.hyq(10));
			this.strokeWeightLabel.TabIndex = ValueProvider.hyq(15);
			this.strokeWeightLabel.Text = StringProvider.hyy("", 58053);
			this.strokeWeightLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.strokeWeightTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.strokeWeightTextBox.Location = new System.Drawing.Point(ValueProvider.hyq(220), ValueProvider.hyq(123));
			this.strokeWeightTextBox.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.strokeWeightTextBox.Name = StringProvider.hyy("", 57860);
			this.strokeWeightTextBox.Size = new System.Drawing.Size(ValueProvider.hyq(196), ValueProvider.hyq(10));
			this.strokeWeightTextBox.TabIndex = ValueProvider.hyq(28);
			this.fillColorLabel.AutoSize = true;
			this.fillColorLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fillColorLabel.Location = new System.Drawing.Point(ValueProvider.hyq(4), ValueProvider.hyq(422));
			this.fillColorLabel.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.fillColorLabel.Name = StringProvider.hyy("", 62704);
			this.fillColorLabel.Size = new System.Drawing.Size(ValueProvider.hyq(487), ValueProvider.hyq(51));
			this.fillColorLabel.TabIndex = ValueProvider.hyq(29);
			this.fillColorLabel.Text = StringProvider.hyy("", 57919);
			this.fillColorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.fillOpacityLabel.AutoSize = true;
			this.fillOpacityLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fillOpacityLabel.Location = new System.Drawing.Point(ValueProvider.hyq(4), ValueProvider.hyq(247));
			this.fillOpacityLabel.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.fillOpacityLabel.Name = StringProvider.hyy("", 61046);
			this.fillOpacityLabel.Size = new System.Drawing.Size(ValueProvider.hyq(487), ValueProvider.hyq(10));
			this.fillOpacityLabel.TabIndex = ValueProvider.hyq(23);
			this.fillOpacityLabel.Text = StringProvider.hyy("", 59838);
			this.fillOpacityLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.fillOpacityTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fillOpacityTextBox.Location = new System.Drawing.Point(ValueProvider.hyq(220), ValueProvider.hyq(247));
			this.fillOpacityTextBox.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4));
			this.fillOpacityTextBox.Name = StringProvider.hyy("", 58609);
			this.fillOpacityTextBox.Size = new System.Drawing.Size(ValueProvider.hyq(196), ValueProvider.hyq(10));
			this.fillOpacityTextBox.TabIndex = ValueProvider.hyq(31);
			this.fillColorPicker.AlphaBindingEnable = true;
			this.fillColorPicker.Color = System.Drawing.Color.FromArgb(0, 0, ValueProvider.hyq(95));
			this.fillColorPicker.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fillColorPicker.Location = new System.Drawing.Point(ValueProvider.hyq(220), ValueProvider.hyq(422));
			this.fillColorPicker.Margin = new System.Windows.Forms.Padding(ValueProvider.hyq(4), ValueProvider.hyq(4), ValueProvider.hyq(4), ValueProvider.hyq(4));
			this.fillColorPicker.Name = StringProvider.hyy("", 60108);
			this.fillColorPicker.Size = new System.Drawing.Size(ValueProvider.hyq(196), ValueProvider.hyq(51));
			this.fillColorPicker.TabIndex = ValueProvider.hyq(30);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoScaleDimensions = new System.Drawing.SizeF(ValueProvider.iqq(4), ValueProvider.iqq(5));
			this.Controls.Add(this.groupBox);
			this.Name = StringProvider.hyy("", 61839);
			this.Size = new System.Drawing.Size(ValueProvider.hyq(113), ValueProvider.hyq(353));
			this.groupBox.ResumeLayout(false);
			this.tableLayoutPanel.ResumeLayout(false);
			this.tableLayoutPanel.PerformLayout();
			this.ResumeLayout(false);
		}
	}
}
