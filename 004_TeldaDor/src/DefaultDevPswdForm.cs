/*
 * Edits the default OpenAPI and administrator credentials on a working object built from the
 * settings given. The constructor fills the controls from that object. OK checks the three text
 * fields against an allowed-character pattern. Only when every check passes does it write all six
 * values back and close with DialogResult.OK, after which the caller reads pFdDefaultInfo. Cancel
 * closes without writing anything.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 既定の機器パスワード設定ダイアログ: the OpenAPI user name and password and the administrator
	/// password used for devices that have none saved (RegDeviceSettingForm4 edits the OpenAPI half).
	/// </summary>
	public class DefaultDevPswdForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;
		/// <summary>
		/// Regular-expression pattern handed to FdParameterChk.StringCheck: digits, ASCII letters,
		/// space and ASCII punctuation, repeated.
		/// </summary>
		private const string PasswordChars = "[0-9a-zA-Z !\"#$%&'()*+,\\-./:;<=>?@\\[\\\\\\]^_`{|}~]*";

		private FdDefaultInfo fdDefaultInfo;

		private System.Windows.Forms.CheckBox DefaultOnOffCheckBox;
		private System.Windows.Forms.GroupBox OpenApiGroupBox;
		private System.Windows.Forms.Label OpenApiUserNameLabel;
		private System.Windows.Forms.TextBox txtOpenAPIUserName;
		private System.Windows.Forms.Label OpenApiPasswordLabel;
		private System.Windows.Forms.TextBox txtOpenAPIPassword;
		private System.Windows.Forms.CheckBox chkSaveOpenAPIIdPwd;
		private System.Windows.Forms.GroupBox AdminGroupBox;
		private System.Windows.Forms.Label AdminPasswordLabel;
		private System.Windows.Forms.TextBox txtAdminPassword;
		private System.Windows.Forms.CheckBox chkSaveAdminPwd;
		private System.Windows.Forms.Button DefaultDevPswdOKButton;
		private System.Windows.Forms.Button DefaultDevPswdCancelButton;
		private System.Windows.Forms.Button DefaultDevPswdHelpButton;

		public DefaultDevPswdForm(FdDefaultInfo f)
		{
			InitializeComponent();

			// OK writes into this new object rather than into f, so a cancelled dialog never
			// assigns the caller's fields.
			fdDefaultInfo = new FdDefaultInfo(f);
			DefaultOnOffCheckBox.Checked = fdDefaultInfo.DefaultOnOff;
			txtOpenAPIUserName.Text = fdDefaultInfo.OpenApiLoginName;
			txtOpenAPIPassword.Text = fdDefaultInfo.OpenApiPassword;
			chkSaveOpenAPIIdPwd.Checked = fdDefaultInfo.SaveOpenApiPwd;
			txtAdminPassword.Text = fdDefaultInfo.AdminPassword;
			chkSaveAdminPwd.Checked = fdDefaultInfo.SaveAdminPwd;
		}

		/// <summary>
		/// 設定結果 (a copy of the settings given)
		/// </summary>
		public FdDefaultInfo pFdDefaultInfo
		{
			get { return fdDefaultInfo; }
			set { fdDefaultInfo = value; }
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DefaultDevPswdForm));
			this.DefaultOnOffCheckBox = new System.Windows.Forms.CheckBox();
			this.OpenApiGroupBox = new System.Windows.Forms.GroupBox();
			this.OpenApiUserNameLabel = new System.Windows.Forms.Label();
			this.txtOpenAPIUserName = new System.Windows.Forms.TextBox();
			this.OpenApiPasswordLabel = new System.Windows.Forms.Label();
			this.txtOpenAPIPassword = new System.Windows.Forms.TextBox();
			this.chkSaveOpenAPIIdPwd = new System.Windows.Forms.CheckBox();
			this.AdminGroupBox = new System.Windows.Forms.GroupBox();
			this.AdminPasswordLabel = new System.Windows.Forms.Label();
			this.txtAdminPassword = new System.Windows.Forms.TextBox();
			this.chkSaveAdminPwd = new System.Windows.Forms.CheckBox();
			this.DefaultDevPswdOKButton = new System.Windows.Forms.Button();
			this.DefaultDevPswdCancelButton = new System.Windows.Forms.Button();
			this.DefaultDevPswdHelpButton = new System.Windows.Forms.Button();
			this.OpenApiGroupBox.SuspendLayout();
			this.AdminGroupBox.SuspendLayout();
			this.SuspendLayout();
			resources.ApplyResources(this.DefaultOnOffCheckBox, "DefaultOnOffCheckBox");
			this.DefaultOnOffCheckBox.Name = "DefaultOnOffCheckBox";
			this.OpenApiGroupBox.Controls.Add(this.OpenApiUserNameLabel);
			this.OpenApiGroupBox.Controls.Add(this.txtOpenAPIUserName);
			this.OpenApiGroupBox.Controls.Add(this.OpenApiPasswordLabel);
			this.OpenApiGroupBox.Controls.Add(this.txtOpenAPIPassword);
			this.OpenApiGroupBox.Controls.Add(this.chkSaveOpenAPIIdPwd);
			resources.ApplyResources(this.OpenApiGroupBox, "OpenApiGroupBox");
			this.OpenApiGroupBox.Name = "OpenApiGroupBox";
			resources.ApplyResources(this.OpenApiUserNameLabel, "OpenApiUserNameLabel");
			this.OpenApiUserNameLabel.Name = "OpenApiUserNameLabel";
			resources.ApplyResources(this.txtOpenAPIUserName, "txtOpenAPIUserName");
			this.txtOpenAPIUserName.Name = "txtOpenAPIUserName";
			resources.ApplyResources(this.OpenApiPasswordLabel, "OpenApiPasswordLabel");
			this.OpenApiPasswordLabel.Name = "OpenApiPasswordLabel";
			resources.ApplyResources(this.txtOpenAPIPassword, "txtOpenAPIPassword");
			this.txtOpenAPIPassword.Name = "txtOpenAPIPassword";
			this.txtOpenAPIPassword.PasswordChar = '*';
			resources.ApplyResources(this.chkSaveOpenAPIIdPwd, "chkSaveOpenAPIIdPwd");
			this.chkSaveOpenAPIIdPwd.Name = "chkSaveOpenAPIIdPwd";
			this.AdminGroupBox.Controls.Add(this.AdminPasswordLabel);
			this.AdminGroupBox.Controls.Add(this.txtAdminPassword);
			this.AdminGroupBox.Controls.Add(this.chkSaveAdminPwd);
			resources.ApplyResources(this.AdminGroupBox, "AdminGroupBox");
			this.AdminGroupBox.Name = "AdminGroupBox";
			resources.ApplyResources(this.AdminPasswordLabel, "AdminPasswordLabel");
			this.AdminPasswordLabel.Name = "AdminPasswordLabel";
			resources.ApplyResources(this.txtAdminPassword, "txtAdminPassword");
			this.txtAdminPassword.Name = "txtAdminPassword";
			this.txtAdminPassword.PasswordChar = '*';
			resources.ApplyResources(this.chkSaveAdminPwd, "chkSaveAdminPwd");
			this.chkSaveAdminPwd.Name = "chkSaveAdminPwd";
			resources.ApplyResources(this.DefaultDevPswdOKButton, "DefaultDevPswdOKButton");
			this.DefaultDevPswdOKButton.Name = "DefaultDevPswdOKButton";
			this.DefaultDevPswdOKButton.Click += new System.EventHandler(this.DefaultDevPswdOKButton_Click);
			this.DefaultDevPswdCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.DefaultDevPswdCancelButton, "DefaultDevPswdCancelButton");
			this.DefaultDevPswdCancelButton.Name = "DefaultDevPswdCancelButton";
			resources.ApplyResources(this.DefaultDevPswdHelpButton, "DefaultDevPswdHelpButton");
			this.DefaultDevPswdHelpButton.Name = "DefaultDevPswdHelpButton";
			this.DefaultDevPswdHelpButton.Click += new System.EventHandler(this.DefaultDevPswdHelpButton_Click);
			this.AcceptButton = this.DefaultDevPswdOKButton;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.DefaultDevPswdCancelButton;
			this.Controls.Add(this.DefaultOnOffCheckBox);
			this.Controls.Add(this.OpenApiGroupBox);
			this.Controls.Add(this.AdminGroupBox);
			this.Controls.Add(this.DefaultDevPswdOKButton);
			this.Controls.Add(this.DefaultDevPswdCancelButton);
			this.Controls.Add(this.DefaultDevPswdHelpButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DefaultDevPswdForm";
			this.Load += new System.EventHandler(this.DefaultDevPswdForm_Load);
			this.OpenApiGroupBox.ResumeLayout(false);
			this.AdminGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// OK: the characters are checked as in RegDeviceSettingForm4, then the copy takes the values
		/// </summary>
		private void DefaultDevPswdOKButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The user name is checked on its own so it gets its own message. A failed check
				// returns with the dialog still open, because the OK button sets no DialogResult
				// of its own.
				if (!FdParameterChk.StringCheck(txtOpenAPIUserName.Text, PasswordChars))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
				// If either password fails, the one shared message is shown.
				if (!FdParameterChk.StringCheck(txtOpenAPIPassword.Text, PasswordChars)
					|| !FdParameterChk.StringCheck(txtAdminPassword.Text, PasswordChars))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
				// Reached only after all three checks pass, so the object never takes a partly
				// accepted set of values.
				fdDefaultInfo.DefaultOnOff = DefaultOnOffCheckBox.Checked;
				fdDefaultInfo.OpenApiLoginName = txtOpenAPIUserName.Text;
				fdDefaultInfo.OpenApiPassword = txtOpenAPIPassword.Text;
				fdDefaultInfo.SaveOpenApiPwd = chkSaveOpenAPIIdPwd.Checked;
				fdDefaultInfo.AdminPassword = txtAdminPassword.Text;
				fdDefaultInfo.SaveAdminPwd = chkSaveAdminPwd.Checked;
				DialogResult = DialogResult.OK;
			}
			catch (Exception ex)
			{
				// An exception is only traced; because DialogResult is set last, the dialog stays
				// open.
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		private void DefaultDevPswdHelpButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page13);
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		private void DefaultDevPswdForm_Load(object sender, System.EventArgs e)
		{
			// The style is applied at load, after InitializeComponent has created the controls.
			FdComFunc.InitFormStyle(this);
		}
	}
}
