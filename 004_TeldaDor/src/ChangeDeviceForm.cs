using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Text;






#if Restruction_Faz
using KMFnt2Data;
#else
using DataContainer;
using DataContainer.BinaryData;
#endif







namespace TeldaDor
{
	/// <summary>
	/// Summary description for ChangeDeviceForm.
	/// </summary>
	public class ChangeDeviceForm : Form
	{
		private static readonly int maxList = 256;

		/// <summary>
		/// 複写機情報
		/// </summary>
		private static FdInfo fdInfo ;

        private Button SelectDeviceHelpButton;
        private Button SelectDeviceCancelButton;
        private Button SelectDeviceOKButton;
        private GroupBox SelectDeviceGroupBox;
        private Label SelectModeLabel;
        private ComboBox SelectModeComboBox;
        private TabControl SelectModeTabControl;
        private TabPage SearchReaultTabPage;
        private TabPage RegDeviceTabPage;
        private ListView RegDeviceListView;
        private Button RegDeviceSettingButton;
        private Button RefreshDeviceListButton;
        private ListView SearchDeviceListView;
        private Button AutoDetectRangeSettingButton;
        private CheckBox AddRegListCheckBox;


		/// <summary>
		/// Required designer variable.
		/// </summary>
		private Container components = null;

		public 	ChangeDeviceForm( FdInfo f )
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            try
            {
                this.SelectModeComboBox.Items.Add(FdResource.GetString("TeldaDor_String_CDSelectMode1"));
                this.SelectModeComboBox.Items.Add(FdResource.GetString("TeldaDor_String_CDSelectMode2"));

                fdInfo = f;

                ///////////////////////////////////////////////////////////////////////////////////////
                // ソートのカラムを初期化する(条件を削除したいときは、-1を設定する) //
                ///////////////////////////////////////////////////////////////////////////////////////
                ClickColumn = -1;
                this.SelectModeComboBox.SelectedIndex = (int)this.GetInitializeSelectMode();
                if (MainForm.bPlugInStart == false)
                {
                    this.AddRegListCheckBox.Checked = true;
                }
                // タブを使うのはやめたので、タブを見えないようにしておくか。。。
                this.SelectModeTabControl.SizeMode = TabSizeMode.Fixed;
                this.SelectModeTabControl.ItemSize = new System.Drawing.Size(0, 1);
                this.InitializeChangeDeviceFrom();
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
            }
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) 
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChangeDeviceForm));
            this.SelectDeviceHelpButton = new System.Windows.Forms.Button();
            this.SelectDeviceCancelButton = new System.Windows.Forms.Button();
            this.SelectDeviceOKButton = new System.Windows.Forms.Button();
            this.SelectDeviceGroupBox = new System.Windows.Forms.GroupBox();
            this.SelectModeTabControl = new System.Windows.Forms.TabControl();
            this.SearchReaultTabPage = new System.Windows.Forms.TabPage();
            this.AddRegListCheckBox = new System.Windows.Forms.CheckBox();
            this.SearchDeviceListView = new System.Windows.Forms.ListView();
            this.AutoDetectRangeSettingButton = new System.Windows.Forms.Button();
            this.RefreshDeviceListButton = new System.Windows.Forms.Button();
            this.RegDeviceTabPage = new System.Windows.Forms.TabPage();
            this.RegDeviceSettingButton = new System.Windows.Forms.Button();
            this.RegDeviceListView = new System.Windows.Forms.ListView();
            this.SelectModeLabel = new System.Windows.Forms.Label();
            this.SelectModeComboBox = new System.Windows.Forms.ComboBox();
            this.SelectDeviceGroupBox.SuspendLayout();
            this.SelectModeTabControl.SuspendLayout();
            this.SearchReaultTabPage.SuspendLayout();
            this.RegDeviceTabPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // SelectDeviceHelpButton
            // 
            resources.ApplyResources(this.SelectDeviceHelpButton, "SelectDeviceHelpButton");
            this.SelectDeviceHelpButton.Name = "SelectDeviceHelpButton";
            this.SelectDeviceHelpButton.Click += new System.EventHandler(this.SelectDeviceHelpButtonClick);
            // 
            // SelectDeviceCancelButton
            // 
            this.SelectDeviceCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.SelectDeviceCancelButton, "SelectDeviceCancelButton");
            this.SelectDeviceCancelButton.Name = "SelectDeviceCancelButton";
            this.SelectDeviceCancelButton.Click += new System.EventHandler(this.SelectDeviceCancelButtonClick);
            // 
            // SelectDeviceOKButton
            // 
            resources.ApplyResources(this.SelectDeviceOKButton, "SelectDeviceOKButton");
            this.SelectDeviceOKButton.Name = "SelectDeviceOKButton";
            this.SelectDeviceOKButton.Click += new System.EventHandler(this.SelectDeviceOKButtonClick);
            // 
            // SelectDeviceGroupBox
            // 
            this.SelectDeviceGroupBox.Controls.Add(this.SelectModeTabControl);
            this.SelectDeviceGroupBox.Controls.Add(this.SelectModeLabel);
            this.SelectDeviceGroupBox.Controls.Add(this.SelectModeComboBox);
            resources.ApplyResources(this.SelectDeviceGroupBox, "SelectDeviceGroupBox");
            this.SelectDeviceGroupBox.Name = "SelectDeviceGroupBox";
            this.SelectDeviceGroupBox.TabStop = false;
            // 
            // SelectModeTabControl
            // 
            resources.ApplyResources(this.SelectModeTabControl, "SelectModeTabControl");
            this.SelectModeTabControl.Controls.Add(this.SearchReaultTabPage);
            this.SelectModeTabControl.Controls.Add(this.RegDeviceTabPage);
            this.SelectModeTabControl.Name = "SelectModeTabControl";
            this.SelectModeTabControl.SelectedIndex = 0;
            this.SelectModeTabControl.TabStop = false;
            // 
            // SearchReaultTabPage
            // 
            this.SearchReaultTabPage.Controls.Add(this.AddRegListCheckBox);
            this.SearchReaultTabPage.Controls.Add(this.SearchDeviceListView);
            this.SearchReaultTabPage.Controls.Add(this.AutoDetectRangeSettingButton);
            this.SearchReaultTabPage.Controls.Add(this.RefreshDeviceListButton);
            resources.ApplyResources(this.SearchReaultTabPage, "SearchReaultTabPage");
            this.SearchReaultTabPage.Name = "SearchReaultTabPage";
            // 
            // AddRegListCheckBox
            // 
            resources.ApplyResources(this.AddRegListCheckBox, "AddRegListCheckBox");
            this.AddRegListCheckBox.Name = "AddRegListCheckBox";
            // 
            // SearchDeviceListView
            // 
            resources.ApplyResources(this.SearchDeviceListView, "SearchDeviceListView");
            this.SearchDeviceListView.FullRowSelect = true;
            this.SearchDeviceListView.GridLines = true;
            this.SearchDeviceListView.MultiSelect = false;
            this.SearchDeviceListView.Name = "SearchDeviceListView";
            this.SearchDeviceListView.UseCompatibleStateImageBehavior = false;
            this.SearchDeviceListView.View = System.Windows.Forms.View.Details;
            this.SearchDeviceListView.SelectedIndexChanged += new System.EventHandler(this.SearchDeviceListViewSelectedIndexChanged);
            this.SearchDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.SearchDeviceListViewColumnClick);
            // 
            // AutoDetectRangeSettingButton
            // 
            resources.ApplyResources(this.AutoDetectRangeSettingButton, "AutoDetectRangeSettingButton");
            this.AutoDetectRangeSettingButton.Name = "AutoDetectRangeSettingButton";
            this.AutoDetectRangeSettingButton.Click += new System.EventHandler(this.AutoDetectRangeSettingButtonClick);
            // 
            // RefreshDeviceListButton
            // 
            resources.ApplyResources(this.RefreshDeviceListButton, "RefreshDeviceListButton");
            this.RefreshDeviceListButton.Name = "RefreshDeviceListButton";
            this.RefreshDeviceListButton.Click += new System.EventHandler(this.RefreshDeviceListButtonClick);
            // 
            // RegDeviceTabPage
            // 
            this.RegDeviceTabPage.Controls.Add(this.RegDeviceSettingButton);
            this.RegDeviceTabPage.Controls.Add(this.RegDeviceListView);
            resources.ApplyResources(this.RegDeviceTabPage, "RegDeviceTabPage");
            this.RegDeviceTabPage.Name = "RegDeviceTabPage";
            // 
            // RegDeviceSettingButton
            // 
            resources.ApplyResources(this.RegDeviceSettingButton, "RegDeviceSettingButton");
            this.RegDeviceSettingButton.Name = "RegDeviceSettingButton";
            this.RegDeviceSettingButton.Click += new System.EventHandler(this.RegDeviceSettingButtonClick);
            // 
            // RegDeviceListView
            // 
            resources.ApplyResources(this.RegDeviceListView, "RegDeviceListView");
            this.RegDeviceListView.FullRowSelect = true;
            this.RegDeviceListView.GridLines = true;
            this.RegDeviceListView.HideSelection = false;
            this.RegDeviceListView.MultiSelect = false;
            this.RegDeviceListView.Name = "RegDeviceListView";
            this.RegDeviceListView.UseCompatibleStateImageBehavior = false;
            this.RegDeviceListView.View = System.Windows.Forms.View.Details;
            this.RegDeviceListView.SelectedIndexChanged += new System.EventHandler(this.RegDeviceListViewSelectedIndexChanged);
            this.RegDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.RegDeviceListViewColumnClick);
            // 
            // SelectModeLabel
            // 
            resources.ApplyResources(this.SelectModeLabel, "SelectModeLabel");
            this.SelectModeLabel.Name = "SelectModeLabel";
            // 
            // SelectModeComboBox
            // 
            resources.ApplyResources(this.SelectModeComboBox, "SelectModeComboBox");
            this.SelectModeComboBox.Name = "SelectModeComboBox";
            this.SelectModeComboBox.SelectionChangeCommitted += new System.EventHandler(this.SelectModeComboBoxSelectionChangeCommitted);
            // 
            // ChangeDeviceForm
            // 
            this.AcceptButton = this.SelectDeviceOKButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.SelectDeviceCancelButton;
            this.Controls.Add(this.SelectDeviceHelpButton);
            this.Controls.Add(this.SelectDeviceCancelButton);
            this.Controls.Add(this.SelectDeviceOKButton);
            this.Controls.Add(this.SelectDeviceGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ChangeDeviceForm";
            this.Load += new System.EventHandler(this.ChangeDeviceForm_Load);
            this.SelectDeviceGroupBox.ResumeLayout(false);
            this.SelectModeTabControl.ResumeLayout(false);
            this.SearchReaultTabPage.ResumeLayout(false);
            this.RegDeviceTabPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion







		/// <summary>
		/// 初期の選択モードを返す
		/// </summary>
		private SelectDeviceMode GetInitializeSelectMode()
		{
            try
            {
                if (fdInfo.CountRegDevInfo() == 0)
                {
                    return SelectDeviceMode.AutoDevice;
                }
                else
                {
                    return SelectDeviceMode.RegDevice;
                }
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
                return SelectDeviceMode.AutoDevice;
            }
		}

		/// <summary>
		/// この画面を初期化する
		/// </summary>
		private void InitializeChangeDeviceFrom()
		{
            try
            {
                this.SelectModeTabControl.TabPages.Clear();
                if (this.SelectModeComboBox.SelectedIndex == 0)
                {
                    this.SelectModeTabControl.TabPages.Add(this.SearchReaultTabPage);
                }
                else
                {
                    this.SelectModeTabControl.TabPages.Add(this.RegDeviceTabPage);
                }
                InitializeSelectDeviceList();
                UpdateEnableControl();
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
            }
        }

		/// <summary>
		/// この画面の機器一覧を初期化する
		/// </summary>
		private void InitializeSelectDeviceList()
		{
            try
            {
                if (this.SelectModeComboBox.SelectedIndex == 0)
                {
                    //////////////////////////////////////////////////////////////////////////////
                    // 機器一覧を実行するための初期化処理
                    //////////////////////////////////////////////////////////////////////////////
                    this.SearchDeviceListView.Clear();
                    string[] columnHeaderTexts = new String[2];
                    columnHeaderTexts[0] = FdResource.GetString("TeldaDor_String_CDSearchLVHeader2");
                    columnHeaderTexts[1] = FdResource.GetString("TeldaDor_String_CDSearchLVHeader1");
                    int[] columnHeaderWidth = new int[2];
                    columnHeaderWidth[0] = 220;
                    columnHeaderWidth[1] = 100;
                    for (int i = 0; i < 2; i++)
                    {
                        this.SearchDeviceListView.Columns.Add(new ColumnHeader());
                        this.SearchDeviceListView.Columns[i].Text = columnHeaderTexts[i];
                        this.SearchDeviceListView.Columns[i].Width = columnHeaderWidth[i];
                    }

                    ///////////////////////////////////////////////////////////////////////////////
                    // 機器一覧を画面に表示する
                    ///////////////////////////////////////////////////////////////////////////////
                    for (int i = 0; i < fdInfo.SrchDevInfoList.Count; i++)
                    {
                        FdDevInfo devInfo = (FdDevInfo)fdInfo.SrchDevInfoList[i];
                        ListViewItem listViewItem = new ListViewItem();

                        listViewItem = this.SearchDeviceListView.Items.Add(devInfo.ModelName);
                        listViewItem.SubItems.Add(devInfo.IpAddress);
                        listViewItem.Tag = i;
                    }
                }
                else
                {
                    //////////////////////////////////////////////////////////////////////////////
                    // 機器一覧を実行するための初期化処理
                    //////////////////////////////////////////////////////////////////////////////
                    this.RegDeviceListView.Clear();
                    string[] columnHeaderTexts = new String[2];
                    columnHeaderTexts[0] = FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1");
                    columnHeaderTexts[1] = FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3");
                    int[] columnHeaderWidth = new int[2];
                    columnHeaderWidth[0] = 220;
                    columnHeaderWidth[1] = 100;
                    for (int i = 0; i < 2; i++)
                    {
                        this.RegDeviceListView.Columns.Add(new ColumnHeader());
                        this.RegDeviceListView.Columns[i].Text = columnHeaderTexts[i];
                        this.RegDeviceListView.Columns[i].Width = columnHeaderWidth[i];
                    }

                    ///////////////////////////////////////////////////////////////////////////////
                    // 機器一覧を画面に表示する
                    ///////////////////////////////////////////////////////////////////////////////
                    for (int i = 0; i < fdInfo.DevInfoList.Count; i++)
                    {
                        FdDevInfo devInfo = (FdDevInfo)fdInfo.DevInfoList[i];
                        if (((devInfo.Attribute & (uint)FdDevInfo.eAttribute.laNew) != 0) ||
                            ((devInfo.Attribute & (uint)FdDevInfo.eAttribute.laExist) != 0))
                        {
                            if ((devInfo.Attribute & (uint)FdDevInfo.eAttribute.laDelete) == 0)
                            {
                                ListViewItem listViewItem = new ListViewItem();

                                listViewItem = this.RegDeviceListView.Items.Add(devInfo.RegDevName);
                                if (devInfo.DnsName != null)
                                {
                                    listViewItem.SubItems.Add(devInfo.DnsName);
                                }
                                else
                                {
                                    listViewItem.SubItems.Add(devInfo.IpAddress);
                                }
                                listViewItem.Tag = i;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
            }
        }

		private void UpdateEnableControl()
		{
            try
            {
                ListView.SelectedListViewItemCollection selectedDevItem;
                if (this.SelectModeComboBox.SelectedIndex == 0)
                {
                    selectedDevItem = this.SearchDeviceListView.SelectedItems;
                    if (selectedDevItem.Count == 1)
                    {
                        this.SelectDeviceOKButton.Enabled = true;
                    }
                    else
                    {
                        this.SelectDeviceOKButton.Enabled = false;
                    }
                    int validDeviceNum = 0;
                    foreach (FdDevInfo devInfo in fdInfo.DevInfoList)
                    {
                        if (devInfo.Attribute == 1u)
                        {
                            validDeviceNum++;
                        }
                    }
                    if (validDeviceNum < maxList)
                    {
                        this.AddRegListCheckBox.Enabled = true;
                    }
                    else
                    {
                        this.AddRegListCheckBox.Enabled = false;
                    }
                }
                else
                {
                    selectedDevItem = this.RegDeviceListView.SelectedItems;
                    if (selectedDevItem.Count == 1)
                    {
                        this.SelectDeviceOKButton.Enabled = true;
                    }
                    else
                    {
                        this.SelectDeviceOKButton.Enabled = false;
                    }
                }
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
            }
		}

		private void SelectModeComboBoxSelectionChangeCommitted(object sender, System.EventArgs e)
		{
            try
            {
                ChangeDeviceForm.ClickColumn = -1;
                this.InitializeChangeDeviceFrom();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void RefreshDeviceListButtonClick(object sender, System.EventArgs e)
		{
            try
            {
                DialogResult retVal = DialogResult.Cancel;

                ///////////////////////////////////////////////////////////////////////////////
                // OpenAPISDKIF_FORMフォームの初期化
                ///////////////////////////////////////////////////////////////////////////////
                if (OpenAPISDKIFForm.IsThreadAlive())
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg18"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    retVal = DialogResult.Cancel;
                }
                else
                {
                    OpenAPISDKIFForm f = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.Search);
                    retVal = f.ShowDialog();
                    f.Dispose();
                }

                if (retVal == DialogResult.Cancel)
                {
                    Trace.WriteLineIf(trcSwitch.TraceWarning,
                        "[ChangeDeviceForm.RefreshDeviceListButtonClick] Cancel to search.");
                    ///////////////////////////////////////////////////////////////////////////////
                    // 機器検索の抽出機器リストをクリアする
                    ///////////////////////////////////////////////////////////////////////////////
                    fdInfo.ClearDiscoveryingDevInfo();
                }
                else
                {
                    Trace.WriteLineIf(trcSwitch.TraceInfo, "[ChangeDeviceForm.RefreshDeviceListButtonClick] Success to search.");
                    this.InitializeSelectDeviceList();
                }
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void AutoDetectRangeSettingButtonClick(object sender, System.EventArgs e)
		{
            try
            {
                bool retVal = false;
                SearchRangeListForm dialog = new SearchRangeListForm(fdInfo);
                retVal = (dialog.ShowDialog() == DialogResult.OK);
                if (retVal == true)
                {
                    Trace.WriteLineIf(trcSwitch.TraceInfo, "[ChangeDeviceForm.RefreshDeviceListButtonClick] Save the search setting...");
                }
                dialog.Dispose();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void RegDeviceSettingButtonClick(object sender, System.EventArgs e)
		{
            try
            {
                bool retVal = false;

                ///////////////////////////////////////////////////////////////////////////////
                // ディープコピー
                ///////////////////////////////////////////////////////////////////////////////
                ArrayList devInfoBuf = new ArrayList();
                foreach (FdDevInfo devInfo in fdInfo.DevInfoList)
                {
                    devInfoBuf.Add(devInfo.CopyTo());
                }
                {
                    RegDeviceForm dialog = new RegDeviceForm(fdInfo, devInfoBuf);
                    retVal = (dialog.ShowDialog() == DialogResult.OK);
                    if (retVal == true)
                    {
                        ///////////////////////////////////////////////////////////////////////////
                        // コピー
                        ///////////////////////////////////////////////////////////////////////////
                        fdInfo.DevInfoList = devInfoBuf;
                        //		さらに、その、機器情報[FdDevInfo]の削除対象のフラグをみて、レジストリから機器を削除する。
                        fdInfo.ClearRegDevInfoDEL();
                        fdInfo.DevInfoListToBinData();
                        fdInfo.BinData.SetFdDataToBinRegistryKey();
                        this.InitializeSelectDeviceList();
                        this.UpdateEnableControl();
                    }
                    dialog.Dispose();
                }
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

        private void SelectDeviceHelpButtonClick(object sender, System.EventArgs e)
        {
            try
            {
                FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page4);
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void SelectDeviceOKButtonClick(object sender, System.EventArgs e)
		{
            try
            {
                ListView.SelectedListViewItemCollection selectedDevItem;

                if (this.SelectModeComboBox.SelectedIndex == 0)
                {
                    selectedDevItem = this.SearchDeviceListView.SelectedItems;
                }
                else
                {
                    selectedDevItem = this.RegDeviceListView.SelectedItems;
                }

                if (selectedDevItem.Count == 1)
                {
                    // 接続を切る前にポインタで指されていた機器情報を取得
                    FdDevInfo currentDevInfo = fdInfo.GetCurConDevInfo();
                    //		既接続の機器がある場合は、切る

                    fdInfo.ClearCurConDevInfo();
                    //		接続機器情報 = 新規選択機器情報
                    ListViewItem listViewItem = selectedDevItem[0];
                    int devDataNum = (int)listViewItem.Tag;
                    FdDevInfo devInfo = new FdDevInfo();

                    if (this.SelectModeComboBox.SelectedIndex == 0)
                    {
                        devInfo.IpAddress
                            = ((FdDevInfo)fdInfo.SrchDevInfoList[devDataNum]).IpAddress;
                        devInfo.MacAddress
                            = ((FdDevInfo)fdInfo.SrchDevInfoList[devDataNum]).MacAddress;
                        devInfo.ModelName
                            = ((FdDevInfo)fdInfo.SrchDevInfoList[devDataNum]).ModelName;
                        devInfo.SysName
                            = ((FdDevInfo)fdInfo.SrchDevInfoList[devDataNum]).SysName;
                        ArrayList devVerInfoList =
                            ((FdDevInfo)fdInfo.SrchDevInfoList[devDataNum]).GetOpenApiVerInfoList();
                        foreach (FdDevVerInfo devVerInfo in devVerInfoList)
                        {
                            devInfo.AddOpenApiVerInfoList(devVerInfo.Major, devVerInfo.Minor);
                        }
                    }
                    else
                    {
                        devInfo = (FdDevInfo)fdInfo.DevInfoList[devDataNum];
                    }

                    devInfo.Attribute |= 2u;
                    {
                        if (this.SelectModeComboBox.SelectedIndex == 0
                            && this.AddRegListCheckBox.Checked == true)
                        {
                            ///////////////////////////////////////////////////////////////////////////////
                            // IpAddress をキーに機器情報リストから機器情報を取得し登録済み機器へ追加する
                            ///////////////////////////////////////////////////////////////////////////////
                            FdDevInfo matchDevInfo = fdInfo.GetDevInfoWithIpAddress(devInfo.IpAddress, true);
                            if (matchDevInfo == null)
                            {
                                ///////////////////////////////////////////////////////////////////////////
                                // 登録リストに同一IpAddressが存在しないとき、新規登録
                                ///////////////////////////////////////////////////////////////////////////
                                devInfo.RegDevName = devInfo.ModelName;
                                devInfo.Attribute &= (~16u);
                                devInfo.Attribute &= (~4u);
                                devInfo.Attribute &= (~1u);
                                devInfo.Attribute |= 1u;
                                devInfo.Attribute |= 4u;
                                fdInfo.DevInfoList.Add(devInfo);
                            }
                            else
                            {
                                ///////////////////////////////////////////////////////////////////////////
                                // 登録リストに同一IpAddressが存在するとき、
                                // ①MAC Addressを上書き
                                // ②Device Nameを上書き
                                // ③ログイン情報を上書き
                                // ④OpenApi情報を上書き
                                ///////////////////////////////////////////////////////////////////////////
                                devInfo.Attribute &= (~16u);
                                devInfo.Attribute &= (~4u);
                                devInfo.Attribute &= (~1u);

                                matchDevInfo.Attribute |= 1u;
                                matchDevInfo.Attribute |= 4u;
                                matchDevInfo.MacAddress = devInfo.MacAddress;
                                matchDevInfo.SysName = devInfo.SysName;
                                matchDevInfo.ModelName = devInfo.ModelName;
                                matchDevInfo.AdminPassword = devInfo.AdminPassword;
                                matchDevInfo.OpenApiLoginName = devInfo.OpenApiLoginName;
                                matchDevInfo.OpenApiPassword = devInfo.OpenApiPassword;
                                matchDevInfo.ClearOpenApiVerInfoList();
                                ArrayList devVerInfoList = devInfo.GetOpenApiVerInfoList();
                                foreach (FdDevVerInfo devVerInfo in devVerInfoList)
                                {
                                    matchDevInfo.AddOpenApiVerInfoList(
                                        devVerInfo.Major, devVerInfo.Minor);
                                }
                                devInfo = matchDevInfo;
                            }
                        }
                        else if (this.SelectModeComboBox.SelectedIndex == 0
                            && this.AddRegListCheckBox.Checked == false)
                        {
                            ///////////////////////////////////////////////////////////////////////////////
                            // IpAddress をキーに機器情報リストから機器情報を取得する
                            // 登録リストに存在する場合はその機器情報を使用する
                            ///////////////////////////////////////////////////////////////////////////////
                            {
                                FdDevInfo matchDevInfo = fdInfo.GetDevInfoWithIpAddress(
                                    devInfo.IpAddress, true);
                                if (matchDevInfo == null)
                                {
                                    ///////////////////////////////////////////////////////////////////////
                                    // 登録リストに同一IpAddressが存在しないとき、新規登録
                                    ///////////////////////////////////////////////////////////////////////
                                    devInfo.RegDevName = devInfo.ModelName;
                                    devInfo.Attribute &= (~4u);
                                    devInfo.Attribute |= 4u;
                                    fdInfo.DevInfoList.Add(devInfo);
                                }
                                else
                                {
                                    devInfo = matchDevInfo;
                                }
                            }
                        }

                        if (currentDevInfo != null)
                        {
                            FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                        }

                        // 選択情報を更新する
                        devInfo.Attribute &= (~2u);
                        devInfo.Attribute |= 2u;

                        {
                            OpenAPISDKIFForm f = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
                            f.Show();
                            f.Update();

                            bool isCancel = false;
                            if (MainForm.DevConnect(fdInfo.cls_lSDKv2, devInfo,
                                        false, ref isCancel) == false)
                            {
                                if (currentDevInfo != null)
                                {
                                    ///////////////////////////////////////////////////////////////////////////////
                                    //新しく選択された機器へ接続できない時は、前回、接続していた機器に接続してから、このダイアログを終了する。
                                    ///////////////////////////////////////////////////////////////////////////////
                                    MainForm.DevConnect(fdInfo.cls_lSDKv2,
                                        currentDevInfo, false, ref isCancel);
                                }
                                f.Close();
                                MessageBox.Show(
                                    FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),
                                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                            else
                            {
                                fdInfo.SetAttributeWithIpAddress(devInfo.IpAddress,
                                    512u);
                                bool loginSuccess = false;
                                if (MainForm.DevLogin(fdInfo.cls_lSDKv2, devInfo,
                                            false, ref loginSuccess) == false)
                                {
                                    /////////////////////////////////////////////////////////////////////////////
                                    //新しく選択された機器へ接続できない時は、前回、接続していた機器に接続してから、このダイアログを終了する。
                                    /////////////////////////////////////////////////////////////////////////////
                                    FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                                    // 一時的に解除して、底に処理（例：機器Bで処理を実行している途中、機器Bとは違う
                                    // 機器Aを操作して、システムの機器選択画面を表示したとき）
                                    if (currentDevInfo != null)
                                    {
                                        MainForm.DevConnect(fdInfo.cls_lSDKv2,
                                            currentDevInfo, false, ref isCancel);
                                    }
                                    f.Close();
                                    MessageBox.Show(
                                    FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),
                                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                                else
                                {
                                    fdInfo.SetAttributeWithIpAddress(devInfo.IpAddress,
                                        1024u);
                                    f.Close();
                                    DialogResult result = DialogResult.None;
                                    if (OpenAPISDKIFForm.IsThreadAlive())
                                    {
                                        result = DialogResult.Cancel;
                                    }
                                    else
                                    {
                                        // 他のスレッドが処理中のときにネットワークからの帰りを示すスレッドを起動させると
                                        // 受け側の処理が間に合わず、ネットワークからの帰りを示すスレッドが落ちてしまうので
                                        // スレッドを作らないようにする。
                                        OpenAPISDKIFForm openApiForm
                                                    = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetFonts);
                                        result = openApiForm.ShowDialog();
                                        openApiForm.Dispose();
                                    }
                                    if (result == DialogResult.Cancel)
                                    {
                                        ///////////////////////////////////////////////////////////////////////////
                                        //OpenAPIのﾊﾞｰｼﾞｮﾝﾁｪｯｸに失敗（失敗の場合、機器のOpenAPIﾊﾞｰｼﾞｮﾝは低すぎるので、
                                        //前回選択していた機器へ処理を遷移)した場合や、ﾕｰｻﾞが途中でｷｬﾝｾﾙした場合は、ﾕｰｻﾞに警告を表示した後に、
                                        //前回選択していた機器へ処理を遷移する。
                                        ///////////////////////////////////////////////////////////////////////////
                                        // Mirage対応
                                        if (devInfo.IsProductModeMirage3rd())
                                        {
                                            FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
                                            FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
                                        }
                                        else
                                        {
                                            FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
                                            FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                                        }
                                        // 一時的に解除して、底に処理（例：機器Bで処理を実行している途中、機器Bとは違う
                                        // 機器Aを操作して、システムの機器選択画面を表示したとき）
                                        if (currentDevInfo != null)
                                        {
                                            MainForm.DevConnect(fdInfo.cls_lSDKv2,
                                                currentDevInfo, false, ref isCancel);
                                        }
                                        MessageBox.Show(
                                    FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"),
                                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    }
                                    else
                                    {
                                        if (devInfo.IsProductModeMirage3rd())
                                        {
                                            FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
                                        }
                                        else
                                        {
                                            FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
                                        }
                                        //		さらに、その、機器情報[FdDevInfo]の削除対象のフラグをみて、レジストリから機器を削除する。
                                        fdInfo.ClearRegDevInfoDEL();
                                        fdInfo.DevInfoListToBinData();
                                        fdInfo.BinData.SetFdDataToBinRegistryKey();
                                        fdInfo.SetAttributeWithIpAddress(devInfo.IpAddress,
                                            128u);
                                        this.DialogResult = DialogResult.OK;
                                        return;
                                    }
                                }
                            }
                            //		機器情報[FdDevInfo](SelectDeviceForm.m_ppDevInfo)からなくしておいて
                            fdInfo.ClearCurConDevInfo();
                            ///////////////////////////////////////////////////////////////////////////////
                            //前回、接続していた機器に戻す
                            ///////////////////////////////////////////////////////////////////////////////
                            if (currentDevInfo != null)
                            {
                                currentDevInfo.Attribute |= 2u;
                            }
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void SelectDeviceCancelButtonClick(object sender, System.EventArgs e)
		{
            try
            {
                //		さらに、その、機器情報[FdDevInfo]の削除対象のフラグをみて、レジストリから機器を削除する。
                fdInfo.ClearRegDevInfoDEL();
                fdInfo.DevInfoListToBinData();
                fdInfo.BinData.SetFdDataToBinRegistryKey();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void RegDeviceListViewSelectedIndexChanged(object sender, System.EventArgs e)
		{
            try
            {
                this.UpdateEnableControl();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void SearchDeviceListViewSelectedIndexChanged(object sender, System.EventArgs e)
		{
            try
            {
                this.UpdateEnableControl();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		/// <summary>
		/// 選択されたデバイスの機種名を返す
		/// </summary>
		private string GetDeviceSelectedModelName()
		{
            try
            {
                string modelName = null;
                ListView.SelectedListViewItemCollection selectedDevItem;
                if (this.SelectModeComboBox.SelectedIndex == 0)
                {
                    selectedDevItem = this.SearchDeviceListView.SelectedItems;
                }
                else
                {
                    selectedDevItem = this.RegDeviceListView.SelectedItems;
                }
                if (selectedDevItem.Count == 1)
                {
                    ListViewItem selectedItem = selectedDevItem[0];
                    ListViewItem.ListViewSubItemCollection subItemList = selectedItem.SubItems;
                    if (subItemList.Count == 2)
                    {
                        modelName = subItemList[0].Text;
                    }
                    else
                    {
                        Trace.WriteLineIf(trcSwitch.TraceWarning, "[ChangeDeviceForm.GetDeviceSelectedModelName] Not registry model name.");
                    }
                }
                else
                {
                    Trace.WriteLineIf(trcSwitch.TraceWarning, "[ChangeDeviceForm.GetDeviceSelectedModelName] Not select device");
                }
                Trace.WriteLineIf(trcSwitch.TraceInfo, "[ChangeDeviceForm.GetDeviceSelectedModelName] modelName : " + modelName);
                return modelName;
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
                return null;
            }
        }

		/// <summary>
		/// 選択されたデバイスのIP アドレスを返す
		/// </summary>
		private string GetDeviceSelectedIpAddress()
		{
            try
            {
                string ipAddress = null;
                ListView.SelectedListViewItemCollection selectedDevItem;
                if (this.SelectModeComboBox.SelectedIndex == 0)
                {
                    selectedDevItem = this.SearchDeviceListView.SelectedItems;
                }
                else
                {
                    selectedDevItem = this.RegDeviceListView.SelectedItems;
                }
                if (selectedDevItem.Count == 1)
                {
                    ListViewItem selectedItem = selectedDevItem[0];
                    ListViewItem.ListViewSubItemCollection subItemList = selectedItem.SubItems;
                    if (subItemList.Count == 2)
                    {
                        ipAddress = subItemList[1].Text;
                    }
                    else
                    {
                        Trace.WriteLineIf(trcSwitch.TraceWarning, "[ChangeDeviceForm.GetDeviceSelectedIpAddress] Not registry IP address.");
                    }
                }
                else
                {
                    Trace.WriteLineIf(trcSwitch.TraceWarning, "[ChangeDeviceForm.GetDeviceSelectedIpAddress] Not select device");
                }
                Trace.WriteLineIf(trcSwitch.TraceInfo, "[ChangeDeviceForm.GetDeviceSelectedIpAddress] ipAddress : " + ipAddress);
                return ipAddress;
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
                return null;
            }
        }

		private void RegDeviceListViewColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
            try
            {
                ChangeDeviceForm.ClickColumn = (ChangeDeviceForm.ClickColumn == e.Column) ? -1 : e.Column;
                Trace.WriteLineIf(trcSwitch.TraceInfo, "[ChangeDeviceForm.DeviceListViewColumnClick] e.Column : " + e.Column);
                this.RegDeviceListView.ListViewItemSorter = new ListViewItemComparer(e.Column);
                this.RegDeviceListView.Sort();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

		private void SearchDeviceListViewColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
            try
            {
                ChangeDeviceForm.ClickColumn = (ChangeDeviceForm.ClickColumn == e.Column) ? -1 : e.Column;
                Trace.WriteLineIf(trcSwitch.TraceInfo, "[ChangeDeviceForm.DeviceListViewColumnClick] e.Column : " + e.Column);
                this.SearchDeviceListView.ListViewItemSorter = new ListViewItemComparer(e.Column);
                this.SearchDeviceListView.Sort();
            }
            catch (Exception exception)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, exception.ToString());
            }
        }

        /// <summary>
        /// 選択モード
        /// </summary>
        enum SelectDeviceMode
        {
            AutoDevice = 0,
            RegDevice = 1
        };

        private static TraceSwitch trcSwitch = MainForm.TrcSwitch;
        private static int ClickColumn = -1;

        /// <summary>
        /// ListView のソートのための順序検査インタフェイスIComparer の実装クラス
        /// </summary>
        private class ListViewItemComparer : System.Collections.IComparer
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
                try
                {
                    if ((col < ((ListViewItem)x).SubItems.Count)
                        && (col < ((ListViewItem)y).SubItems.Count))
                    {
                        if (ChangeDeviceForm.ClickColumn == -1)
                        {
                            return -String.Compare(((ListViewItem)x).SubItems[col].Text,
                                ((ListViewItem)y).SubItems[col].Text);
                        }
                        return String.Compare(((ListViewItem)x).SubItems[col].Text,
                            ((ListViewItem)y).SubItems[col].Text);
                    }
                    return 0;
                }
                catch (Exception e)
                {
                    Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
                    return 0;
                }
            }
        }

        private void ChangeDeviceForm_Load(object sender, EventArgs e)
        {
            FdComFunc.InitFormStyle(this);
        }
	}
}
