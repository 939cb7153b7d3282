/*
 * Lists failed device jobs, one row per error with the registration name, address and font file
 * name. The caller must set ErrorCollection and IsAddOperate before showing the form, because the
 * Load handler reads both to pick the comment text and fill the rows.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 機器へのジョブのエラー一覧ダイアログ
	/// </summary>
	public class ErrorJobListForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

		private System.Windows.Forms.Label ErrorJobCommentLabel;
		private System.Windows.Forms.ListView ErrorJobListView;
		private System.Windows.Forms.Button ErrorJobCloseButton;

		/// <summary>
		/// 表示するエラー
		/// </summary>
		public FdErrorDetailsJobCollection ErrorCollection;

		/// <summary>
		/// true: errors of an add, false: of a delete
		/// </summary>
		public bool IsAddOperate = true;

		public ErrorJobListForm()
		{
			InitializeComponent();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ErrorJobListForm));
			this.ErrorJobCommentLabel = new System.Windows.Forms.Label();
			this.ErrorJobListView = new System.Windows.Forms.ListView();
			this.ErrorJobCloseButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.ErrorJobCommentLabel, "ErrorJobCommentLabel");
			this.ErrorJobCommentLabel.Name = "ErrorJobCommentLabel";
			resources.ApplyResources(this.ErrorJobListView, "ErrorJobListView");
			this.ErrorJobListView.FullRowSelect = true;
			this.ErrorJobListView.GridLines = true;
			this.ErrorJobListView.Name = "ErrorJobListView";
			this.ErrorJobListView.View = System.Windows.Forms.View.Details;
			this.ErrorJobCloseButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.ErrorJobCloseButton, "ErrorJobCloseButton");
			this.ErrorJobCloseButton.Name = "ErrorJobCloseButton";
			this.AcceptButton = this.ErrorJobCloseButton;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.ErrorJobCloseButton;
			this.Controls.Add(this.ErrorJobCommentLabel);
			this.Controls.Add(this.ErrorJobListView);
			this.Controls.Add(this.ErrorJobCloseButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ErrorJobListForm";
			this.Load += new System.EventHandler(this.ErrorJobListForm_Load);
			this.ResumeLayout(false);
		}
		#endregion

		private void ErrorJobListForm_Load(object sender, EventArgs e)
		{
			try
			{
				FdComFunc.InitFormStyle(this);
				// The comment text depends on IsAddOperate, which is true unless set.
				ErrorJobCommentLabel.Text = FdResource.GetString(IsAddOperate ? "TeldaDor_String_ELAddErrorMsg" : "TeldaDor_String_ELDeleteErrorMsg");
				ErrorJobListView.Columns.Add(FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"), 140);
				ErrorJobListView.Columns.Add(FdResource.GetString("TeldaDor_String_GDevLVHeader2"), 140);
				ErrorJobListView.Columns.Add(FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03"), 190);
				// With no collection, only the three headers show.
				if (ErrorCollection == null)
					return;
				foreach (FdErrorDetailsJobToDevice detail in ErrorCollection)
				{
					// Rows follow the collection's order.
					ListViewItem lvi = ErrorJobListView.Items.Add(detail.DeviceRegistName);
					lvi.SubItems.Add(detail.DeviceAddress);
					lvi.SubItems.Add(detail.FontFileName);
				}
			}
			catch (Exception ex)
			{
				// An exception is only traced; rows added before it stay.
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}
	}
}
