/*
 * Dialog that edits a list of registered device entries, an ArrayList of FdDevInfo passed in by
 * the caller. Entries can be added by hand, from a device search or, when the PSDA registry value
 * is present, by PSDA import. Each path opens a child dialog modally and, on OK, writes into the
 * list, then rebuilds the ListView with InitializeAddDeviceList and resets buttons with
 * UpdateEnableControl. Each row's Tag holds its list index, which stays valid because the view is
 * rebuilt after every change. On OK, every entry is marked as existing.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;		// for NumberStyles
using System.Windows.Forms;
using System.Diagnostics;		// for Trace
using System.Management;
using Microsoft.Win32;

namespace TeldaDor
{
	using DRADEVIO.bt.Library.Device;

	/// <summary>
	/// Registered device setteing 2 screen
	/// </summary>
	public class RegDeviceForm : System.Windows.Forms.Form
	{
		#region ////////// Class - CNicInfo //////////
		/// <summary>
		/// This class is used by Nic (Network Interface Card) 
		/// information change classification(separation).
		/// </summary>
		private class CNicInfo
		{
			/// <summary>
			/// Constuctor
			/// </summary>
			/// <param name="index">Nic index</param>
			/// <param name="macAddress">macAddress</param>
			public CNicInfo(int index, string macAddress)
			{
				Index = index;
				MacAddress = macAddress;
			}

			/// <summary>
			/// Nic index
			/// </summary>
			public int Index;

			/// <summary>
			/// Mac address
			/// </summary>
			public string MacAddress;
		}
		#endregion

		/// <summary>
		/// Sort state shared by all instances and read by ListViewItemComparer at compare time: -1
		/// means descending, any other value is the column last sorted ascending.
		/// </summary>
		private static int ClickColumn = -1;
		/// <summary>
		/// Entry limit: UpdateEnableControl turns manual ADD off at 100 entries and turns OK off
		/// only above 100.
		/// </summary>
		private static readonly int maxList = 100;
		private static TraceSwitch	trcSwitch = MainForm.TrcSwitch;
		private System.ComponentModel.Container components = null;	
		private FdInfo fdInfo;
		private FdDevInfo fdDevInfo;

		private System.Windows.Forms.Button PsdaImportBtn;
		private System.Windows.Forms.Label RegListLabel;
		private System.Windows.Forms.Button RegDeviceHelpButton;
		private System.Windows.Forms.Button RegDeviceOKButton;
		private System.Windows.Forms.Button RegDeviceCancelButton;
		private System.Windows.Forms.Button AddRegDevListFromSearchButton;
		private System.Windows.Forms.Button AddRegDevListButton;
		private System.Windows.Forms.Button EditRegDevListButton;
		private System.Windows.Forms.Button DelRegDevListButton;
		private System.Windows.Forms.ListView RegDeviceListView;

		/// <summary>
		/// Working list of FdDevInfo entries; row Tags index into it, and the search and PSDA paths
		/// reassign it with the list returned by SetList.
		/// </summary>
		private ArrayList arDevInfoList;

		// PSDA
		private DRADEVIO.bt.Library.Device.HashtableCollection hLst;
		/// <summary>
		/// Set by the constructor when the PSDA registry key holds an InstallPath value; while
		/// false the import button is disabled.
		/// </summary>
		private bool bPsdaInstalled = false;

		[System.Runtime.InteropServices.DllImport("ws2_32.dll", ExactSpelling=true)]
		private static extern uint inet_addr(string cp); 

		[System.Runtime.InteropServices.DllImport("Iphlpapi.dll", ExactSpelling=true)]
		public static extern int SendARP(uint DestIP,uint SrcIP,  [System.Runtime.InteropServices.Out] byte[] pMacAddr,ref int PhyAddrLen);

		/// <summary>
		/// Acquire device information.
		/// </summary>
		public FdInfo pFdInfo
		{
			get
			{
				return(fdInfo);
			}
		}

		/// <summary>
		/// Acquire device imformation.
		/// </summary>
		public FdDevInfo pFdDevInfo
		{
			get
			{
				return(fdDevInfo);
			}
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="f">FdInfo</param>
		/// <param name="ar">Ip address exclusion list</param>
		public RegDeviceForm( FdInfo f, ArrayList ar )
		{
			try
			{
				InitializeComponent();

				// Opened read-only; a missing key returns null and leaves PSDA marked as not
				// installed.
				RegistryKey regkey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\DRADEVIO\PSDAV2", false );
				
				if ( regkey != null )
				{
					string[] strRegValueNames;
					strRegValueNames = regkey.GetValueNames();
					foreach( string str in strRegValueNames )
					{
						// Only the presence of the value name matters; its data is never read.
						if( str == "InstallPath" )
						{
							bPsdaInstalled = true;
							break;
						}
					}
				}

				// With a null f neither fdInfo nor the device list is assigned, so ar is ignored
				// as well.
				if( f != null )
				{	
					fdInfo = f;
					arDevInfoList = ar;
				}
			}
			catch
			{
				// Any failure, registry access included, is only traced and the form is still
				// constructed.
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceForm.RegDeviceForm] Exception");
			}
	
		}

		/// <summary>
		/// Extract number to Zero is added.
		/// </summary>
		/// <param name="str">number(String type)</param>
		/// <returns>String type(number that Zero is added)</returns>
		private string ZeroAdd( string str )
		{
			// Pads a single hex digit to two: "a" parses to 10, which lies in 0 to 15, and becomes
			// "0a"; "1f" parses to 31 and is returned unchanged. Text that is not hex makes
			// Convert.ToByte throw.
			if (Convert.ToByte(str,16) >= 0x00 && Convert.ToByte(str,16) <= 0x0f)
			{
				str = "0" + str;
			} 

			return str;
		}
	
		/// <summary>
		/// Small characters are changed into large characters.
		/// </summary>
		/// <param name="str">Small characters</param>
		/// <returns>Large characters</returns>
		private string SmallCharToBigChar( string str )
		{
			// Only the hex letters a to f are upper-cased, which is all a hex string such as the
			// PSDA key needs.
			str = str.Replace( "a", "A" );
			str = str.Replace( "b", "B" );
			str = str.Replace( "c", "C" );
			str = str.Replace( "d", "D" );
			str = str.Replace( "e", "E" );
			str = str.Replace( "f", "F" );
	
			return str;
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
		/// Windows Form Designer support. 
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RegDeviceForm));
			this.PsdaImportBtn = new System.Windows.Forms.Button();
			this.RegListLabel = new System.Windows.Forms.Label();
			this.RegDeviceHelpButton = new System.Windows.Forms.Button();
			this.RegDeviceOKButton = new System.Windows.Forms.Button();
			this.RegDeviceCancelButton = new System.Windows.Forms.Button();
			this.AddRegDevListFromSearchButton = new System.Windows.Forms.Button();
			this.AddRegDevListButton = new System.Windows.Forms.Button();
			this.EditRegDevListButton = new System.Windows.Forms.Button();
			this.DelRegDevListButton = new System.Windows.Forms.Button();
			this.RegDeviceListView = new System.Windows.Forms.ListView();
			this.SuspendLayout();
			// 
			// PsdaImportBtn
			// 
			resources.ApplyResources(this.PsdaImportBtn, "PsdaImportBtn");
			this.PsdaImportBtn.Name = "PsdaImportBtn";
			this.PsdaImportBtn.Click += new System.EventHandler(this.PsdaImportBtn_Click);
			// 
			// RegListLabel
			// 
			resources.ApplyResources(this.RegListLabel, "RegListLabel");
			this.RegListLabel.Name = "RegListLabel";
			// 
			// RegDeviceHelpButton
			// 
			resources.ApplyResources(this.RegDeviceHelpButton, "RegDeviceHelpButton");
			this.RegDeviceHelpButton.Name = "RegDeviceHelpButton";
			this.RegDeviceHelpButton.Click += new System.EventHandler(this.RegDeviceHelpButton_Click);
			// 
			// RegDeviceOKButton
			// 
			this.RegDeviceOKButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.RegDeviceOKButton, "RegDeviceOKButton");
			this.RegDeviceOKButton.Name = "RegDeviceOKButton";
			this.RegDeviceOKButton.Click += new System.EventHandler(this.RegDeviceOKButton_Click);
			// 
			// RegDeviceCancelButton
			// 
			this.RegDeviceCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.RegDeviceCancelButton, "RegDeviceCancelButton");
			this.RegDeviceCancelButton.Name = "RegDeviceCancelButton";
			// 
			// AddRegDevListFromSearchButton
			// 
			resources.ApplyResources(this.AddRegDevListFromSearchButton, "AddRegDevListFromSearchButton");
			this.AddRegDevListFromSearchButton.Name = "AddRegDevListFromSearchButton";
			this.AddRegDevListFromSearchButton.Click += new System.EventHandler(this.AddRegDevListFromSearchButtonClick);
			// 
			// AddRegDevListButton
			// 
			resources.ApplyResources(this.AddRegDevListButton, "AddRegDevListButton");
			this.AddRegDevListButton.Name = "AddRegDevListButton";
			this.AddRegDevListButton.Click += new System.EventHandler(this.AddRegDevListButtonClick);
			// 
			// EditRegDevListButton
			// 
			resources.ApplyResources(this.EditRegDevListButton, "EditRegDevListButton");
			this.EditRegDevListButton.Name = "EditRegDevListButton";
			this.EditRegDevListButton.Click += new System.EventHandler(this.EditRegDevListButtonClick);
			// 
			// DelRegDevListButton
			// 
			resources.ApplyResources(this.DelRegDevListButton, "DelRegDevListButton");
			this.DelRegDevListButton.Name = "DelRegDevListButton";
			this.DelRegDevListButton.Click += new System.EventHandler(this.DelRegDevListButton_Click);
			// 
			// RegDeviceListView
			// 
			this.RegDeviceListView.FullRowSelect = true;
			this.RegDeviceListView.GridLines = true;
			this.RegDeviceListView.HideSelection = false;
			resources.ApplyResources(this.RegDeviceListView, "RegDeviceListView");
			this.RegDeviceListView.Name = "RegDeviceListView";
			this.RegDeviceListView.UseCompatibleStateImageBehavior = false;
			this.RegDeviceListView.View = System.Windows.Forms.View.Details;
			this.RegDeviceListView.SelectedIndexChanged += new System.EventHandler(this.RegDeviceListView_SelectedIndexChanged);
			this.RegDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.RegDeviceListView_ColumnClick);
			// 
			// RegDeviceForm
			// 
			this.AcceptButton = this.RegDeviceOKButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.RegDeviceCancelButton;
			this.Controls.Add(this.PsdaImportBtn);
			this.Controls.Add(this.RegListLabel);
			this.Controls.Add(this.RegDeviceHelpButton);
			this.Controls.Add(this.RegDeviceOKButton);
			this.Controls.Add(this.RegDeviceCancelButton);
			this.Controls.Add(this.AddRegDevListFromSearchButton);
			this.Controls.Add(this.AddRegDevListButton);
			this.Controls.Add(this.EditRegDevListButton);
			this.Controls.Add(this.DelRegDevListButton);
			this.Controls.Add(this.RegDeviceListView);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RegDeviceForm";
			this.Load += new System.EventHandler(this.RegDeviceForm_Load);
			this.ResumeLayout(false);
		}
		#endregion

		#region ////////// Method ////////////
		/// <summary>
		/// Add registered device list.
		/// </summary>
		private void InitializeAddDeviceList()
		{
			try
			{
				// Clear removes columns as well as items, which is why the four headers are
				// re-added on every rebuild.
				RegDeviceListView.Clear();
				
				String[]	str = new String[]{FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),
											   FdResource.GetString("TeldaDor_String_CDRegDevLVHeader2"),
											   FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3"),
											   FdResource.GetString("TeldaDor_String_CDRegDevLVHeader4")};
				// Pixel widths of the four columns, in the same order as the header texts.
				int[]		header = new int[]{80, 80, 100, 250};


				for (int i = 0; i < 4; i++)
				{
					RegDeviceListView.Columns.Add(new System.Windows.Forms.ColumnHeader());
					RegDeviceListView.Columns[i].Text  = str[i];
					RegDeviceListView.Columns[i].Width = header[i];
				}

				// Rows are added in list order, so row i shows arDevInfoList[i]; a later column
				// sort only reorders rows on screen.
				for (int i = 0; i < arDevInfoList.Count; i++)
				{
					FdDevInfo       fdi;
					fdi = (FdDevInfo)arDevInfoList[i];
					System.Windows.Forms.ListViewItem       lvi = new ListViewItem();
					lvi = RegDeviceListView.Items.Add(fdi.RegDevName);
					lvi.SubItems.Add(fdi.SysName);
					// The third column shows the IP address when the stored value parses as one,
					// otherwise the DNS name.
					if (!FdArgParser.IsIpAddress(fdi.IpAddress))
					{
						lvi.SubItems.Add(fdi.DnsName);
					}
					else
					{
						lvi.SubItems.Add(fdi.IpAddress);
					}
					lvi.SubItems.Add(fdi.ModelName);
					// The list index, boxed as int, lets the edit and delete handlers find the
					// entry after sorting has moved the row.
					lvi.Tag = i;
				}
			}
			catch(Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}	
		}// InitializeAddDeviceList()


		/// <summary>
		/// Update control
		/// </summary>
		private void UpdateEnableControl()
		{
			try
			{
				// The import button is only ever disabled here, never re-enabled; keeping it on
				// needs both PSDA installed and MainForm.bInRoleUser true.
				if (bPsdaInstalled == false || MainForm.bInRoleUser == false)
				{
					this.PsdaImportBtn.Enabled = false;
				}

				// Edit needs exactly one selected row, delete one or more; with three rows
				// selected, edit is off and delete is on.
				ListView.SelectedListViewItemCollection	selectItem = RegDeviceListView.SelectedItems;

				//EDIT Button
				if (selectItem.Count == 1)
				{
					EditRegDevListButton.Enabled = true;
				}
				else
				{
					EditRegDevListButton.Enabled = false;
				}

				//DELETE Button
				if (1 <= selectItem.Count)
				{
					DelRegDevListButton.Enabled = true;
				}
				else
				{
					DelRegDevListButton.Enabled = false;
				}
                
                //MANUAL ADD Button
				if (arDevInfoList.Count < maxList)
				{
					// Manual add stays on below maxList: 99 entries keep it enabled, 100 disable
					// it.
					AddRegDevListButton.Enabled = true;
				}
				else
				{
					AddRegDevListButton.Enabled = false;
				}

				// OK stays enabled at exactly maxList entries and is disabled only above it, for
				// example after a search brings the list to 101.
				if (maxList < arDevInfoList.Count)
				{
					RegDeviceOKButton.Enabled = false;
				}
				else
				{
					RegDeviceOKButton.Enabled = true;
				}
			}
			catch(Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}	
		}// UpdateEnableControl()


		#endregion

		#region ////////// Event ///////////

		/// <summary>
		/// ADD button click.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void AddRegDevListButtonClick(object sender, System.EventArgs e)
		{
			try
			{
				// Resets the value exposed through pFdDevInfo before the add dialog opens.
				fdDevInfo = new FdDevInfo();

				bool	intRet = false;
				// Passing null instead of an existing FdDevInfo is what separates this add path
				// from the edit path, which passes the selected entry.
				RegDeviceSettingForm2       regdevSf = new RegDeviceSettingForm2(null, fdInfo, arDevInfoList, true );
				intRet = (regdevSf.ShowDialog() == DialogResult.OK);

				if (intRet)
				{
					Trace.WriteLineIf(trcSwitch.TraceInfo, string.Format("[RegDeviceForm.AddRegListButtonClick] Add to list. (RegDevName : {0}, IpAddress : {1}, DnsName : {2})", 
						regdevSf.fdDevInfo.RegDevName, regdevSf.fdDevInfo.IpAddress, regdevSf.fdDevInfo.DnsName));

					// The value returned by CopyTo is stored, not the dialog's own fdDevInfo, and
					// the rebuild gives the new row its index Tag.
					arDevInfoList.Add(regdevSf.fdDevInfo.CopyTo()); 
				
					InitializeAddDeviceList();
				}
				regdevSf.Dispose();

				UpdateEnableControl();				
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceForm.AddRegDevListButtonClick] Exception");
			}		
		}


		/// <summary>
		/// Edit button click
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void EditRegDevListButtonClick(object sender, System.EventArgs e)
		{
			try
			{
				bool	intRet = false;
				ListView.SelectedListViewItemCollection	selectItem =  RegDeviceListView.SelectedItems;
                    
				if (selectItem.Count == 1)
				{
					// The Tag set in InitializeAddDeviceList gives the list index even after
					// sorting has moved the row.
					int index = (int)selectItem[0].Tag;
					Trace.WriteLineIf(trcSwitch.TraceInfo, string.Format("[RegDeviceForm.EditRegDevListButtonClick] Add to list. (RegDevName : {0}, IpAddress : {1}, DnsName : {2})", 
						((FdDevInfo)arDevInfoList[index]).RegDevName, ((FdDevInfo)arDevInfoList[index]).IpAddress, ((FdDevInfo)arDevInfoList[index]).DnsName));

					RegDeviceSettingForm2       regdevSf = new RegDeviceSettingForm2((FdDevInfo)arDevInfoList[index], fdInfo, arDevInfoList, true );
					// Retitles the shared setting dialog for editing.
					regdevSf.Text = FdResource.GetString("TeldaDor_String_RegDevcieSetting2Title2");
					intRet = (regdevSf.ShowDialog() == DialogResult.OK);
		
					if (intRet)
					{
						// On OK the entry at the same index is replaced, so every other row's
						// index stays valid.
						arDevInfoList[index]  = regdevSf.fdDevInfo.CopyTo();
					
						InitializeAddDeviceList();
					}
					regdevSf.Dispose();
				}
				UpdateEnableControl();				
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceForm.EditRegDevListButtonClick] Exception");
			}		
		}


		/// <summary>
		/// Add button click with Device search.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void AddRegDevListFromSearchButtonClick(object sender, System.EventArgs e)
		{
			try
			{
				//Add the control of message for OpenAPISDK.
				if(MessageBox.Show(FdResource.GetString("TeldaDor_String_SearchMsg"),
					FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Warning) == DialogResult.Yes)
				{
					// A running OpenAPI SDK thread blocks a second run; in every case, including a
					// No answer, the search dialog below still opens.
					if(OpenAPISDKIFForm.IsThreadAlive())
					{
						MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg18"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Warning);
					}
					else
					{
						OpenAPISDKIFForm    opsif = new OpenAPISDKIFForm(fdInfo, (uint)eAcqType.atFontSetting1);
						opsif.ShowDialog();
						opsif.Dispose();
					}
				}

				//Device search screen
				bool	intRet = false;
				// The search dialog receives the current list; on OK its fdAddLst holds the
				// entries to merge.
				SearchDeviceForm    disf = new SearchDeviceForm(fdInfo, arDevInfoList);
				intRet = (disf.ShowDialog() == DialogResult.OK);

				if (intRet)
				{
					foreach(FdDevInfo         addInfo in disf.fdAddLst)
					{
						// SetList returns the list to keep, so the field is reassigned for each
						// entry instead of being added to directly.
						arDevInfoList = addInfo.SetList(arDevInfoList);
					}
					InitializeAddDeviceList();
				}
				disf.Dispose();

				UpdateEnableControl();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceForm.AddRegDevListFromSearchButtonClick] Exception");
			}			
		}

		/// <summary>
		/// Form load envet.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceForm_Load(object sender, System.EventArgs e)
		{
			FdComFunc.InitFormStyle(this);

			// The list must be built before UpdateEnableControl reads the selection and the entry
			// count.
			InitializeAddDeviceList();

			UpdateEnableControl();
		}

		/// <summary>
		/// Device list view index changed event.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceListView_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				UpdateEnableControl();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[AddFontForm.AddFontFormListViewSelectIndexChanged] Exception");
			}		
		}


		/// <summary>
		/// Delete button click.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void DelRegDevListButton_Click(object sender, System.EventArgs e)
		{
			ListView.SelectedListViewItemCollection	selectItem =  RegDeviceListView.SelectedItems;
              
			// First pass only checks: any selected entry with the laManualAdd bit aborts the whole
			// delete before anything changes, and a Tag beyond the list is traced and skipped.
			for (int i = 0; i < selectItem.Count; i++)
			{
				int	index = (int)selectItem[i].Tag;

				if (index < arDevInfoList.Count)
				{
				FdDevInfo   fdi = (FdDevInfo)arDevInfoList[index];
					if ((fdi.Attribute & (uint)FdDevInfo.eAttribute.laManualAdd) != 0)
					{
						MessageBox.Show(FdResource.GetString("TeldaDor_String_DeleteDevMsg2"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Error);
						return;
					}
				}
				else
				{
					Trace.WriteLineIf(trcSwitch.TraceWarning, "[RegDeviceForm.DelRegDevListButtonClick] Index is not range. index : " + index);
				}
				
			}
                
			bool	intRet = false;
			// Second pass marks entries; confirmation is asked once, at the first entry to delete,
			// and answering No returns with nothing marked.
			for (int i = 0; i < selectItem.Count; i++)
			{
				int	index = (int)selectItem[i].Tag;
				FdDevInfo	fdi = (FdDevInfo)arDevInfoList[index];
				if ((fdi.Attribute & (uint)FdDevInfo.eAttribute.laManualAdd) == 0)
				{
					if (!intRet)
					{
						if (MessageBox.Show(FdResource.GetString("TeldaDor_String_DeleteMsg2"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.YesNo,
							MessageBoxIcon.Warning) == DialogResult.Yes)
						{
							intRet = true;
						}
						else
						{
							return;
						}
					}

					// Assigning instead of OR-ing replaces every other attribute bit with laDelete
					// alone.
					fdi.Attribute = (uint)FdDevInfo.eAttribute.laDelete;
				}
			}
                
			// Third pass removes marked entries; i advances only when nothing was removed, because
			// RemoveAt shifts the next entry into slot i. With marks at 1 and 2 in a list of 4,
			// entries 0 and 3 remain.
			for (int i = 0; i < arDevInfoList.Count;)
			{
				if ((((FdDevInfo)arDevInfoList[i]).Attribute & (uint)FdDevInfo.eAttribute.laDelete) != 0)
				{
					arDevInfoList.RemoveAt(i);
				}
				else
				{
					i++;
				}
			}
                
			// Row Tags are stale after removal, so the view must be rebuilt.
			InitializeAddDeviceList();
			UpdateEnableControl();				
		}
        

		/// <summary>
		/// ListView column click.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">e.column(clicked number) is used.</param>
		private void RegDeviceListView_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			try
			{
				// Toggles direction: from -1, clicking column 2 stores 2 (ascending), clicking 2
				// again stores -1 (descending), and a third click stores 2 again. Clicking a
				// different column always stores that column, giving ascending.
				ClickColumn = ClickColumn == e.Column ? -1 : e.Column;
				Trace.WriteLineIf(trcSwitch.TraceInfo, "[RegDeviceForm.RegDeviceListView_ColumnClick] e.Column : " + e.Column);
				// A new comparer is built for the clicked column; on every comparison it reads the
				// static ClickColumn to pick the direction.
				RegDeviceListView.ListViewItemSorter = new ListViewItemComparer(e.Column);
				RegDeviceListView.Sort();
			}
			catch(Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		/// <summary>
		/// Help button click
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceHelpButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				FdHelp.ShowHelp( this, FdHelp.ShowTopic.Page7);
			}
			catch( Exception ex )
			{
				Trace.WriteLineIf(trcSwitch.TraceError, ex.ToString());
			}
		}

		#region ListViewItem digit comparer class.
		/// <summary>
		/// ListViewItem digit comparer class.
		/// </summary>
		private class ListViewItemComparer : System.Collections.IComparer
		{
			/// <summary>
			/// Column compared; the parameterless constructor uses the first column.
			/// </summary>
			private int col;
			/// <summary>
			/// Constructor
			/// </summary>
			public ListViewItemComparer()
			{
				col = 0;
			}
			/// <summary>
			/// Compare 
			/// </summary>
			/// <param name="column"></param>
			public ListViewItemComparer(int column)
			{
				col = column;
			}
			/// <summary>
			/// Compare 
			/// </summary>
			/// <param name="x">first operand</param>
			/// <param name="y">second operand</param>
			/// <returns>result</returns>
			public int Compare(object x, object y)
			{
				try
				{
					// Rows lacking the column compare as equal to any other row.
					if (((ListViewItem)x).SubItems.Count <= col || ((ListViewItem)y).SubItems.Count <= col)
						return 0;
					// String.Compare uses the current culture; negating it when ClickColumn is -1
					// reverses the order to descending.
					if (ClickColumn == -1)
						return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
					else
						return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
				} 
				catch(Exception ex) 
				{
					Trace.WriteLineIf(RegDeviceForm.trcSwitch.TraceError, ex.ToString());
					return 0;
				}
			}
		}
		#endregion

		
		/// <summary>
		/// Acquire the mac address of NIC.
		/// </summary>
		/// <returns></returns>
		private string GetMacAddressOnlyIPEnabled()
		{
			// Keyed by adapter Index, so GetByIndex(0) returns the MAC of the lowest-indexed
			// adapter.
			SortedList NetCardList = new SortedList();
			try
			{
				ManagementObjectSearcher searcher =
					new ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE MACAddress is not null");

				ManagementObjectCollection queryCollection = searcher.Get();
				foreach (ManagementObject mo in queryCollection)
				{
					int vIndex = Convert.ToInt32(mo.GetPropertyValue("Index"));
					string vMacAddress = Convert.ToString(mo.GetPropertyValue("MacAddress"));
					Boolean vIpEnabled = Convert.ToBoolean(mo.GetPropertyValue("IPEnabled"));
					// Skips adapters without IP enabled or with an empty MAC string.
					if (vIpEnabled && vMacAddress != null && vMacAddress != "")
					{
						CNicInfo CNicInfo = new CNicInfo(vIndex, vMacAddress);
						NetCardList.Add(vIndex,vMacAddress);
					}
				}

				// With no matching adapter, or on any exception, such as a repeated Index key in
				// SortedList.Add, an empty string is returned.
				if( NetCardList.Count > 0 )
				{
					return (string)NetCardList.GetByIndex(0);
				}
				else
				{
					return ("");
				}
			}
			catch
			{
				return ("");
			}
		} 
		#endregion

		/// <summary>
		/// Import button click event
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void PsdaImportBtn_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Get MAC Address.
				string sMac = GetMacAddressOnlyIPEnabled();
            
				string[] sMacSplit;

				// An empty MAC splits into one part, so the key step and the PSDA read are
				// skipped.
				sMacSplit = sMac.Split(new char[]{':'});
				if(sMacSplit.Length == 6)
				{
					// Make the key.
					string sGetHash;
					// Key built from the six colon-separated groups A:B:C:D:E:F by swapping each
					// pair, giving BADCFE, which is then repeated once to form BADCFEBADCFE.
					sGetHash = sMacSplit[1];
					sGetHash = sGetHash + sMacSplit[0];
					sGetHash = sGetHash + sMacSplit[3];
					sGetHash = sGetHash + sMacSplit[2];
					sGetHash = sGetHash + sMacSplit[5];
					sGetHash = sGetHash + sMacSplit[4];
					sGetHash = sGetHash + sGetHash;

					// Only the hex letters are upper-cased before the key is passed to
					// DeviceListExporter.GetList.
					sGetHash = SmallCharToBigChar( sGetHash );
					// Read the device list output by PSDA.
					DeviceListExporter obj_DeviceListExporter = new DeviceListExporter();
                
					// hLst is a field, so when the MAC check fails it keeps the list from an
					// earlier click, or null on the first, and DevFromPsda still opens with that
					// value.
					hLst = obj_DeviceListExporter.GetList(sGetHash);
				}

				bool	intRet = false;
				// Mirrors the search path: on OK each entry in fdAddLst is merged through SetList
				// and the view is rebuilt.
				DevFromPsda       disf = new DevFromPsda(fdInfo, arDevInfoList, hLst);
				intRet = (disf.ShowDialog() == DialogResult.OK);

				if (intRet)
				{
					foreach(FdDevInfo         addInfo in disf.fdAddLst)
					{
						arDevInfoList = addInfo.SetList(arDevInfoList);
					}
					InitializeAddDeviceList();
				}
				disf.Dispose();

				UpdateEnableControl();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceForm.PsdaImportBtn_Click] Exception");
			}		
		}

		/// <summary>
		/// OK button click event.
		/// </summary>
		/// <param name="sender">ignore</param>
		/// <param name="e">ignore</param>
		private void RegDeviceOKButton_Click(object sender, System.EventArgs e)
		{
			// Runs before the form closes with the designer's DialogResult.OK: every entry has
			// laNew cleared and laExist set, other bits kept.
			for( int i = 0; i < arDevInfoList.Count; ++i )
			{
				((FdDevInfo)arDevInfoList[i]).Attribute &= ~(uint)FdDevInfo.eAttribute.laNew;
				((FdDevInfo)arDevInfoList[i]).Attribute |=  (uint)FdDevInfo.eAttribute.laExist;
			}
		}
	}

}
