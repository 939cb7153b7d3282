/*
 * Dialog that builds a list of font and form files, checks them, and sends them to several
 * registered devices in one run. The load handler fills fdInfo.DevInfoList and builds two list
 * views from fdInfo: devices with check boxes, and pending font/form entries, each row tagged with
 * its index into the backing list. The add, edit, delete, import and export buttons change or save
 * fdInfo.DevFontInfoList2 and then rebuild the entry view, and most handlers end by calling
 * UpdateEnableControlAddCollectivelyModeTab to recompute which buttons are enabled. The collect
 * button validates the entries, opens access to each checked device, asks for confirmation, and
 * runs the SDK form once per confirmed device, releasing device locks in a finally block. Two
 * static fields record the last clicked column of each list view and decide the sort direction the
 * nested comparers use.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections;
using System.Collections.Generic;
using System.IO;

using KMFnt2Data;

namespace TeldaDor.PluginGui
{
    /// <summary>
    /// Summary description for BulkAddMainForm.
    /// </summary>
    public class BulkAddMainForm : BulkProcessBase
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Control fields created and laid out by InitializeComponent; their text, positions and
        /// tooltips come from the form's resources, not from code here.
        /// </summary>
        private System.Windows.Forms.GroupBox AddCollectModeGroupBox;
        private System.Windows.Forms.Button AddFontFormCollectButtobutton;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Button ExportAddFontFormListButton;
        private System.Windows.Forms.Button ImportAddFontFormListButton;
        private System.Windows.Forms.Button DeleteAddFontFormListButton;
        private System.Windows.Forms.Button EditAddFontFormListButton;
        private System.Windows.Forms.Button AddFontFormListButton;
        /// <summary>
        /// Rows show only entries flagged Adding, and each row's Tag is that entry's index in
        /// fdInfo.DevFontInfoList2, so edit and delete still find the right entry after the view is
        /// sorted.
        /// </summary>
        private System.Windows.Forms.ListView AddFontFormListView;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button ClearAllAddDeviceListButton;
        private System.Windows.Forms.Button SelectAllAddDeviceListButton;
        /// <summary>
        /// Device rows have check boxes; each Tag is an index into fdInfo.DevInfoList, and the
        /// checked rows are the devices the collect button works on.
        /// </summary>
        private System.Windows.Forms.ListView AddFontFormRegDeviceListView;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.LinkLabel lklHelp;
        private System.Windows.Forms.HelpProvider helpProvider1;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only the explicit Dispose path releases components, which owns toolTip1; the
            // finalizer path skips it and goes straight to the base class.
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
        private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BulkAddMainForm));
			this.AddCollectModeGroupBox = new System.Windows.Forms.GroupBox();
			this.lklHelp = new System.Windows.Forms.LinkLabel();
			this.AddFontFormCollectButtobutton = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.ExportAddFontFormListButton = new System.Windows.Forms.Button();
			this.ImportAddFontFormListButton = new System.Windows.Forms.Button();
			this.DeleteAddFontFormListButton = new System.Windows.Forms.Button();
			this.EditAddFontFormListButton = new System.Windows.Forms.Button();
			this.AddFontFormListButton = new System.Windows.Forms.Button();
			this.AddFontFormListView = new System.Windows.Forms.ListView();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.ClearAllAddDeviceListButton = new System.Windows.Forms.Button();
			this.SelectAllAddDeviceListButton = new System.Windows.Forms.Button();
			this.AddFontFormRegDeviceListView = new System.Windows.Forms.ListView();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.helpProvider1 = new System.Windows.Forms.HelpProvider();
			this.AddCollectModeGroupBox.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// AddCollectModeGroupBox
			// 
			this.AddCollectModeGroupBox.Controls.Add(this.lklHelp);
			this.AddCollectModeGroupBox.Controls.Add(this.AddFontFormCollectButtobutton);
			this.AddCollectModeGroupBox.Controls.Add(this.label1);
			this.AddCollectModeGroupBox.Controls.Add(this.groupBox2);
			this.AddCollectModeGroupBox.Controls.Add(this.groupBox1);
			resources.ApplyResources(this.AddCollectModeGroupBox, "AddCollectModeGroupBox");
			this.AddCollectModeGroupBox.Name = "AddCollectModeGroupBox";
			this.AddCollectModeGroupBox.TabStop = false;
			// 
			// lklHelp
			// 
			resources.ApplyResources(this.lklHelp, "lklHelp");
			this.lklHelp.Name = "lklHelp";
			this.lklHelp.TabStop = true;
			this.toolTip1.SetToolTip(this.lklHelp, resources.GetString("TeldaDor_String_lklHelp.ToolTip"));
			this.lklHelp.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lklHelp_LinkClicked);
			// 
			// AddFontFormCollectButtobutton
			// 
			resources.ApplyResources(this.AddFontFormCollectButtobutton, "AddFontFormCollectButtobutton");
			this.AddFontFormCollectButtobutton.Name = "AddFontFormCollectButtobutton";
			this.toolTip1.SetToolTip(this.AddFontFormCollectButtobutton, resources.GetString("TeldaDor_String_AddFontFormCollectButtobutton.ToolTip"));
			this.AddFontFormCollectButtobutton.Click += new System.EventHandler(this.AddFontFormCollectButton_Click);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// groupBox2
			// 
			resources.ApplyResources(this.groupBox2, "groupBox2");
			this.groupBox2.Controls.Add(this.ExportAddFontFormListButton);
			this.groupBox2.Controls.Add(this.ImportAddFontFormListButton);
			this.groupBox2.Controls.Add(this.DeleteAddFontFormListButton);
			this.groupBox2.Controls.Add(this.EditAddFontFormListButton);
			this.groupBox2.Controls.Add(this.AddFontFormListButton);
			this.groupBox2.Controls.Add(this.AddFontFormListView);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.TabStop = false;
			// 
			// ExportAddFontFormListButton
			// 
			resources.ApplyResources(this.ExportAddFontFormListButton, "ExportAddFontFormListButton");
			this.ExportAddFontFormListButton.Name = "ExportAddFontFormListButton";
			this.toolTip1.SetToolTip(this.ExportAddFontFormListButton, resources.GetString("TeldaDor_String_ExportAddFontFormListButton.ToolTip"));
			this.ExportAddFontFormListButton.Click += new System.EventHandler(this.ExportAddFontFormListButton_Click);
			// 
			// ImportAddFontFormListButton
			// 
			resources.ApplyResources(this.ImportAddFontFormListButton, "ImportAddFontFormListButton");
			this.ImportAddFontFormListButton.Name = "ImportAddFontFormListButton";
			this.toolTip1.SetToolTip(this.ImportAddFontFormListButton, resources.GetString("TeldaDor_String_ImportAddFontFormListButton.ToolTip"));
			this.ImportAddFontFormListButton.Click += new System.EventHandler(this.ImportAddFontFormListButton_Click);
			// 
			// DeleteAddFontFormListButton
			// 
			resources.ApplyResources(this.DeleteAddFontFormListButton, "DeleteAddFontFormListButton");
			this.DeleteAddFontFormListButton.Name = "DeleteAddFontFormListButton";
			this.toolTip1.SetToolTip(this.DeleteAddFontFormListButton, resources.GetString("TeldaDor_String_DeleteAddFontFormListButton.ToolTip"));
			this.DeleteAddFontFormListButton.Click += new System.EventHandler(this.DeleteAddFontFormListButton_Click);
			// 
			// EditAddFontFormListButton
			// 
			resources.ApplyResources(this.EditAddFontFormListButton, "EditAddFontFormListButton");
			this.EditAddFontFormListButton.Name = "EditAddFontFormListButton";
			this.toolTip1.SetToolTip(this.EditAddFontFormListButton, resources.GetString("TeldaDor_String_EditAddFontFormListButton.ToolTip"));
			this.EditAddFontFormListButton.Click += new System.EventHandler(this.EditAddFontFormListButton_Click);
			// 
			// AddFontFormListButton
			// 
			resources.ApplyResources(this.AddFontFormListButton, "AddFontFormListButton");
			this.AddFontFormListButton.Name = "AddFontFormListButton";
			this.toolTip1.SetToolTip(this.AddFontFormListButton, resources.GetString("TeldaDor_String_AddFontFormListButton.ToolTip"));
			this.AddFontFormListButton.Click += new System.EventHandler(this.AddFontFormListButton_Click);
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
			this.AddFontFormListView.SelectedIndexChanged += new System.EventHandler(this.AddFontFormListViewSelectedInedexChanged);
			this.AddFontFormListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.AddFontFormListViewColumnClick);
			// 
			// groupBox1
			// 
			resources.ApplyResources(this.groupBox1, "groupBox1");
			this.groupBox1.Controls.Add(this.ClearAllAddDeviceListButton);
			this.groupBox1.Controls.Add(this.SelectAllAddDeviceListButton);
			this.groupBox1.Controls.Add(this.AddFontFormRegDeviceListView);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.TabStop = false;
			// 
			// ClearAllAddDeviceListButton
			// 
			resources.ApplyResources(this.ClearAllAddDeviceListButton, "ClearAllAddDeviceListButton");
			this.ClearAllAddDeviceListButton.Name = "ClearAllAddDeviceListButton";
			this.toolTip1.SetToolTip(this.ClearAllAddDeviceListButton, resources.GetString("TeldaDor_String_ClearAllAddDeviceListButton.ToolTip"));
			this.ClearAllAddDeviceListButton.Click += new System.EventHandler(this.ClearAllAddDeviceListButton_Click);
			// 
			// SelectAllAddDeviceListButton
			// 
			resources.ApplyResources(this.SelectAllAddDeviceListButton, "SelectAllAddDeviceListButton");
			this.SelectAllAddDeviceListButton.Name = "SelectAllAddDeviceListButton";
			this.toolTip1.SetToolTip(this.SelectAllAddDeviceListButton, resources.GetString("TeldaDor_String_SelectAllAddDeviceListButton.ToolTip"));
			this.SelectAllAddDeviceListButton.Click += new System.EventHandler(this.SelectAllAddDeviceListButton_Click);
			// 
			// AddFontFormRegDeviceListView
			// 
			resources.ApplyResources(this.AddFontFormRegDeviceListView, "AddFontFormRegDeviceListView");
			this.AddFontFormRegDeviceListView.CheckBoxes = true;
			this.AddFontFormRegDeviceListView.FullRowSelect = true;
			this.AddFontFormRegDeviceListView.GridLines = true;
			this.AddFontFormRegDeviceListView.Name = "AddFontFormRegDeviceListView";
			this.AddFontFormRegDeviceListView.UseCompatibleStateImageBehavior = false;
			this.AddFontFormRegDeviceListView.View = System.Windows.Forms.View.Details;
			this.AddFontFormRegDeviceListView.Enter += new System.EventHandler(this.AddFontFormRegDeviceListView_Enter);
			this.AddFontFormRegDeviceListView.SelectedIndexChanged += new System.EventHandler(this.AddFontFormRegDeviceListViewSelectedIndexChanged);
			this.AddFontFormRegDeviceListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.AddFontFormRegDeviceListView_ItemCheck);
			this.AddFontFormRegDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.AddFontFormRegDeviceListViewColumnClick);
			// 
			// BulkAddMainForm
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.AddCollectModeGroupBox);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.helpProvider1.SetHelpKeyword(this, resources.GetString("TeldaDor_String_$this.HelpKeyword"));
			this.helpProvider1.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "BulkAddMainForm";
			this.helpProvider1.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
			this.Load += new System.EventHandler(this.BulkAddMainForm_Load);
			this.AddCollectModeGroupBox.ResumeLayout(false);
			this.AddCollectModeGroupBox.PerformLayout();
			this.groupBox2.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

        #region フィールド
        /// <summary>
        /// Static, so shared by every instance of this form; -1 means the next sort of the device
        /// list is descending, any other value is the column last sorted ascending. SetDataTuGui
        /// resets both fields to -1.
        /// </summary>
        private static int AddCollectivelyDeviceListClickColumn = -1;
        private static int AddCollectivelyFontListClickColumn = -1;
        #endregion フィールド

        #region コンストラクタ
        /// <summary>
        /// 新規登録フォームクラスのコンストラクタです。
        /// </summary>
        public BulkAddMainForm()
        {
            // The controls must exist before the Load handler runs, because every later method
            // reads or rebuilds them.
            InitializeComponent();
        }
        #endregion コンストラクタ
        #region イベントハンドラ

        /// <summary>
        /// Form Loadイベントの処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント</param>
        private void BulkAddMainForm_Load(object sender, System.EventArgs e)
        {
            // Sets tooltip timing and the window title from resources; SetDataTuGui later sets
            // Text again, so the TITLEMessageBox string is the title that remains.
            myFormResourceSetting();
			// 起動形態の設定
			BaseForm.startupMode = Common.StartupMode.AddCollectively;
			// Both the shared base form and MainForm record the bulk-add startup mode before any
			// device or SDK work begins.
			MainForm.startupMode = MainForm.StartupMode.AddCollectively;

			// DevInfoList must be filled here, before SetDataTuGui, because
			// InitializeAddCollectivelyModeRegDevListView builds one row per entry of this list.
			this.fdInfo.DevInfoList = CreateDeviceInfoList(m_DevBeanList);
			
			GetBinData();

            // SDK setup comes before the views are built, so the collect button's device access
            // can rely on it.
            InitializeSDK();

			helpProvider1.HelpNamespace = FdHelp.GetHelpUrl();

			FdComFunc.InitFormStyle(this);

			// Builds both list views from fdInfo and sets the first enable state of the buttons;
			// it has to run last, after all the data above is loaded.
			SetDataTuGui();

        }


        /// <summary>
        /// SelectAllDeviceListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void SelectAllAddDeviceListButton_Click(object sender, System.EventArgs e)
        {
            // Checking each item raises ItemCheck for it, and each of those calls updates the
            // buttons again; the call after the loop then settles the final state.
            for (int i = 0; i < this.AddFontFormRegDeviceListView.Items.Count; i++)
            {
                this.AddFontFormRegDeviceListView.Items[i].Checked = true;
            }
            // Normal is passed because the loop has already finished, so the final check state can
            // be read straight from the list view.
            this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

        }


        /// <summary>
        /// ClearAllDeviceListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void ClearAllAddDeviceListButton_Click(object sender, System.EventArgs e)
        {
            for (int i = 0; i < this.AddFontFormRegDeviceListView.Items.Count; i++)
            {
                this.AddFontFormRegDeviceListView.Items[i].Checked = false;
            }
            // After clearing, no device is checked, so the collect button ends up disabled through
            // the isSelect test.
            this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
        }


        /// <summary>
        /// AddFontFormListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormListButton_Click(object sender, System.EventArgs e)
        {
			bool bRet = false;
            // A null entry opens the settings dialog for a new font/form; the device info passed
            // in is built from fdInfo.DefaultInfo rather than from a connected device.
            FontSettingForm fontSettingForm = new FontSettingForm(null, new TeldaDor.FdDevInfo(this.fdInfo.DefaultInfo), fdInfo, 1u);

            bRet = fontSettingForm.ShowDialog() == System.Windows.Forms.DialogResult.OK ? true : false;
            if (bRet == true)
            {
                //　一時リストに保存
                FdDevFontInfo fdDevFontInfo = fontSettingForm.fdDevFontInfo;
                // The entry is added to the backing list first; the view is then rebuilt from that
                // list, which also gives the new row its Tag index.
                fdInfo.DevFontInfoList2.Add(fdDevFontInfo);

                //　フォント／フォーム一時登録リストビューの更新
                InitializeAddCollectivelyModeAddFontFormListView();

                //　フォント／フォームの登録可能最大件数を超えた時は登録ボタンを使用不可とする
                if (this.AddFontFormListView.Items.Count >= maxList)
                {
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
                                        "[MainForm.AddFontFormListButtonClick] Max. registed font...");
                    // Reaching maxList rows disables adding, for example the 256th entry when
                    // maxList is 256.
                    this.AddFontFormListButton.Enabled = false;
                }
            }
            //　解体登録タブの表示を更新
            this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
            // The dialog is disposed only after its fdDevFontInfo has been read and stored.
            fontSettingForm.Dispose();
        }


        /// <summary>
        /// EditAddFontFormListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void EditAddFontFormListButton_Click(object sender, System.EventArgs e)
        {
            bool bRet = false;
            // The view has MultiSelect off, so at most one item can be selected and the Count == 1
            // check below means an item is selected.
            ListView.SelectedListViewItemCollection slvic = this.AddFontFormListView.SelectedItems;

            if (slvic.Count == 1)
            {
                // Tag holds the position in DevFontInfoList2, not the row position, because
                // sorting reorders rows but keeps their tags.
                int index = (int)slvic[0].Tag;

                // The stored entry and the currently connected device's info are passed in; on OK
                // only the view is rebuilt here, and nothing is added to the list.
                FontSettingForm fontSettingForm =
                    new FontSettingForm((FdDevFontInfo)this.fdInfo.DevFontInfoList2[index],
                                        this.fdInfo.GetCurConDevInfo(), fdInfo, 1u);

                bRet = fontSettingForm.ShowDialog() == System.Windows.Forms.DialogResult.OK ? true : false;
                if (bRet == true)
                {
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
                        String.Format("[MainForm.EditAddFontFormListButtonClick] Eidt to list.(PDL : {0}, Type : {1}, File : {2}, ID : {3}, Dest : {4}",
                        fontSettingForm.fdDevFontInfo.PdlType, fontSettingForm.fdDevFontInfo.FileType,
                        fontSettingForm.fdDevFontInfo.Name, fontSettingForm.fdDevFontInfo.Id,
                        fontSettingForm.fdDevFontInfo.Source));
                    //　フォント／フォーム一時登録リストビューの更新
                    InitializeAddCollectivelyModeAddFontFormListView();
                }
                //　解体登録タブの表示を更新
                this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
                // The dialog is disposed whether it returned OK or not; with no selection nothing
                // is opened and the buttons are not updated.
                fontSettingForm.Dispose();
            }
        }


        /// <summary>
        /// DeleteAddFontFormListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void DeleteAddFontFormListButton_Click(object sender, System.EventArgs e)
        {
            ListView.SelectedListViewItemCollection slvic = this.AddFontFormListView.SelectedItems;

            if (slvic.Count == 1)
            {
                // Tag is the entry's index in DevFontInfoList2, assigned when the view was last
                // rebuilt.
                int index = (int)slvic[0].Tag;
                // The bounds check keeps RemoveAt from throwing if a tag no longer matches the
                // list; an out-of-range tag is only traced, and the view is still rebuilt.
                if (index < this.fdInfo.DevFontInfoList2.Count)
                {
                    // RemoveAt shifts every later entry down by one, so the rebuild below is
                    // required to renumber the tags; without it, edit or delete would reach the
                    // wrong entry.
                    this.fdInfo.DevFontInfoList2.RemoveAt(index);
                }
                else
                {
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceWarning,
                        "[MainForm.DeleteAddFontFormListButtonClick] Index is not range. index : " + index);
                }
                //　フォント／フォーム一時登録リストビューの更新
                InitializeAddCollectivelyModeAddFontFormListView();
                this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

                //　フォント／フォームの登録可能最大件数を下回った時は登録ボタンを使用可能とする
                if (this.AddFontFormListView.Items.Count < maxList)
                {
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
                        "[MainForm.DeleteAddFontFormListButtonClick] Not Max. registed font...");
                    // Falling below maxList, for example from 256 rows to 255, enables the add
                    // button again.
                    this.AddFontFormListButton.Enabled = true;
                }
            }
        }


        /// <summary>
        /// ImportAddFontFormListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void ImportAddFontFormListButton_Click(object sender, System.EventArgs e)
        {
            // Title and filter strings come from FdResource, so the shown file types depend on the
            // localized resources.
            OpenFileDialog openFileDialog = new OpenFileDialog();

            openFileDialog.Title = FdResource.GetString("TeldaDor_String_FFListImportTitle200");
            openFileDialog.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");

            if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                System.Collections.ArrayList fontFormList = new System.Collections.ArrayList();

                // import
                FdFontFormDataIO fontFormDataIO = new FdFontFormDataIO();
				// Import reports success as 1; any other result shows an error and leaves the list
				// unchanged, and this early return skips the button update and the dialog's
				// Dispose.
				if (fontFormDataIO.Import(openFileDialog.FileName, false, ref fontFormList) != 1)
				{
					Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
						"[MainForm.ImportAddFontFormListButtonClick] Import");
					MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportErrorMsg1"),
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
				// The warning only tells the user the list will be cut off; the loop below still
				// adds entries up to the limit.
				if (this.AddFontFormListView.Items.Count + fontFormList.Count >= maxList)
				{
					MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportMaxItemMsg"),
						FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
						MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
                //　フォント／フォームを最大件数までリストに追加する
                int count = 0;
                // count tracks how many entries were added, because the view is not rebuilt until
                // after the loop. Example with maxList 256, 250 rows and 10 imported entries: 6
                // are added, and the seventh test sees 250 + 6 >= 256 and stops.
                foreach (FdDevFontInfo fdDevFontInfo in fontFormList)
                {
                    if (this.AddFontFormListView.Items.Count + count >= maxList)
                    {
                        break;
                    }

                    this.fdInfo.DevFontInfoList2.Add(fdDevFontInfo);
                    count++;
                }

                // This message appears after any successful import, including one that was cut off
                // at maxList.
                MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportErrorMsg2"),
                                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                MessageBoxButtons.OK, MessageBoxIcon.None);
                //　フォント／フォーム一時登録リストビューの更新
                InitializeAddCollectivelyModeAddFontFormListView();
            }

			// 解体登録タブの更新
			this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

			// Cancelling the file dialog still reaches this point, so the buttons are refreshed
			// and the dialog disposed in both cases.
			openFileDialog.Dispose();

		}


        /// <summary>
        /// ExportAddFontFormListButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void ExportAddFontFormListButton_Click(object sender, System.EventArgs e)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog();

            saveFileDialog.Title = FdResource.GetString("TeldaDor_String_FFListExmportTitle200");
            saveFileDialog.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");

            // The built-in overwrite prompt is turned off because the code below asks its own
            // Yes/No question with the export title.
            saveFileDialog.OverwritePrompt = false;

            if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                // Answering No returns before Export runs, so an existing file is left untouched.
                if (File.Exists(saveFileDialog.FileName))
                {
                    if (MessageBox.Show(FdResource.GetString("TeldaDor_String_FileExistsMsg"),
                                        FdResource.GetString("TeldaDor_String_FFListExmportTitle200"),
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                        == DialogResult.No)
                    {
                        return;
                    }
                }

                // export
                FdFontFormDataIO fontFormDataIO = new FdFontFormDataIO();
                // The whole DevFontInfoList2 is written, including entries not shown in the view;
                // a result other than 1 counts as failure.
                if (fontFormDataIO.Export(saveFileDialog.FileName, this.fdInfo.DevFontInfoList2) != 1)
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_ExportErrorMsg1"),
                                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
                                        "[MainForm.ExportAddFontFormListButtonClick] Export");
                    return;
                }

                // Shown only after Export returned 1.
                MessageBox.Show(FdResource.GetString("TeldaDor_String_ExportErrorMsg2"),
                                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                MessageBoxButtons.OK, MessageBoxIcon.None);

            }

			// 解体登録タブの更新
			this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

			saveFileDialog.Dispose();
        }


        /// <summary>
        /// AddFontFormCollectButtonクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormCollectButton_Click(object sender, System.EventArgs e)
        {
            // fdDevInfos holds every device that was locked, fdAddDevInfos holds the devices whose
            // access is still open, and fdDevInfos2 holds CopyTo results taken before
            // confirmation, one per locked device in the same order.
            ArrayList fdDevInfos = new ArrayList();
            ArrayList fdAddDevInfos = new ArrayList();
            List<FdDevInfo> fdDevInfos2 = new List<FdDevInfo>();

			// Any exception is only traced; the finally block still releases the lock on every
			// device in fdDevInfos.
			try
			{
				//　追加／編集フォント／フォームチェック
                foreach (FdDevFontInfo fdDevFontInfo in this.fdInfo.DevFontInfoList2)
				{
					// Only entries flagged Adding are validated; the first failing entry shows a
					// message with its details from GetAddErrorFontInfo and ends the whole
					// operation before any device is touched.
					if (fdDevFontInfo.ExecFlags == FdExecFlags.Adding)
					{
						// 存在チェック
						if (!File.Exists(fdDevFontInfo.Name))
						{
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg2") +
								GetAddErrorFontInfo(fdDevFontInfo),
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
								MessageBoxButtons.OK, MessageBoxIcon.Warning);
							return;
						}
						// 形式チェック
						Fnt2Data fnt2Data = new KMFnt2Data.Fnt2Data();
                        // The expected file format is derived from the entry's PDL and file type
                        // and then checked against the actual file content by Fnt2Data.
                        eFileFormat fileFormat = FdComFunc.GetFileFormat(fdDevFontInfo.PdlType,
                                                                                    fdDevFontInfo.FileType);
						if (!(fnt2Data.IsFileFormat(fdDevFontInfo.Name, fileFormat)))
						{
							string msg;
							// The four known formats each get their own warning; any other format
							// means the PDL or type is unset, and the message then starts with the
							// matching column header.
							switch (fileFormat)
							{
								case eFileFormat.PCLFONT_FDL:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg5") +
										GetAddErrorFontInfo(fdDevFontInfo),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;

								case eFileFormat.PCLMACRO_FDL:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg6") +
										GetAddErrorFontInfo(fdDevFontInfo),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;

								case eFileFormat.PSFONT_FDL:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg7") +
										GetAddErrorFontInfo(fdDevFontInfo),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;

								case eFileFormat.PSMACRO_FDL:
									MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg8") +
										GetAddErrorFontInfo(fdDevFontInfo),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK, MessageBoxIcon.Warning);
									break;

								default:
									msg = "";
									// When both PDL and type are UN, only the PDL header is used;
									// when neither is UN, msg stays empty.
									if (fdDevFontInfo.PdlType == FdPdlType.UN)
										msg = FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01"); //PDL
									else if (fdDevFontInfo.FileType == FdFileType.UN)
										msg = FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02"); //種別
									MessageBox.Show(msg +
										FdResource.GetString("TeldaDor_String_FSErrorMsg5") +
										GetAddErrorFontInfo(fdDevFontInfo),
										FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
										MessageBoxButtons.OK, MessageBoxIcon.Error);
									Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError,
										"[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat : " + fileFormat);
									break;
							}
							return;
						}

                        // IDチェック
                        if (fdDevFontInfo.PdlType == FdPdlType.PCL5)
                        {
                            // Negative IDs are read by their absolute value here, as in the list
                            // view and the error text, so an ID of -5 is checked as 5 and must lie
                            // between 0 and 32767.
                            int id = Math.Abs(fdDevFontInfo.Id);
                            if ((id < 0) || (32767 < id))
                            {
                                MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg100") + GetAddErrorFontInfo(fdDevFontInfo),
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return;
                            }

                            // ID重複チェック
                            if (this.fdInfo.ExistLstFontID(id, fdDevFontInfo.FileType, false))
                            {
                                // Raised when ExistLstFontID reports that the ID is already used
                                // for this file type.
                                MessageBox.Show(FdResource.GetString("TeldaDor_String_FSWarningMsg2") +
                                    GetAddErrorFontInfo(fdDevFontInfo),
                                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return;
                            }
                        }

                        // 格納先チェック
                        if (fdDevFontInfo.Source == FdSource.UN)
						{
							// Every Adding entry, PS as well as PCL5, needs a storage location
							// other than UN.
							MessageBox.Show(FdResource.GetString("TeldaDor_String_FSErrorMsg3") +
								GetAddErrorFontInfo(fdDevFontInfo),
								FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
								MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}
					}

				}


				// 既存のフォント／フォーム反転リストをクリア
				foreach (FdDevInfo fdDevInfo in fdInfo.DevInfoList)
				{
					// Clearing LoginSuccess on every device first means that only devices
					// confirmed in this run carry the bit into the loop after confirmation.
					fdDevInfo.Attribute &= ~((uint)DevInfoAttribute.LoginSuccess);
				}

				// 解体登録追加フォント管理へセット
                foreach (FdDevFontInfo fdDevFontInfo in this.fdInfo.DevFontInfoList2)
				{
					// After validation, every entry in the list is flagged Adding, not only the
					// ones checked above.
					fdDevFontInfo.ExecFlags = FdExecFlags.Adding;
				}

				// 画面更新
				this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

				// Becomes true once ConfirmDevice returns 1 for at least one device; without one,
				// access is closed and the method returns before the confirmation dialog.
				bool bOneDeviceSuccessful = false;
				//　適用対象のデバイスをチェック
				foreach (ListViewItem lvi in this.AddFontFormRegDeviceListView.CheckedItems)
				{
					//　リスト上にある、対象デバイスのインデックスを取得
					int index = Convert.ToInt32(lvi.Tag);
					//　FdDevInfoを取得
					FdDevInfo fdDev = (FdDevInfo)this.fdInfo.DevInfoList[index];

                    // RAWモードを設定
                    StartDeviceLock(fdDev);

                    // デバイスアクセス
                    StartDeviceAccess(fdDev);

                    // デバイスアクセス開始時に、デバイス上にあるフォント／フォーム情報を取得する
                    // その為、DevInfoListの情報が更新される
					fdAddDevInfos.Add(fdDev);

					//　デバイスオブジェクトは、確認ウィンドウでは使用しない為、格納しなおす
					fdDevInfos.Add(fdDev);
                    // The device is added to fdDevInfos before ConfirmDevice runs, so the finally
                    // block unlocks it even if it is later skipped or the run is aborted.
                    fdDevInfos2.Add(fdDev.CopyTo());

                    //　解体登録対象のデバイスを確認する
					int ret = this.ConfirmDevice(ref fdDev);

					// ConfirmDevice takes the device by ref and may replace it, so the result is
					// written back into DevInfoList at the row's tag index.
					this.fdInfo.DevInfoList[index] = fdDev;

					// 1 means confirmed: the device gets the LoginSuccess and FontRetrievedSuccess
					// bits. 0 means skipped. Any other value aborts the whole run.
					if (ret == 1)
					{	
						//　選択
						((FdDevInfo)this.fdInfo.DevInfoList[index]).Attribute |= (uint)DevInfoAttribute.LoginSuccess;
                        ((FdDevInfo)this.fdInfo.DevInfoList[index]).Attribute |= (uint)DevInfoAttribute.FontRetrievedSuccess;

                        //　少なくとも今回解体登録する機器が１つはあることをセットし、
                        //　ループ後の確認ウィンドウに進む
                        bOneDeviceSuccessful = true;
					}
					else if (ret == 0)
					{	
						//　未選択
						((FdDevInfo)this.fdInfo.DevInfoList[index]).Attribute &= ~((uint)DevInfoAttribute.LoginSuccess);
						// A skipped device's access is ended at once and it is dropped from
						// fdAddDevInfos, so the MultiEndDeviceAccess calls below do not end it a
						// second time.
						EndDeviceAccess(fdDev, 1, "", "");
						fdAddDevInfos.Remove(fdDev);
					}
					else
					{
						// Ends access on every device still open, including ones confirmed earlier
						// in this loop, then returns; the locks are released in finally.
						MultiEndDeviceAccess(fdAddDevInfos, 1, "", "");
						return;
					}
				}

				//　対象となる機器がなかった場合
				if (bOneDeviceSuccessful == false)
				{
					// No confirmed device: access is closed on the devices still open and the
					// dialog is never shown.
					MultiEndDeviceAccess(fdAddDevInfos, 1, "", "");
					return;
				}

                // The two lists were filled in step, so index i pairs each device's earlier CopyTo
                // result with the device object it came from.
                for (int i = 0; i < fdDevInfos.Count; i++)
                {
                    this.DeviceInfoChanged(fdDevInfos2[i], (FdDevInfo)fdDevInfos[i]);
                }

				//　フォント確定画面表示

				bool bRet = false;

				// The confirmation dialog reads the device and entry state from the shared fdInfo,
				// which was updated by the device loop above.
				ConfirmAddFontForm2 fontForm = new ConfirmAddFontForm2(this.fdInfo);

                bRet = fontForm.ShowDialog(this) == System.Windows.Forms.DialogResult.OK ? true : false;

				if (bRet == true)	//　フォント確定画面からOKボタン押下
				{
					// The error flag and list are reset before the per-device runs; nothing in
					// this method sets isExistError to true, so any errors come in through the
					// ErrorJobEvent handler hooked up below.
					this.isExistError = false;
					this.errDetailList = new TeldaDor.FdErrorDetailsJobCollection();

					foreach (FdDevInfo fdDev in this.fdInfo.DevInfoList)
					{
						// A device runs if it is already Selected or passed confirmation in this
						// run; a cancel further down clears Selected on all devices, so later
						// devices that only had Selected are then skipped.
						if (((fdDev.Attribute & FdFlags.Selected) != 0) ||
							((fdDev.Attribute & (uint)DevInfoAttribute.LoginSuccess) != 0))	
							//　全選択デバイスを解体登録対象にするか、注意を促してもデバイス情報が変わらずにOKを促したデバイス
						{
							// Selected is set only for this device's run and cleared again at the
							// end of the iteration.
							fdDev.Attribute |= FdFlags.Selected;
							DialogResult result = DialogResult.None;
							Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError,
									"[AddFontForm.AddFontFormCollectButtonClick] Add fonts/forms to device...");

                            // Polls whether another SDK thread is still running. With i = 3, 2 and
                            // 1 it checks up to three times and sleeps one second after the first
                            // two checks only, so it waits at most two seconds.
                            bool alive = true;
							for (int i = 3; i > 0; i--)
							{
                                alive = OpenAPISDKIFForm.IsThreadAlive();
								if (!alive || (i - 1 <= 0))
									break;
								System.Threading.Thread.Sleep(1000);
							}

							// If the other thread is still running, this device is treated as
							// cancelled and a warning names the currently connected device.
							if (alive)
							{
								Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError,
										"[AddFontForm.AddFontFormCollectButtonClick] Running the other thread.");
								MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg19") + "\n\n" +
									FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : " +
									this.fdInfo.GetCurConDevInfo().RegDevName,
									FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
									MessageBoxButtons.OK, MessageBoxIcon.Warning);
								result = DialogResult.Cancel;
							}
							else
							{
                                // Each qualifying device gets a fresh SDK form over the shared
                                // fdInfo; the result of its modal dialog decides how device access
                                // is ended below.
                                OpenAPISDKIFForm from = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.AddFontsCollectively);
                                from.ErrorJobEvent += new OpenAPISDKIFForm.ErrorJobToDeviceDelegete(
                                    this.errorJobToDeivceHandler);
								result = from.ShowDialog();
								from.Dispose();
							}
							// Cancel clears Selected on every device and ends this device's access
							// with code 2; any other result ends it with code 0.
							if (result == DialogResult.Cancel)
							{
								Trace.WriteLineIf(BaseForm.TrcSwitch.TraceWarning,
										"[AddFontForm.AddFontFormCollectButtonClick] Cancel to add font/form.");
								foreach (FdDevInfo dev in this.fdInfo.DevInfoList)
								{
									if ( (dev.Attribute & FdFlags.Selected) != 0 )
									{
										dev.Attribute &= ~FdFlags.Selected;
									}
								}
								EndDeviceAccess( fdDev, 2, "", "" );
							}
							else
							{
								Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
									"[AddFontForm.AddFontFormCollectButtonClick] Success to add font/form.");
								EndDeviceAccess( fdDev, 0, "", "" );
							}
							// Clearing Selected here keeps this device from running again, since
							// the loop checks the flag per device.
							fdDev.Attribute &= ~FdFlags.Selected;
						}
					}

					// The error list form is shown once, after all devices have run, and is
					// disposed even if showing it throws.
					if (this.isExistError == true)
					{
						ErrorJobListForm errorJobListForm = new ErrorJobListForm();
						errorJobListForm.ErrorCollection = errDetailList;
						errorJobListForm.IsAddOperate = true;
						try
						{
							errorJobListForm.ShowDialog(this);
						}
						finally
						{
							errorJobListForm.Dispose();
							errorJobListForm = null;
						}
					}
				}
				else	//　フォント確定画面からキャンセルボタン押下
				{
					// Cancel in the confirmation dialog: Selected is cleared on every device and
					// access is ended on all devices still open, with code 0.
					foreach (FdDevInfo fdDev in this.fdInfo.DevInfoList)
					{
						if ( (fdDev.Attribute & FdFlags.Selected) != 0 )
						{
							fdDev.Attribute &= ~FdFlags.Selected;
						}
					}
					// fdAddDevInfos has lost the skipped devices, so each open device is ended
					// exactly once here.
					MultiEndDeviceAccess(fdAddDevInfos, 0, "", "");
				}

				// Reached only when no exception was thrown before it; the early returns above
				// leave this method before fontForm is created.
				fontForm.Dispose();
            }
			catch (Exception exp)
			{
				// Errors are only traced and not shown to the user; device locks are still
				// released in finally.
				Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError, exp.ToString());
			}
			finally
			{
				// Every device locked in the loop is unlocked, whether it was confirmed, skipped
				// or aborted, and whether or not an exception was thrown.
				foreach (FdDevInfo fdDev in fdDevInfos)
				{
					this.EndDeviceLock(fdDev);
				}
			}
        }


        /// <summary>
        /// AddFontFormListViewをヘッダクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormListViewColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            try
            {
                // 画面更新
                this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

                // A second click on the same column sets -1, which makes the comparer sort
                // descending; clicking a different column sorts it ascending. Clicking column 2
                // three times gives ascending, descending, ascending.
                if (AddCollectivelyFontListClickColumn == e.Column)
                    AddCollectivelyFontListClickColumn = -1;
                else
                    AddCollectivelyFontListClickColumn = e.Column;

                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
						"[MainForm.AddFontFormListViewColumnClick] e.Column : " + e.Column);
                // The comparer reads the static field each time it compares, so the direction
                // follows the value set just above.
                this.AddFontFormListView.ListViewItemSorter = new AddFontFormListViewItemComparer(e.Column);
                // Sorting moves rows but keeps their Tag values, so edit and delete still index
                // the right entries.
                this.AddFontFormListView.Sort();
            }
            catch (Exception exp)
            {
                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError, exp.ToString());
            }
        }


        /// <summary>
        /// AddFontFormListViewSelectedInedexChanged選択されたアイテムが変わるごとの処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormListViewSelectedInedexChanged(object sender, System.EventArgs e)
        {
            // A change of selection decides whether edit and delete are enabled.
            try
            {
                // 画面更新
                this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
            }
            catch (Exception exp)
            {
                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError, exp.ToString());
            }
        }


        /// <summary>
        /// AddFontFormListViewRegDeviceをヘッダクリック時のイベント処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormRegDeviceListViewColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            try
            {
                // 画面更新
                this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);

                // Same toggle as the entry list: the same column twice switches to descending
                // through -1.
                if (AddCollectivelyDeviceListClickColumn == e.Column)
                    AddCollectivelyDeviceListClickColumn = -1;
                else
                    AddCollectivelyDeviceListClickColumn = e.Column;

                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceInfo,
					"[MainForm.AddFontFormRegDeviceListViewColumnClick] e.Column : " + e.Column);
                // The sort uses the device list's own static field, separate from the entry list's
                // field.
                this.AddFontFormRegDeviceListView.ListViewItemSorter = new AddFontFormRegDeviceListViewItemComparer(e.Column);
                this.AddFontFormRegDeviceListView.Sort();
            }
            catch (Exception exp)
            {
                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError, exp.ToString());
            }
        }


        /// <summary>
        /// AddFontFormRegDeviceListView選択されたアイテムが変わるごとの処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormRegDeviceListViewSelectedIndexChanged(object sender, System.EventArgs e)
        {
            try
            {
                // 画面更新
                this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
            }
            catch (Exception exp)
            {
                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError, exp.ToString());
            }
        }


        /// <summary>
        /// AddFontFormRegDeviceListView_ItemCheck登録デバイスでチェックを付けるごとの処理です。
        /// </summary>
        /// <param name="sender">イベント発生元</param>
        /// <param name="e">イベント引数</param>
        private void AddFontFormRegDeviceListView_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            try
            {
                // ItemCheck fires before the item's Checked value changes, so CheckedItems still
                // shows the old state and the edge cases must be passed explicitly.
                MainForm.CheckChange eCheckChange = MainForm.CheckChange.Normal;
                // Unchecking while exactly one item is checked means the last check is being
                // removed, so Off forces the collect button to disabled.
                if (e.NewValue == CheckState.Unchecked
                    && AddFontFormRegDeviceListView.CheckedItems.Count == 1)
                {
                    eCheckChange = MainForm.CheckChange.Off;
                }
                else if (e.NewValue == CheckState.Checked
                    && AddFontFormRegDeviceListView.CheckedItems.Count == 0)
                {
                    // Checking while none are checked is the first check; On lets the collect
                    // button turn on if at least one entry row exists, which the loop over the old
                    // state could not yet see.
                    eCheckChange = MainForm.CheckChange.On;
                }
                // 画面更新
                this.UpdateEnableControlAddCollectivelyModeTab(eCheckChange);
            }
            catch (Exception exp)
            {
                Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError, exp.ToString());
            }
        }


        private void AddFontFormRegDeviceListView_Enter(object sender, System.EventArgs e)
        {
            // Refreshes the buttons whenever the device list gets focus.
            this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
        }
        #endregion イベントハンドラ
        #region プライベートメソッド

        /// <summary>
        /// 画面にFDL情報を反映します
        /// </summary>
        private void SetDataTuGui()
        {
            // Resetting both fields makes the next column click on either list sort ascending.
            BulkAddMainForm.AddCollectivelyDeviceListClickColumn = -1;
            BulkAddMainForm.AddCollectivelyFontListClickColumn = -1;

            // This title replaces the one set from resources in myFormResourceSetting.
            this.Text = FdResource.GetString("TeldaDor_String_TITLEMessageBox");

            //　解体登録タブ
            //　デバイスリストビューの作成
            this.InitializeAddCollectivelyModeRegDevListView();
            //　フォント／フォーム一時登録リストビューの作成
            this.InitializeAddCollectivelyModeAddFontFormListView();
            //　解体登録タブの表示を更新
            this.UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange.Normal);
        }


        /// <summary>
        /// 解体登録タブのRegDeviceListViewを作成します。
        /// </summary>
        private void InitializeAddCollectivelyModeRegDevListView()
        {
            // Clear removes columns as well as items, so the headers are added again below on
            // every rebuild.
            this.AddFontFormRegDeviceListView.Clear();

            //　見出しの作成
			string[] listItems = new string[]{ FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),
                                               FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3"),};
			// 各カラムの設定
			int[] width = new int[]{ 240, 120, };

			// Two columns: device name and address, with widths 240 and 120.
			for (int i = 0; i < 2; i++)
			{
                this.AddFontFormRegDeviceListView.Columns.Add(new ColumnHeader());
                this.AddFontFormRegDeviceListView.Columns[i].Text = listItems[i];
                this.AddFontFormRegDeviceListView.Columns[i].Width = width[i];
            }

            //　デバイスリストビュー作成
            for (int i = 0; i < fdInfo.DevInfoList.Count; i++)
            {
                FdDevInfo fdDevInfo = (FdDevInfo)fdInfo.DevInfoList[i];
                ListViewItem lvi = new ListViewItem();

                lvi = this.AddFontFormRegDeviceListView.Items.Add(fdDevInfo.RegDevName);
                // The DNS name is shown when set; otherwise the IP address is shown.
                if (fdDevInfo.DnsName != null)
                    lvi.SubItems.Add(fdDevInfo.DnsName);
                else
                    lvi.SubItems.Add(fdDevInfo.IpAddress);
                // The tag is the index into DevInfoList that the collect button later reads back
                // with Convert.ToInt32.
                lvi.Tag = i;
            }
        }


        /// <summary>
        /// 解体登録タブのAddFontFormListViewを作成します。
        /// </summary>
        private void InitializeAddCollectivelyModeAddFontFormListView()
        {
            // Clear drops columns, items and their tags; the rebuild below recreates all three
            // from DevFontInfoList2.
            this.AddFontFormListView.Clear();

            //見出しの作成
            string[] list1 = new string[]{ FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01"),
                                          FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02"),
                                          FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03"),
                                          FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04"),
                                          FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05"),};
			// 各カラムの設定
			int[] width = new int[]{ 60, 60, 120, 60, 60, };

			// Five columns in the order PDL, type, file name, ID and storage location, matching
			// the header strings above.
			for (int i = 0; i < 5; i++)
			{
                this.AddFontFormListView.Columns.Add(new ColumnHeader());
                this.AddFontFormListView.Columns[i].Text = list1[i];
                this.AddFontFormListView.Columns[i].Width = width[i];
            }

            //　フォント／フォーム登録リストビュー作成
            for (int i = 0; i < this.fdInfo.DevFontInfoList2.Count; i++)
            {
                FdDevFontInfo fdDevFontInfo = (FdDevFontInfo)this.fdInfo.DevFontInfoList2[i];
                // Entries not flagged Adding are left out of the view, but i still advances, so
                // tags keep matching the positions in the full list.
                if (fdDevFontInfo.ExecFlags == FdExecFlags.Adding)
                {
                    //リストビューのアイテムのインスタンスを作成
                    ListViewItem lvi = new ListViewItem();

                    lvi = this.AddFontFormListView.Items.Add(FdResource.GetPDLTypeToString(fdDevFontInfo.PdlType));
                    lvi.SubItems.Add(FdResource.GetFileTypeToString(fdDevFontInfo.FileType));
                    lvi.SubItems.Add(Path.GetFileName(fdDevFontInfo.Name));
                    // PS entries show a placeholder in the ID column instead of a number.
                    if (fdDevFontInfo.PdlType == FdPdlType.PS)
                        lvi.SubItems.Add(FdResource.GetListViewSpaceChar());
                    else
                    {
                        // IDs are shown as absolute values, so -12 appears as 12, matching the
                        // validation and the error text.
                        int id = (fdDevFontInfo.Id < 0 ? -fdDevFontInfo.Id : fdDevFontInfo.Id);
                        lvi.SubItems.Add(id.ToString());
                    }
                    lvi.SubItems.Add(FdResource.GetSourceToString(fdDevFontInfo.Source));
                    // The tag holds the position in the backing list; Edit and Delete rely on it.
                    lvi.Tag = i;
                    // Any empty cell is shown as "-", for example a file name that resolves to an
                    // empty string.
                    for (int j = 0; j < lvi.SubItems.Count; j++)
                    {
                        if (lvi.SubItems[j].Text == "") lvi.SubItems[j].Text = "-";
                    }
                }
            }
        }


        /// <summary>
        /// 解体登録タブのコントロールの表示を変更します。
        /// </summary>
        /// <param name="eCheckChange">登録デバイスリストのチェック状態が変わった時の状態変数</param>
        private void UpdateEnableControlAddCollectivelyModeTab(MainForm.CheckChange eCheckChange)
        {
            // フォント／フォームリストビューが選択状態か
            ListView.SelectedListViewItemCollection slviciRegDev
                                                    = AddFontFormListView.SelectedItems;
            // Edit and delete need exactly one selected entry; with MultiSelect off, this means
            // any selection.
            if (slviciRegDev.Count == 1)
            {
                this.EditAddFontFormListButton.Enabled = true;
                this.DeleteAddFontFormListButton.Enabled = true;
            }
            else
            {
                this.EditAddFontFormListButton.Enabled = false;
                this.DeleteAddFontFormListButton.Enabled = false;
            }

            //　フォント／フォームが２５６件未満の場合、ボタンを使用可能にする
            ListView.ListViewItemCollection lvicAddFontForm = this.AddFontFormListView.Items;
            // At 256 or more rows, both add and import are disabled; below that both are enabled,
            // whatever an earlier handler set.
            if (lvicAddFontForm.Count >= 256)
            {
                this.AddFontFormListButton.Enabled = false;
                this.ImportAddFontFormListButton.Enabled = false;
            }
            else
            {
                this.AddFontFormListButton.Enabled = true;
                this.ImportAddFontFormListButton.Enabled = true;
            }

            //　登録デバイスが１つ以上ある場合
            //　全選択ボタン・全解除ボタンを使用可能にし、カウント０なら活性状態にする
            if (0 < this.AddFontFormRegDeviceListView.Items.Count)
            {
                // Select all and clear all are enabled whenever the device list has at least one
                // row, checked or not.
                this.SelectAllAddDeviceListButton.Enabled = true;
                this.ClearAllAddDeviceListButton.Enabled = true;
            }
            else
            {
                this.SelectAllAddDeviceListButton.Enabled = false;
                this.ClearAllAddDeviceListButton.Enabled = false;
            }

            //　登録デバイスに１つ以上、チェックが付いているか
            bool isSelect = false;
            foreach (ListViewItem lvi in this.AddFontFormRegDeviceListView.Items)
            {
                if (lvi.Checked == true)
                {
                    // 検出フォント／フォームが０の場合にデバイス選択しても
                    // 「確定」できない仕様に対応 2008.6.25
                    if( 0 >= this.AddFontFormListView.Items.Count )
                        break;
                    // isSelect is true only when at least one device is checked and the entry list
                    // has at least one row; with no entries the loop stops at the first checked
                    // device and isSelect stays false.
                    isSelect = true;
                    break;
                }
            }

            // Off always disables collect. Otherwise collect is enabled if isSelect is true, or if
            // this is the first check and entries exist. Example: no device checked, 3 entries,
            // ItemCheck passes On, so collect is enabled.
            if (eCheckChange == MainForm.CheckChange.Off)				//　最後のチェックを外した場合
            {
                this.AddFontFormCollectButtobutton.Enabled = false;
            }
            else if (isSelect == true										//　経過に関係なくチェックがつくなら
                     || (eCheckChange == MainForm.CheckChange.On       	//　最初のデバイスにチェックなら
                         && 0 < this.AddFontFormListView.Items.Count))	//　かつフォント・フォームが１つ以上登録されているならTrue
            {
                this.AddFontFormCollectButtobutton.Enabled = true;
            }
            else
            {
                this.AddFontFormCollectButtobutton.Enabled = false;
            }
        }


        /// <summary>
        /// エラー情報のフォント検索結果を表示用文字列に置き換えます。
        /// </summary>
        /// <param name="devFontInfo">解体登録対象フォント／フォーム情報</param>
        /// <returns>表示用解体登録対象フォント／フォーム情報</returns>
        private string GetAddErrorFontInfo(FdDevFontInfo devFontInfo)
        {
            // The block begins with two newlines so it sits below the message text it is appended
            // to, with one "header : value" line for each field.
            String ret = "\n\n";

            //　PDL
            ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader01") + " : ";
            // Only PCL5 and PS have names; any other PDL value is shown as "-".
            if (devFontInfo.PdlType == FdPdlType.PCL5)
                ret += FdResource.GetString("TeldaDor_String_MNPCL");
            else if (devFontInfo.PdlType == FdPdlType.PS)
                ret += FdResource.GetString("TeldaDor_String_MNPostScript");
            else
                ret += "-";
            ret += "\n";

            //　種別
            ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader02") + " : ";
            if (devFontInfo.FileType == FdFileType.Font)
                ret += FdResource.GetString("TeldaDor_String_MNFont");
            else if (devFontInfo.FileType == FdFileType.Macro)
                ret += FdResource.GetString("TeldaDor_String_MNForm");
            else
                ret += "-";
            ret += "\n";

            //　フォント/フォーム名
            ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader03") + " : ";
            // A null or empty name is shown as "-"; otherwise the full path is shown, not only the
            // file name as in the list view.
            if (devFontInfo.Name == null || devFontInfo.Name == "")
                ret += "-";
            else
                ret += devFontInfo.Name;
            ret += "\n";

            //　ID
            ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader04") + " : ";
            // The ID is shown only for PCL5, as an absolute value; for every other PDL it is "-".
            if (devFontInfo.PdlType == FdPdlType.PCL5)
                ret += Convert.ToString(Math.Abs(devFontInfo.Id));
            else
                ret += "-";
            ret += "\n";

            //　格納先
            ret += FdResource.GetString("TeldaDor_String_ADFAddFontVHeader05") + " : ";
            if (devFontInfo.Source == FdSource.Hdd)
                ret += FdResource.GetString("TeldaDor_String_MNHDD");
            else if (devFontInfo.Source == FdSource.Ram)
                ret += FdResource.GetString("TeldaDor_String_MNRAM");
            else
                ret += "-";
            ret += "\n";

            // Example for a PCL5 font with ID -3 stored on HDD: the ID line reads "3" and the
            // storage line shows the HDD string.
            return ret;
        }
#endregion プライベートメソッド


        #region 子クラス

        #region class AddFontFormListViewItemComparer
        /// <summary>
        /// ListViewItemのソートに使用する比較クラスです。
        /// </summary>
        private class AddFontFormListViewItemComparer : System.Collections.IComparer
        {
            /// <summary>
            /// Index of the sub-item compared; 0 is the first column.
            /// </summary>
            private int col;

            /// <summary>
            /// ListViewItemComparerクラスのデフォルトコンストラクタです。
            /// </summary>
            public AddFontFormListViewItemComparer()
            {
                // Column 0 is the default when no column is given.
                col = 0;
            }

            /// <summary>
            /// ListViewItemComparerクラスのコンストラクタです。
            /// </summary>
            /// <param name="column">ソート対象カラムの位置を表す整数</param>
            public AddFontFormListViewItemComparer(int column)
            {
                // The column comes from ColumnClickEventArgs.Column of the header that was
                // clicked.
                col = column;
            }

            /// <summary>
            /// ソート方法を指定した２つのオブジェクトを比較します。
            /// </summary>
            /// <param name="x">比較対象オブジェクト</param>
            /// <param name="y">比較対象オブジェクト</param>
            /// <returns> Compare は同じ型の 2 つのオブジェクトを比較し、1 つが他のオブジェクトより小さいか、等しいか、または大きいかを示す値を返します。</returns>
            public int Compare(object x, object y)
            {
                try
                {
                    // If either item lacks the column, the two are treated as equal (0). The sign
                    // is flipped when the static field is -1, giving descending order; string
                    // comparison uses String.Compare, so numbers such as IDs sort as text ("10"
                    // before "9").
                    if (col < ((ListViewItem)x).SubItems.Count && col < ((ListViewItem)y).SubItems.Count)
                        if (BulkAddMainForm.AddCollectivelyFontListClickColumn == -1)
                            return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
                        else
                            return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
                    else
                        return 0;
                }
                catch (Exception e)
                {
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError,
						e.ToString());
                    return 0;
                }
            }
        }
        #endregion class AddFontFormListViewItemComparer


        #region class AddFontFormRegDeviceListViewItemComparer
        /// <summary>
        /// ListViewItemのソートに使用する比較クラスです。
        /// </summary>
        private class AddFontFormRegDeviceListViewItemComparer : System.Collections.IComparer
        {
            /// <summary>
            /// Index of the sub-item compared in the device list.
            /// </summary>
            private int col;

            /// <summary>
            /// ListViewItemComparerクラスのデフォルトコンストラクタです。
            /// </summary>
            public AddFontFormRegDeviceListViewItemComparer()
            {
                col = 0;
            }

            /// <summary>
            /// ListViewItemComparerクラスのコンストラクタです。
            /// </summary>
            /// <param name="column">ソート対象カラムの位置を表す整数</param>
            public AddFontFormRegDeviceListViewItemComparer(int column)
            {
                col = column;
            }

            /// <summary>
            /// ソート方法を指定した２つのオブジェクトを比較します。
            /// </summary>
            /// <param name="x">比較対象オブジェクト</param>
            /// <param name="y">比較対象オブジェクト</param>
            /// <returns> Compare は同じ型の 2 つのオブジェクトを比較し、1 つが他のオブジェクトより小さいか、等しいか、または大きいかを示す値を返します。</returns>
            public int Compare(object x, object y)
            {
                try
                {
                    // Same rule as the entry comparer, but the direction comes from
                    // AddCollectivelyDeviceListClickColumn: -1 negates the comparison, and a
                    // missing column compares as equal.
                    if (col < ((ListViewItem)x).SubItems.Count && col < ((ListViewItem)y).SubItems.Count)
                        if (AddCollectivelyDeviceListClickColumn == -1)
                            return -String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
                        else
                            return String.Compare(((ListViewItem)x).SubItems[col].Text, ((ListViewItem)y).SubItems[col].Text);
                    else
                        return 0;
                }
                catch (Exception e)
                {
                    Trace.WriteLineIf(BaseForm.TrcSwitch.TraceError,
						e.ToString());
                    return 0;
                }
            }
        }
        #endregion class AddFontFormRegDeviceListViewItemComparer

        #endregion 子クラス

        private void lklHelp_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            // Opens a fixed help topic for this dialog; the F1 help set up by helpProvider1 is
            // separate.
            FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page11);
        }

		/// <summary>
		/// このフォームとコントロールのToolTipリソースを設定する
		/// </summary>
		private void myFormResourceSetting()
		{
			// Delays are in milliseconds: the tooltip shows after 1 s, stays 5 s, and reappears
			// after 0.5 s when moving between controls; ShowAlways shows tooltips even when the
			// form is not active.
			this.toolTip1.AutoPopDelay = 5000;
			this.toolTip1.InitialDelay = 1000;
			this.toolTip1.ReshowDelay = 500;
			this.toolTip1.ShowAlways = true;

			// The type's full name is used as the resource key for the title and, below, as the
			// key prefix for each control's text and tooltip.
			this.Text = FdResource.GetString(this.GetType().ToString());
			//　このウィンドウのコントロールToolTip設定
			FdResource.ResourceSetting(this.Controls, this.toolTip1, this.GetType().ToString());
		}
    }

}
