/*
 * Shows a dialog where the user builds a list of font and macro entries for the current device,
 * then checks them and hands them to an OpenAPISDKIFForm run of kind AddFonts. The static fdInfo's
 * DevFontInfoList is the single store. The list view shows only entries flagged Adding, and each
 * row's Tag holds the entry's index in that list. Every change to the list is followed by
 * InitializeAddFontForm, which rebuilds the view, and then UpdateEnableControl, which sets the
 * buttons from the row and selection counts. Header clicks sort the rows through the nested
 * comparer, whose direction comes from the shared ClickColumn. The final add step checks every
 * Adding entry, asks for confirmation, and brackets the device run with StartDeviceAccess and
 * EndDeviceAccess.
 */
using System;
using System.IO;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using System.Text;

using KMFnt2Data;

namespace TeldaDor{
	/// <summary>
	/// AddFontForm クラスの概要の説明です。
	/// </summary>
	public class AddFontForm : PluginGui.AddDeleteConfirmBase
	{
		/// <summary>
		/// Cap on the number of rows in the view. When the row count reaches 256, the add-to-list
		/// and import buttons are disabled, and import stops appending entries at this count.
		/// </summary>
		private static readonly int maxList = 256;
		/// <summary>
		/// Holds the sort direction state for the comparer: -1 means descending, and a column index
		/// means ascending. It is static, so every open AddFontForm and every comparer instance
		/// reads the same value.
		/// </summary>
		private static int ClickColumn = -1;
		// TraceSwitch の作成
		private static System.Diagnostics.TraceSwitch trcSwitch = MainForm.TrcSwitch;

		#region 件名:器具一覧のソート処理

		/// <summary>
		/// 器具一覧を内容でソートするためのクラス
		/// </summary>
		private class ListViewItemComparer : IComparer
		{
			/// <summary>
			/// Index of the subitem compared. Column 0 is the row's main text, which is the PDL
			/// label.
			/// </summary>
			private int col;
			public ListViewItemComparer()
			{
				col = 0;
			}

			/// <summary>
			/// The column click handler builds a new comparer with the clicked column index every
			/// time it sorts.
			/// </summary>
			public ListViewItemComparer( int column )
			{
				col = column;
			}

			/// <summary>
			/// Compares the two rows' subitem text at col with String.Compare. The result is
			/// negated when ClickColumn is -1, so the sort is descending then and ascending
			/// otherwise. It returns 0, meaning equal, when either row has too few subitems or when
			/// anything throws, so such rows are not reordered against each other.
			/// </summary>
			public int Compare( object x, object y )
			{
				try {
					// Every row built by InitializeAddFontForm has five subitems, so this guard
					// only matters for rows that were built some other way.
					if((col<((ListViewItem)x).SubItems.Count) && (col<((ListViewItem)y).SubItems.Count)){
						// 昇順⇔降順ソート
						if( ClickColumn == -1 ){
							return -String.Compare( ((ListViewItem)x).SubItems[col].Text , ((ListViewItem)y).SubItems[col].Text );
						}
						else {
							return String.Compare( ((ListViewItem)x).SubItems[col].Text , ((ListViewItem)y).SubItems[col].Text );
						}
					}
					return 0;
				}
				catch{
					Trace.WriteLineIf( trcSwitch.TraceError, "[[AddFontForm.ListViewItemComparer.Compare] Exception" );
					return 0;
				}
			}
		}
		#endregion

		#region Windows フォーム デザイナで生成されたコード
		private System.Windows.Forms.GroupBox AddFontFormGroupBox;
		private System.Windows.Forms.Button AddFontFormListButton;
		private System.Windows.Forms.ListView AddFontFormListView;
		private System.Windows.Forms.Label AddFontFormCommentLabel;
		private System.Windows.Forms.Button AddFontFormCancelButton;
		private System.Windows.Forms.Button AddFontFormButton;
		private System.Windows.Forms.Button DeleteFontFormListButton;
		private System.Windows.Forms.Button EditFontFormListButton;
		/// <summary> 必要なデザイナ変数です。</summary>
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Static, so it is shared by every instance of this form and replaced by each constructor
		/// call. All handlers read and write the font list through it.
		/// </summary>
		private static FdInfo fdInfo;
		private System.Windows.Forms.Button ImportListButton;
		private System.Windows.Forms.Button ExportListButton;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.LinkLabel AddFontFormLinkLabel;
		private System.Windows.Forms.HelpProvider helpProvider1;
		#endregion

		/// <summary>
		/// Builds the designer controls first, because InitializeAddFontForm and
		/// UpdateEnableControl touch the list view and buttons. It then stores f in the static
		/// fdInfo and fills the view. Any exception is only traced, which can leave the form open
		/// with an empty list.
		/// </summary>
		public AddFontForm(FdInfo f)
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();

