/*
 * A modal dialog that asks for a device's administrator password, filled in with the current
 * value. OK checks the text against the character set that OpenAPIPasswordForm also uses. Only
 * when the check passes does it copy the text and the save box into the public fields and close
 * with OK. Cancel closes without setting them.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 管理者パスワードの入力 (asked again when the device refuses it)
	/// </summary>
	public class PasswordSettingForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label DeviceInfoLabel;
		private System.Windows.Forms.Label AdminPasswordLabel;
		private System.Windows.Forms.TextBox AdminPasswordTextBox;
		private System.Windows.Forms.CheckBox SavePasswordCheckBox;
		private System.Windows.Forms.Button PasswordSettingOKButton;
		private System.Windows.Forms.Button PasswordSettingCancelButton;

		public string AdminPassword;
		public bool SavePassword;

		/// <summary>
		/// bSave: the save box is ticked; bSaveEnable: it may be changed (a registered device)
		/// </summary>
		public PasswordSettingForm(string adminPassword, bool bSave, string regDevName, string modelName,
			string ipAddress, string sysName, bool bSaveEnable)
		{
			InitializeComponent();
			FdComFunc.InitFormStyle(this);
			// The label's resource format string receives, in order, the registered name, model,
			// address and sysName.
			DeviceInfoLabel.Text = string.Format(DeviceInfoLabel.Text, regDevName, modelName, ipAddress, sysName);
			AdminPasswordTextBox.Text = adminPassword;
			SavePasswordCheckBox.Checked = bSave;
			SavePasswordCheckBox.Enabled = bSaveEnable;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PasswordSettingForm));
			this.DeviceInfoLabel = new System.Windows.Forms.Label();
			this.AdminPasswordLabel = new System.Windows.Forms.Label();
			this.AdminPasswordTextBox = new System.Windows.Forms.TextBox();
			this.SavePasswordCheckBox = new System.Windows.Forms.CheckBox();
			this.PasswordSettingOKButton = new System.Windows.Forms.Button();
			this.PasswordSettingCancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.DeviceInfoLabel, "DeviceInfoLabel");
			this.DeviceInfoLabel.Name = "DeviceInfoLabel";
			resources.ApplyResources(this.AdminPasswordLabel, "AdminPasswordLabel");
			this.AdminPasswordLabel.Name = "AdminPasswordLabel";
			resources.ApplyResources(this.AdminPasswordTextBox, "AdminPasswordTextBox");
			this.AdminPasswordTextBox.Name = "AdminPasswordTextBox";
			this.AdminPasswordTextBox.PasswordChar = '*';
			resources.ApplyResources(this.SavePasswordCheckBox, "SavePasswordCheckBox");
			this.SavePasswordCheckBox.Name = "SavePasswordCheckBox";
			resources.ApplyResources(this.PasswordSettingOKButton, "PasswordSettingOKButton");
			this.PasswordSettingOKButton.Name = "PasswordSettingOKButton";
			this.PasswordSettingOKButton.Click += new System.EventHandler(this.PasswordSettingOKButtonClick);
			resources.ApplyResources(this.PasswordSettingCancelButton, "PasswordSettingCancelButton");
			this.PasswordSettingCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.PasswordSettingCancelButton.Name = "PasswordSettingCancelButton";
			this.AcceptButton = this.PasswordSettingOKButton;
			this.CancelButton = this.PasswordSettingCancelButton;
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.DeviceInfoLabel);
			this.Controls.Add(this.AdminPasswordLabel);
			this.Controls.Add(this.AdminPasswordTextBox);
			this.Controls.Add(this.SavePasswordCheckBox);
			this.Controls.Add(this.PasswordSettingOKButton);
			this.Controls.Add(this.PasswordSettingCancelButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PasswordSettingForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.ResumeLayout(false);
		}
		#endregion

		private void PasswordSettingOKButtonClick(object sender, EventArgs e)
		{
			// Uses the same pattern and the same DDErrorMsg2 message as OpenAPIPasswordForm's
			// password check; a failure keeps the dialog open.
			if (!FdParameterChk.StringCheck(AdminPasswordTextBox.Text, OpenAPIPasswordForm.CHARS))
			{
				MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Stop);
				return;
			}
			AdminPassword = AdminPasswordTextBox.Text;
			SavePassword = SavePasswordCheckBox.Checked;
			// Set only after the fields above are copied, so callers read them after an OK result.
			DialogResult = DialogResult.OK;
		}
	}
}
