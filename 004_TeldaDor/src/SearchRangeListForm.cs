/*
 * Edits a working list of search ranges built from fdInfo.DevSrchInfoList, and every change
 * redraws the list. Add and Edit open DetectSettingForm on that list, and Delete removes the
 * selected entry. Only OK puts the working list into fdInfo and saves it through the bin data;
 * Cancel discards it. Columns are added on Load, before the first fill.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 探索範囲一覧ダイアログ: adds, edits and deletes the search ranges (FdInfo.DevSrchInfoList)
	/// through DetectSettingForm; OK keeps and saves them.
	/// </summary>
	public class SearchRangeListForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

		private FdInfo fdInfo;
		private ArrayList srchList;		// 編集中の探索範囲 (FdDevSrchInfo)

		private System.Windows.Forms.ListView SearchRangeListView;
		private System.Windows.Forms.Button SearchRangeAddButton;
		private System.Windows.Forms.Button SearchRangeEditButton;
		private System.Windows.Forms.Button SearchRangeDeleteButton;
		private System.Windows.Forms.Button SearchRangeOKButton;
		private System.Windows.Forms.Button SearchRangeCancelButton;
		private System.Windows.Forms.Button SearchRangeHelpButton;

		public SearchRangeListForm(FdInfo f)
		{
			InitializeComponent();

			fdInfo = f;
			// A new list filled with CopyTo of each range, so Cancel leaves DevSrchInfoList as it
			// was.
			srchList = new ArrayList();
			foreach (FdDevSrchInfo s in fdInfo.DevSrchInfoList)
				srchList.Add(s.CopyTo());
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SearchRangeListForm));
			this.SearchRangeListView = new System.Windows.Forms.ListView();
			this.SearchRangeAddButton = new System.Windows.Forms.Button();
			this.SearchRangeEditButton = new System.Windows.Forms.Button();
			this.SearchRangeDeleteButton = new System.Windows.Forms.Button();
			this.SearchRangeOKButton = new System.Windows.Forms.Button();
			this.SearchRangeCancelButton = new System.Windows.Forms.Button();
			this.SearchRangeHelpButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.SearchRangeListView, "SearchRangeListView");
			this.SearchRangeListView.FullRowSelect = true;
			this.SearchRangeListView.GridLines = true;
			this.SearchRangeListView.HideSelection = false;
			this.SearchRangeListView.MultiSelect = false;
			this.SearchRangeListView.Name = "SearchRangeListView";
			this.SearchRangeListView.View = System.Windows.Forms.View.Details;
			this.SearchRangeListView.DoubleClick += new System.EventHandler(this.SearchRangeEditButton_Click);
			resources.ApplyResources(this.SearchRangeAddButton, "SearchRangeAddButton");
			this.SearchRangeAddButton.Name = "SearchRangeAddButton";
			this.SearchRangeAddButton.Click += new System.EventHandler(this.SearchRangeAddButton_Click);
			resources.ApplyResources(this.SearchRangeEditButton, "SearchRangeEditButton");
			this.SearchRangeEditButton.Name = "SearchRangeEditButton";
			this.SearchRangeEditButton.Click += new System.EventHandler(this.SearchRangeEditButton_Click);
			resources.ApplyResources(this.SearchRangeDeleteButton, "SearchRangeDeleteButton");
			this.SearchRangeDeleteButton.Name = "SearchRangeDeleteButton";
			this.SearchRangeDeleteButton.Click += new System.EventHandler(this.SearchRangeDeleteButton_Click);
			resources.ApplyResources(this.SearchRangeOKButton, "SearchRangeOKButton");
			this.SearchRangeOKButton.Name = "SearchRangeOKButton";
			this.SearchRangeOKButton.Click += new System.EventHandler(this.SearchRangeOKButton_Click);
			this.SearchRangeCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.SearchRangeCancelButton, "SearchRangeCancelButton");
			this.SearchRangeCancelButton.Name = "SearchRangeCancelButton";
			resources.ApplyResources(this.SearchRangeHelpButton, "SearchRangeHelpButton");
			this.SearchRangeHelpButton.Name = "SearchRangeHelpButton";
			this.SearchRangeHelpButton.Click += new System.EventHandler(this.SearchRangeHelpButton_Click);
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.SearchRangeCancelButton;
			this.Controls.Add(this.SearchRangeListView);
			this.Controls.Add(this.SearchRangeAddButton);
			this.Controls.Add(this.SearchRangeEditButton);
			this.Controls.Add(this.SearchRangeDeleteButton);
			this.Controls.Add(this.SearchRangeOKButton);
			this.Controls.Add(this.SearchRangeCancelButton);
			this.Controls.Add(this.SearchRangeHelpButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SearchRangeListForm";
			this.Load += new System.EventHandler(this.SearchRangeListForm_Load);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// 一覧を作り直す
		/// </summary>
		private void InitializeSearchRangeListView()
		{
			SearchRangeListView.Items.Clear();
			for (int i = 0; i < srchList.Count; i++)
			{
				FdDevSrchInfo s = (FdDevSrchInfo)srchList[i];
				ListViewItem lvi = SearchRangeListView.Items.Add(s.IPAddress);
				lvi.SubItems.Add(s.SubnetMask);
				lvi.SubItems.Add(s.Snmpv1ComName);
				lvi.SubItems.Add(s.Snmpv3UserName);
				lvi.SubItems.Add(s.SnmpPortNum.ToString());
				// Tag keeps the index into srchList, which SelectedIndex reads back. The list is
				// rebuilt after every change, so the tags stay in step with srchList.
				lvi.Tag = i;
			}
			// Edit and Delete stay disabled while there are no ranges.
			SearchRangeEditButton.Enabled = SearchRangeDeleteButton.Enabled = srchList.Count > 0;
		}

		private int SelectedIndex()
		{
			// With no row selected, a single range counts as selected (index 0). Otherwise -1
			// means nothing to edit or delete; for example, two ranges and no selection give -1.
			if (SearchRangeListView.SelectedItems.Count > 0)
				return (int)SearchRangeListView.SelectedItems[0].Tag;
			return srchList.Count == 1 ? 0 : -1;
		}

		private void SearchRangeAddButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// DetectSettingForm gets the whole list, with null for the range meaning a new
				// one. The result is appended only when the dialog returns OK.
				DetectSettingForm dialog = new DetectSettingForm(srchList, null);
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					srchList.Add(dialog.fdDevSrchInfo);
					InitializeSearchRangeListView();
				}
				dialog.Dispose();
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		private void SearchRangeEditButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				int index = SelectedIndex();
				if (index < 0)
					return;
				DetectSettingForm dialog = new DetectSettingForm(srchList, (FdDevSrchInfo)srchList[index]);
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					// The edited range replaces the entry at the same index.
					srchList[index] = dialog.fdDevSrchInfo;
					InitializeSearchRangeListView();
				}
				dialog.Dispose();
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		private void SearchRangeDeleteButton_Click(object sender, System.EventArgs e)
		{
			int index = SelectedIndex();
			if (index < 0)
				return;
			srchList.RemoveAt(index);
			InitializeSearchRangeListView();
		}

		/// <summary>
		/// OK: the ranges replace DevSrchInfoList and are saved with the device list
		/// </summary>
		private void SearchRangeOKButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The working list itself becomes DevSrchInfoList; then the device data is turned
				// into bin data and stored. If anything throws, it is traced and the dialog stays
				// open, because DialogResult is not set.
				fdInfo.DevSrchInfoList = srchList;
				fdInfo.DevInfoListToBinData();
				fdInfo.BinData.SetFdDataToBinRegistryKey();
				DialogResult = DialogResult.OK;
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		private void SearchRangeHelpButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page6);
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		private void SearchRangeListForm_Load(object sender, System.EventArgs e)
		{
			FdComFunc.InitFormStyle(this);
			// The five headers line up with the five values per row in
			// InitializeSearchRangeListView: address, mask, SNMPv1 community, SNMPv3 user and
			// port.
			SearchRangeListView.Columns.Add(FdResource.GetString("TeldaDor_String_SRLVHeader1"), 110);
			SearchRangeListView.Columns.Add(FdResource.GetString("TeldaDor_String_SRLVHeader2"), 110);
			SearchRangeListView.Columns.Add(FdResource.GetString("TeldaDor_String_SRLVHeader3"), 100);
			SearchRangeListView.Columns.Add(FdResource.GetString("TeldaDor_String_SRLVHeader4"), 100);
			SearchRangeListView.Columns.Add(FdResource.GetString("TeldaDor_String_SRLVHeader5"), 60);
			InitializeSearchRangeListView();
		}
	}
}
