/*
 * Modal dialog that lists the devices in fdInfo.DevInfoList and lets the user pick one. Each row
 * shows the registration name plus a DNS name or IP address, and keeps its list position in Tag so
 * that sorting by column header never breaks the link back to DevInfoList. OK is enabled only
 * while a row is selected, and its click stores that row's Tag in Index for the caller to read
 * after the dialog closes. Sort direction lives in the static ClickColumn, which the nested
 * comparer reads.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using Microsoft.Win32;

namespace TeldaDor
{
	/// <summary>
	/// Get Device Information Dialog Controller at FMU
	/// </summary>
	public class GetDeviceInfoForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ListView DeviceListView;
		private System.Windows.Forms.Button GetDeviceInfoCancelButton;
		private System.Windows.Forms.Button GetDeviceInfoOKButton;
		/// <summary>Stores the target device information</summary>
		private FdInfo fdInfo;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.LinkLabel GetDeviceInfoHelpLinkLabel;
		private System.Windows.Forms.HelpProvider helpProvider1;
        /// <summary>
        /// Shared with ListViewItemComparer: -1 means descending order, and a column number means
        /// ascending order. It is static, so the constructor resets it for each new dialog.
        /// </summary>
        private static int ClickColumn = -1;
        private static System.Diagnostics.TraceSwitch trcSwitch = MainForm.TrcSwitch;

		/// <summary>
		/// Index stays 0 unless OK is clicked with a row selected, so it means nothing after a
		/// cancel.
		/// </summary>
		private int index = 0;
		public int Index
		{
			get
			{
				return this.index;
			}
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="f">Device information.</param>
		public GetDeviceInfoForm(FdInfo f)
		{
			InitializeComponent();

			try
			{
				fdInfo = f;

				ClickColumn = -1;

				InitializeGetDeviceInfoForm();

			}
			catch
			{
				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError,
					"[GetDeviceInfoForm.GetDeviceInfoForm] Exception");
			}
		}

		/// <summary>
		/// Cleaning of resources to be being used.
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
		/// Required method for Designer support
		/// - do not modify contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GetDeviceInfoForm));
			this.DeviceListView = new System.Windows.Forms.ListView();
			this.GetDeviceInfoCancelButton = new System.Windows.Forms.Button();
			this.GetDeviceInfoOKButton = new System.Windows.Forms.Button();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.GetDeviceInfoHelpLinkLabel = new System.Windows.Forms.LinkLabel();
			this.helpProvider1 = new System.Windows.Forms.HelpProvider();
			this.SuspendLayout();
			// 
			// DeviceListView
			// 
			resources.ApplyResources(this.DeviceListView, "DeviceListView");
			this.DeviceListView.FullRowSelect = true;
			this.DeviceListView.GridLines = true;
			this.DeviceListView.HideSelection = false;
			this.DeviceListView.MultiSelect = false;
			this.DeviceListView.Name = "DeviceListView";
			this.DeviceListView.UseCompatibleStateImageBehavior = false;
			this.DeviceListView.View = System.Windows.Forms.View.Details;
			this.DeviceListView.SelectedIndexChanged += new System.EventHandler(this.DeviceListView_SelectedIndexChanged);
			this.DeviceListView.ColumnClick += new ColumnClickEventHandler(DeviceListViewColumClick);
			// 
			// GetDeviceInfoCancelButton
			// 
			this.GetDeviceInfoCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.GetDeviceInfoCancelButton, "GetDeviceInfoCancelButton");
			this.GetDeviceInfoCancelButton.Name = "GetDeviceInfoCancelButton";
			// 
			// GetDeviceInfoOKButton
			// 
			this.GetDeviceInfoOKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.GetDeviceInfoOKButton, "GetDeviceInfoOKButton");
			this.GetDeviceInfoOKButton.Name = "GetDeviceInfoOKButton";
			this.GetDeviceInfoOKButton.Click += new System.EventHandler(this.GetDeviceInfoOKButton_Click);
			// 
			// GetDeviceInfoHelpLinkLabel
			// 
			resources.ApplyResources(this.GetDeviceInfoHelpLinkLabel, "GetDeviceInfoHelpLinkLabel");
			this.GetDeviceInfoHelpLinkLabel.Name = "GetDeviceInfoHelpLinkLabel";
			this.GetDeviceInfoHelpLinkLabel.TabStop = true;
			this.GetDeviceInfoHelpLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.GetDeviceInfoHelpLinkLabel_LinkClicked);
			// 
			// GetDeviceInfoForm
			// 
			this.AcceptButton = this.GetDeviceInfoOKButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.GetDeviceInfoCancelButton;
			this.Controls.Add(this.GetDeviceInfoHelpLinkLabel);
			this.Controls.Add(this.GetDeviceInfoCancelButton);
			this.Controls.Add(this.GetDeviceInfoOKButton);
			this.Controls.Add(this.DeviceListView);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.helpProvider1.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "GetDeviceInfoForm";
			this.helpProvider1.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.GetDeviceInfoForm_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void InitializeGetDeviceInfoForm()
		{
			try
			{
				// Clear removes both columns and items, so the two columns below are added to an
				// empty header.
				this.DeviceListView.Clear();

				// Set LV Header Name
				String[] lvHeaderName ={ FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),
									   FdResource.GetString("TeldaDor_String_GDevLVHeader2")};
				int[] lvHeaderWidth ={ 220,
									  100};
				for (int i = 0; i < 2; i++)
				{
					this.DeviceListView.Columns.Add(new ColumnHeader());
					this.DeviceListView.Columns[i].Text = lvHeaderName[i];
					this.DeviceListView.Columns[i].Width = lvHeaderWidth[i];
				}

				// Make Device List.
				for (int i = 0; i < fdInfo.DevInfoList.Count; i++)
				{
					FdDevInfo item = (FdDevInfo)fdInfo.DevInfoList[i];
					ListViewItem lvi = new ListViewItem();

					lvi = this.DeviceListView.Items.Add(item.RegDevName);
					// A DNS name, when present, is shown instead of the IP address.
					if (item.DnsName != null)
					{
						lvi.SubItems.Add(item.DnsName);
					}
					else
					{
						lvi.SubItems.Add(item.IpAddress);
					}
					// Tag keeps the index into DevInfoList because the row order changes after
					// sorting.
					lvi.Tag = i;
				}
				

			}
			catch
			{
				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError,
					"[GetDeviceInfoForm.InitializeGetDeviceInfoForm] Exception");
			}
		}

		/// <summary>
		/// Sorting with Device List column header.
		/// </summary>
		private void DeviceListViewColumClick(object sender, ColumnClickEventArgs e)
		{
			try
			{
				// Clicking the same column again toggles the sort order.
                ClickColumn = ClickColumn == e.Column ? -1 : e.Column;

				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceInfo,
                    "[GetDeviceInfoForm.DeviceListViewColumClick] e.Column : " + e.Column);
			
				// A new comparer is made on each click, with ClickColumn already toggled. The
				// first click on a column sorts ascending, a second click on it sorts descending,
				// and a third sorts ascending again. Clicking a different column always starts
				// ascending.
				DeviceListView.ListViewItemSorter = new ListViewItemComparer(e.Column);
 				DeviceListView.Sort();
			}
			catch
			{	
				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError, 
					"[GetDeviceInfoForm.DeviceListViewColumClick] Exception");
			}

		}

		/// <summary>
		/// Control the control status of Device List
		/// </summary>
		private void DeviceListView_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				UpdateEnableControl();
			}
			catch
			{
				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError, 
					"[GetDeviceInfoForm.DeviceListView_SelectedIndexChanged] Exception");
			}
		}

		/// <summary>
		/// Control the control status
		/// </summary>
		private void UpdateEnableControl()
		{
			try
			{
                ListView.SelectedListViewItemCollection selectedItems = this.DeviceListView.SelectedItems;

				// MultiSelect is false, so the count is 0 or 1 and OK is enabled just while a row
				// is selected.
				if (selectedItems.Count == 1) 
				{
					this.GetDeviceInfoOKButton.Enabled = true; 
				}
				else
				{
					this.GetDeviceInfoOKButton.Enabled = false;
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}
	
		/// <summary>
		/// For reading Form
		/// </summary>
		private void GetDeviceInfoForm_Load(object sender, System.EventArgs e)
		{
			myFormResourceSetting();	

			this.helpProvider1.HelpNamespace = FdHelp.GetHelpUrl();	// Help File Path Setting
			FdComFunc.InitFormStyle(this);	// OS specification style setting (modify)
			// Runs at load so OK starts disabled until a row is chosen.
			UpdateEnableControl();
		}

		/// <summary>
		/// For clicking on OK Button
		/// </summary>
		private void GetDeviceInfoOKButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Reads the original list position from Tag rather than the row position, which
				// sorting may have changed. The button's DialogResult.OK still closes the dialog
				// after this handler.
				this.index = (int)DeviceListView.SelectedItems[0].Tag;
            }
			catch (Exception ex)
			{
				System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}
		/// <summary>
		/// For clicking on Help LinkLabel
		/// </summary>
		private void GetDeviceInfoHelpLinkLabel_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			FdHelp.ShowHelp( this, FdHelp.ShowTopic.Page12);// Show Help
		}

		/// <summary>
		/// Setting .Net Resourcse file (form - toolTip)
		/// </summary>
		private void myFormResourceSetting()
		{
				
			//ToltTip
			toolTip1.AutoPopDelay = 5000; 
			toolTip1.InitialDelay = 1000;
			toolTip1.ReshowDelay = 500;
			toolTip1.ShowAlways = true;

			// The title resource is keyed by the full type name, the same key passed to
			// ResourceSetting.
			this.Text = FdResource.GetString(this.GetType().ToString());
			
			FdResource.ResourceSetting(this.Controls, toolTip1, this.GetType().ToString());	
		}


        private class ListViewItemComparer : IComparer
        {
            private int col;

            public ListViewItemComparer()
            {
                col = 0;
            }

            public ListViewItemComparer(int column)
            {
                col = column;
            }
            
            public int Compare(object x, object y)
            {
                try {
                    // Rows without a subitem at col count as equal. Otherwise the text comparison
                    // is negated to sort descending while ClickColumn is -1, e.g. putting "B"
                    // before "A".
                    if (col < ((ListViewItem)x).SubItems.Count && col < ((ListViewItem)y).SubItems.Count)
                        return (ClickColumn == -1)?
                            -string.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text):
                            string.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
                    else
                        return 0;
                }
                catch
                {
                    System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError,
                        "[[GetDeviceInfoForm.ListViewItemComparer.Compare] Exception");
                        return 0;
                }

            }
        }
    }
}
