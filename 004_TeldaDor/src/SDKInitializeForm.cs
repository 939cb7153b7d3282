using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// Device Initialize Dialog Control at FMU
	/// </summary>
	public class SDKInitializeForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button SDKInitializeCancelButton;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Device constructor
		/// </summary>
		public SDKInitializeForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.SDKInitializeCancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(24, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(328, 16);
			this.label1.TabIndex = 0;
			this.label1.Text = "label1";
			// 
			// SDKInitializeCancelButton
			// 
			this.SDKInitializeCancelButton.Enabled = false;
			this.SDKInitializeCancelButton.Location = new System.Drawing.Point(272, 80);
			this.SDKInitializeCancelButton.Name = "SDKInitializeCancelButton";
			this.SDKInitializeCancelButton.Size = new System.Drawing.Size(96, 23);
			this.SDKInitializeCancelButton.TabIndex = 1;
			this.SDKInitializeCancelButton.Text = "Cancel";
			// 
			// SDKInitializeForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(384, 110);
			this.Controls.Add(this.SDKInitializeCancelButton);
			this.Controls.Add(this.label1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SDKInitializeForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Font Management Utility";
			this.Load += new System.EventHandler(this.SDKInitializeForm_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void SDKInitializeForm_Load(object sender, System.EventArgs e)
		{
			FdComFunc.InitFormStyle(this);
		}
	}
}
