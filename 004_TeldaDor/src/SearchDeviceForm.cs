/*
 * Lets the user tick devices to register. With no device list given, showing the dialog runs an
 * SDK search, repeated on each search click, and lists fdInfo.SrchDevInfoList. With a list from a
 * derived class, that list is shown and the search button is hidden. OK copies each ticked device
 * into fdAddLst, naming it after its model when it has no registration name.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;

namespace TeldaDor
{
	/// <summary>
	/// 探索した機器から登録する機器を選ぶ: searches the ranges of FdInfo.DevSrchInfoList when shown
	/// (again with the search button) and hands back the ticked devices in fdAddLst. DevFromPsda
	/// uses it for the device manager's devices, with no search.
	/// </summary>
	public class SearchDeviceForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

		private System.Windows.Forms.Label SearchDeviceCommentLabel;
		private System.Windows.Forms.ListView SearchDeviceListView;
		private System.Windows.Forms.Button SearchDeviceButton;
		private System.Windows.Forms.Button SearchDeviceOKButton;
		private System.Windows.Forms.Button SearchDeviceCancelButton;

		private FdInfo fdInfo;
		/// <summary>
		/// Devices to list. Null means search mode; after a search it is set back to null so search
		/// mode stays.
		/// </summary>
		private ArrayList candidates;

		/// <summary>選択された機器 (FdDevInfo)</summary>
		public ArrayList fdAddLst = new ArrayList();

		/// <summary>
		/// arDevInfoList is not used by this constructor.
		/// </summary>
		public SearchDeviceForm(FdInfo f, ArrayList arDevInfoList) : this(f, arDevInfoList, null)
		{
		}

		/// <summary>devices: the devices to offer (no search), or null to search</summary>
		protected SearchDeviceForm(FdInfo f, ArrayList arDevInfoList, ArrayList devices)
		{
			fdInfo = f;
			candidates = devices;
			InitializeComponent();
			FdComFunc.InitFormStyle(this);
			SearchDeviceListView.Columns.Add(FdResource.GetString("TeldaDor_String_CDSearchLVHeader2"), 180);
			SearchDeviceListView.Columns.Add(FdResource.GetString("TeldaDor_String_CDSearchLVHeader1"), 120);
			SearchDeviceListView.Columns.Add("MAC", 120);
			SearchDeviceListView.Columns.Add("sysName", 100);
			SearchDeviceButton.Visible = devices == null;
			if (devices != null)
				FillList();
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(GetType());
			this.SearchDeviceCommentLabel = new System.Windows.Forms.Label();
			this.SearchDeviceListView = new System.Windows.Forms.ListView();
			this.SearchDeviceButton = new System.Windows.Forms.Button();
			this.SearchDeviceOKButton = new System.Windows.Forms.Button();
			this.SearchDeviceCancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.SearchDeviceCommentLabel, "SearchDeviceCommentLabel");
			this.SearchDeviceCommentLabel.Name = "SearchDeviceCommentLabel";
			resources.ApplyResources(this.SearchDeviceListView, "SearchDeviceListView");
			this.SearchDeviceListView.CheckBoxes = true;
			this.SearchDeviceListView.FullRowSelect = true;
			this.SearchDeviceListView.GridLines = true;
			this.SearchDeviceListView.Name = "SearchDeviceListView";
			this.SearchDeviceListView.View = System.Windows.Forms.View.Details;
			resources.ApplyResources(this.SearchDeviceButton, "SearchDeviceButton");
			this.SearchDeviceButton.Name = "SearchDeviceButton";
			this.SearchDeviceButton.Click += new System.EventHandler(this.SearchDeviceButtonClick);
			resources.ApplyResources(this.SearchDeviceOKButton, "SearchDeviceOKButton");
			this.SearchDeviceOKButton.Name = "SearchDeviceOKButton";
			this.SearchDeviceOKButton.Click += new System.EventHandler(this.SearchDeviceOKButtonClick);
			resources.ApplyResources(this.SearchDeviceCancelButton, "SearchDeviceCancelButton");
			this.SearchDeviceCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.SearchDeviceCancelButton.Name = "SearchDeviceCancelButton";
			this.CancelButton = this.SearchDeviceCancelButton;
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.SearchDeviceCommentLabel);
			this.Controls.Add(this.SearchDeviceListView);
			this.Controls.Add(this.SearchDeviceButton);
			this.Controls.Add(this.SearchDeviceOKButton);
			this.Controls.Add(this.SearchDeviceCancelButton);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "SearchDeviceForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Shown += new System.EventHandler(this.SearchDeviceFormShown);
			this.ResumeLayout(false);
		}
		#endregion

		private void SearchDeviceFormShown(object sender, EventArgs e)
		{
			if (candidates == null)
				SearchDeviceButtonClick(sender, e);
		}

		private void SearchDeviceButtonClick(object sender, EventArgs e)
		{
			// Returns at once while OpenAPISDKIFForm reports its worker thread alive.
			if (OpenAPISDKIFForm.IsThreadAlive())
				return;
			OpenAPISDKIFForm f = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.Search);
			f.ShowDialog(this);
			f.Dispose();
			candidates = fdInfo.SrchDevInfoList;
			FillList();
			candidates = null;
		}

		private void FillList()
		{
			SearchDeviceListView.Items.Clear();
			foreach (FdDevInfo d in candidates)
			{
				ListViewItem item = SearchDeviceListView.Items.Add(d.ModelName);
				// Shows the IP address, or the DNS name when the IP address is null.
				item.SubItems.Add(d.IpAddress ?? d.DnsName);
				item.SubItems.Add(d.MacAddress);
				item.SubItems.Add(d.SysName);
				item.Tag = d;
			}
		}

		private void SearchDeviceOKButtonClick(object sender, EventArgs e)
		{
			fdAddLst.Clear();
			foreach (ListViewItem item in SearchDeviceListView.CheckedItems)
			{
				// Each ticked item's Tag holds the FdDevInfo that FillList stored.
				FdDevInfo d = ((FdDevInfo)item.Tag).CopyTo();
				if (string.IsNullOrEmpty(d.RegDevName))
					d.RegDevName = d.ModelName;
				fdAddLst.Add(d);
			}
			Trace.WriteLineIf(trcSwitch.TraceInfo, "[SearchDeviceForm] selected " + fdAddLst.Count);
			// Setting DialogResult closes the modal dialog. Cancel closes it without touching
			// fdAddLst.
			DialogResult = DialogResult.OK;
		}
	}
}
