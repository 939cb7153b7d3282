/*
 * Builds a read-only confirmation of pending font jobs. The constructor adds one row for each font
 * entry whose ExecFlags carry the given flag. With a device list it then lists the job's devices;
 * without one it moves the buttons up and shrinks the form. Subclasses choose the flag and the
 * device list through the protected constructor. The caller reads the outcome from the
 * DialogResult of the OK or Cancel button.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 追加の確認 (AddFontForm): lists the Adding entries of the list; OK sends them. The delete
	/// confirmations derive from it with their own texts (each form's .resx, by its type).
	/// </summary>
	public class ConfirmAddFontForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

		private System.Windows.Forms.Label ConfirmFontCommentLabel;
		private System.Windows.Forms.ListView ConfirmFontListView;
		private System.Windows.Forms.Label ConfirmDeviceLabel;
		private System.Windows.Forms.ListView ConfirmDeviceListView;
		private System.Windows.Forms.Button ConfirmFontOKButton;
		private System.Windows.Forms.Button ConfirmFontCancelButton;

		public ConfirmAddFontForm(ArrayList devFontInfoList) : this(devFontInfoList, FdExecFlags.Adding, null)
		{
		}

		/// <summary>
		/// devInfoList: the devices to show (those confirmed for the job, Attribute 0x100), or null
		/// </summary>
		protected ConfirmAddFontForm(ArrayList devFontInfoList, FdExecFlags flag, ArrayList devInfoList)
		{
			InitializeComponent();
			try
			{
				FdComFunc.InitFormStyle(this);
				// Headers come from resource keys ending 01 to 05; the third column, the file
				// name, is 160 wide and the others are 70.
				for (int i = 1; i <= 5; i++)
					ConfirmFontListView.Columns.Add(FdResource.GetString("TeldaDor_String_ADFAddFontVHeader0" + i), i == 3 ? 160 : 70);
				foreach (FdDevFontInfo f in devFontInfoList)
				{
					if ((f.ExecFlags & flag) == 0)
						continue;
					ListViewItem item = ConfirmFontListView.Items.Add(FdResource.GetPDLTypeToString(f.PdlType));
					item.SubItems.Add(FdResource.GetFileTypeToString(f.FileType));
					item.SubItems.Add(System.IO.Path.GetFileName(f.Name));
					// PS fonts show a blank in the ID column; other IDs show their absolute value,
					// so an ID of -3 reads 3.
					item.SubItems.Add(f.PdlType == FdPdlType.PS ? FdResource.GetListViewSpaceChar() : Math.Abs(f.Id).ToString());
					item.SubItems.Add(FdResource.GetSourceToString(f.Source));
				}
				ConfirmDeviceLabel.Visible = ConfirmDeviceListView.Visible = devInfoList != null;
				if (devInfoList == null)
				{
					// no device list: the buttons take its place
					ConfirmFontOKButton.Top = ConfirmFontCancelButton.Top = ConfirmDeviceLabel.Top;
					// The form now ends 12 pixels below the buttons, which sit where the device
					// label was.
					ClientSize = new System.Drawing.Size(ClientSize.Width, ConfirmDeviceLabel.Top + ConfirmFontOKButton.Height + 12);
					return;
				}
				ConfirmDeviceListView.Columns.Add(FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"), 220);
				ConfirmDeviceListView.Columns.Add(FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3"), 120);
				foreach (FdDevInfo d in devInfoList)
				{
					if ((d.Attribute & MainForm.FDDBG_SDK_SENDJOB_DUMMY) != 0)
						ConfirmDeviceListView.Items.Add(d.RegDevName).SubItems.Add(d.DnsName ?? d.IpAddress);
				}
			}
			catch (Exception ex)
			{
				// On an exception the form still opens, showing whatever rows were added before
				// it.
				Trace.WriteLineIf(trcSwitch.TraceError, "[ConfirmAddFontForm] " + ex);
			}
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(GetType());
			this.ConfirmFontCommentLabel = new System.Windows.Forms.Label();
			this.ConfirmFontListView = new System.Windows.Forms.ListView();
			this.ConfirmDeviceLabel = new System.Windows.Forms.Label();
			this.ConfirmDeviceListView = new System.Windows.Forms.ListView();
			this.ConfirmFontOKButton = new System.Windows.Forms.Button();
			this.ConfirmFontCancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.ConfirmFontCommentLabel, "ConfirmFontCommentLabel");
			this.ConfirmFontCommentLabel.Name = "ConfirmFontCommentLabel";
			resources.ApplyResources(this.ConfirmFontListView, "ConfirmFontListView");
			this.ConfirmFontListView.FullRowSelect = true;
			this.ConfirmFontListView.GridLines = true;
			this.ConfirmFontListView.Name = "ConfirmFontListView";
			this.ConfirmFontListView.View = System.Windows.Forms.View.Details;
			resources.ApplyResources(this.ConfirmDeviceLabel, "ConfirmDeviceLabel");
			this.ConfirmDeviceLabel.Name = "ConfirmDeviceLabel";
			resources.ApplyResources(this.ConfirmDeviceListView, "ConfirmDeviceListView");
			this.ConfirmDeviceListView.FullRowSelect = true;
			this.ConfirmDeviceListView.GridLines = true;
			this.ConfirmDeviceListView.Name = "ConfirmDeviceListView";
			this.ConfirmDeviceListView.View = System.Windows.Forms.View.Details;
			resources.ApplyResources(this.ConfirmFontOKButton, "ConfirmFontOKButton");
			this.ConfirmFontOKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.ConfirmFontOKButton.Name = "ConfirmFontOKButton";
			resources.ApplyResources(this.ConfirmFontCancelButton, "ConfirmFontCancelButton");
			this.ConfirmFontCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.ConfirmFontCancelButton.Name = "ConfirmFontCancelButton";
			this.AcceptButton = this.ConfirmFontOKButton;
			this.CancelButton = this.ConfirmFontCancelButton;
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.ConfirmFontCommentLabel);
			this.Controls.Add(this.ConfirmFontListView);
			this.Controls.Add(this.ConfirmDeviceLabel);
			this.Controls.Add(this.ConfirmDeviceListView);
			this.Controls.Add(this.ConfirmFontOKButton);
			this.Controls.Add(this.ConfirmFontCancelButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ConfirmAddFontForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion
	}
}
