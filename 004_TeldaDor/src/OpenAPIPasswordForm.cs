/*
 * A modal dialog that asks for one device's OpenAPI user name, password and port, filled in with
 * the current values. OK checks the three fields in order; on the first failure it shows a message
 * and returns, so the dialog stays open. Only when all three pass does it copy them into the
 * public fields and set DialogResult to OK, so callers should read those fields only after an OK
 * result. Cancel closes through the cancel button's DialogResult and leaves the fields untouched.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// OpenAPIのユーザー名・パスワード・ポート番号の入力 (asked again when the device refuses them)
	/// </summary>
	public class OpenAPIPasswordForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;
		/// <summary>
		/// Zero or more printable ASCII characters: digits, letters, space and every ASCII
		/// punctuation mark. It is internal because PasswordSettingForm checks against it too.
		/// </summary>
		internal const string CHARS = @"[0-9a-zA-Z !""#$%&'()*+,\-./:;<=>?@\[\\\]^_`{|}~]*";

		private System.Windows.Forms.Label DeviceInfoLabel;
		private System.Windows.Forms.Label UserNameLabel;
		private System.Windows.Forms.TextBox UserNameTextBox;
		private System.Windows.Forms.Label PasswordLabel;
		private System.Windows.Forms.TextBox PasswordTextBox;
		private System.Windows.Forms.Label PortNumberLabel;
		private System.Windows.Forms.TextBox PortNumberTextBox;
		private System.Windows.Forms.CheckBox SavePasswordCheckBox;
		private System.Windows.Forms.Button OpenAPIPasswordOKButton;
		private System.Windows.Forms.Button OpenAPIPasswordCancelButton;

		/// <summary>
		/// These four result fields are set only by the OK handler.
		/// </summary>
		public string UserName;
		public string Password;
		public int PortNumber;
		public bool SavePassword;

		/// <summary>
		/// bSave: the save box is ticked; bSaveEnable: it may be changed (a registered device)
		/// </summary>
		public OpenAPIPasswordForm(string userName, string password, int portNumber, bool bSave,
			string regDevName, string modelName, string ipAddress, string sysName, bool bSaveEnable)
		{
			InitializeComponent();
			FdComFunc.InitFormStyle(this);
			// The label's resource text is a format string; its placeholders receive, in order,
			// the registered name, model, address and sysName.
			DeviceInfoLabel.Text = string.Format(DeviceInfoLabel.Text, regDevName, modelName, ipAddress, sysName);
			UserNameTextBox.Text = userName;
			PasswordTextBox.Text = password;
			PortNumberTextBox.Text = portNumber.ToString();
			SavePasswordCheckBox.Checked = bSave;
			// Whether the box can be changed is independent of whether it is ticked; the ticked
			// state is what OK copies into SavePassword.
			SavePasswordCheckBox.Enabled = bSaveEnable;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OpenAPIPasswordForm));
			this.DeviceInfoLabel = new System.Windows.Forms.Label();
			this.UserNameLabel = new System.Windows.Forms.Label();
			this.UserNameTextBox = new System.Windows.Forms.TextBox();
			this.PasswordLabel = new System.Windows.Forms.Label();
			this.PasswordTextBox = new System.Windows.Forms.TextBox();
			this.PortNumberLabel = new System.Windows.Forms.Label();
			this.PortNumberTextBox = new System.Windows.Forms.TextBox();
			this.SavePasswordCheckBox = new System.Windows.Forms.CheckBox();
			this.OpenAPIPasswordOKButton = new System.Windows.Forms.Button();
			this.OpenAPIPasswordCancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.DeviceInfoLabel, "DeviceInfoLabel");
			this.DeviceInfoLabel.Name = "DeviceInfoLabel";
			resources.ApplyResources(this.UserNameLabel, "UserNameLabel");
			this.UserNameLabel.Name = "UserNameLabel";
			resources.ApplyResources(this.UserNameTextBox, "UserNameTextBox");
			this.UserNameTextBox.Name = "UserNameTextBox";
			resources.ApplyResources(this.PasswordLabel, "PasswordLabel");
			this.PasswordLabel.Name = "PasswordLabel";
			resources.ApplyResources(this.PasswordTextBox, "PasswordTextBox");
			this.PasswordTextBox.Name = "PasswordTextBox";
			this.PasswordTextBox.PasswordChar = '*';
			resources.ApplyResources(this.PortNumberLabel, "PortNumberLabel");
			this.PortNumberLabel.Name = "PortNumberLabel";
			resources.ApplyResources(this.PortNumberTextBox, "PortNumberTextBox");
			this.PortNumberTextBox.Name = "PortNumberTextBox";
			resources.ApplyResources(this.SavePasswordCheckBox, "SavePasswordCheckBox");
			this.SavePasswordCheckBox.Name = "SavePasswordCheckBox";
			resources.ApplyResources(this.OpenAPIPasswordOKButton, "OpenAPIPasswordOKButton");
			this.OpenAPIPasswordOKButton.Name = "OpenAPIPasswordOKButton";
			this.OpenAPIPasswordOKButton.Click += new System.EventHandler(this.OpenAPIPasswordOKButtonClick);
			resources.ApplyResources(this.OpenAPIPasswordCancelButton, "OpenAPIPasswordCancelButton");
			this.OpenAPIPasswordCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.OpenAPIPasswordCancelButton.Name = "OpenAPIPasswordCancelButton";
			this.AcceptButton = this.OpenAPIPasswordOKButton;
			this.CancelButton = this.OpenAPIPasswordCancelButton;
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.DeviceInfoLabel);
			this.Controls.Add(this.UserNameLabel);
			this.Controls.Add(this.UserNameTextBox);
			this.Controls.Add(this.PasswordLabel);
			this.Controls.Add(this.PasswordTextBox);
			this.Controls.Add(this.PortNumberLabel);
			this.Controls.Add(this.PortNumberTextBox);
			this.Controls.Add(this.SavePasswordCheckBox);
			this.Controls.Add(this.OpenAPIPasswordOKButton);
			this.Controls.Add(this.OpenAPIPasswordCancelButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "OpenAPIPasswordForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.ResumeLayout(false);
		}
		#endregion

		private void OpenAPIPasswordOKButtonClick(object sender, EventArgs e)
		{
			string title = FdResource.GetString("TeldaDor_String_TITLEMessageBox");
			// The order is user name, then password, then port. Only the first failing check shows
			// its message.
			if (!FdParameterChk.StringCheck(UserNameTextBox.Text, CHARS))
			{
				MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg1"), title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
				return;
			}
			if (!FdParameterChk.StringCheck(PasswordTextBox.Text, CHARS))
			{
				MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg2"), title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
				return;
			}
			// The port must fall within 1 to 65535, with the bounds passed as strings.
			if (!FdParameterChk.IsMinMaxDecimal(PortNumberTextBox.Text, "1", "65535"))
			{
				MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg11"), title, MessageBoxButtons.OK, MessageBoxIcon.Stop);
				return;
			}
			UserName = UserNameTextBox.Text;
			Password = PasswordTextBox.Text;
			// int.Parse relies on the range check above having accepted this text.
			PortNumber = int.Parse(PortNumberTextBox.Text);
			SavePassword = SavePasswordCheckBox.Checked;
			// Setting DialogResult on a modal form closes it, and ShowDialog returns OK.
			DialogResult = DialogResult.OK;
		}
	}
}
