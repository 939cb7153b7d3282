/*
 * Modal dialog that edits the OpenAPI login name, password and save-password flag of an
 * FdDefaultInfo. The constructor builds its own FdDefaultInfo from the one passed in and fills the
 * controls from it. The OK handler checks both text fields, writes the three values into that
 * object and only then sets DialogResult.OK, so the caller reads pFdDefaultInfo after an OK
 * result. Cancel closes through the designer's DialogResult and writes nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;	// for Trace

namespace TeldaDor
{
	/// <summary>
	/// Summary description for RegDeviceSettingForm4.
	/// </summary>
	public class RegDeviceSettingForm4 : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components = null;
		private FdDefaultInfo fdDefaultInfo;
		private System.Windows.Forms.Button RegDeviceSetting4CancelButton;
		private System.Windows.Forms.Button RegDeviceSetting4OKButton;
		private System.Windows.Forms.Button RegDeviceSetting4HelpButton;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.CheckBox chkSaveOpenAPIIdPwd;
		private System.Windows.Forms.TextBox txtOpenAPIPassword;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox txtOpenAPIUserName;

		private static TraceSwitch	trcSwitch = MainForm.TrcSwitch;

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="f">default information</param>
		public RegDeviceSettingForm4(FdDefaultInfo f)
		{
			InitializeComponent();

			try
			{
				// The dialog writes into this new object, not into f.
				fdDefaultInfo = new FdDefaultInfo(f);
				txtOpenAPIUserName.Text = fdDefaultInfo.OpenApiLoginName;
				txtOpenAPIPassword.Text = fdDefaultInfo.OpenApiPassword;
				chkSaveOpenAPIIdPwd.Checked = fdDefaultInfo.SaveOpenApiPwd;
			}
			catch
			{
				// A failure here is only traced, so the controls may keep their designer defaults.
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm4.RegDeviceSettingForm4] Exception");
			}
		}

		/// <summary>
		/// Acquire device information.(Save and set to member variable)
		/// </summary>
		public FdDefaultInfo  pFdDefaultInfo
		{
			get
			{
				return(fdDefaultInfo);
			}
			set
			{
				fdDefaultInfo = value;
			}
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows フォーム デザイナで生成されたコード 
		/// <summary>
		/// Window Form designer use
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RegDeviceSettingForm4));
			this.RegDeviceSetting4CancelButton = new System.Windows.Forms.Button();
			this.RegDeviceSetting4OKButton = new System.Windows.Forms.Button();
			this.RegDeviceSetting4HelpButton = new System.Windows.Forms.Button();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.txtOpenAPIUserName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.chkSaveOpenAPIIdPwd = new System.Windows.Forms.CheckBox();
			this.txtOpenAPIPassword = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// RegDeviceSetting4CancelButton
			// 
			this.RegDeviceSetting4CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.RegDeviceSetting4CancelButton, "RegDeviceSetting4CancelButton");
			this.RegDeviceSetting4CancelButton.Name = "RegDeviceSetting4CancelButton";
			// 
			// RegDeviceSetting4OKButton
			// 
			resources.ApplyResources(this.RegDeviceSetting4OKButton, "RegDeviceSetting4OKButton");
			this.RegDeviceSetting4OKButton.Name = "RegDeviceSetting4OKButton";
			this.RegDeviceSetting4OKButton.Click += new System.EventHandler(this.RegDeviceSetting4OKButton_Click);
			// 
			// RegDeviceSetting4HelpButton
			// 
			resources.ApplyResources(this.RegDeviceSetting4HelpButton, "RegDeviceSetting4HelpButton");
			this.RegDeviceSetting4HelpButton.Name = "RegDeviceSetting4HelpButton";
			this.RegDeviceSetting4HelpButton.Click += new System.EventHandler(this.RegDeviceSetting4HelpButton_Click);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.txtOpenAPIUserName);
			this.groupBox2.Controls.Add(this.label1);
			this.groupBox2.Controls.Add(this.chkSaveOpenAPIIdPwd);
			this.groupBox2.Controls.Add(this.txtOpenAPIPassword);
			this.groupBox2.Controls.Add(this.label4);
			resources.ApplyResources(this.groupBox2, "groupBox2");
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.TabStop = false;
			// 
			// txtOpenAPIUserName
			// 
			resources.ApplyResources(this.txtOpenAPIUserName, "txtOpenAPIUserName");
			this.txtOpenAPIUserName.Name = "txtOpenAPIUserName";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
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
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// RegDeviceSettingForm4
			// 
			this.AcceptButton = this.RegDeviceSetting4OKButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.RegDeviceSetting4CancelButton;
			this.Controls.Add(this.RegDeviceSetting4CancelButton);
			this.Controls.Add(this.RegDeviceSetting4OKButton);
			this.Controls.Add(this.RegDeviceSetting4HelpButton);
			this.Controls.Add(this.groupBox2);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RegDeviceSettingForm4";
			this.Load += new System.EventHandler(this.RegDeviceSettingForm4_Load);
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion

		#region ////////// Event ///////////
		/// <summary>
		/// OK button click
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceSetting4OKButton_Click(object sender, System.EventArgs e)
		{
			// The OK button has no designer DialogResult, so the dialog closes only when this
			// handler sets it; a failed check returns and leaves it open. Both fields use the same
			// character class: digits, letters, space and ASCII punctuation, with the hyphen,
			// brackets and backslash escaped.
			try
			{
				// userName check
				if (!FdParameterChk.StringCheck(txtOpenAPIUserName.Text, "[0-9a-zA-Z !\"#$%&'()*+,\\-./:;<=>?@\\[\\\\\\]^_`{|}~]*"))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg1"),
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK,
						MessageBoxIcon.Error);
					return;
				}
             
				// password check
				if (!FdParameterChk.StringCheck(txtOpenAPIPassword.Text, "[0-9a-zA-Z !\"#$%&'()*+,\\-./:;<=>?@\\[\\\\\\]^_`{|}~]*"))
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_DDErrorMsg2"),
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK,
						MessageBoxIcon.Error);
					return;
				}

				// Values are written only after both checks pass, so rejected input changes
				// nothing.
				fdDefaultInfo.OpenApiLoginName      = txtOpenAPIUserName.Text;
				fdDefaultInfo.OpenApiPassword       = txtOpenAPIPassword.Text;
				fdDefaultInfo.SaveOpenApiPwd        = chkSaveOpenAPIIdPwd.Checked;

				//exit Form
				DialogResult = DialogResult.OK;
			}
			catch
			{
				// An exception is only traced; DialogResult is not set and the dialog stays open.
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm4.RegDeviceSettingForm4] Exception");
			}
		}

		/// <summary>
		/// Help Button
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceSetting4HelpButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				FdHelp.ShowHelp( this, FdHelp.ShowTopic.Page13);
			}
			catch( Exception ex )
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Form load event
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceSettingForm4_Load(object sender, System.EventArgs e)
		{
			FdComFunc.InitFormStyle(this);
		}

		#endregion

	}
}