			try{
				fdInfo = f;
				InitializeAddFontForm();
				UpdateEnableControl();
			}
			catch{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontForm] Exception" );
			}
		}

		/// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Follows the standard dispose pattern: managed components such as toolTip1 are
			// released only on an explicit Dispose, and the base class always gets the call.
			if( disposing )
			{
				if (components != null) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows フォーム デザイナで生成されたコード
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddFontForm));
			this.AddFontFormCancelButton = new System.Windows.Forms.Button();
			this.AddFontFormButton = new System.Windows.Forms.Button();
			this.AddFontFormGroupBox = new System.Windows.Forms.GroupBox();
			this.ExportListButton = new System.Windows.Forms.Button();
			this.ImportListButton = new System.Windows.Forms.Button();
			this.DeleteFontFormListButton = new System.Windows.Forms.Button();
			this.EditFontFormListButton = new System.Windows.Forms.Button();
			this.AddFontFormListButton = new System.Windows.Forms.Button();
			this.AddFontFormListView = new System.Windows.Forms.ListView();
			this.AddFontFormCommentLabel = new System.Windows.Forms.Label();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.AddFontFormLinkLabel = new System.Windows.Forms.LinkLabel();
			this.helpProvider1 = new System.Windows.Forms.HelpProvider();
			this.AddFontFormGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// AddFontFormCancelButton
			// 
			this.AddFontFormCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.AddFontFormCancelButton, "AddFontFormCancelButton");
			this.AddFontFormCancelButton.Name = "AddFontFormCancelButton";
			this.AddFontFormCancelButton.Click += new System.EventHandler(this.AddFontFormCancelButtonClick);
			// 
			// AddFontFormButton
			// 
			resources.ApplyResources(this.AddFontFormButton, "AddFontFormButton");
			this.AddFontFormButton.Name = "AddFontFormButton";
			this.AddFontFormButton.Click += new System.EventHandler(AddFontFormButtonClick);
			// 
			// AddFontFormGroupBox
			// 
			resources.ApplyResources(this.AddFontFormGroupBox, "AddFontFormGroupBox");
			this.AddFontFormGroupBox.Controls.AddRange(new System.Windows.Forms.Control[] {
																							  this.ExportListButton,
																							  this.ImportListButton, 
																							  this.DeleteFontFormListButton,
																							  this.EditFontFormListButton,
																							  this.AddFontFormListButton,
																							  this.AddFontFormListView});
			this.AddFontFormGroupBox.Name = "AddFontFormGroupBox";
			this.AddFontFormGroupBox.TabStop = false;
			// 
			// ExportListButton
			// 
			resources.ApplyResources(this.ExportListButton, "ExportListButton");
			this.ExportListButton.Name = "ExportListButton";
			this.ExportListButton.Click += new System.EventHandler(this.ExportListButtonClick);
			// 
			// ImportListButton
			// 
			resources.ApplyResources(this.ImportListButton, "ImportListButton");
			this.ImportListButton.Name = "ImportListButton";
			this.ImportListButton.Click += new System.EventHandler(this.ImportListButtonClick);
			// 
			// DeleteFontFormListButton
			// 
			resources.ApplyResources(this.DeleteFontFormListButton, "DeleteFontFormListButton");
			this.DeleteFontFormListButton.Name = "DeleteFontFormListButton";
			this.DeleteFontFormListButton.Click += new System.EventHandler(this.DeleteFontFormListButtonClick);
			// 
			// EditFontFormListButton
			// 
			resources.ApplyResources(this.EditFontFormListButton, "EditFontFormListButton");
			this.EditFontFormListButton.Name = "EditFontFormListButton";
			this.EditFontFormListButton.Click += new System.EventHandler(this.EditFontFormListButtonClick);
			// 
			// AddFontFormListButton
			// 
			resources.ApplyResources(this.AddFontFormListButton, "AddFontFormListButton");
			this.AddFontFormListButton.Name = "AddFontFormListButton";
			this.AddFontFormListButton.Click += new System.EventHandler(this.AddFontFormListButtonClick);
			// 
			// AddFontFormListView
			// 
			resources.ApplyResources(this.AddFontFormListView, "AddFontFormListView");
			this.AddFontFormListView.FullRowSelect = true;
			this.AddFontFormListView.GridLines = true;
			this.AddFontFormListView.HideSelection = false;
			this.AddFontFormListView.MultiSelect = false;
			this.AddFontFormListView.Name = "AddFontFormListView";
			this.AddFontFormListView.UseCompatibleStateImageBehavior = false;
			this.AddFontFormListView.View = System.Windows.Forms.View.Details;
			this.AddFontFormListView.SelectedIndexChanged += new System.EventHandler(this.AddFontFormListViewSelectIndexChanged);
			this.AddFontFormListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.AddFontFormListViewColumnClick);
			// 
			// AddFontFormCommentLabel
			// 
			resources.ApplyResources(this.AddFontFormCommentLabel, "AddFontFormCommentLabel");
			this.AddFontFormCommentLabel.Name = "AddFontFormCommentLabel";
			// 
			// AddFontFormLinkLabel
			// 
			resources.ApplyResources(this.AddFontFormLinkLabel, "AddFontFormLinkLabel");
			this.AddFontFormLinkLabel.Name = "AddFontFormLinkLabel";
			this.AddFontFormLinkLabel.TabStop = true;
			this.AddFontFormLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.AddFontFormLinkLabel_LinkClicked);
			// 
			// AddFontForm
			// 
			this.AcceptButton = this.AddFontFormButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.AddFontFormCancelButton;
			this.Controls.Add(this.AddFontFormLinkLabel);
			this.Controls.Add(this.AddFontFormCancelButton);
			this.Controls.Add(this.AddFontFormButton);
			this.Controls.Add(this.AddFontFormGroupBox);
			this.Controls.Add(this.AddFontFormCommentLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.helpProvider1.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AddFontForm";
			this.helpProvider1.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.AddFontForm_Load);
			this.AddFontFormGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		#region 内部メソッド

		/// <summary>
		/// ダイアログの初期化
		/// </summary>
		private void InitializeAddFontForm()
		{
			try
			{
				// ListView.Clear removes the columns as well as the items, which is why the five
				// headers are added again on every rebuild.
				AddFontFormListView.Clear();
				string[] headerTextArray = {	FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01"),
											   FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02"),
											   FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03"),
											   FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04"),
											   FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05")
										   };
				// Pixel widths for the five columns in header order: PDL, file type, file name, ID
				// and storage location. The header array and this array must keep the same length
				// as the loop count of 5.
				int[]	  headerWidth = {60, 60, 120, 60, 60};
				// コラムをフォームのビューに追加
				// PDL・ファイル種別・ファイル名・ID・保存場所
				for(int i=0;i<5;i++)
				{
					AddFontFormListView.Columns.Add( new System.Windows.Forms.ColumnHeader() );
					AddFontFormListView.Columns[i].Text  = headerTextArray[i];
					AddFontFormListView.Columns[i].Width = headerWidth[i];
				}
				// Walks the whole DevFontInfoList instead of a filtered copy, so that i stays the
				// entry's real index in the shared list for use as the Tag.
				for(int i=0;i< fdInfo.DevFontInfoList.Count;i++)
				{
					FdDevFontInfo devFontInfo = (FdDevFontInfo)fdInfo.DevFontInfoList[i];
					// Entries with any other ExecFlags value stay in the list but get no row. This
					// means the row count can be lower than DevFontInfoList.Count.
					if( devFontInfo.ExecFlags == FdExecFlags.Adding )
					{
						// リスト内の表示
						ListViewItem listViewItem = new System.Windows.Forms.ListViewItem();
						listViewItem = AddFontFormListView.Items.Add( FdResource.GetPDLTypeToString(devFontInfo.PdlType) );
						listViewItem.SubItems.Add( FdResource.GetFileTypeToString(devFontInfo.FileType) );
						listViewItem.SubItems.Add(Path.GetFileName(devFontInfo.Name));
						// PS entries get a placeholder in the ID column because the other code
						// paths use the ID only for PCL5.
						if( devFontInfo.PdlType == FdPdlType.PS ){
							listViewItem.SubItems.Add( FdResource.GetListViewSpaceChar() );
						}
						else{
							// The ID column shows the absolute value of Id, so an entry with Id
							// -12 is listed as 12.
							int id = (devFontInfo.Id<0)?-devFontInfo.Id:devFontInfo.Id;
							listViewItem.SubItems.Add(id.ToString());
						}
						listViewItem.SubItems.Add( FdResource.GetSourceToString(devFontInfo.Source) );
						// Delete and edit map a row back to its entry through this index. It stays
						// valid only until the list changes, which is why every handler that
						// changes the list rebuilds the view afterward.
						listViewItem.Tag = i;
						// Replaces any empty subitem text with "-". This covers, for example, a
						// Name whose file name part is empty.
						for(int j=0; j<listViewItem.SubItems.Count; j++){
							if( listViewItem.SubItems[j].Text == ""){
								listViewItem.SubItems[j].Text = "-";
							}
						}
					}
				}
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.InitializeAddFontForm] Exception" );
			}
		}

		/// <summary>
		/// 制御関連のコンポーネントの有効/無効
		/// </summary>
		private void UpdateEnableControl()
		{
			try
			{
				// Edit and delete are enabled only when exactly one row is selected. MultiSelect
				// is false, so the count is 0 or 1.
				ListView.SelectedListViewItemCollection showlist = AddFontFormListView.SelectedItems;
				if( showlist.Count == 1 )
				{
					EditFontFormListButton.Enabled   = true;
					DeleteFontFormListButton.Enabled = true;
				}
				else
				{
					EditFontFormListButton.Enabled   = false;
					DeleteFontFormListButton.Enabled = false;
				}

				ListView.ListViewItemCollection totallist = AddFontFormListView.Items;
				// The final add button needs at least one row. An empty view disables it, so
				// AddFontFormButtonClick is not reachable with nothing to add through the button.
				if( totallist.Count == 0 )
				{
					AddFontFormButton.Enabled = false;
				}
				else
				{
					AddFontFormButton.Enabled = true;
				}

				// At 256 or more rows, new entries cannot be created or imported. Example: 255
				// rows keep both buttons enabled, and adding one more disables them.
				if( totallist.Count >= maxList )
				{
					AddFontFormListButton.Enabled = false;
					ImportListButton.Enabled = false;
				}
				else
				{
					AddFontFormListButton.Enabled = true;
					ImportListButton.Enabled = true;
				}
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.UpdateEnableControl] Exception" );
			}
		}
		#endregion

		#region イベント ハンドラ

		/// <summary>
		/// 「一覧へ追加」ボタンのイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void AddFontFormListButtonClick(object sender, EventArgs e)
		{
			try
			{
				bool ret = false;
				// A null first argument opens the settings dialog for a new entry. After OK, the
				// result is read from the dialog's fdDevFontInfo.
				FontSettingForm fontSettingForm = new FontSettingForm(null, fdInfo.GetCurConDevInfo(), fdInfo);
				ret = fontSettingForm.ShowDialog()==DialogResult.OK;
				if(ret)
				{
					Trace.WriteLineIf(  trcSwitch.TraceInfo,
										String.Format(  "[AddFontForm.AddFontFormListButtonClick] Add to list.(PDL : {0}, Type : {1}, File : {2}, ID : {3}, Dest : {4}",
														fontSettingForm.fdDevFontInfo.PdlType,
														fontSettingForm.fdDevFontInfo.FileType,
														fontSettingForm.fdDevFontInfo.Name,
														fontSettingForm.fdDevFontInfo.Id,
														fontSettingForm.fdDevFontInfo.Source	)	);
					// 情報リストの更新
					fdInfo.DevFontInfoList.Add( fontSettingForm.fdDevFontInfo );
					// Rebuilds the view so that the new row appears with a Tag equal to its index
					// at the end of DevFontInfoList.
					InitializeAddFontForm();
					UpdateEnableControl();

					// Repeats the cap check right after adding. UpdateEnableControl has already
					// applied the same 256 limit to this button.
					if( AddFontFormListView.Items.Count >= maxList )
					{
						Trace.WriteLineIf( trcSwitch.TraceInfo, "[AddFontForm.AddFontFormListButtonClick] Max. registed font..." );
						AddFontFormListButton.Enabled = false;
					}
				}

				// The dialog is disposed whether it returned OK or not, but only if no exception
				// was thrown before this point.
				fontSettingForm.Dispose();
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontFormListButtonClick] Exception" );
			}
		}

		/// <summary>
		/// 「一覧から編集」ボタンのイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void EditFontFormListButtonClick(object sender, EventArgs e)
		{
			try
			{
				bool ret = false;
				int index;
				ListView.SelectedListViewItemCollection selectlist = AddFontFormListView.SelectedItems;
				if( selectlist.Count == 1 )
				{
					// The Tag gives the entry's index in DevFontInfoList, not the row's position
					// in the view. The row position can differ after sorting or because of rows
					// that are not shown.
					index = (int)selectlist[0].Tag;
					Trace.WriteLineIf(  trcSwitch.TraceInfo,
										String.Format(  "[AddFontForm.EditFontFormListButtonClick] Eidt to list. Original (PDL : {0}, Type : {1}, File : {2}, ID : {3}, Dest : {4}",
														((FdDevFontInfo)fdInfo.DevFontInfoList[index]).PdlType,
														((FdDevFontInfo)fdInfo.DevFontInfoList[index]).FileType,
														((FdDevFontInfo)fdInfo.DevFontInfoList[index]).Name,
														((FdDevFontInfo)fdInfo.DevFontInfoList[index]).Id,
														((FdDevFontInfo)fdInfo.DevFontInfoList[index]).Source	)	);
					// Passes the existing entry object to the settings dialog. No entry is
					// inserted or replaced here, so the rebuilt view reflects only the changes
					// made to the objects already in DevFontInfoList.
					FontSettingForm fontSettingForm = new FontSettingForm( (FdDevFontInfo)fdInfo.DevFontInfoList[index], fdInfo.GetCurConDevInfo(), fdInfo );
					ret = fontSettingForm.ShowDialog()==DialogResult.OK;
					if(ret)
					{
						Trace.WriteLineIf(  trcSwitch.TraceInfo,
											String.Format(  "[AddFontForm.EditFontFormListButtonClick] Eidt to list.(PDL : {0}, Type : {1}, File : {2}, ID : {3}, Dest : {4}",
															fontSettingForm.fdDevFontInfo.PdlType,
															fontSettingForm.fdDevFontInfo.FileType,
															fontSettingForm.fdDevFontInfo.Name,
															fontSettingForm.fdDevFontInfo.Id,
															fontSettingForm.fdDevFontInfo.Source	)	);
						// 情報リストの更新
						InitializeAddFontForm();
						UpdateEnableControl();
					}

					fontSettingForm.Dispose();
				}
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.EditFontFormListButtonClick] Exception" );
			}
		}

		/// <summary>
		/// 「一覧から削除」ボタンのイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void DeleteFontFormListButtonClick(object sender, EventArgs e)
		{
			try
			{
				int index;
				ListView.SelectedListViewItemCollection selectlist = AddFontFormListView.SelectedItems;
				if( selectlist.Count == 1 )
				{
					index = (int)selectlist[0].Tag;
					// Guards against a Tag that no longer fits the list. A stale index is only
					// logged as a warning, and the view is still rebuilt.
					if( index < fdInfo.DevFontInfoList.Count )
					{
						fdInfo.DevFontInfoList.RemoveAt( index );
					}
					else
					{
						Trace.WriteLineIf(trcSwitch.TraceWarning, "[AddFontForm.DeleteFontFormListButtonClick] Index is not range. index : " + index );
					}
					// RemoveAt shifts every later entry down by one. The rebuild reassigns all
					// Tags so that the remaining rows point to the right entries again.
					InitializeAddFontForm();
					UpdateEnableControl();

					if( AddFontFormListView.Items.Count < maxList )
					{
						Trace.WriteLineIf( trcSwitch.TraceInfo, "[AddFontForm.DeleteFontFormListButtonClick] Not Max. registed font..." );
						AddFontFormListButton.Enabled = true;
					}
				}
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.DeleteFontFormListButtonClick] Exception" );
			}
		}

		/// <summary>
		/// ダウンロードエラーの器具情報作成
		/// </summary>
		/// <param name="f"></param>
		/// <returns></returns>
		private string GetAddErrorFontInfo( FdDevFontInfo f )
		{
			// Builds the block that is appended to error messages: two leading newlines, then one
			// "header : value" line each for PDL, type, file name, ID and storage location.
			// Unknown or empty values are written as "-".
			string ret = "\n\n";

			ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01") + " : ";
			if ( f.PdlType == FdPdlType.PCL5 ){
				ret += FdResource.GetString("TeldaDor_String_MNPCL");
			}
			else if ( f.PdlType == FdPdlType.PS ){
				ret += FdResource.GetString("TeldaDor_String_MNPostScript");
			}
			else{
				ret += "-";
			}
			ret += "\n";

			ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02") + " : ";
			if ( f.FileType == FdFileType.Font ){
				ret += FdResource.GetString("TeldaDor_String_MNFont");
			}
			else if ( f.FileType == FdFileType.Macro ){
				ret += FdResource.GetString("TeldaDor_String_MNForm");
			}
			else{
				ret += "-";
			}
			ret += "\n";

			ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03") + " : ";
			if ( f.Name == null || f.Name == "" ){
				ret += "-";
			}
			else{
				ret += f.Name;
			}
			ret += "\n";

			// The ID line shows a number only for PCL5 entries, as an absolute value. Example: a
			// PCL5 entry with Id -7 shows 7, while any other PDL shows "-", even though the list
			// view shows IDs for every non-PS entry.
			ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04") + " : ";
			if ( f.PdlType == FdPdlType.PCL5 ){
				ret += Convert.ToString(Math.Abs(f.Id));
			}
			else{
				ret += "-";
			}
			ret += "\n";

			ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05") + " : ";
			if ( f.Source == FdSource.Hdd ){
				ret += FdResource.GetString("TeldaDor_String_MNHDD");
			}
			else if ( f.Source == FdSource.Ram ){
				ret += FdResource.GetString("TeldaDor_String_MNRAM");
			}
			else{
				ret += "-";
			}
			ret += "\n";

			return( ret );
		}

		/// <summary>
		/// 「追加」ボタンのイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void AddFontFormButtonClick(object sender, EventArgs e)
		{
			// Checks every Adding entry in list order and stops at the first entry that fails,
			// after showing a message. The form stays open so that the user can fix the list.
			try
			{
				// ファイルのフォーマットチェック
				foreach( FdDevFontInfo f in fdInfo.DevFontInfoList )
				{
					if( f.ExecFlags == FdExecFlags.Adding )
					{
						// Checks first that the file still exists at Name, because Name is a full
						// path and the file may have moved since it was added to the list.
						if( !File.Exists( f.Name ) )
						{
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg2") + GetAddErrorFontInfo(f),
											FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
											 MessageBoxButtons.OK,
											 MessageBoxIcon.Exclamation);
							return;
						}
						Fnt2Data fnt2Data = new Fnt2Data();
						// The expected format is derived from the entry's PDL and file type.
						// IsFileFormat then checks the file's content against that format.
						eFileFormat format = FdComFunc.GetFileFormat(f.PdlType, f.FileType);
						if( !fnt2Data.IsFileFormat(f.Name, format ))
						{
							switch( format )
							{
								case eFileFormat.PCLFont:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg5") + GetAddErrorFontInfo(f),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK,
										MessageBoxIcon.Exclamation);
									break;
								case eFileFormat.PCLMacro:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg6") + GetAddErrorFontInfo(f),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK,
										MessageBoxIcon.Exclamation);
									break;
								case eFileFormat.UFST5PCLFont:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg7") + GetAddErrorFontInfo(f),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK,
										MessageBoxIcon.Exclamation);
									break;
								case eFileFormat.PSUFST4Font:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg8") + GetAddErrorFontInfo(f),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK,
										MessageBoxIcon.Exclamation);
									break;
								// Covers formats with no specific warning. The message is prefixed
								// with the PDL header when PdlType is NPDL, or with the type
								// header when FileType is NFile, and with nothing otherwise.
								default:
									string fileType="";
									if( f.PdlType==FdPdlType.NPDL ){
										fileType = FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01");
									}
									else if( f.FileType==FdFileType.NFile ){
										fileType = FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02");
									}
									MessageBox.Show(fileType + FdResource.GetString("TeldaDor_String_FSErrorMsg5") + GetAddErrorFontInfo(f),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK,
										MessageBoxIcon.Error);
									Trace.WriteLineIf( trcSwitch.TraceError, "[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat : " + format );
									break;
							}
							return;
						}

						if( f.PdlType == FdPdlType.PCL5 )
						{
							// PCL5 IDs are checked as absolute values in the range 0 to 32767.
							// Example: Id -40000 gives 40000, which is over 32767, so an error is
							// shown and the add stops.
							int itemp = Math.Abs(f.Id);
							if( itemp < 0 || 32767 < itemp )
							{
								MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100") + GetAddErrorFontInfo(f),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.OK,
									MessageBoxIcon.Error);
								return;
							}
							// A match from ExistFontID lets the user go on with OK or stop with
							// Cancel, while a match from ExistLstFontID below is a hard stop.
							if( fdInfo.ExistFontID( itemp, f.FileType ) )
							{
								DialogResult answer = MessageBox.Show(  FdResource.GetString("TeldaDor_String_FSWarningMsg1") + GetAddErrorFontInfo(f),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.OKCancel,
									MessageBoxIcon.Exclamation);
								if( answer == DialogResult.Cancel )
								{
									return;
								}
							}

							if( fdInfo.ExistLstFontID( itemp, f.FileType, false ) )
							{
								MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg2") +  GetAddErrorFontInfo(f),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.OK,
									MessageBoxIcon.Error);
								return;
							}
						}

						// Every Adding entry needs a storage location. FdSource.None stops the add
						// here.
						if( f.Source == FdSource.None )
						{
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg3") + GetAddErrorFontInfo(f),
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
								MessageBoxButtons.OK,
								MessageBoxIcon.Error);
							return;
						}

					}
				}

				bool ret = false;
				// Shows the whole DevFontInfoList for confirmation. Only an OK answer goes on to
				// device access, and the confirmation form is disposed either way.
				ConfirmAddFontForm confirmFontForm = new ConfirmAddFontForm(fdInfo.DevFontInfoList);
				ret = confirmFontForm.ShowDialog()==DialogResult.OK;
				if(ret)
				{
					DialogResult dialogResult = DialogResult.None;
					Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontFormButtonClick] Add fonts/forms to device..." );

					// Only one run at a time is allowed. While another thread is alive, this
					// attempt is treated as a cancel, so the same end-of-access path below runs
					// with OtherError.
					if( OpenAPISDKIFForm.IsThreadAlive() )
					{
						Trace.WriteLineIf(trcSwitch.TraceError, "[AddFontForm.AddFontFormButtonClick] Running the other thread.");
						MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg19") + "\n\n" +
						FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : " + fdInfo.GetCurConDevInfo().RegDevName,
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK,
						MessageBoxIcon.Exclamation);
						dialogResult = DialogResult.Cancel;
					}
					else
					{
						// StartDeviceAccess must come before the run dialog. Each of the two
						// outcomes below makes the matching EndDeviceAccess call.
						StartDeviceAccess();
						// スレッドの開始
						OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm(fdInfo,FdSDKIF.eOpenAPISDKIFKind.AddFonts);
						dialogResult = openAPISDKIFForm.ShowDialog();
						openAPISDKIFForm.Dispose();
					}

					if ( dialogResult == DialogResult.Cancel)
					{
						MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg19") + "\n\n" +
						FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : " + fdInfo.GetCurConDevInfo().RegDevName,
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK,
						MessageBoxIcon.Exclamation);
						// デバイスアクセスの終了
						EndDeviceAccess( FdEndType.OtherError );

						Trace.WriteLineIf( trcSwitch.TraceWarning, "[AddFontForm.AddFontFormButtonClick] Cancel to add font/form." );
					}
					else
					{
						Trace.WriteLineIf( trcSwitch.TraceInfo, "[AddFontForm.AddFontFormButtonClick] Success to add font/form." );
						// On success, the downloading entries are cleared before access ends, and
						// setting DialogResult to OK closes this form when it is shown modally.
						fdInfo.ClearDwonloadingFont();
						// デバイスアクセスの終了
						EndDeviceAccess( FdEndType.Success );
						DialogResult = DialogResult.OK;
					}
				}

				confirmFontForm.Dispose();
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontFormButtonClick] Exception" );
			}
		}

		/// <summary>
		/// 「キャンセル」ボタンのイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void AddFontFormCancelButtonClick(object sender, EventArgs e)
		{
			try
			{
				// The designer sets DialogResult.Cancel on this button, so the form closes after
				// this handler. The pending downloading entries are cleared on that way out,
				// including when Escape triggers the button as the form's CancelButton.
				fdInfo.ClearDwonloadingFont();
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontFormCancelButtonClick] Exception" );
			}
		}

		/// <summary>
		/// 選択項目（リスト項目）が変更されたときのイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void AddFontFormListViewSelectIndexChanged(object sender, System.EventArgs e)
		{
			try
			{
				// Selection changes only affect whether edit and delete are enabled, so a refresh
				// of the enabled states is enough.
				UpdateEnableControl();
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontFormListViewSelectIndexChanged] Exception" );
			}
		}

		/// <summary>
		/// コラムがクリックされた際に列でソートさせるための処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void AddFontFormListViewColumnClick(object sender, ColumnClickEventArgs e)
		{
			try
			{
				// Toggles the sort direction for repeated clicks on the same column. Example: the
				// first click on column 2 sets 2 (ascending), the second sets -1 (descending), and
				// the third sets 2 again. A click on a different column always starts with
				// ascending.
				ClickColumn = (ClickColumn==e.Column)?-1:e.Column;
				Trace.WriteLineIf(trcSwitch.TraceInfo, "[AddFontForm.AddFontFormListViewColumnClick] e.Column : "+e.Column );
				// Assigning ListViewItemSorter already sorts the rows. The explicit Sort call
				// makes the ordering clear, and rows keep their Tags, so sorting never breaks the
				// index mapping.
				AddFontFormListView.ListViewItemSorter = new ListViewItemComparer( e.Column );
				AddFontFormListView.Sort();
			}
			catch
			{
				Trace.WriteLineIf( trcSwitch.TraceError, "[AddFontForm.AddFontFormListViewColumnClick] Exception" );
			}
		}

		/// <summary>
		/// 「リストから読み込む」ボタンが押された際のイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ImportListButtonClick(object sender, System.EventArgs e)
		{
			try
			{
				OpenFileDialog dlg = new OpenFileDialog();
				dlg.Title= FdResource.GetString("TeldaDor_String_FFListImportTitle200");
				dlg.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");
				if ( dlg.ShowDialog() == DialogResult.OK )
				{
					ArrayList newDevFontInfoList = new ArrayList();
					FdFontFormDataIO fdg = new FdFontFormDataIO();
					// The parsed entries go into a new list first, so a failed import leaves
					// DevFontInfoList unchanged.
					if ( fdg.Import( dlg.FileName,false, ref newDevFontInfoList ) != (int)FdResult.Success )
					{
						Trace.WriteLineIf( trcSwitch.TraceInfo, "[AddFontForm.ImportListButtonClick] Import" );
						MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportErrorMsg1"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Error);
						return;
					}
					else
					{
						// Warns when the current rows plus the imported entries would reach 256,
						// then imports as many as fit. Example: with 250 rows and 10 new entries,
						// the loop appends 6 and stops because 250 + 6 reaches maxList.
						if(AddFontFormListView.Items.Count+newDevFontInfoList.Count >= maxList)
						{
							// "新しく読み込むファイルの件数が256件超え"
							MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportMaxItemMsg"),
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
								MessageBoxButtons.OK,
								MessageBoxIcon.Exclamation);
						}
						int count=0;
						foreach( FdDevFontInfo f in newDevFontInfoList )
						{
							// Items.Count does not change inside this loop, because the view is
							// rebuilt only afterward. count alone tracks how much room is left.
							if(AddFontFormListView.Items.Count+count>= maxList )
								break;
							fdInfo.DevFontInfoList.Add( f );
							count++;
						}
						// "読み込みが完了しました"
						MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportErrorMsg2"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK,
							MessageBoxIcon.None);
						// Imported entries get a row only if their ExecFlags is Adding, because
						// the rebuild filters on that flag.
						InitializeAddFontForm();
					}
				}
				UpdateEnableControl();
				dlg.Dispose();
			}
			catch( Exception ex )
			{
				Trace.WriteLineIf( trcSwitch.TraceError, ex.ToString() );
			}
		}

		/// <summary>
		/// 「リストへ出力する」ボタンが押された際のイベント処理
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ExportListButtonClick(object sender, System.EventArgs e)
		{
			try
			{
				SaveFileDialog dlg = new SaveFileDialog();
				dlg.Title=FdResource.GetString("TeldaDor_String_FFListExmportTitle200");
				dlg.Filter=FdResource.GetString("TeldaDor_String_FFListFilter200");
				// The built-in overwrite prompt is turned off and replaced by the Yes/No prompt
				// below, which uses the export title. Answering No returns without writing
				// anything.
				dlg.OverwritePrompt=false;
				if ( dlg.ShowDialog() == DialogResult.OK )
				{
					if ( File.Exists(dlg.FileName) ){
						if( MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"),
							FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
							MessageBoxButtons.YesNo,
							MessageBoxIcon.Exclamation)== System.Windows.Forms.DialogResult.No ){
							return;
						}
					}
					FdFontFormDataIO fdg = new FdFontFormDataIO();
					// Exports the whole DevFontInfoList, including entries that are not shown
					// because they are not flagged Adding.
					if ( fdg.Export( dlg.FileName, fdInfo.DevFontInfoList ) != (int)FdResult.Success )
					{
						MessageBox.Show(FdResource.GetString("TeldaDor_String_ExportErrorMsg1"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK,
							MessageBoxIcon.Error);
						Trace.WriteLineIf( trcSwitch.TraceInfo, "[AddFontForm.ExportListButtonClick] Export" );
						return;
					}
					else
					{
						MessageBox.Show(FdResource.GetString("TeldaDor_String_ExportErrorMsg2"),
							FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
							MessageBoxButtons.OK,
							MessageBoxIcon.None);
					}
				}
				UpdateEnableControl();
				dlg.Dispose();
			}
			catch( Exception ex )
			{
				Trace.WriteLineIf( trcSwitch.TraceError, ex.ToString() );
			}
		}

		#endregion

		private void AddFontForm_Load(object sender, System.EventArgs e)
		{
			// Runs on Load, after InitializeComponent has applied the designer resources. The text
			// and tooltips set by myFormResourceSetting therefore override them.
			helpProvider1.HelpNamespace = FdHelp.GetHelpUrl();
			FdComFunc.InitFormStyle(this);

			myFormResourceSetting();
		}

		private void AddFontFormLinkLabel_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// The link opens a fixed help topic for this dialog.
			FdHelp.ShowHelp( this, FdHelp.ShowTopic.Page8 );
		}
		/// <summary>
		/// Sets the tooltip timing in milliseconds: a tooltip stays up for 5 s, appears after 1 s,
		/// and reappears after 0.5 s. The form title and the control resources are then looked up
		/// with the form's full type name as the key.
		/// </summary>
		private void myFormResourceSetting()
		{
			//５秒間表示
			toolTip1.AutoPopDelay = 5000;
			//1秒後に表示
			toolTip1.InitialDelay = 1000;
			//表示待ち時間
			toolTip1.ReshowDelay = 500;
			// ToolTipを表示するかどうか
			toolTip1.ShowAlways = true;

			// Fill the resources into the Control.
			//フォームテキスト設定
			this.Text = FdResource.GetString(this.GetType().ToString());
			//コントロール設定
			FdResource.ResourceSetting(this.Controls,toolTip1, this.GetType().ToString() );

		}
	}
}
