/*
 * A dialog that edits a device's OpenAPI login name, password and save-password flag. The
 * constructor stores the object returned by the argument's CopyTo and loads the fields from it;
 * the caller reads it back through pFdDevInfo after an OK result. OK checks both text fields
 * against an allowed-character pattern, shows an error and stays open on failure, and otherwise
 * writes the values and closes with OK. Cancel closes through its DialogResult, and Help opens a
 * help topic.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// デバイス登録設定（OpenAPI設定）画面のフォームクラスです。
	/// </summary>
	public class RegDeviceSettingForm3 : System.Windows.Forms.Form
	{
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Holds the object returned by CopyTo. The OK handler writes the edited values into it.
		/// </summary>
		private FdDevInfo	fdDevInfo = null;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.CheckBox chkSaveOpenAPIIdPwd;
		private System.Windows.Forms.TextBox txtOpenAPIPassword;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.TextBox txtOpenAPIUserName;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Button RegDeviceSetting3CancelButton;
		private System.Windows.Forms.Button RegDeviceSetting3OKButton;
		private System.Windows.Forms.Button RegDeviceSetting3HelpButton;

		private static System.Diagnostics.TraceSwitch trcSwitch = MainForm.TrcSwitch;

		/// <summary>
		/// デバイス情報
		/// </summary>
		public FdDevInfo pFdDevInfo
		{
			get {return fdDevInfo;}
			set {fdDevInfo = value;}
		}

		/// <summary>
		/// コンストラクタです。
		/// </summary>
		public RegDeviceSettingForm3(FdDevInfo f)
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
			try
			{
				// A null f or a throw from CopyTo is only written to the trace, and the form still
				// opens with whatever fields were set before the failure.
				fdDevInfo = f.CopyTo();
				txtOpenAPIUserName.Text	= fdDevInfo.OpenApiLoginName;
				txtOpenAPIPassword.Text	= fdDevInfo.OpenApiPassword;
				chkSaveOpenAPIIdPwd.Checked	= fdDevInfo.SaveOpenApiPwd;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm3.RegDeviceSettingForm3] Exception");
			}
		}

		/// <summary>
		/// クリーンアップは、使用このメソッドを中止します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if ( components != null ) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// デザイナ サポートに必要なメソッドです。
		/// このメソッドの内容をコード エディタで修正しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RegDeviceSettingForm3));
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.chkSaveOpenAPIIdPwd = new System.Windows.Forms.CheckBox();
			this.txtOpenAPIPassword = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.txtOpenAPIUserName = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.RegDeviceSetting3CancelButton = new System.Windows.Forms.Button();
			this.RegDeviceSetting3OKButton = new System.Windows.Forms.Button();
			this.RegDeviceSetting3HelpButton = new System.Windows.Forms.Button();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.chkSaveOpenAPIIdPwd);
			this.groupBox2.Controls.Add(this.txtOpenAPIPassword);
			this.groupBox2.Controls.Add(this.label4);
			this.groupBox2.Controls.Add(this.txtOpenAPIUserName);
			this.groupBox2.Controls.Add(this.label3);
			resources.ApplyResources(this.groupBox2, "groupBox2");
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.TabStop = false;
			// 
			// chkSaveOpenAPIIdPwd
			// 
			resources.ApplyResources(this.chkSaveOpenAPIIdPwd, "chkSaveOpenAPIIdPwd");
			this.chkSaveOpenAPIIdPwd.Name = "chkSaveOpenAPIIdPwd";
			// 
			// txtOpenAPIPassword
			// 
			resources.ApplyResources(this.txtOpenAPIPassword, "txtOpenAPIPassword");
			this.txtOpenAPIPassword.Name = "txtOpenAPIPassword";
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// txtOpenAPIUserName
			// 
			resources.ApplyResources(this.txtOpenAPIUserName, "txtOpenAPIUserName");
			this.txtOpenAPIUserName.Name = "txtOpenAPIUserName";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// RegDeviceSetting3CancelButton
			// 
			this.RegDeviceSetting3CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.RegDeviceSetting3CancelButton, "RegDeviceSetting3CancelButton");
			this.RegDeviceSetting3CancelButton.Name = "RegDeviceSetting3CancelButton";
			// 
			// RegDeviceSetting3OKButton
			// 
			resources.ApplyResources(this.RegDeviceSetting3OKButton, "RegDeviceSetting3OKButton");
			this.RegDeviceSetting3OKButton.Name = "RegDeviceSetting3OKButton";
			this.RegDeviceSetting3OKButton.Click += new System.EventHandler(this.RegDeviceSetting3OKButton_Click);
			// 
			// RegDeviceSetting3HelpButton
			// 
			resources.ApplyResources(this.RegDeviceSetting3HelpButton, "RegDeviceSetting3HelpButton");
			this.RegDeviceSetting3HelpButton.Name = "RegDeviceSetting3HelpButton";
			this.RegDeviceSetting3HelpButton.Click += new System.EventHandler(this.RegDeviceSetting3HelpButton_Click);
			// 
			// RegDeviceSettingForm3
			// 
			this.AcceptButton = this.RegDeviceSetting3OKButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.RegDeviceSetting3CancelButton;
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.RegDeviceSetting3CancelButton);
			this.Controls.Add(this.RegDeviceSetting3OKButton);
			this.Controls.Add(this.RegDeviceSetting3HelpButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RegDeviceSettingForm3";
			this.Load += new System.EventHandler(this.RegDeviceSettingForm3_Load);
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// cmd_OKButtonClick()
		/// </summary>
		private void RegDeviceSetting3OKButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Both fields use the same pattern: digits, ASCII letters, space and ASCII
				// punctuation. A failure shows a stop message and returns without setting
				// DialogResult, so the dialog stays open.
				if(!FdParameterChk.StringCheck(txtOpenAPIUserName.Text, @"[0-9a-zA-Z !""#$%&'()*+,\-./:;<=>?@\[\\\]^_`{|}~]*"))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),MessageBoxButtons.OK,MessageBoxIcon.Stop);
					return;
				}
				if(!FdParameterChk.StringCheck(txtOpenAPIPassword.Text, @"[0-9a-zA-Z !""#$%&'()*+,\-./:;<=>?@\[\\\]^_`{|}~]*"))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),MessageBoxButtons.OK,MessageBoxIcon.Stop);
					return;
				}
				// Values are written only after both checks pass, so rejected input leaves
				// fdDevInfo unchanged.
				fdDevInfo.OpenApiLoginName	= txtOpenAPIUserName.Text;
				fdDevInfo.OpenApiPassword	= txtOpenAPIPassword.Text;
				fdDevInfo.SaveOpenApiPwd	= chkSaveOpenAPIIdPwd.Checked;
				// The OK button has no DialogResult of its own, so this assignment is the only
				// path that closes the dialog with OK.
				DialogResult = DialogResult.OK;
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError,"[RegDeviceSettingForm3.RegDeviceSetting3OKButton_Click] Exception");
			}
		}

		/// <summary>
		/// cmd_HelpButtonClick()
		/// </summary>
		private void RegDeviceSetting3HelpButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Errors from the help call are only traced; the dialog stays usable.
				FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page7);
			}
			catch(Exception ef)
			{
				Trace.WriteLineIf(trcSwitch.TraceError,ef.ToString());
			}
		}
		private void RegDeviceSettingForm3_Load(object sender, System.EventArgs e)
		{
			// Runs on Load, after InitializeComponent has applied the resource layout.
			FdComFunc.InitFormStyle(this);
		}
	}
}
