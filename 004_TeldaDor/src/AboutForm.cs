/*
 * Shows the product name and the assembly version in a fixed dialog that its one button closes.
 */
using System;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// バージョン情報ダイアログ
	/// </summary>
	public class AboutForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label AboutProductLabel;
		private System.Windows.Forms.Label AboutVersionLabel;
		private System.Windows.Forms.Button AboutOKButton;

		public AboutForm()
		{
			InitializeComponent();
			// InitializeComponent loads the resource text that is used as the format string, so
			// this must come after it.
			AboutVersionLabel.Text = string.Format(AboutVersionLabel.Text, typeof(AboutForm).Assembly.GetName().Version);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutForm));
			this.AboutProductLabel = new System.Windows.Forms.Label();
			this.AboutVersionLabel = new System.Windows.Forms.Label();
			this.AboutOKButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.AboutProductLabel, "AboutProductLabel");
			this.AboutProductLabel.Name = "AboutProductLabel";
			resources.ApplyResources(this.AboutVersionLabel, "AboutVersionLabel");
			this.AboutVersionLabel.Name = "AboutVersionLabel";
			this.AboutOKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.AboutOKButton, "AboutOKButton");
			this.AboutOKButton.Name = "AboutOKButton";
			this.AcceptButton = this.AboutOKButton;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.AboutOKButton;
			this.Controls.Add(this.AboutProductLabel);
			this.Controls.Add(this.AboutVersionLabel);
			this.Controls.Add(this.AboutOKButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AboutForm";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
