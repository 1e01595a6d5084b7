/*
 * Runs a registration dialog that checks the name and a twice-typed email, stamps a record with
 * the current UTC time, formats it, and passes the text with the user's details to a sender. While
 * a submission runs, a periodic worker's ticks are marshalled to the UI thread to animate a
 * progress message. The sender's success and failure callbacks reach the UI thread the same way.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

internal partial class RegistrationForm : Form
{
	private const string RegistrationTitle = "CALVOBEX Google Map WinForms (Commercial Edition) Register - Please provide valid email address, to which the license key will be sent.";

	private const string RegisteringMessage = "Registering Product (please wait until it is finished) ";

	private readonly RefreshDelegate2 refreshProgress;

	private ResponseHandler successHandler;

	private readonly ResponseHandler failureHandler;

	private readonly RecordSerializer serializer;

	private readonly PeriodicWorker progressWorker;

	private readonly CacheEntry entry;

	private string providerName;

	private string userName;

	private string email;

	private string confirmEmail;

	private string progressText;

	/// <summary>
	/// Read through Status, which can be set only inside the form; the constructor starts it at
	/// Pending.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ApiResult status;

	private IContainer components;

	private GroupBox gbRegister;

	private TextBox tbKey;

	private Label lblKey;

	private TextBox tbEmail2;

	private TextBox tbEmail1;

	private Label lblConfirmEmail;

	private Label lblEmail;

	private TextBox tbName;

	private Label lbName;

	private Button btnRegister;

	private Button btnCancel;

	private Label lNotify;

	private RadioButton rbNewCustomer;

	private RadioButton rbReRegister;

	private Label lblRegister;

	internal ApiResult Status
	{
		get
		{
			return status;
		}
		private set
		{
			status = value;
		}
	}

	internal string ProviderName
	{
		get
		{
			return providerName;
		}
		set
		{
			providerName = value;
		}
	}

	/// <summary>
	/// The radio buttons have AutoCheck off, so this reflects only what the click handlers set.
	/// </summary>
	internal bool IsPrimaryOptionSelected => rbNewCustomer.Checked;

	internal RegistrationForm()
	{
		components = null;
		// Controls must exist before the event subscriptions below, because subscribing on a null
		// control would throw.
		InitializeComponent();
		pageSender = new PageSender
		{
			OnSuccess = new ResponseHandler(OnSendSucceeded),
			OnFailure = new ResponseHandler(OnSendFailed)
		};
		progressWorker = new PeriodicWorker
		{
			TickHandler = new RefreshDelegate2(RequestRefresh)
		};
		progressText = "CALVOBEX Google Map WinForms (Commercial Edition) Register - Please provide valid email address, to which the license key will be sent.";
		entry = RecordSerializerBase.CreateRecord();
		refreshProgress = new RefreshDelegate2(RefreshProgress);
		successHandler = new ResponseHandler(HandleSuccess);
		failureHandler = new ResponseHandler(HandleFailure);
		serializer = new RecordSerializer();
		Load += OnFormLoadOrClosing;
		btnRegister.Click += CloseDialog;
		btnCancel.Click += SubmitRegistration;
		FormClosing += OnFormLoadOrClosing;
		rbReRegister.Click += OnExistingCustomerClick;
		rbNewCustomer.Click += OnNewCustomerClick;
		rbNewCustomer.Checked = true;
		rbReRegister.Checked = false;
		this.Text = progressText;
		providerName = string.Empty;
		userName = string.Empty;
		email = string.Empty;
		confirmEmail = string.Empty;
		Status = ApiResult.Pending;
	}

	private void ShowNotification(string message, bool isError)
	{
		lNotify.Text = message;
		lNotify.ForeColor = isError ? Color.Red : Color.Blue;
	}

	private bool ValidateInput()
	{
		// Clears any earlier message, then stops at the first failing check and shows only that
		// error. The stored name and email fields are reused by SubmitRegistration. The two emails
		// are compared case-sensitively.
		ShowNotification(string.Empty, false);
		userName = tbName.Text;
		if (string.IsNullOrEmpty(userName))
		{
			ShowNotification("Please provide Your Name", true);
			return false;
		}
		email = tbEmail1.Text;
		if (string.IsNullOrEmpty(email))
		{
			ShowNotification("Please provide Email Address", true);
			return false;
		}
		confirmEmail = tbEmail2.Text;
		if (string.IsNullOrEmpty(confirmEmail))
		{
			ShowNotification("Please provide Confirm Email Address", true);
			return false;
		}
		if (email != confirmEmail)
		{
			ShowNotification("Email Address and Confirm Email Address do not match", true);
			return false;
		}
		if (!InputValidator.IsValidEmail(email))
		{
			ShowNotification("Please provide valid Email Address", true);
			return false;
		}
		return true;
	}

	private void RequestRefresh()
	{
		// BeginInvoke queues the refresh on the form's thread without blocking the caller; when
		// CanInvoke is false the tick is dropped.
		if (ControlHelper.CanInvoke(this))
		{
			this.BeginInvoke(refreshProgress);
		}
	}

	private void RefreshProgress()
	{
		// The title is 135 characters, so the first tick resets to the 55-character message; later
		// ticks append dots through 58, 61, … 109, 112, and the next tick resets again.
		if (progressText.Length < 110)
		{
			progressText += "...";
		}
		else
		{
			progressText = RegisteringMessage;
		}
		ShowNotification(progressText, false);
	}

	private void OnSendSucceeded(ApiResult result)
	{
		// The result is passed to the UI-thread handler; it is dropped when the form cannot be
		// invoked.
		if (ControlHelper.CanInvoke(this))
		{
			this.BeginInvoke(successHandler, result);
		}
	}

	private void OnSendFailed(ApiResult result)
	{
		if (ControlHelper.CanInvoke(this))
		{
			this.BeginInvoke(failureHandler, result);
		}
	}

	private void OnFormLoadOrClosing(object sender, EventArgs e)
	{
		// Runs on both Load and FormClosing, putting the formatted record into the read-only key
		// box each time.
		tbKey.Text = serializer.FormatEntry(entry);
		pageSender.IsReady();
	}

	private void OnExistingCustomerClick(object sender, EventArgs e)
	{
		// AutoCheck is off, so the two buttons are kept mutually exclusive here by hand.
		rbNewCustomer.Checked = false;
		rbReRegister.Checked = true;
	}

	private void OnNewCustomerClick(object sender, EventArgs e)
	{
		rbNewCustomer.Checked = true;
		rbReRegister.Checked = false;
	}

	private void SubmitRegistration(object sender, EventArgs e)
	{
		// The button stays disabled while a submission is queued; only the two early-exit paths
		// enable it again.
		btnCancel.Enabled = false;
		if (!ValidateInput())
		{
			btnCancel.Enabled = true;
			return;
		}
		// The timestamp is set before formatting so the text carries the submit time.
		entry.Timestamp = DateTime.UtcNow;
		string text = serializer.FormatEntry(entry);
		// If formatting returns empty text, nothing is sent, and the user is asked to retry.
		if (string.IsNullOrEmpty(text))
		{
			ShowNotification("Please wait a few seconds, and then resubmit", true);
			btnCancel.Enabled = true;
		}
		else
		{
			progressWorker.IsReady();
			// New customers go through QueueDetails, and existing customers go through
			// QueueSettings, with identical arguments.
			if (rbNewCustomer.Checked)
			{
				pageSender.QueueDetails(email, providerName, text, userName);
			}
			else
			{
				pageSender.QueueSettings(email, providerName, text, userName);
			}
		}
	}

	private void CloseDialog(object sender, EventArgs e)
	{
		DialogResult = DialogResult.OK;
	}

	protected override void Dispose(bool disposing)
	{
		while (disposing)
		{
			if (components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
			return;
		}
		base.Dispose(disposing);
	}

	private void InitializeComponent()
	{
		System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(RegistrationForm));
		gbRegister = new System.Windows.Forms.GroupBox();
		rbNewCustomer = new System.Windows.Forms.RadioButton();
		rbReRegister = new System.Windows.Forms.RadioButton();
		lblRegister = new System.Windows.Forms.Label();
		tbKey = new System.Windows.Forms.TextBox();
		lblKey = new System.Windows.Forms.Label();
		tbEmail2 = new System.Windows.Forms.TextBox();
		tbEmail1 = new System.Windows.Forms.TextBox();
		lblConfirmEmail = new System.Windows.Forms.Label();
		lblEmail = new System.Windows.Forms.Label();
		tbName = new System.Windows.Forms.TextBox();
		lbName = new System.Windows.Forms.Label();
		btnRegister = new System.Windows.Forms.Button();
		btnCancel = new System.Windows.Forms.Button();
		lNotify = new System.Windows.Forms.Label();
		gbRegister.SuspendLayout();
		SuspendLayout();
		gbRegister.Controls.Add(rbNewCustomer);
		gbRegister.Controls.Add(rbReRegister);
		gbRegister.Controls.Add(lblRegister);
		gbRegister.Controls.Add(tbKey);
		gbRegister.Controls.Add(lblKey);
		gbRegister.Controls.Add(tbEmail2);
		gbRegister.Controls.Add(tbEmail1);
		gbRegister.Controls.Add(lblConfirmEmail);
		gbRegister.Controls.Add(lblEmail);
		gbRegister.Controls.Add(tbName);
		gbRegister.Controls.Add(lbName);
		gbRegister.Location = new System.Drawing.Point(36, 12);
		gbRegister.Name = "gbRegister";
		gbRegister.Size = new System.Drawing.Size(309, 329);
		gbRegister.TabIndex = 4;
		gbRegister.TabStop = false;
		rbNewCustomer.AutoCheck = false;
		rbNewCustomer.AutoSize = true;
		rbNewCustomer.Location = new System.Drawing.Point(148, 44);
		rbNewCustomer.Name = "rbNewCustomer";
		rbNewCustomer.Size = new System.Drawing.Size(149, 38);
		rbNewCustomer.TabIndex = 6;
		rbNewCustomer.TabStop = true;
		rbNewCustomer.Text = "New Customer";
		rbNewCustomer.UseVisualStyleBackColor = true;
		rbReRegister.AutoCheck = false;
		rbReRegister.AutoSize = true;
		rbReRegister.Location = new System.Drawing.Point(150, 44);
		rbReRegister.Name = "rbReRegister";
		rbReRegister.Size = new System.Drawing.Size(151, 38);
		rbReRegister.TabIndex = 34;
		rbReRegister.Text = "Existing Customer";
		rbReRegister.UseVisualStyleBackColor = true;
		lblRegister.AutoSize = true;
		lblRegister.Location = new System.Drawing.Point(32, 44);
		lblRegister.Name = "label1";
		lblRegister.Size = new System.Drawing.Size(134, 35);
		lblRegister.TabIndex = 33;
		lblRegister.Text = "Register Product";
		lblRegister.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		tbKey.Location = new System.Drawing.Point(150, 152);
		tbKey.Multiline = true;
		tbKey.Name = "tbKey";
		tbKey.ReadOnly = true;
		tbKey.Size = new System.Drawing.Size(153, 135);
		tbKey.TabIndex = 30;
		lblKey.AutoSize = true;
		lblKey.Location = new System.Drawing.Point(32, 154);
		lblKey.Name = "label4";
		lblKey.Size = new System.Drawing.Size(103, 35);
		lblKey.TabIndex = 29;
		lblKey.Text = "License Key";
		tbEmail2.Location = new System.Drawing.Point(150, 155);
		tbEmail2.Name = "tbEmail2";
		tbEmail2.Size = new System.Drawing.Size(153, 10);
		tbEmail2.TabIndex = 28;
		tbEmail1.Location = new System.Drawing.Point(150, 126);
		tbEmail1.Name = "tbEmail1";
		tbEmail1.Size = new System.Drawing.Size(153, 10);
		tbEmail1.TabIndex = 15;
		lblConfirmEmail.AutoSize = true;
		lblConfirmEmail.Location = new System.Drawing.Point(32, 155);
		lblConfirmEmail.Name = "label3";
		lblConfirmEmail.Size = new System.Drawing.Size(157, 35);
		lblConfirmEmail.TabIndex = 12;
		lblConfirmEmail.Text = "Re-Enter Email Address";
		lblEmail.AutoSize = true;
		lblEmail.Location = new System.Drawing.Point(32, 97);
		lblEmail.Name = "label2";
		lblEmail.Size = new System.Drawing.Size(56, 35);
		lblEmail.TabIndex = 13;
		lblEmail.Text = "Email";
		tbName.Location = new System.Drawing.Point(150, 81);
		tbName.Multiline = true;
		tbName.Name = "tbName";
		tbName.Size = new System.Drawing.Size(153, 158);
		tbName.TabIndex = 4;
		lbName.AutoSize = true;
		lbName.Location = new System.Drawing.Point(32, 83);
		lbName.Name = "lbName";
		lbName.Size = new System.Drawing.Size(159, 35);
		lbName.TabIndex = 5;
		lbName.Text = "Your Name";
		btnRegister.Image = Calvobex.GoogleMap.Properties.Resources.BitmapResourceThree;
		btnRegister.Location = new System.Drawing.Point(160, 161);
		btnRegister.Name = "btnRegister";
		btnRegister.Size = new System.Drawing.Size(139, 54);
		btnRegister.TabIndex = 15;
		btnRegister.Text = "Register";
		btnRegister.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		btnRegister.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
		btnRegister.UseVisualStyleBackColor = true;
		btnCancel.Image = Calvobex.GoogleMap.Properties.Resources.CancelButtonImage;
		btnCancel.Location = new System.Drawing.Point(162, 161);
		btnCancel.Name = "btnCancel";
		btnCancel.Size = new System.Drawing.Size(139, 54);
		btnCancel.TabIndex = 12;
		btnCancel.Text = "Cancel";
		btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		btnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
		btnCancel.UseVisualStyleBackColor = true;
		lNotify.AutoSize = true;
		lNotify.Location = new System.Drawing.Point(49, 163);
		lNotify.Name = "lNotify";
		lNotify.Size = new System.Drawing.Size(50, 35);
		lNotify.TabIndex = 13;
		lNotify.Text = "label1";
		AutoScaleDimensions = new System.Drawing.SizeF(8f, 16f);
		AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		ClientSize = new System.Drawing.Size(364, 185);
		Controls.Add(lNotify);
		Controls.Add(btnRegister);
		Controls.Add(btnCancel);
		Controls.Add(gbRegister);
		FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
		Icon = (System.Drawing.Icon)componentResourceManager.GetObject("$this.Icon");
		MaximizeBox = false;
		MinimizeBox = false;
		Name = "RegistrationForm";
		Text = "CALVOBEX Google Map WinForms (Commercial Edition) Register - Please provide valid email address, to which the license key will be sent.";
		gbRegister.ResumeLayout(false);
		gbRegister.PerformLayout();
		ResumeLayout(false);
		PerformLayout();
	}
}
