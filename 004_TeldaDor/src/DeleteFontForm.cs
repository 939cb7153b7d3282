/*
 * Shows a dialog that lists the fonts held in an FdInfo which may be deleted, lets the user check
 * some, and then runs the deletion. Each list row's Tag holds its index into
 * fdInfo.DevFontInfoList, so the delete handler maps checked rows back to font entries. That
 * handler marks them Deleting, asks for confirmation through ConfirmDeleteFontForm, brackets an
 * OpenAPISDKIFForm run with StartDeviceAccess and EndDeviceAccess, and clears the marks on every
 * path. The static fdInfo and ClickColumn are shared by all instances, and the constructor
 * replaces fdInfo each time.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using TeldaDor.PluginGui;

namespace TeldaDor
{
	/// <summary>
	/// DeleteFontForm の概要の説明です。
	/// </summary>
	public class DeleteFontForm : TeldaDor.PluginGui.AddDeleteConfirmBase
	{
		#region Private Member

		private System.Windows.Forms.GroupBox DeleteFontGroupBox;
		private System.Windows.Forms.Button DeleteFontListAllClearButton;
		private System.Windows.Forms.Button DeleteFontListAllSelectButton;
		private System.Windows.Forms.ListView DeleteFontListView;
		private System.Windows.Forms.Button DeleteFontCancelButton;
		private System.Windows.Forms.Button DeleteFontButton;
		private System.Windows.Forms.Label DeleteFontCommentLabel;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Static, so every DeleteFontForm shares one FdInfo; the latest constructor call decides
		/// which one the handlers use.
		/// </summary>
		private static FdInfo fdInfo;
		private LinkLabel DeleteFontlinkLabel;

		/// <summary>
		/// Holds the last clicked column, or -1 after a repeat click on the same column; because it
		/// is static, sort direction carries over to the next form instance.
		/// </summary>
		private static int ClickColumn = -1;
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;
		private HelpProvider helpProvider1;
		private ToolTip toolTip1;
		/// <summary>
		/// ListView用のソートクラス
		/// </summary>
		private class ListViewItemComparer : IComparer
		{
			/// <summary>
			/// Subitem index to compare; column 0 is the item's own text.
			/// </summary>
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
				try
				{
					// If either row lacks the column, the rows compare equal.
					if ((col  < ((ListViewItem) x).SubItems.Count) &&
						(col < ((ListViewItem) y).SubItems.Count))
					{
						// -1 means the same column was clicked twice in a row, so the comparison
						// is negated to sort in descending order.
						if (ClickColumn == -1)
						{
							return -String.Compare(((ListViewItem) x).SubItems[col].Text, ((ListViewItem) y).SubItems[col].Text);
						}
						else
						{
							return String.Compare(((ListViewItem) x).SubItems[col].Text, ((ListViewItem) y).SubItems[col].Text);
						}
					}
					return 0;
				}
				catch
				{
					// Any failure, such as a non-ListViewItem argument, is logged and treated as
					// equal so that Sort continues.
					Trace.WriteLineIf(trcSwitch.TraceError, "[[DeleteFontForm.ListViewItemComparer.Compare] Exception");
					return 0;
				}
			}
		}
		#endregion

		/// <summary>
		/// 削除フォント確認フォォームのコンストラクタ
		/// </summary>
		/// <param name="f">f:FdInfo(フォント管理情報)</param>
		public DeleteFontForm(FdInfo f) :base ()
		{
			// Runs outside the try so the controls exist before they are filled; a failure inside
			// the try leaves the form open with a partial list.
			InitializeComponent();

			try
			{
				// Must be set before InitializeDeleteFontForm, which reads the font list from it.
				fdInfo = f;
				InitializeDeleteFontForm();
				// No rows start checked, so the Delete button starts disabled.
				UpdateEnableControl();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontForm] Exception");
			}
		}

		#region Dispose
		/// <summary>
		/// 使用されているすべてのリソースをクリーンアップします。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#endregion

		#region DeleteFont Form support
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DeleteFontForm));
			this.DeleteFontGroupBox = new System.Windows.Forms.GroupBox();
			this.DeleteFontListAllClearButton = new System.Windows.Forms.Button();
			this.DeleteFontListAllSelectButton = new System.Windows.Forms.Button();
			this.DeleteFontListView = new System.Windows.Forms.ListView();
			this.DeleteFontCancelButton = new System.Windows.Forms.Button();
			this.DeleteFontButton = new System.Windows.Forms.Button();
			this.DeleteFontCommentLabel = new System.Windows.Forms.Label();
			this.DeleteFontlinkLabel = new System.Windows.Forms.LinkLabel();
			this.helpProvider1 = new HelpProvider();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.DeleteFontGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// DeleteFontGroupBox
			// 
			resources.ApplyResources(this.DeleteFontGroupBox, "DeleteFontGroupBox");
			this.DeleteFontGroupBox.Controls.Add(this.DeleteFontListAllClearButton);
			this.DeleteFontGroupBox.Controls.Add(this.DeleteFontListAllSelectButton);
			this.DeleteFontGroupBox.Controls.Add(this.DeleteFontListView);
			this.DeleteFontGroupBox.Name = "DeleteFontGroupBox";
			this.DeleteFontGroupBox.TabStop = false;
			// 
			// DeleteFontListAllClearButton
			// 
			resources.ApplyResources(this.DeleteFontListAllClearButton, "DeleteFontListAllClearButton");
			this.DeleteFontListAllClearButton.Name = "DeleteFontListAllClearButton";
			this.toolTip1.SetToolTip(this.DeleteFontListAllClearButton, resources.GetString("TeldaDor_String_DeleteFontListAllClearButton.ToolTip"));
			this.DeleteFontListAllClearButton.Click += new System.EventHandler(this.DeleteFontListAllClearButtonClick);
			// 
			// DeleteFontListAllSelectButton
			// 
			resources.ApplyResources(this.DeleteFontListAllSelectButton, "DeleteFontListAllSelectButton");
			this.DeleteFontListAllSelectButton.Name = "DeleteFontListAllSelectButton";
			this.toolTip1.SetToolTip(this.DeleteFontListAllSelectButton, resources.GetString("TeldaDor_String_DeleteFontListAllSelectButton.ToolTip"));
			this.DeleteFontListAllSelectButton.Click += new System.EventHandler(this.DeleteFontListAllSelectButtonClick);
			// 
			// DeleteFontListView
			// 
			resources.ApplyResources(this.DeleteFontListView, "DeleteFontListView");
			this.DeleteFontListView.CheckBoxes = true;
			this.DeleteFontListView.FullRowSelect = true;
			this.DeleteFontListView.GridLines = true;
			this.DeleteFontListView.Name = "DeleteFontListView";
			this.DeleteFontListView.UseCompatibleStateImageBehavior = false;
			this.DeleteFontListView.View = System.Windows.Forms.View.Details;
			this.DeleteFontListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.DeleteFontListViewItemCheck);
			this.DeleteFontListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.DeleteFontListViewColumnClick);
			// 
			// DeleteFontCancelButton
			// 
			resources.ApplyResources(this.DeleteFontCancelButton, "DeleteFontCancelButton");
			this.DeleteFontCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.DeleteFontCancelButton.Name = "DeleteFontCancelButton";
			this.toolTip1.SetToolTip(this.DeleteFontCancelButton, resources.GetString("TeldaDor_String_DeleteFontCancelButton.ToolTip"));
			this.DeleteFontCancelButton.Click += new System.EventHandler(this.DeleteFontCancelButtonClick);
			// 
			// DeleteFontButton
			// 
			resources.ApplyResources(this.DeleteFontButton, "DeleteFontButton");
			this.DeleteFontButton.Name = "DeleteFontButton";
			this.toolTip1.SetToolTip(this.DeleteFontButton, resources.GetString("TeldaDor_String_DeleteFontButton.ToolTip"));
			this.DeleteFontButton.Click += new System.EventHandler(this.DeleteFontButtonClick);
			// 
			// DeleteFontCommentLabel
			// 
			resources.ApplyResources(this.DeleteFontCommentLabel, "DeleteFontCommentLabel");
			this.DeleteFontCommentLabel.Name = "DeleteFontCommentLabel";
			// 
			// DeleteFontlinkLabel
			// 
			resources.ApplyResources(this.DeleteFontlinkLabel, "DeleteFontlinkLabel");
			this.DeleteFontlinkLabel.Name = "DeleteFontlinkLabel";
			this.DeleteFontlinkLabel.TabStop = true;
			this.toolTip1.SetToolTip(this.DeleteFontlinkLabel, resources.GetString("TeldaDor_String_DeleteFontlinkLabel.ToolTip"));
			this.DeleteFontlinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.DeleteFontlinkLabel_LinkClicked);
			// 
			// DeleteFontForm
			// 
			this.AcceptButton = this.DeleteFontButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.DeleteFontCancelButton;
			this.Controls.Add(this.DeleteFontlinkLabel);
			this.Controls.Add(this.DeleteFontGroupBox);
			this.Controls.Add(this.DeleteFontCancelButton);
			this.Controls.Add(this.DeleteFontButton);
			this.Controls.Add(this.DeleteFontCommentLabel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.helpProvider1.SetHelpKeyword(this, resources.GetString("TeldaDor_String_$this.HelpKeyword"));
			this.helpProvider1.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "DeleteFontForm";
			this.helpProvider1.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.DeleteFontForm_Load);
			this.DeleteFontGroupBox.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
		#region 削除フォント確認フォォーム初期化

		/// <summary>
		/// 削除確認フォームの初期化
		/// </summary>
		private void InitializeDeleteFontForm()
		{
			try
			{
				string[] strListViewHeader = FdResource.GetHeaderStringArrayOfFontListView(false);
				// Widths pair with the headers by position; six widths are given.
				int[] wListViewHeader = {60, 60, 60, 155, 60, 60};

				for (int i = 0; i < strListViewHeader.Length; i++)
				{
					this.DeleteFontListView.Columns.Add(new ColumnHeader());
					this.DeleteFontListView.Columns[i].Text  = strListViewHeader[i];
					this.DeleteFontListView.Columns[i].Width = wListViewHeader[i];
				}

				for (int i = 0; i < fdInfo.DevFontInfoList.Count; i++)
				{
					FdDevFontInfo finfo = (FdDevFontInfo) fdInfo.DevFontInfoList[i];
					// Writes back the font's flags masked to the low two bits, so other bits are
					// cleared on every listed font, and fonts with either low bit set are left
					// out.
					finfo.ExecFlags = (FdExecFlags) ((int) finfo.ExecFlags & 3); // check delete flags

					if(finfo.ExecFlags == 0)
					{
						finfo.ExecFlags = (FdExecFlags) ((int) finfo.ExecFlags & 4);
						// Internal fonts are never listed.
						if(finfo.ExecFlags == 0 && finfo.Source != FdSource.Internal)
						{
							// PostScript fonts stored in RAM are also excluded.
							if (finfo.PdlType != FdPdlType.PS || finfo.Source != FdSource.Ram)
							{
								ListViewItem listViewItem = new ListViewItem();
								listViewItem = this.DeleteFontListView.Items.Add(FdResource.GetPDLTypeToString(finfo.PdlType));
								listViewItem.SubItems.Add(FdResource.GetFileTypeToString(finfo.FileType));
								listViewItem.SubItems.Add(FdResource.GetSourceToString(finfo.Source));
								listViewItem.SubItems.Add(finfo.Name);
								// PostScript rows get the placeholder character in the ID column,
								// and other rows show the numeric Id.
								if((finfo.PdlType == FdPdlType.PCL5 && finfo.FileType == FdFileType.Font && finfo.Source == FdSource.Internal) ||
									finfo.PdlType == FdPdlType.PS)
								{
									listViewItem.SubItems.Add(FdResource.GetListViewSpaceChar());
								}
								else
								{
									listViewItem.SubItems.Add(finfo.Id.ToString());
								}
								// Keeps the DevFontInfoList index, so sorting the view does not
								// break the mapping back to the font.
								listViewItem.Tag =  i;
							}
						}
					}
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.InitializeDeleteFontForm] Exception");
			}
		}
		#endregion
		#region UpdateEnableControl

		/// <summary>
		/// この画面の状態を更新します
		/// </summary>
		private void UpdateEnableControl()
		{
			try
			{
				// Enabled exactly when at least one row is checked.
				DeleteFontButton.Enabled = !(DeleteFontListView.CheckedItems.Count == 0);
				Trace.WriteLineIf(trcSwitch.TraceInfo, "[DeleteFontForm.UpdateEnableControl] Delete button enable : " + DeleteFontButton.Enabled);
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.UpdateEnableControl] Exception");
			}
		}

		/// <summary>
		/// この画面の状態を更新します
		/// </summary>
		/// <param name="e">ボタンイベント</param>
		private void UpdateEnableControl(ItemCheckEventArgs e)
		{
			try
			{
				// ItemCheck fires before the state changes, so CheckedItems still counts the row
				// being unchecked. If it is the only one (count 1), unchecking leaves none and the
				// button is disabled; with count 2 it stays enabled.
				if (e.CurrentValue == CheckState.Checked)
				{
					DeleteFontButton.Enabled = !(DeleteFontListView.CheckedItems.Count == 1);
				}
				else
				{
					DeleteFontButton.Enabled = true;
				}
				Trace.WriteLineIf(trcSwitch.TraceInfo, "[DeleteFontForm.UpdateEnableControl] Delete button enable : " + DeleteFontButton.Enabled);
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.UpdateEnableControl] Exception");
			}
		}
		#endregion

		#region DeleteFontListAllSelectButtonClick

		/// <summary>
		/// 全てのフォントを選択したときに動作します
		/// </summary>
		/// <param name="sender">実行スルオブジェクト</param>
		/// <param name="e">イベント</param>
		private void DeleteFontListAllSelectButtonClick(object sender, EventArgs e)
		{
			try
			{
				for (int i = 0; i < DeleteFontListView.Items.Count; i++)
				{
					// Each Checked change raises ItemCheck, which keeps the Delete button state
					// current.
					DeleteFontListView.Items[i].Checked = true;
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontListAllSelectButtonClick] Exception");
			}
		}
		#endregion

		#region DeleteFontListAllClearButtonClick

		/// <summary>
		/// 全てのフォントの選択を取り消したときに動作します
		/// </summary>
		/// <param name="sender">実行スルオブジェクト</param>
		/// <param name="e">イベント</param>
		private void DeleteFontListAllClearButtonClick(object sender, EventArgs e)
		{
			try
			{
				for (int i = 0; i < DeleteFontListView.Items.Count; i++)
				{
					DeleteFontListView.Items[i].Checked = false;
				}
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontListAllClearButtonClick] Exception");
			}
		}
		#endregion

		private void DeleteFontlinkLabel_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// Opens the help topic for this dialog.
			FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page9);
		}

		#region DeleteFontButtonClick

		/// <summary>
		/// OKボタンがクリックされた時のイベントハンドラ
		/// </summary>
		/// <remarks>
		/// このメソッドは、以下の順に処理を行います。
		/// 1. チェックありの項目からコネクションのインデックスを取得し、
		/// 　 フォント管理情報から対象となるフォントの情報を取得する
		/// 2. 選択されているフォントの情報とコネクション情報を
		/// 　 削除確認ダイアログに渡して表示する
		/// 3. ダイアログがOKの場合は、通信の終了を設定、
		/// 　 ダイアログがCANCELの場合は、通信の中断を設定して、
		/// 　 フォントの実行モードを取り消し
		/// 4. 親画面にOKのフラグを渡してウィンドウを閉じる
		/// </remarks>
		/// <param name="sender">実行するオブジェクト</param>
		/// <param name="e">イベント</param>
		private void DeleteFontButtonClick(object sender, EventArgs e)
		{
			try
			{
				bool confirmOkCancel = false;

				foreach (ListViewItem li in DeleteFontListView.CheckedItems)
				{
					FdDevFontInfo devFontInfo;
					// Tag was set to the list index when the row was built.
					int index = (int) li.Tag;

					//--------------------------------------------------
					// 削除対象のフォントにモード設定
					//--------------------------------------------------
					devFontInfo = (FdDevFontInfo) fdInfo.DevFontInfoList[index];
					// Marks each checked font before the confirmation dialog, which receives the
					// whole list rather than just the checked rows.
					devFontInfo.ExecFlags = FdExecFlags.Deleting;
				}
				{
					//--------------------------------------------------
					// ConfirmDeleteFontFormの事前処理
					//--------------------------------------------------
					ConfirmDeleteFontForm dialog = new ConfirmDeleteFontForm(fdInfo.DevFontInfoList);
					confirmOkCancel = dialog.ShowDialog() == DialogResult.OK;

					{
						if (confirmOkCancel)
						{
							//--------------------------------------------------
							// コネクション追加フォームの表示
							//--------------------------------------------------
							Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontButtonClick] Delete fonts/forms from device...");
							DialogResult dResult = DialogResult.None;
							// While an OpenAPISDKIFForm thread is still running, no new device
							// access starts. A warning is shown and the result is forced to
							// Cancel, so the error message and cleanup below also run.
							if(OpenAPISDKIFForm.IsThreadAlive())
							{
								MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg20") + "\n\n"
									+ FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : "
									+ fdInfo.GetCurConDevInfo().RegDevName,
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.OK,
									MessageBoxIcon.Warning
									);
								dResult = DialogResult.Cancel;
							}
							else
							{
								// Opens the device session that EndDeviceAccess closes in both
								// branches below.
								StartDeviceAccess();
								// OpenAPISDKIFForm performs the actual deletion.
								OpenAPISDKIFForm scsf = new OpenAPISDKIFForm(fdInfo,FdSDKIF.eOpenAPISDKIFKind.DeleteFonts);
								dResult = scsf.ShowDialog();
								scsf.Dispose();
							}

							// On failure or cancel the form stays open, because DialogResult is
							// not set; the session ends with OtherError and the Deleting marks are
							// cleared.
							if (dResult == DialogResult.Cancel)
							{
								MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg20") + "\n\n"
									+ FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : "
									+ fdInfo.GetCurConDevInfo().RegDevName,
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.OK,
									MessageBoxIcon.Error
									);

								//--------------------------------------------------
								// ユーザによるキャンセル処理
								//--------------------------------------------------
								Trace.WriteLineIf(trcSwitch.TraceWarning, "[DeleteFontForm.DeleteFontButtonClick] Cancel to delete font/form.");
								/// Error
								EndDeviceAccess(FdEndType.OtherError);
								fdInfo.ClearDeletingFont(); //削除対象のフォントのフラグを戻す
							}
							else
							{
								//--------------------------------------------------
								// コネクション追加フォームの後処理
								//--------------------------------------------------
								Trace.WriteLineIf(trcSwitch.TraceInfo, "[DeleteFontForm.DeleteFontButtonClick] Success to delete font/form.");
								// On success the marks are cleared, the session ends with Success,
								// and DialogResult OK closes this form for the caller.
								fdInfo.ClearDeletingFont(); //削除対象のフォントのフラグを戻す
								EndDeviceAccess(FdEndType.Success);
								DialogResult = DialogResult.OK;
							}
						}
						else
						{
							//--------------------------------------------------
							// ユーザによるキャンセル処理
							//--------------------------------------------------
							Trace.WriteLineIf(trcSwitch.TraceWarning, "[DeleteFontForm.DeleteFontButtonClick] Cancel to delete font/form.");
							// The user declined confirmation, so only the marks are reset and the
							// form stays open for a new selection.
							fdInfo.ClearDeletingFont(); //削除対象のフォントのフラグを戻す
							//--------------------------------------------------
							//	DeleteFontForm へ戻る。
							//--------------------------------------------------
						}
						dialog.Dispose();
					}
				}			
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontButtonClick] Exception");
			}
		}
		#endregion
		#region DeleteFontCancelButtonClick

		/// <summary>
		/// CANCELボタンがクリックされた時のイベント
		/// </summary>
		/// <param name="sender">実行するオブジェクト</param>
		/// <param name="e">イベント</param>
		private void DeleteFontCancelButtonClick(object sender, EventArgs e)
		{
		}
		#endregion


		private void DeleteFontListViewItemCheck(object sender, ItemCheckEventArgs e)
		{
			try
			{
				UpdateEnableControl(e);
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontListViewItemCheck] Exception");
			}
		}

		private void DeleteFontListViewColumnClick(object sender, ColumnClickEventArgs e)
		{
			try
			{
				// Example: clicking column 2 sets 2 and sorts ascending; clicking 2 again sets -1
				// and sorts descending; clicking 3 sets 3 and sorts ascending.
				ClickColumn = (ClickColumn == e.Column) ? -1 : e.Column;
				Trace.WriteLineIf(trcSwitch.TraceInfo, "[DeleteFontForm.DeleteFontListViewColumnClick] e.Column : " + e.Column);
				//列がクリックされた時のソート順を決定するIComparerを作成して並び替えます
				this.DeleteFontListView.ListViewItemSorter = new ListViewItemComparer(e.Column);
				this.DeleteFontListView.Sort();
			}
			catch
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[DeleteFontForm.DeleteFontListViewColumnClick] Exception");
			}
		}

		private void DeleteFontForm_Load(object sender, EventArgs e)
		{
			// Applies the localized strings before the help namespace and form style are set.
			myFormResourceSetting();
			this.helpProvider1.HelpNamespace = FdHelp.GetHelpUrl();
			FdComFunc.InitFormStyle(this);
		}

		/// <summary>
		/// アプリケーションの表示言語によってフォームの各部品の表示文字列等を
		/// 再設定する。
		/// </summary>
		private void myFormResourceSetting()
		{
			//***************************************
			//* Display ToolTip(initialize setting) *
			//***************************************
			toolTip1.AutoPopDelay = 5000;
			// Delays are in milliseconds.
			toolTip1.InitialDelay = 1000;
			toolTip1.ReshowDelay = 500;
			toolTip1.ShowAlways = true;
			//********************
			//* Form setting     *
			//********************
			this.Text = FdResource.GetString(this.GetType().ToString());
			FdResource.ResourceSetting(this.Controls, toolTip1, this.GetType().ToString());
		}
	}
}
