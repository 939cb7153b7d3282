/*
 * Runs a dialog that deletes fonts and forms (macros) from several devices in one pass: the user
 * checks registered devices in one list view and font/form entries in another, then starts the
 * delete. On load it records the bulk-delete startup mode, builds fdInfo.DevInfoList from the base
 * class's device beans, loads stored data and the SDK, and fills both list views from
 * fdInfo.DevInfoList and fdInfo.DevFontInfoList3, each row's Tag holding its index in that list.
 * Entries reach DevFontInfoList3 by retrieving them from one device or by importing a file, and
 * every check, selection or column-click event re-runs one method that enables or disables the
 * buttons. The delete validates the checked imported entries, locks each checked device and logs
 * in to it, asks for confirmation, runs the delete thread dialog for each logged-in device, and
 * finally releases every lock it took. Sort state lives in two static fields that the nested
 * comparers read while sorting.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Threading;
using System.Text;
using TeldaDor.Common;
using Cyvolor_Inc.Fonts;
using KMOpenApi;
using PluginAppInterface;

namespace TeldaDor.PluginGui
{
  /// <summary>
  /// MainForm の概要の説明です。
  /// </summary>
  public class BulkDeleteMainForm : BulkProcessBase
  {
    /// <summary>
    /// 必要なデザイナ変数です。
    /// </summary>
    private System.ComponentModel.IContainer components;
    /// <summary>
    /// Group box that hosts every other control; the form itself adds only this one control.
    /// </summary>
    private System.Windows.Forms.GroupBox DeleteCollectModeGroupBox;
    /// <summary>
    /// Starts the bulk delete; it is enabled only while at least one font row and one device row
    /// count as checked, as decided by UpdateEnableControlDelCollectivelyModeTab.
    /// </summary>
    private System.Windows.Forms.Button DeleteFontFormCollectButtobutton;
    private System.Windows.Forms.GroupBox groupBox4;
    private System.Windows.Forms.Button ClearAllDelFontListButton;
    private System.Windows.Forms.Button SelectAllDelFontListButton;
    private System.Windows.Forms.Button ImportDelFontFormListButton;
    private System.Windows.Forms.Button RetrieveDeviceButton;
    /// <summary>
    /// Checkbox list of font/form entries with single selection; each row's Tag is the entry's
    /// index in fdInfo.DevFontInfoList3.
    /// </summary>
    private System.Windows.Forms.ListView DeleteFontFormListView;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.GroupBox groupBox3;
    private System.Windows.Forms.Button ClearAllDelDeviceListButton;
    private System.Windows.Forms.Button SelectAllDelDeviceListButton;
    /// <summary>
    /// Checkbox list of registered devices; each row's Tag is the device's index in
    /// fdInfo.DevInfoList.
    /// </summary>
    private System.Windows.Forms.ListView DeleteFontFormRegDeviceListView;
    /// <summary>
    /// Its timings and texts are set in myFormResourceSetting.
    /// </summary>
    private System.Windows.Forms.ToolTip toolTip1;
    /// <summary>
    /// ヘルププロバイダ
    /// </summary>
    private System.Windows.Forms.HelpProvider helpProvider1;
    private System.Windows.Forms.LinkLabel lklHelp;


    //-------------------------------------------------------------------------
    // メソッド

    /// <summary>
    /// 使用されているリソースに後処理を実行します。
    /// </summary>
    protected override void Dispose( bool disposing )
    {
      // Designer components, the tooltip among them, are released only on an explicit Dispose
      // call, not from the finalizer path.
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
    /// デザイナ サポートに必要なメソッドです。このメソッドの内容を
    /// コード エディタで変更しないでください。
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BulkDeleteMainForm));
      this.DeleteCollectModeGroupBox = new System.Windows.Forms.GroupBox();
      this.lklHelp = new System.Windows.Forms.LinkLabel();
      this.DeleteFontFormCollectButtobutton = new System.Windows.Forms.Button();
      this.groupBox4 = new System.Windows.Forms.GroupBox();
      this.ClearAllDelFontListButton = new System.Windows.Forms.Button();
      this.SelectAllDelFontListButton = new System.Windows.Forms.Button();
      this.ImportDelFontFormListButton = new System.Windows.Forms.Button();
      this.RetrieveDeviceButton = new System.Windows.Forms.Button();
      this.DeleteFontFormListView = new System.Windows.Forms.ListView();
      this.label2 = new System.Windows.Forms.Label();
      this.groupBox3 = new System.Windows.Forms.GroupBox();
      this.ClearAllDelDeviceListButton = new System.Windows.Forms.Button();
      this.SelectAllDelDeviceListButton = new System.Windows.Forms.Button();
      this.DeleteFontFormRegDeviceListView = new System.Windows.Forms.ListView();
      this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
      this.helpProvider1 = new HelpProvider();
      this.DeleteCollectModeGroupBox.SuspendLayout();
      this.groupBox4.SuspendLayout();
      this.groupBox3.SuspendLayout();
      this.SuspendLayout();
      // 
      // DeleteCollectModeGroupBox
      // 
      this.DeleteCollectModeGroupBox.Controls.Add(this.lklHelp);
      this.DeleteCollectModeGroupBox.Controls.Add(this.DeleteFontFormCollectButtobutton);
      this.DeleteCollectModeGroupBox.Controls.Add(this.groupBox4);
      this.DeleteCollectModeGroupBox.Controls.Add(this.label2);
      this.DeleteCollectModeGroupBox.Controls.Add(this.groupBox3);
      resources.ApplyResources(this.DeleteCollectModeGroupBox, "DeleteCollectModeGroupBox");
      this.DeleteCollectModeGroupBox.Name = "DeleteCollectModeGroupBox";
      this.DeleteCollectModeGroupBox.TabStop = false;
      // 
      // lklHelp
      // 
      resources.ApplyResources(this.lklHelp, "lklHelp");
      this.lklHelp.Name = "lklHelp";
      this.lklHelp.TabStop = true;
      this.lklHelp.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lklHelp_LinkClicked);

      // 
      // DeleteFontFormCollectButtobutton
      // 
      resources.ApplyResources(this.DeleteFontFormCollectButtobutton, "DeleteFontFormCollectButtobutton");
      this.DeleteFontFormCollectButtobutton.Name = "DeleteFontFormCollectButtobutton";
      this.DeleteFontFormCollectButtobutton.Click += new System.EventHandler(this.DeleteFontFormCollectButtobutton_Click);
      // 
      // groupBox4
      // 
      resources.ApplyResources(this.groupBox4, "groupBox4");
      this.groupBox4.Controls.Add(this.ClearAllDelFontListButton);
      this.groupBox4.Controls.Add(this.SelectAllDelFontListButton);
      this.groupBox4.Controls.Add(this.ImportDelFontFormListButton);
      this.groupBox4.Controls.Add(this.RetrieveDeviceButton);
      this.groupBox4.Controls.Add(this.DeleteFontFormListView);
      this.groupBox4.Name = "groupBox4";
      this.groupBox4.TabStop = false;
      // 
      // ClearAllDelFontListButton
      // 
      resources.ApplyResources(this.ClearAllDelFontListButton, "ClearAllDelFontListButton");
      this.ClearAllDelFontListButton.Name = "ClearAllDelFontListButton";
      this.ClearAllDelFontListButton.Click += new System.EventHandler(this.ClearAllDelFontListButton_Click);
      // 
      // SelectAllDelFontListButton
      // 
      resources.ApplyResources(this.SelectAllDelFontListButton, "SelectAllDelFontListButton");
      this.SelectAllDelFontListButton.Name = "SelectAllDelFontListButton";
      this.SelectAllDelFontListButton.Click += new System.EventHandler(this.SelectAllDelFontListButton_Click);
      // 
      // ImportDelFontFormListButton
      // 
      resources.ApplyResources(this.ImportDelFontFormListButton, "ImportDelFontFormListButton");
      this.ImportDelFontFormListButton.Name = "ImportDelFontFormListButton";
      this.ImportDelFontFormListButton.Click += new System.EventHandler(this.ImportDelFontFormListButton_Click);
      // 
      // RetrieveDeviceButton
      // 
      resources.ApplyResources(this.RetrieveDeviceButton, "RetrieveDeviceButton");
      this.RetrieveDeviceButton.Name = "RetrieveDeviceButton";
      this.RetrieveDeviceButton.Click += new System.EventHandler(this.RetrieveDeviceButton_Click);
      // 
      // DeleteFontFormListView
      // 
      resources.ApplyResources(this.DeleteFontFormListView, "DeleteFontFormListView");
      this.DeleteFontFormListView.CheckBoxes = true;
      this.DeleteFontFormListView.FullRowSelect = true;
      this.DeleteFontFormListView.GridLines = true;
      this.DeleteFontFormListView.MultiSelect = false;
      this.DeleteFontFormListView.Name = "DeleteFontFormListView";
      this.DeleteFontFormListView.UseCompatibleStateImageBehavior = false;
      this.DeleteFontFormListView.View = System.Windows.Forms.View.Details;
      this.DeleteFontFormListView.Enter += new System.EventHandler(this.DeleteFontFormListView_Enter);
      this.DeleteFontFormListView.SelectedIndexChanged += new System.EventHandler(this.DeleteFontFormListViewSelectedIndexChnaged);
      this.DeleteFontFormListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.DeleteFontFormListView_ItemCheck);
      this.DeleteFontFormListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.DeleteFontFormListViewColumnClick);
      // 
      // label2
      // 
      resources.ApplyResources(this.label2, "label2");
      this.label2.Name = "label2";
      // 
      // groupBox3
      // 
      resources.ApplyResources(this.groupBox3, "groupBox3");
      this.groupBox3.Controls.Add(this.ClearAllDelDeviceListButton);
      this.groupBox3.Controls.Add(this.SelectAllDelDeviceListButton);
      this.groupBox3.Controls.Add(this.DeleteFontFormRegDeviceListView);
      this.groupBox3.Name = "groupBox3";
      this.groupBox3.TabStop = false;
      // 
      // ClearAllDelDeviceListButton
      // 
      resources.ApplyResources(this.ClearAllDelDeviceListButton, "ClearAllDelDeviceListButton");
      this.ClearAllDelDeviceListButton.Name = "ClearAllDelDeviceListButton";
      this.ClearAllDelDeviceListButton.Click += new System.EventHandler(this.ClearAllDelDeviceListButton_Click);
      // 
      // SelectAllDelDeviceListButton
      // 
      resources.ApplyResources(this.SelectAllDelDeviceListButton, "SelectAllDelDeviceListButton");
      this.SelectAllDelDeviceListButton.Name = "SelectAllDelDeviceListButton";
      this.SelectAllDelDeviceListButton.Click += new System.EventHandler(this.SelectAllDelDeviceListButton_Click);
      // 
      // DeleteFontFormRegDeviceListView
      // 
      resources.ApplyResources(this.DeleteFontFormRegDeviceListView, "DeleteFontFormRegDeviceListView");
      this.DeleteFontFormRegDeviceListView.CheckBoxes = true;
      this.DeleteFontFormRegDeviceListView.FullRowSelect = true;
      this.DeleteFontFormRegDeviceListView.GridLines = true;
      this.DeleteFontFormRegDeviceListView.Name = "DeleteFontFormRegDeviceListView";
      this.DeleteFontFormRegDeviceListView.UseCompatibleStateImageBehavior = false;
      this.DeleteFontFormRegDeviceListView.View = System.Windows.Forms.View.Details;
      this.DeleteFontFormRegDeviceListView.SelectedIndexChanged += new System.EventHandler(this.DeleteFontFormRegDeviceListViewSelectedIndexChanged);
      this.DeleteFontFormRegDeviceListView.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.DeleteFontFormRegDeviceListView_ItemCheck);
      this.DeleteFontFormRegDeviceListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.DeleteFontFormRegDeviceListViewColumnClick);
      this.DeleteFontFormRegDeviceListView.Leave += new System.EventHandler(this.DeleteFontFormRegDeviceListView_Leave);
      // 
      // $this
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.DeleteCollectModeGroupBox);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      helpProvider1.SetHelpNavigator(this, ((System.Windows.Forms.HelpNavigator)(resources.GetObject("$this.HelpNavigator"))));
      this.KeyPreview = true;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "BulkDeleteMainForm";
      helpProvider1.SetShowHelp(this, ((bool)(resources.GetObject("$this.ShowHelp"))));
      this.Load += new System.EventHandler(this.BulkDeleteMainForm_Load);
      this.DeleteCollectModeGroupBox.ResumeLayout(false);
      this.DeleteCollectModeGroupBox.PerformLayout();
      this.groupBox4.ResumeLayout(false);
      this.groupBox3.ResumeLayout(false);
      this.ResumeLayout(false);
    }
    #endregion 


    /// <summary>
    /// コンストラクタ
    /// </summary>
    public BulkDeleteMainForm()
    {
      // Builds the controls only; the list views are filled later in BulkDeleteMainForm_Load, once
      // device and SDK data exist.
      InitializeComponent();
    }

    /// <summary>
    /// フォームロード時の処理
    /// </summary>
    private void BulkDeleteMainForm_Load(object sender, EventArgs e)
    {
      // リソースをこのクラス専用のものに切り替える
      myFormResourceSetting();

      //起動モードを保持
      BaseForm.startupMode = StartupMode.DeleteCollectively;
      // Both static startup-mode fields are set, so code reading either BaseForm or MainForm sees
      // the bulk-delete mode.
      MainForm.startupMode = MainForm.StartupMode.DeleteCollectively;


      // デバイス情報リストを作成
      fdInfo.DevInfoList = this.CreateDeviceInfoList(m_DevBeanList);
      
      // Data loading and SDK setup come before SetDataTuGui, which reads fdInfo.DevInfoList and
      // fdInfo.DevFontInfoList3 to fill the lists.
      GetBinData();      
      InitializeSDK();

      // ヘルププロバイダセット
      helpProvider1.HelpNamespace = FdHelp.GetHelpUrl();

      // フォームのデザインを設定
      FdComFunc.InitFormStyle(this);
    
      // Runs last, so its window title replaces the one set by myFormResourceSetting at the start
      // of this handler.
      SetDataTuGui();
   
    }

    /// <summary>
    /// DeleteCollectivelyModeTapオプションリストの選択を全選択
    /// </summary>
    private void SelectAllDelDeviceListButton_Click(object sender, EventArgs e)
    {
      // Setting Checked raises ItemCheck for each row, which re-evaluates the buttons row by row;
      // the final call passes On with bCheckFont false so the device side counts as checked.
      for(int i=0; i<this.DeleteFontFormRegDeviceListView.Items.Count; i++)
      {
        this.DeleteFontFormRegDeviceListView.Items[i].Checked = true;
      }
      this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.On, false, false);
    }

    /// <summary>
    /// DeleteCollectivelyModeTapオプションリストの選択を全解除
    /// </summary>
    private void ClearAllDelDeviceListButton_Click(object sender, EventArgs e)
    {
      // Passing Off disables the delete button outright, since no device is left checked.
      for(int i=0; i<this.DeleteFontFormRegDeviceListView.Items.Count; i++)
      {
        this.DeleteFontFormRegDeviceListView.Items[i].Checked = false;
      }
      this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Off, false, false);
    }

    /// <summary>
    /// DeleteCollectivelyModeTapフォントリストの選択を全選択
    /// </summary>
    private void SelectAllDelFontListButton_Click(object sender, EventArgs e)
    {
      // bCheckFont true tells the enable check that the font side is the one being switched on.
      for(int i=0; i<this.DeleteFontFormListView.Items.Count; i++)
      {
        this.DeleteFontFormListView.Items[i].Checked = true;
      }
      this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.On, true, false);
    }

    /// <summary>
    /// DeleteCollectivelyModeTapフォントリストの選択を全解除
    /// </summary>
    private void ClearAllDelFontListButton_Click(object sender, EventArgs e)
    {
      // Off disables the delete button, since no font row is left checked.
      for(int i=0; i<this.DeleteFontFormListView.Items.Count; i++)
      {
        this.DeleteFontFormListView.Items[i].Checked = false;
      }
      this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Off, true, false);
    }

    /// <summary>
    /// オプション取得ボタンクリック時
    /// </summary>
    private void RetrieveDeviceButton_Click(object sender, EventArgs e)
    {
      // Kept outside the try so the finally block can release the device that was locked. It stays
      // -1 until a device is chosen.
      int ix = -1;
      try
      {
        bool result = false;
        GetDeviceInfoForm dlg = new GetDeviceInfoForm(this.fdInfo);
        // The dialog's Index is read only after OK; any other result skips the whole retrieval and
        // leaves ix at -1.
        result = (DialogResult.OK == dlg.ShowDialog());

        if(result)
        {
          // Current-connection data is cleared before the new device is used, and again before the
          // buttons are refreshed on each normal exit below.
          this.fdInfo.ClearCurConDevInfo();

          int index = dlg.Index;
          ix = index;
          FdDevInfo devInfoSaved = (FdDevInfo)this.fdInfo.DevInfoList[index];
          // The chosen entry is marked before the snapshot, so devInfoPrev carries the flag;
          // DeviceInfoChanged later compares this snapshot with the entry actually used.
          devInfoSaved.Attribute |= (uint)DevInfoAttribute.FontRetrieving;
          FdDevInfo devInfoPrev = devInfoSaved.CopyTo();

          // Lock and access are taken on the chosen entry; the finally block releases them through
          // ix on that same entry even after devInfoSaved moves to another object.
          this.StartDeviceLock(devInfoSaved);
          this.StartDeviceAccess(devInfoSaved);

          // Looks up the entry with the same IP address; a missing entry or one flagged ListOnly
          // leads to a temporary entry instead.
          FdDevInfo devInfo = fdInfo.GetDevInfoWithIpAddress(devInfoSaved.IpAddress, true);

          if ((null == devInfo) || (0 != (devInfo.Attribute & (uint)DevInfoAttribute.ListOnly)))
          {
            // 同一IPAddressのデバイスが登録されていない
            // もしくは、登録デバイスでも、同一IPAddressがない
            devInfo = new FdDevInfo();
            devInfo.ModelName = devInfoSaved.ModelName;
            devInfo.RegDevName = devInfoSaved.ModelName;
            devInfo.IpAddress = devInfoSaved.IpAddress;
            devInfo.MacAddress = devInfoSaved.MacAddress;
            // The temporary entry carries TemporaryAdd and takes over FontRetrieving, which the
            // next line removes from the chosen entry.
            devInfo.Attribute = (uint)(DevInfoAttribute.TemporaryAdd | DevInfoAttribute.FontRetrieving);
            devInfoSaved.Attribute &= ~((uint)DevInfoAttribute.FontRetrieving);
            // Appended at the end of DevInfoList, so index still points at the chosen entry.
            this.fdInfo.DevInfoList.Add(devInfo);
            devInfoSaved = devInfo;
          }
          else
          {
            // Retrieving中を削除
            devInfoSaved.Attribute &= ~((uint)DevInfoAttribute.FontRetrieving);
            // 登録デバイスリストにあり
            devInfo.Attribute |= (uint)DevInfoAttribute.FontRetrieving;
            // From here devInfoSaved is the entry that is logged into and later passed to
            // DeviceInfoChanged.
            devInfoSaved = devInfo;
          }

          // Shown modeless and repainted with Update so the progress window is visible during the
          // DevLogin call.
          OpenAPISDKIFForm openAPISDKIFForm = new OpenAPISDKIFForm(this.fdInfo, (int)OpenAPISDKIFForm.ThreadAPIMode.GetDeviceInfo);
          openAPISDKIFForm.Show();
          openAPISDKIFForm.Update();
          bool isTimeOut = false;
          // On failure only cls_lSDKv2 is disconnected, and flow falls through to clearing the
          // connection data and refreshing the buttons.
          bool isDevLogin = DevLogin(this.fdInfo.cls_lSDKv2, devInfoSaved, false, ref isTimeOut);
          if(!isDevLogin)
        {
          FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
          openAPISDKIFForm.Close();
          MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),
                          FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error);
        }
          else
        {
          ((FdDevInfo)this.fdInfo.DevInfoList[index]).Attribute |= (uint)DevInfoAttribute.TroubleAPIWarning;

          // The chosen list entry, addressed by index rather than devInfoSaved, now carries
          // TroubleAPIWarning; the progress window closes before the modal settings retrieval
          // starts.
          openAPISDKIFForm.Close();
          DialogResult dialogResult = DialogResult.None;
          // An API thread that is still running is treated like a user cancel, so no second thread
          // is started.
          if ( OpenAPISDKIFForm.IsThreadAlive() )
          {
            dialogResult = DialogResult.Cancel;
          }
          else
          {
              OpenAPISDKIFForm openAPISDKIFForm1 =
              new OpenAPISDKIFForm (this.fdInfo, (int)OpenAPISDKIFForm.ThreadAPIMode.GetFontSettingsInformation);
              // Runs the font-settings retrieval modally; Cancel from this dialog takes the same
              // path as a busy thread.
              dialogResult = openAPISDKIFForm1.ShowDialog();
              openAPISDKIFForm1.Dispose();
          }

          if(dialogResult == DialogResult.Cancel)
          {
            // Product mode decides which SDK handle is logged out and disconnected: m3_ISDKv2 when
            // IsProductModeMirage3rd is true, cls_lSDKv2 otherwise.
            if (devInfoSaved.IsProductModeMirage3rd())
            {
              FdSDKIF.M3DevLogout(this.fdInfo.m3_ISDKv2);
              FdSDKIF.M3SDKDisConnect(this.fdInfo.m3_ISDKv2);
            }
            else
            {
              FdSDKIF.DevLogout(this.fdInfo.cls_lSDKv2);
              FdSDKIF.SDKDisConnect(this.fdInfo.cls_lSDKv2);
            }

            // スレッド中にユーザに終了されたとき
            MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"),
                            FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error);
          }
          else
          {
            // On success only a logout is done; unlike the cancel path, no disconnect call
            // follows.
            if (devInfoSaved.IsProductModeMirage3rd())
            {
              FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
            }
            else
            {
              FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
            }


            // 登録できるフォント・マクロ情報を削除
            fdInfo.ClearRegDevInfoDEL();

            // FDデータ処理クラスにより登録オブションデータを保存
               fdInfo.BinData.SetFdDataToBinRegistryKey();
               // Clearing the connection data here matters because the return below skips the
               // shared clean-up after this block; the finally block still runs and releases the
               // lock held through ix.
               this.fdInfo.ClearCurConDevInfo();
               ((FdDevInfo)this.fdInfo.DevInfoList[index]).Attribute |= (uint)DevInfoAttribute.FontRetrievedSuccess;
            
            // デバイス変更
            this.DeviceInfoChanged(devInfoPrev, devInfoSaved);

            // 削除用のオプションタブの登録済みオプションリストを更新
            this.InitializeDelCollectivelyModeDelFontFormListView();

            // 「実行」ボタンの使用可・不可を切り替える
            this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);
            // Returning early skips the common refresh below; the finally block still ends access
            // and unlocks the chosen entry.
            return;
          }
        }

        // Reached after a failed login or a cancelled retrieval.
        this.fdInfo.ClearCurConDevInfo();

          // 「実行」ボタンの使用可・不可を切り替える
          this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);

        }
      }
      catch(System.Exception es)
      {
        // Any exception is only traced; the finally block still releases the device if one was
        // chosen.
        System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError,es.ToString());
      }
      finally
      {
        // Uses ix, the index picked in the dialog, rather than devInfoSaved, which may point at a
        // temporary entry. If the dialog was cancelled or failed, ix stays -1 and nothing is
        // released.
        if (0 <= ix)
        {
          // Access ends before the lock is released, the reverse of the start order.
          FdDevInfo devInfo = (FdDevInfo)fdInfo.DevInfoList[ix];
          EndDeviceAccess(devInfo, 0, "", "");
          EndDeviceLock(devInfo);
        }
      }
    }

    /// <summary>
    /// インポートボタンクリック時
    /// </summary>
    private void ImportDelFontFormListButton_Click(object sender, EventArgs e)
    {
      try
      {
        OpenFileDialog OFDialog = new OpenFileDialog();

        OFDialog.Title = FdResource.GetString("TeldaDor_String_FFListImportTitle200");
        OFDialog.Filter = FdResource.GetString("TeldaDor_String_FFListFilter200");
        // The button-state refresh below runs whether or not a file was chosen; only a failed
        // import returns before it.
        if(OFDialog.ShowDialog() == DialogResult.OK)
        {
          ArrayList aryMacDev = new ArrayList();

          FdFontFormDataIO fontFormDataIO = new FdFontFormDataIO();
          // Import returns 1 on success; any other value shows an error and adds nothing to
          // DevFontInfoList3.
          if (1 != fontFormDataIO.Import(OFDialog.FileName, true, ref aryMacDev))
          {
            Trace.WriteLineIf(TrcSwitch.TraceInfo,
              "[MainForm.ImportDelFontFormListButtonClick] Import"
              );
            MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportErrorMsg1"),
              FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
              MessageBoxButtons.OK,
              MessageBoxIcon.Error);
            return;
          }
          foreach (FdDevFontInfo fontFormInfo in aryMacDev)
            {
              // Each imported entry drops ImportAll and gets Import, the flag the delete handler
              // checks to decide which entries need their fields validated.
              fontFormInfo.ExecFlags &= ~FdExecFlags.ImportAll;
              fontFormInfo.ExecFlags |= FdExecFlags.Import;
              // Entries are appended, so existing indices and row Tags stay valid; importing the
              // same file twice adds the entries twice.
              this.fdInfo.DevFontInfoList3.Add(fontFormInfo);
            }
            MessageBox.Show(FdResource.GetString("TeldaDor_String_ImportErrorMsg2"),
              FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
              MessageBoxButtons.OK,
              MessageBoxIcon.None);

        // 削除用のオプションタブの登録済みフォントフォームリストを更新
        this.InitializeDelCollectivelyModeDelFontFormListView();
      }

        // 「実行」ボタンの使用可・不可を切り替える
        this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);

        OFDialog.Dispose();
      }
      catch(System.Exception er)
      {
        // Failures, including ones from the file dialog or the import, are only traced.
        System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError,er.ToString());
      }

    }

    /// <summary>
    /// 削除ボタンクリック時
    /// </summary>
    private void DeleteFontFormCollectButtobutton_Click(object sender, EventArgs e)
    {
      // 一括削除で使う配列
      ArrayList aryDevInfoCollectivEnd = new ArrayList();
      // Holds the devices whose access is ended if an API error occurs; a device is removed when
      // its login is cancelled, while aryDevInfoCollectivEnd keeps every locked device.
      ArrayList aryDevInfoCollectivInitFontInfo = new ArrayList();

      // Collects the absolute PCL5 IDs of checked imported entries so duplicates can be found.
      ArrayList indexIdList = null;

      // これから接続・削除するデバイス情報(変化点を見つける用)　新旧がペアになって入っている
      System.Collections.Generic.List<FdDevInfo> devInfoCollectivDifPointFind = new System.Collections.Generic.List<FdDevInfo>();

      try
      {
        indexIdList = new ArrayList();

        // オプションフォント/フォーム情報リストを初期化
        foreach (FdDevFontInfo devFontInfo in this.fdInfo.DevFontInfoList3)
        {
          // Clears marks left by an earlier run that stopped at a validation error, since such a
          // run may already have set Deleting on entries checked before the failing one.
          devFontInfo.ExecFlags &= ~(FdExecFlags.Deleting);
        }

        // オプションフォント/フォーム情報リストでチェックが入っているリストを抽出し、
        // フォント/フォーム情報を設定する
        ListView.CheckedListViewItemCollection ckDelFontFormItems = this.DeleteFontFormListView.CheckedItems;

        // Validation stops at the first bad entry and returns before any device is locked.
        foreach (ListViewItem lvItem in ckDelFontFormItems)
        {
          // Tag holds the index set when the list was built, so rows that were hidden there do not
          // shift it.
          int index = (int)lvItem.Tag;
          FdDevFontInfo tmpDevFontInfo = (FdDevFontInfo)this.fdInfo.DevFontInfoList3[index];

          // インポートフラグからパラメータチェック
          if ((tmpDevFontInfo.ExecFlags & FdExecFlags.Import) != 0)
          {
            // Name取得エラーチェック
            if ((tmpDevFontInfo.PdlType == FdPdlType.PS)
              && (null == tmpDevFontInfo.Name))
            {
              // A PostScript entry needs a name; a null name ends here and an empty one in the
              // next branch, with the same message.
              MessageBox.Show(
                FdResource.GetString("TeldaDor_String_MNFontLVHeader05")
                + FdResource.GetString("TeldaDor_String_FSErrorMsg5")
                + this.GetDelErrorFontInfo(tmpDevFontInfo),
                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation);
              return;
            }
            else if( tmpDevFontInfo.PdlType == FdPdlType.PS && tmpDevFontInfo.Name == "")
            {
              MessageBox.Show(
                FdResource.GetString("TeldaDor_String_MNFontLVHeader05")
                + FdResource.GetString("TeldaDor_String_FSErrorMsg5")
                + this.GetDelErrorFontInfo(tmpDevFontInfo),
                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation);
              return;
            }
            // PdlType取得エラーチェック
            if (FdPdlType.Unknown == tmpDevFontInfo.PdlType)
            {
              //エラー表示
              MessageBox.Show(
                FdResource.GetString("TeldaDor_String_MNFontLVHeader01")
                + FdResource.GetString("TeldaDor_String_FSErrorMsg5")
                + this.GetDelErrorFontInfo(tmpDevFontInfo),
                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error);
              Trace.WriteLineIf(TrcSwitch.TraceError,
                "[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat ");
              return;
            }
            // FileType取得エラーチェック
            if (FdFileType.Unknown == tmpDevFontInfo.FileType)
            {
              // ファイル形式取得エラー表示
              MessageBox.Show(
                FdResource.GetString("TeldaDor_String_MNFontLVHeader02")
                + FdResource.GetString("TeldaDor_String_FSErrorMsg5")
                + this.GetDelErrorFontInfo(tmpDevFontInfo),
                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error);

              Trace.WriteLineIf(TrcSwitch.TraceError,
                "[FontSettingForm.FontSettingOKButtonClick] Invalid eFileFormat ");
              return;
            }
            // フォント/フォーム情報がPCL5でユニーク番号が重複しているかチェックする
            if (tmpDevFontInfo.PdlType == FdPdlType.PCL5)
            {
              // Math.Abs gives the ID as shown in the list, so -5 and 5 count as the same number;
              // int.MinValue makes Math.Abs throw OverflowException, which the outer catch only
              // traces.
              int tmpNumber = System.Math.Abs(tmpDevFontInfo.Id);

              // Example: checked imported PCL5 entries with IDs 5, -5 and 9; the second gives 5,
              // already in indexIdList, so the warning shows and nothing is deleted.
              foreach (int chkNum in indexIdList)
              {
                if (chkNum == tmpNumber)
                {
                  // 登録番号エラー表示
                  MessageBox.Show(
                    FdResource.GetString("TeldaDor_String_FSWarningMsg100")
                    + this.GetDelErrorFontInfo(tmpDevFontInfo),
                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error);
                  return;
                }
              }

              // The number is recorded before the range check; IDs above 32767 are rejected after
              // that.
              indexIdList.Add(tmpNumber);

              // 登録番号の範囲チェック
              if ((tmpNumber < 0)
                || (32767 < tmpNumber))
              {
                MessageBox.Show(
                  FdResource.GetString("TeldaDor_String_FSWarningMsg100")
                  + this.GetDelErrorFontInfo(tmpDevFontInfo),
                  FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                  MessageBoxButtons.OK,
                  MessageBoxIcon.Error);
                return;
              }
            }

            // Source取得エラーチェック
            if (FdSource.Unknown == tmpDevFontInfo.Source)
            {
              // Source取得エラー表示
              MessageBox.Show(
                FdResource.GetString("TeldaDor_String_MNFontLVHeader03")
                + FdResource.GetString("TeldaDor_String_FSErrorMsg5")
                + this.GetDelErrorFontInfo(tmpDevFontInfo),
                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Error);

              return;
            }
          }

          // Only entries that passed validation, or were never imported, get Deleting.
          tmpDevFontInfo.ExecFlags |= FdExecFlags.Deleting;
        }

        // デバイス情報登録リストのRetrieving中, ログイン成功を削除
        foreach (FdDevInfo devInfo in this.fdInfo.DevInfoList)
        {
          // Starting from a clean state means only devices logged into below carry LoginSuccess,
          // which later selects the devices the delete runs on.
          devInfo.Attribute &= ~((uint)DevInfoAttribute.FontRetrieving | (uint)DevInfoAttribute.LoginSuccess);
        }

        // デバイス情報ファイルとリストで一致するものログイン確認
        bool isAtLeast1Login = false;
        ListView.CheckedListViewItemCollection ckDeleteRegDeviceItems = this.DeleteFontFormRegDeviceListView.CheckedItems;
        foreach (ListViewItem regDevItem in ckDeleteRegDeviceItems)
        {
          // Tag is the device's index in DevInfoList.
          int devIndex = Convert.ToInt32(regDevItem.Tag);
          FdDevInfo devInfo = (FdDevInfo)this.fdInfo.DevInfoList[devIndex];

          // Each device is locked and opened before ConfirmDevice; the finally block unlocks
          // everything in aryDevInfoCollectivEnd, early returns included.
          this.StartDeviceLock(devInfo);           //排他ロック
          this.StartDeviceAccess(devInfo);         //前処理

          aryDevInfoCollectivEnd.Add(devInfo);
          aryDevInfoCollectivInitFontInfo.Add(devInfo);   // .Clone()しない！
          // Snapshot taken before ConfirmDevice and paired by position with aryDevInfoCollectivEnd
          // for DeviceInfoChanged below.
          devInfoCollectivDifPointFind.Add(devInfo.CopyTo());
          int okCancelRetrieve = this.ConfirmDevice(ref devInfo);    // refは副作用のため
          // ConfirmDevice may change devInfo through ref, so the result is written back into
          // DevInfoList at the same index.
          this.fdInfo.DevInfoList[devIndex] = devInfo;

          // OK means logged in and flagged for the delete loop. Cancel ends this device's access
          // and drops it from aryDevInfoCollectivInitFontInfo, but it stays locked until finally.
          // Any other result ends access for the remaining list and stops the whole run.
          if (okCancelRetrieve == (int)ConfirmDeviceResult.OK)
          {
            ((FdDevInfo)this.fdInfo.DevInfoList[devIndex]).Attribute
              |= (uint)(DevInfoAttribute.LoginSuccess | DevInfoAttribute.FontRetrievedSuccess);
            isAtLeast1Login = true;
          }
          else if (okCancelRetrieve == (int)ConfirmDeviceResult.Cancel)
          {
            ((FdDevInfo)this.fdInfo.DevInfoList[devIndex]).Attribute
              &= ~((uint)DevInfoAttribute.LoginSuccess);
            this.EndDeviceAccess(devInfo, 1, "", "");
            aryDevInfoCollectivInitFontInfo.Remove(devInfo);
          }
          else //ConfirmDeviceResult.kErrorAtAPI
          {
            // Devices already cancelled were removed from this list, so their access is not ended
            // a second time here.
            this.MultiEndDeviceAccess(aryDevInfoCollectivInitFontInfo, 1, "", "");
            return;
          }
        }
        // ログインできるデバイスがなければ、何もせずにこのブロックを脱出
        if (!isAtLeast1Login)
        {
          // With no login at all, access ends for every checked device, cancelled ones included.
          this.MultiEndDeviceAccess(aryDevInfoCollectivEnd, 1, "", "");
          return;
        }

      //変化があったデバイス情報を関数に喰わせるリストに格納する。
      for (int i = 0; i < aryDevInfoCollectivEnd.Count; i++)
      {
        // Index i pairs the snapshot with the object added in the same loop pass.
        this.DeviceInfoChanged((FdDevInfo)devInfoCollectivDifPointFind[i], (FdDevInfo)aryDevInfoCollectivEnd[i]);
      }
      {
        //フォント・マクロ削除
        bool isOk = false;
        // The confirmation comes after every login, so a refusal still has to end access for all
        // devices.
        ConfirmDeleteFontForm2 confDelFontForm = new ConfirmDeleteFontForm2(fdInfo);
        isOk = (DialogResult.OK == confDelFontForm.ShowDialog());


        if (isOk)
        {
          // Error state is reset before the per-device loop; errorJobToDeivceHandler is attached
          // to each delete dialog, and isExistError decides whether the error list is shown
          // afterwards.
          this.isExistError = false;
          this.errDetailList = new FdErrorDetailsJobCollection();

          //フォント・マクロ削除
          //対象デバイスごとに削除処理を実行する。
          foreach(FdDevInfo comiDevInfo in fdInfo.DevInfoList)
          {
            //Retrieving中 かログイン成功のいづれか
                  if ( (comiDevInfo.Attribute & (uint) DevInfoAttribute.FontRetrieving) != 0 ||
                       (comiDevInfo.Attribute & (uint) DevInfoAttribute.LoginSuccess  ) != 0 )
              {

              // Only devices with LoginSuccess or FontRetrieving are processed; setting
              // FontRetrieving marks the device being worked on, and it is cleared again once that
              // device is done.
              comiDevInfo.Attribute |= (uint)DevInfoAttribute.FontRetrieving;


                //この時点ではスレッドは動いてない。動いていた場合は３カウントまでまって
                //ダメであれば次の処理に進む。
                DialogResult dr = DialogResult.None;
                bool isStarted = true ;                //スレッドに渡す値はないので仮
                int ii;
                // Checks the API thread up to three times with one-second sleeps between: ii=3
                // check then sleep, ii=2 check then sleep, ii=1 check then stop, so at most about
                // two seconds are spent per device.
                for (ii = 3; ii > 0; ii--)
                {
                      isStarted = OpenAPISDKIFForm.IsThreadAlive ();
                      if ( isStarted == false || ii <= 1)
                    {
                        break;
                    }
                      System.Threading.Thread.Sleep ( 1000 ) ;
                }

                // A thread that is still busy skips this device with a warning naming it, and the
                // device is handled like a cancel.
                if ( isStarted == true )
                {
                  MessageBox.Show(
                    FdResource.GetString("TeldaDor_String_OAPIErrorMsg20") + "\n\n" +
                    FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1") + " : " + comiDevInfo.RegDevName ,
                    FdResource.GetString ( "TeldaDor_String_TITLEMessageBox" ),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning
                    );
                  dr = DialogResult.Cancel ;
                }
                else
                {
                    OpenAPISDKIFForm openApiForm = new OpenAPISDKIFForm(this.fdInfo, (int)OpenAPISDKIFForm.ThreadAPIMode.DeleteFontMacro);
                    // Bulk mode with the error event attached, so failed jobs are reported through
                    // errorJobToDeivceHandler.
                    openApiForm.IsBulkProcess = true;
                    openApiForm.ErrorJobEvent += new OpenAPISDKIFForm.ErrorJobToDeviceDelegete(this.errorJobToDeivceHandler);

                    dr = openApiForm.ShowDialog();
                    openApiForm.Dispose();
                }

                // A cancel for one device does not stop the loop; the remaining logged-in devices
                // are still processed.
                if (dr == DialogResult.Cancel)
                    {
                      Trace.WriteLineIf(TrcSwitch.TraceWarning,
                        "[MainForm.DeleteFontFormCollectButtobuttonClick] Cancel to delete font/form.");
                      //Cancel状態であれば削除による状態変更もしないのでRetrievingビットをOFFにする
                      foreach (FdDevInfo devInfoTmp in fdInfo.DevInfoList)
                      {
                        // Cancel clears FontRetrieving on every device in the list, not just this
                        // one; the outer loop then relies on LoginSuccess for the rest.
                        if ((devInfoTmp.Attribute & (uint)DevInfoAttribute.FontRetrieving) != 0)
                        {
                          devInfoTmp.Attribute &= ~((uint)DevInfoAttribute.FontRetrieving);
                        }
                      }

                      //削除操作をキャンセルしているので、この時点で終了状態に変更する
                      EndDeviceAccess(comiDevInfo, 3, "", "");
                    }
                    else
                    {
                      Trace.WriteLineIf(TrcSwitch.TraceInfo,
                        "[MainForm.DeleteFontFormCollectButtobuttonClick] Success to delete font/form.");
                      //削除操作が正常終了しているので、この時点で終了状態に変更する
                      EndDeviceAccess(comiDevInfo, 0, "", "");
                      
                    }

                // Cleared after each device so the next device starts with this one unmarked.
                comiDevInfo.Attribute &= ~((uint)DevInfoAttribute.FontRetrieving);
              }
          }

          // 削除機能のtmpリストのフラグすべて落とす
          this.fdInfo.ClearDeletingFont();

          // エラーリストを表示
          if (this.isExistError)
          {
              // The error list is shown modally and disposed in finally even if ShowDialog throws.
              ErrorJobListForm errJobListForm = new ErrorJobListForm();
              errJobListForm.ErrorCollection = errDetailList;
              errJobListForm.IsAddOperate = false;
              try
              {
                errJobListForm.ShowDialog();
              }
              finally
              {
                errJobListForm.Dispose();
                errJobListForm = null;
              }
          }
        }
        else
        //confForm.ShowDialog = No の場合はログアウト処理をする
        {
          // Declining the confirmation ends access for every locked device with code 0.
          MultiEndDeviceAccess(aryDevInfoCollectivEnd, 0, "", "");
        }

          confDelFontForm.Dispose();

      }
      }
      catch
      {
        // Any exception, an OverflowException from Math.Abs among them, is only traced; the locks
        // are still released below.
        Trace.WriteLineIf(TrcSwitch.TraceError, "[DeleteFontForm.DeleteFontFormCollectButtobuttonClick] Exception");
      }
      finally
      {
        //排他ロックの解除
        foreach (FdDevInfo devInfo in aryDevInfoCollectivEnd)
        {
          // Releases every lock taken in the login loop, whatever path left the try block.
          this.EndDeviceLock(devInfo);
        }
      }

    }


  /// <summary>
  /// Device情報リストビューのカラムクリック時の処理
  /// </summary>
  private void DeleteFontFormRegDeviceListViewColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
  {
    try
    {
      // 「実行」ボタンの使用可・不可を切り替える
      this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, true);

      // Clicking the same column again stores -1, and a new column stores its index; -1 sorts
      // descending, any column number ascending. Example: from -1, a click on column 1 gives 1 and
      // sorts ascending, a second click gives -1 and sorts descending, a third gives 1 again.
      DeleteCollectivelyDeviceListClickColumn =
        ((DeleteCollectivelyDeviceListClickColumn == e.Column) ? (-1) : (e.Column));
      Trace.WriteLineIf(TrcSwitch.TraceInfo,
        "[MainForm.DeleteFontFormRegDeviceListViewColumnClick] e.Column : " + e.Column);

      // The field must be set before Sort, because the comparer reads it during the sort, not when
      // it is constructed.
      this.DeleteFontFormRegDeviceListView.ListViewItemSorter = new DeleteFontFormRegDeviceListViewItemComparer(e.Column);
      this.DeleteFontFormRegDeviceListView.Sort();
    }
    catch (System.Exception es)
    {
      System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
    }
  }

    /// <summary>
    ///  フォントリストビューのカラムクリック時の処理
    /// </summary>
    private void DeleteFontFormListViewColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
    {
      try
      {
        // 「実行」ボタンの使用可・不可を切り替える
        this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);

        // Same toggle as the device list, kept in its own static field so the two lists sort
        // independently.
        DeleteCollectivelyFontListClickColumn =
          ((DeleteCollectivelyFontListClickColumn == e.Column) ? (-1) : (e.Column));
        Trace.WriteLineIf(TrcSwitch.TraceInfo,
          "[MainForm.DeleteFontFormListViewColumnClick] e.Column : " + e.Column);

        // The field was set just above, so the comparer sees the new direction.
        this.DeleteFontFormListView.ListViewItemSorter = new DeleteFontFormListViewItemComparer(e.Column);
        this.DeleteFontFormListView.Sort();
      }
      catch (System.Exception es)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
      }
    }

    /// <summary>
    /// Device情報リストビューの選択項目変更時の処理
    /// </summary>
    private void DeleteFontFormRegDeviceListViewSelectedIndexChanged(object sender, EventArgs e)
    {
      try
      {
        // 「実行」ボタンの使用可・不可を切り替える
        this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, true);
      }
      catch (System.Exception es)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
      }
    }

    /// <summary>
    /// フォントリストビューの選択項目変更時の処理
    /// </summary>
    private void DeleteFontFormListViewSelectedIndexChnaged(object sender, EventArgs e)
    {
      try
      {
        // 「実行」ボタンの使用可・不可を切り替える
        this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);
      }
      catch (System.Exception es)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
      }
    }

    /// <summary>
    /// Device情報リストビューのチェック項目変更時の処理
    /// </summary>
    private void DeleteFontFormRegDeviceListView_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
    {
      try
      {
        // リストビューのチェック項目の状態が変わったかのフラグの初期化
        MainForm.CheckChange eChanged = MainForm.CheckChange.Normal;

        // 1項目のみチェックのとき全選択ボタンと全解除ボタンを切り替える
        if ((e.NewValue == System.Windows.Forms.CheckState.Unchecked)
          && (this.DeleteFontFormRegDeviceListView.CheckedItems.Count == 1))
        {
          // ItemCheck fires before the row's Checked changes, so CheckedItems still counts the old
          // state: unchecking with a count of 1 means the last checked row is going (Off), and
          // checking with a count of 0 means the first row is being checked (On).
          eChanged = MainForm.CheckChange.Off;
        }
        else if ((e.NewValue == System.Windows.Forms.CheckState.Checked)
          && (this.DeleteFontFormRegDeviceListView.CheckedItems.Count == 0))
        {
          // Example: no device checked and the user ticks one; NewValue is Checked and the count
          // is 0, so On lets the enable check treat the device side as checked even though Checked
          // is still false.
          eChanged = MainForm.CheckChange.On;
        }

        // 「実行」ボタンの使用可・不可を切り替える
        this.UpdateEnableControlDelCollectivelyModeTab(eChanged, false, false);
      }
      catch (System.Exception es)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
      }
    }

    /// <summary>
    /// Device情報リストビューのフォーカス消失確認処理
    /// </summary>
    private void DeleteFontFormRegDeviceListView_Leave(object sender, System.EventArgs e)
    {
      //リストビューのちらつきを防止
      this.DeleteFontFormRegDeviceListView.Update();
    }

    /// <summary>
    /// フォントリストビューのフォーカス取得ハンドラ
    /// </summary>
    private void DeleteFontFormListView_Enter(object sender, System.EventArgs e)
    {
      // Only re-evaluates the button state when the font list gets focus.
      this.UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);
    }

    /// <summary>
    /// フォントリストビューのチェック項目変更時の処理
    /// </summary>
    private void DeleteFontFormListView_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
    {
      try
      {
        // リストビューのチェック項目の状態が変わったかのフラグの初期化
        MainForm.CheckChange eChanged = MainForm.CheckChange.Normal;

        // 1項目のみチェックのとき全選択ボタンと全解除ボタンを切り替える
        // （フォント側のみ）
        if ((e.NewValue == System.Windows.Forms.CheckState.Unchecked)
          && (DeleteFontFormListView.CheckedItems.Count == 1))
        {
          // Same rule as the device list, with bCheckFont true so a pending On applies to the font
          // side.
          eChanged = MainForm.CheckChange.Off;
        }
        else if (e.NewValue == System.Windows.Forms.CheckState.Checked
          && DeleteFontFormListView.CheckedItems.Count == 0)
        {
          eChanged = MainForm.CheckChange.On;
        }

        // 削除を実行ボタンの使用可・不可を切り替える
        UpdateEnableControlDelCollectivelyModeTab(eChanged, true, false);
      }
      catch (System.Exception es)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
      }
    }

    /// <summary>
    /// GUI 設定処理
    /// </summary>
    private void SetDataTuGui()
    {
      // ソートイベントの初期化
      DeleteCollectivelyDeviceListClickColumn = -1;
      // Both sort states go back to -1, so the first column click on either list sorts ascending.
      DeleteCollectivelyFontListClickColumn = -1;

      // フォーム名設定
      this.Text = FdResource.GetString("TeldaDor_String_TITLEMessageBox");

      // デバイスリストビューの初期化
      this.InitializeDelCollectivelyModeRegDevListView();

      // 削除用のオプションタブの登録済みフォントリストビューの初期化
      this.InitializeDelCollectivelyModeDelFontFormListView();
    }
    /// <summary>
    /// 一括削除[プリンタ]ビュー初期化
    /// </summary>
    private void InitializeDelCollectivelyModeRegDevListView()
    {
      try
      {
        //個別削除[プリンタ]リストビュー初期化
        this.DeleteFontFormRegDeviceListView.Clear();

        //カラムプロパティの宣言
        string[] sColumnName = new string[]{FdResource.GetString("TeldaDor_String_CDRegDevLVHeader1"),
                                             FdResource.GetString("TeldaDor_String_CDRegDevLVHeader3")};
        // Two columns, registered name and address, with widths in pixels.
        int[] iColumnWidth = new int[]{240, 120};

        //カラム作成
        for(int i=0; i<2; i++)
        {
          // Clear removed the columns as well, so they are rebuilt on every call.
          this.DeleteFontFormRegDeviceListView.Columns.Add(new ColumnHeader());
        this.DeleteFontFormRegDeviceListView.Columns[i].Text 
          = sColumnName[i];
        this.DeleteFontFormRegDeviceListView.Columns[i].Width 
          = iColumnWidth[i];
        }

        //アイテム登録
        //デバイス情報登録リストより初期化
        for(int i=0; i < fdInfo.DevInfoList.Count; i++)
        {
          // Tag gets index i, which the delete handler uses to find this device in DevInfoList;
          // rows keep their Tag when the list is sorted.
          FdDevInfo tmpDevInfo = (FdDevInfo)fdInfo.DevInfoList[i];
          ListViewItem tmpLvItem = new ListViewItem();

          tmpLvItem = DeleteFontFormRegDeviceListView.Items.Add(
            tmpDevInfo.RegDevName
            );
          // A non-null DNS name is shown in place of the IP address; an empty string still counts
          // as a name.
          if (null != tmpDevInfo.DnsName)
          {
            tmpLvItem.SubItems.Add(tmpDevInfo.DnsName);
          }
          else
          {
            tmpLvItem.SubItems.Add(tmpDevInfo.IpAddress);
          }

          //Tag追加
          tmpLvItem.Tag = i;
        }
        // 「実行」ボタンの使用可・不可を切り替える
        UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange.Normal, false, false);
      }
      catch(System.Exception er)
      {
        System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError,er.ToString());
      }
    }

    /// <summary>
    /// 一括削除[フォント]リストビューの初期化
    /// </summary>
    private void InitializeDelCollectivelyModeDelFontFormListView()
    {
      try
      {
        //個別タブ登録済みフォントリストビュー初期化
        this.DeleteFontFormListView.Clear();

        //カラムプロパティの宣言
        string[] sColumnName = new string[]{
                                             FdResource.GetString("TeldaDor_String_MNFontLVHeader01"),
                                             FdResource.GetString("TeldaDor_String_MNFontLVHeader02"),
                                             FdResource.GetString("TeldaDor_String_MNFontLVHeader03"),
                                             FdResource.GetString("TeldaDor_String_MNFontLVHeader05"),
                                             FdResource.GetString("TeldaDor_String_MNFontLVHeader06")};
        // Five columns: PDL, file type, source, name and ID.
        int[] iColumnWidth = new int[]{60, 60, 60, 155, 60};

        //カラム作成
        for(int i=0; i<sColumnName.Length; i++)
        {
          // Rebuilt because Clear removed them.
          this.DeleteFontFormListView.Columns.Add(new ColumnHeader());
        this.DeleteFontFormListView.Columns[i].Text 
          = sColumnName[i];
        this.DeleteFontFormListView.Columns[i].Width 
          = iColumnWidth[i];
        }


        //アイテム登録
        //オプションフォント/フォーム情報リストより初期化
        for(int i=0; i < this.fdInfo.DevFontInfoList3.Count; i++)
        {
          FdDevFontInfo tmpInfo = (FdDevFontInfo)this.fdInfo.DevFontInfoList3[i];

          // PDLがPostScriptでRAM内にあるものは表示しない
          if (FdPdlType.PS == tmpInfo.PdlType
            && FdSource.Ram == tmpInfo.Source)
          {
            // PostScript entries held in RAM get no row, but i still advances, so later rows keep
            // their list index as Tag.
            continue;
          }

          ListViewItem tmpLvItem = new ListViewItem();

          // 登録済みリスト表示
          tmpLvItem = DeleteFontFormListView.Items.Add(
                      FdResource.GetPDLTypeToString(tmpInfo.PdlType));
          tmpLvItem.SubItems.Add(
                      FdResource.GetFileTypeToString(tmpInfo.FileType));
          tmpLvItem.SubItems.Add(
                      FdResource.GetSourceToString(tmpInfo.Source));
          // Only the file-name part of Name is shown.
          tmpLvItem.SubItems.Add(Path.GetFileName(tmpInfo.Name));
          if (FdPdlType.PS == tmpInfo.PdlType)
          {
            // PostScript entries have no ID value; the resource space character fills the cell.
            tmpLvItem.SubItems.Add(FdResource.GetListViewSpaceChar());
          }
          else
          {
            // Negative IDs are shown as their absolute value, e.g. -12 as 12, matching the
            // duplicate check in the delete handler.
            int itmpId = (0 > tmpInfo.Id) ? -tmpInfo.Id : tmpInfo.Id;
            tmpLvItem.SubItems.Add(System.Convert.ToString(itmpId));
          }

          //Tag追加
          tmpLvItem.Tag = i;

          // Any empty cell text is replaced by "-".
          for (int j = 0; j < tmpLvItem.SubItems.Count; j++)
          {
            if (tmpLvItem.SubItems[j].Text == "")
              tmpLvItem.SubItems[j].Text = "-";
          }
        }
      }
      catch(System.Exception es)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
      }
    }


    /// <summary>
    /// 「接続で一括削除[プリンタ,フォント]」タブの各コントロールの使用可・不可を切り替える
    /// </summary>
    private void UpdateEnableControlDelCollectivelyModeTab(MainForm.CheckChange eCheckChange,
                                                           bool bCheckFont, bool bDevListFlg)
    {
      // Each list's select/clear buttons, and the retrieve button for the device list, are enabled
      // only when that list has rows. The delete button needs one font row and one device row
      // counted as checked; a pending On counts the side named by bCheckFont as checked.
      try
      {
        // オプション登録リストビューによって処理を切り替える
        if (0 < this.DeleteFontFormRegDeviceListView.Items.Count)
        {
          this.SelectAllDelDeviceListButton.Enabled = true;
          this.ClearAllDelDeviceListButton.Enabled = true;
          this.RetrieveDeviceButton.Enabled = true;
        }
        else
        {
          this.SelectAllDelDeviceListButton.Enabled = false;
          this.ClearAllDelDeviceListButton.Enabled = false;
          this.RetrieveDeviceButton.Enabled = false;
        }

        // 登録済みリストビューによって処理を切り替える
        if (0 < this.DeleteFontFormListView.Items.Count)
        {
          SelectAllDelFontListButton.Enabled = true;
          ClearAllDelFontListButton.Enabled = true;
        }
        else
        {
          SelectAllDelFontListButton.Enabled = false;
          ClearAllDelFontListButton.Enabled = false;
        }

        // 「実行」ボタンの使用可・不可を切り替える
        bool bEnableFlg = false;
        // The outer loop stops at the first font row that counts as checked, and only then scans
        // device rows. Example: font row A checked, no device checked, bCheckFont false and On; A
        // counts, then the first device row counts through the pending On, so the button is
        // enabled.
        foreach (ListViewItem langItem in this.DeleteFontFormListView.Items)
        {
          if (langItem.Checked || (bCheckFont && (eCheckChange == MainForm.CheckChange.On)))
          {
            foreach (ListViewItem devItem in this.DeleteFontFormRegDeviceListView.Items)
            {
              if (devItem.Checked || (!bCheckFont && (eCheckChange == MainForm.CheckChange.On)))
              {
                bEnableFlg = true;
                break;
              }
            }
            break;
          }
        }

        // Off wins over bEnableFlg; callers pass it when the last checked row of either list is
        // being cleared.
        if (eCheckChange == MainForm.CheckChange.Off)
        {
          this.DeleteFontFormCollectButtobutton.Enabled = false;
        }
        else if(bEnableFlg)
        {
          this.DeleteFontFormCollectButtobutton.Enabled = true;
        }
        else
        {
          this.DeleteFontFormCollectButtobutton.Enabled = false;
        }


      }
      catch (System.Exception er)
      {
        System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, er.ToString());
      }
    }

    /// <summary>
    /// 削除でエラーリストに追加する際のフォント/フォーム情報エラー文字列の取得
    /// </summary>
    private string GetDelErrorFontInfo(FdDevFontInfo devInfoFont)
    {

      // デバイス情報のフォーマットを作る
      string strInfo = "\n\n";

      // PDL
      strInfo += FdResource.GetString("TeldaDor_String_MNFontLVHeader01") + " : ";
      // The text starts with two line breaks so the details sit below the message; each line is a
      // column header, " : " and a value, with "-" for anything not recognised.
      if (devInfoFont.PdlType == FdPdlType.PCL5)
      {
        strInfo += FdResource.GetString("TeldaDor_String_MNPCL");
      }
      else if (devInfoFont.PdlType == FdPdlType.PS)
      {
        strInfo += FdResource.GetString("TeldaDor_String_MNPostScript");
      }
      else
      {
        strInfo += "-";
      }
      strInfo += "\n";

      // ファイル形式
      strInfo += FdResource.GetString("TeldaDor_String_MNFontLVHeader02") + " : ";
      if (devInfoFont.FileType == FdFileType.Font)
      {
        strInfo += FdResource.GetString("TeldaDor_String_MNFont");
      }
      else if (devInfoFont.FileType == FdFileType.Macro)
      {
        strInfo += FdResource.GetString("TeldaDor_String_MNForm");
      }
      else
      {
        strInfo += "-";
      }
      strInfo += "\n";

      // メモリー
      strInfo += FdResource.GetString("TeldaDor_String_MNFontLVHeader03") + " : ";
      if (devInfoFont.Source == FdSource.Hdd)
      {
        strInfo += FdResource.GetString("TeldaDor_String_MNHDD");
      }
      else if (devInfoFont.Source == FdSource.Ram)
      {
        strInfo += FdResource.GetString("TeldaDor_String_MNRAM");
      }
      else
      {
        strInfo += "-";
      }
      strInfo += "\n";

      // 名称
      strInfo += FdResource.GetString("TeldaDor_String_MNFontLVHeader05") + " : ";
      // Null and empty names both print "-".
      if (devInfoFont.Name == null
        || devInfoFont.Name == "")
      {
        strInfo += "-";
      }
      else
      {
        strInfo += devInfoFont.Name;
      }
      strInfo += "\n";

      // デバイス上の登録番号
      strInfo += FdResource.GetString("TeldaDor_String_MNFontLVHeader06") + " : ";
      // Only PCL5 entries show an ID, as its absolute value.
      if (devInfoFont.PdlType == FdPdlType.PCL5)
      {
        strInfo += System.Convert.ToString(System.Math.Abs(devInfoFont.Id));
      }
      else
      {
        strInfo += "-";
      }
      strInfo += "\n";

      // Example: a PCL5 font on HDD named abc with ID -7 gives five lines, the last showing 7.
      return strInfo;
    }

    #region ヘルプボタン

    /// <summary>
    /// ヘルプボタンクリック時のイベント
    /// </summary>
    private void lklHelp_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
    {
      // トピックを表示
      FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page12);
    }
    #endregion

    /// <summary>
    /// フォームのリソースを設定する
    /// </summary>
    private void myFormResourceSetting()
    {
      this.toolTip1.AutoPopDelay = 5000;    //ツールチップを表示する時間
      this.toolTip1.InitialDelay = 1000;    //ツールチップを表示するまでの時間
      this.toolTip1.ReshowDelay = 500;      //ツールチップが切り替わるのにかかる時間
      this.toolTip1.ShowAlways = true;      //フォーム非アクティブでもツールチップを表示

      this.Text = FdResource.GetString( this.GetType().ToString() );

      // Applies per-control texts and tooltips from resources keyed by the form's full type name.
      FdResource.ResourceSetting( this.Controls, this.toolTip1, this.GetType().ToString() );
    }

  //-------------------------------------------------------------------------
  // データ

  /// <summary>
  /// オプションタブの登録済みフォントリストビューのクリックカラム番号
  /// </summary>
  private static int DeleteCollectivelyDeviceListClickColumn = -1;
  /// <summary>
  /// Both values are static, so every instance of this form shares them and the comparers read them
  /// directly; -1 means the next sort is descending.
  /// </summary>
  private static int DeleteCollectivelyFontListClickColumn = -1;

  /// <summary>
  /// Device情報リストビューソート比較クラス
  /// </summary>
  private class DeleteFontFormRegDeviceListViewItemComparer : IComparer
  {
    /// <summary>
    /// Column index to compare; the parameterless constructor uses column 0.
    /// </summary>
    private int col;
    public DeleteFontFormRegDeviceListViewItemComparer()
    {
      this.col = 0;
    }
    public DeleteFontFormRegDeviceListViewItemComparer(int column)
    {
      this.col = column;
    }
    public int Compare(object x, object y)
    {
      try
      {
        // If either row lacks that column, the two rows compare as equal.
        if((this.col < ((ListViewItem)x).SubItems.Count)
          && (this.col < ((ListViewItem)y).SubItems.Count))
        {
          // String.Compare is culture-sensitive, and its result is negated for a descending sort
          // while the static field is -1.
          if(DeleteCollectivelyDeviceListClickColumn == -1)
          {
            return -String.Compare(((ListViewItem)x).SubItems[this.col].Text,
                                    ((ListViewItem)y).SubItems[this.col].Text);
          }
          else
          {
            return String.Compare(((ListViewItem)x).SubItems[this.col].Text,
                                   ((ListViewItem)y).SubItems[this.col].Text);
          }
        }
        return 0;
      }
      catch(System.Exception es)
      {
          // A cast failure or any other exception is traced and treated as equal, so Sort carries
          // on.
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, es.ToString());
          return 0;
      }
    }
  }

  /// <summary>
  /// フォントリストビューソート比較クラス
  /// </summary>
  private class DeleteFontFormListViewItemComparer : IComparer
  {
    private int col;
    public DeleteFontFormListViewItemComparer()
    {
      this.col = 0;
    }

    public DeleteFontFormListViewItemComparer(int column)
    {
      this.col = column;
    }
    public int Compare(object x, object y)
    {
      try
      {
        // Same rule as the device comparer, but driven by DeleteCollectivelyFontListClickColumn.
        if((col < ((ListViewItem)x).SubItems.Count)
          && (col < ((ListViewItem)y).SubItems.Count))
        {
          if(DeleteCollectivelyFontListClickColumn == -1)
          {
            return -String.Compare(((ListViewItem)x).SubItems[col].Text,
                                   ((ListViewItem)y).SubItems[col].Text);
          }
          else
          {
            return String.Compare(((ListViewItem)x).SubItems[col].Text,
                                  ((ListViewItem)y).SubItems[col].Text);
          }
        }
        return 0;
      }
      catch(System.Exception er)
      {
          System.Diagnostics.Trace.WriteLineIf(TrcSwitch.TraceError, er.ToString());
          return 0;
      }
    }
  }

  }
}
//////////////////////////////////////////////////EOF
