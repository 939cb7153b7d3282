/*
 * Base window for the plugin GUI forms, holding shared state that derived forms use: an FdInfo,
 * the list of target device Beans, and static flags for device version and startup mode.
 * CreateDeviceInfo turns a device Bean into an FdDevInfo, InitializeSDK starts the SDK behind a
 * progress form, and GetBinData loads binary data in one of two ways chosen by the version flag.
 * DevLogin first calls DevConnect to open the OpenAPI connection, then logs in with the admin
 * password, and then asks the user to confirm through an SSL or no-SSL dialog. DevUpdate repeats
 * only the admin login. Each of these retries on password errors through credential dialogs,
 * returns false on any other error or exception, and can set the caller's isNotContinueProcess
 * flag when the startup mode is not Normal.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.OpenApiSDKv3.Outer.Struct;
using TeldaDor.Common;
using TeldaDor.SSLGUI;

namespace TeldaDor.PluginGui
{
    /// <summary>
    /// フォーム継承元フォームです。
    /// </summary>
    public class BaseForm : System.Windows.Forms.Form
    {
        #region フィールド

        /// <summary>
        /// 必要なデザイナ変数です。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// フォント情報格納変数
        /// </summary>
        protected FdInfo fdInfo = new FdInfo();

        /// <summary>
        /// 起動時に指定された対象デバイスのBeanのリスト。
        /// </summary>
        protected List<Bean> m_DevBeanList;

        /// <summary>
        /// 機種がver1.0かver2.0か判別 trueがver2.0、falseがver1.0
        /// </summary>
        public static bool bVer2or1 = false;

        /// <summary>
        /// 起動方法 Normal：通常メニュー起動、Plugin：プラグイン起動
        /// </summary>
        public static StartupMode startupMode = StartupMode.Normal;

        /// <summary>
        /// SSL無効時画面
        /// </summary>
        FSSLNone FSSLNone;

        /// <summary>
        /// SSL選択有画面
        /// </summary>
        FSSLWarning FSSLWarning;
        #endregion

        /// <summary>
		/// クリーンアップは、使用このメソッドを中止します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                // components is never assigned in this class, so the null check keeps
                // Dispose(true) from calling through a null reference.
                if (components != null)
                {
                    components.Dispose();
                }
			}
			base.Dispose( disposing );
		}

        /// <summary>
        /// デザイナ サポートに必要なメソッドです。
        /// このメソッドの内容をコード エディタで修正しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // BaseForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(292, 273);
            this.Name = "BaseForm";
            this.Text = "BaseForm";
            this.ResumeLayout(false);

        }    

        #region ＜コンストラクタ＞

        /// <summary>
		/// コンストラクタです。
		/// </summary>
		public BaseForm()
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
		}

        #endregion

        /// <summary>
        /// 起動時に指定された、対象デバイスのBeanのリストを取得したり設定します。
        /// </summary>
        public List<Bean> TargetDeviceBeanList
        {
            // Returns the list exactly as assigned; it is null until a caller sets it, since the
            // field has no initializer.
            get { return m_DevBeanList; }
            set { m_DevBeanList = value; }
        }

        #region トレーススイッチ
        /// <summary>
        /// トレーススイッチです。
        /// </summary>
        public static TraceSwitch TrcSwitch = MainForm.TrcSwitch;
        #endregion

        /// <summary>
        /// FdDevInfo作成処理
        /// </summary>
        /// <param name="deviceBean">PpmDeviceのBean。</param>
        /// <returns>完了したFdDevInfo。</returns>
        protected FdDevInfo CreateDeviceInfo(Bean deviceBean)
        {
            // Each FdDevInfo field is read from the Bean by name. Nothing here checks that the
            // names exist.
            FdDevInfo tmpFdDevInfo = new FdDevInfo();

            tmpFdDevInfo.IpAddress = deviceBean.GetValueAsString("HostAddress");
            tmpFdDevInfo.RegDevName = deviceBean.GetValueAsString("RegistrationName");
            // Upper-cased, so "aa:bb" becomes "AA:BB". A null from GetValueAsString would make
            // ToUpper throw, and this method catches nothing.
            tmpFdDevInfo.MacAddress = deviceBean.GetValueAsString("MacAddress").ToUpper();
            tmpFdDevInfo.ModelName = deviceBean.GetValueAsString("ModelName");
            tmpFdDevInfo.SysName = deviceBean.GetValueAsString("sysName");
            tmpFdDevInfo.SysOid = deviceBean.GetValueAsString("sysObjectID");
            tmpFdDevInfo.SaveAdminPwd = deviceBean.GetValueAsBoolean("IsAdminPasswordSaved");
            tmpFdDevInfo.GroupeName = deviceBean.GetValueAsString("GroupName");

            // The admin password is copied only when the Bean marks it as saved. Otherwise
            // AdminPassword keeps its FdDevInfo default, and DevLogin later shows the password
            // dialog because SaveAdminPwd is false.
            if (tmpFdDevInfo.SaveAdminPwd)
            {
                tmpFdDevInfo.AdminPassword = deviceBean.GetValueAsString("AdministratorPassword");
            }

            // OpenAPI settings live in a nested Bean. The port is read every time, but the
            // credentials are read only when saved.
            Bean openAPIBean = deviceBean.GetValueAsBean("OpenAPI");
            tmpFdDevInfo.OpenApiPortNum = openAPIBean.GetValueAsInteger("OpenApiPort");
            tmpFdDevInfo.SaveOpenApiPwd = openAPIBean.GetValueAsBoolean("IsOpenApiPasswordSaved");

            // Login name and password are copied together or not at all. When they are absent,
            // DevConnect may fill them from the defaults or prompt for them.
            if (tmpFdDevInfo.SaveOpenApiPwd)
            {
                tmpFdDevInfo.OpenApiPassword = openAPIBean.GetValueAsString("OpenApiPassword");
                tmpFdDevInfo.OpenApiLoginName = openAPIBean.GetValueAsString("OpenApiLoginName");
            }

            // The list is ';'-separated "major.minor" entries. For example, "1.0;2.1" adds (1,0)
            // and then (2,1). An entry without a dot throws IndexOutOfRangeException, a
            // non-numeric part throws FormatException, and an empty list string gives one empty
            // entry that also throws. Parts after a second dot are ignored.
            string[] strVer = openAPIBean.GetValueAsString("OpenApiVersionList").Split(';');
            foreach (String strVal in strVer)
            {
                string s = strVal.ToString();
                string[] strVal2 = s.Split('.');
                int major = int.Parse(strVal2[0].ToString());    //メジャーバージョン
                int minor = int.Parse(strVal2[1].ToString());    //マイナーバージョン

                tmpFdDevInfo.AddOpenApiVerInfoList(major, minor);
            }

            int portNum;
            // RawPort is optional. If it is missing or not an integer, TryParse fails and
            // RawPortNumber keeps its default.
            if (int.TryParse(deviceBean.GetValueAsString("RawPort"), out portNum))
            {
                tmpFdDevInfo.RawPortNumber = portNum;
            }

            return tmpFdDevInfo;
        }

        /// <summary>
        /// SDKの初期化処理です。
        /// </summary>
        protected void InitializeSDK()
        {
             // The progress form is shown modelessly. Update paints it at once, because the
             // synchronous Initialize call runs on this thread and gives no chance for normal
             // painting until it returns.
             OpenAPISDKIFForm sdkifForm
                = new OpenAPISDKIFForm(fdInfo,FdSDKIF.eOpenAPISDKIFKind.InitLocaleData);
            sdkifForm.Show();
            sdkifForm.Update();                                // ロゴ画面描画
            fdInfo.cls_lSDKv2.Initialize();           // SDK初期化
            sdkifForm.Close();  
        }

        /// <summary>
        /// バイナリデータ取得処理です。
        /// </summary>
        protected void GetBinData()
        {
            // false runs GetFdDataToBinFile and true runs GetBinRegistryKeyToFdData. The early
            // return keeps the two paths exclusive.
            if (bVer2or1 == false)
            {
                fdInfo.BinData.GetFdDataToBinFile();
                return;
            }
            fdInfo.BinData.GetBinRegistryKeyToFdData();
        }

        /// <summary>
        /// パスワード設定画面表示処理
        /// </summary>
        /// <param name="fdDevInfo"></param>
        /// <returns>成功(true)/失敗(false)</returns>
        private bool showAdminPassSettingForm(FdDevInfo fdDevInfo)
        {
            // The dialog is prefilled with this device's admin password, but its labels come from
            // fdInfo's current connected device, not from the fdDevInfo argument.
            PasswordSettingForm PSForm
                = new PasswordSettingForm(fdDevInfo.AdminPassword, true,
                fdInfo.GetCurConDevInfo().RegDevName,
                fdInfo.GetCurConDevInfo().ModelName,
                fdInfo.GetCurConDevInfo().IpAddress,
                fdInfo.GetCurConDevInfo().SysName, true); // GUIｸﾞﾙｰﾌﾟ名対応
            if (DialogResult.OK == PSForm.ShowDialog())
            {
                // On OK the entered password and the save choice are written back into fdDevInfo,
                // where the login loops read them. On any other result fdDevInfo is left
                // unchanged.
                fdDevInfo.AdminPassword = PSForm.AdminPassword;
                fdDevInfo.SaveAdminPwd = PSForm.SavePassword;

                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// SDK接続処理です。
        /// </summary>
        /// <param name="cls_lSDKv2">SDKｺﾝﾄﾛｰﾙｸﾗｽ</param>
        /// <param name="fdDevInfo">接続対象デバイスの情報</param>
        /// <param name="bTestflg"></param>
        /// <param name="isNotContinueProcess">
        /// SDK接続失敗時、処理を続行する（trueでウィンドウを終了しない）
        /// </param>
        /// <returns></returns>
        protected bool DevConnect(DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3 cls_lSDKv2,
            FdDevInfo fdDevInfo, bool bTestflg, ref bool isNotContinueProcess)
        {
            // Any exception from the SDK calls or dialogs is swallowed and turned into a plain
            // false result.
            try
            {
                bool bRet = false;
                int iLoginCount = 0;

                eFdSDKIFError nErrNo = eFdSDKIFError.ERROR_OTHER;
                // When the model is unknown, ModelId is looked up through the SDK before the
                // IsProductModeMirage3rd test below.
                if (fdDevInfo.IsProductModeUnkown())
                {
                    fdDevInfo.ModelId = FdSDKIF.GetModel(fdInfo.cls_lSDKv2, fdDevInfo, null);
                }
                string sName = fdDevInfo.OpenApiLoginName;
                string sPwd = fdDevInfo.OpenApiPassword;
                // Defaults fill only blank values, and only when defaults are on and the OpenAPI
                // password is not saved. For example, name "admin" with an empty password keeps
                // "admin" and takes the default password.
                if (fdInfo.DefaultInfo.DefaultOnOff && fdDevInfo.SaveOpenApiPwd == false)
                {
                    if (sName == null || sName.Length == 0)
                    {
                        sName = fdInfo.DefaultInfo.OpenApiLoginName;
                    }
                    if (sPwd == null || sPwd.Length == 0)
                    {
                        sPwd = fdInfo.DefaultInfo.OpenApiPassword;
                    }
                }

                OpenAPISDKIFForm sdkForm;

                // Each pass shows a progress form, connects, closes the form and then decides.
                // Success ends the loop. A password error opens the credential dialog while
                // iLoginCount < 2. Any other error ends with false. Trace: fail, count 0 to 1,
                // prompt; fail, 1 to 2, prompt; fail, 2 is not < 2, so false. That is at most
                // three connect attempts.
                do
                {
                    // bTestflg decides whether the progress form is built from the shared fdInfo
                    // or from this device's fdDevInfo.
                    if (bTestflg == false)
                    {
                        sdkForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);    // Open接続中モードで表示
                    }
                    else
                    {
                        sdkForm = new OpenAPISDKIFForm(fdDevInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo); // Open接続中モードで表示
                    }

                    sdkForm.Show();
                    sdkForm.Update();                        // ロゴ画面描画
                    string strIpAddress = null;

                    // The IP address wins whenever it is not null, even if empty, and the DNS name
                    // is used only when IpAddress is null. strIpAddress feeds only the generic
                    // connect; the Mirage3rd call passes fdDevInfo.IpAddress directly.
                    if (fdDevInfo.IpAddress != null)
                    {
                        strIpAddress = fdDevInfo.IpAddress;
                    }
                    else if (fdDevInfo.DnsName != null)
                    {
                        strIpAddress = fdDevInfo.DnsName;
                    }

                    if (fdDevInfo.IsProductModeMirage3rd())
                    {
                        nErrNo = FdSDKIF.M3SDKConnect(fdInfo.m3_ISDKv2, fdDevInfo.IpAddress, fdDevInfo.OpenApiPortNum, sName, sPwd);
                    }
                    else
                    {
                        nErrNo = FdSDKIF.SDKConnect(fdInfo.cls_lSDKv2, fdDevInfo, strIpAddress, sName, sPwd);
                    }
                    // Closed before the result is handled, so no progress form stays open while a
                    // dialog below is shown.
                    sdkForm.Close();

                    if (nErrNo == eFdSDKIFError.ERROR_NONE)
                    {
                        bRet = true;
                        break;
                    }
                    else if (nErrNo == eFdSDKIFError.ERROR_PASSWORD && iLoginCount < 2)
                    {
                        iLoginCount++;

                        OpenAPIPasswordForm PWForm
                                 // GUIｸﾞﾙｰﾌﾟ名対応            
                    = new OpenAPIPasswordForm(sName, sPwd, fdDevInfo.OpenApiPortNum, true,
                         fdInfo.GetCurConDevInfo().RegDevName,
                        fdInfo.GetCurConDevInfo().ModelName,
                        fdInfo.GetCurConDevInfo().IpAddress,
                        fdInfo.GetCurConDevInfo().SysName, true);


                        DialogResult dlgRet = PWForm.ShowDialog();
                        if (dlgRet == DialogResult.OK)
                        {
                            // The dialog values replace both the local credentials and those on
                            // fdDevInfo. The next attempt uses them, and the new port reaches both
                            // connect calls through fdDevInfo.
                            sName = fdDevInfo.OpenApiLoginName = PWForm.UserName;
                            sPwd = fdDevInfo.OpenApiPassword = PWForm.Password;
                            fdDevInfo.OpenApiPortNum = PWForm.PortNumber;
                            fdDevInfo.SaveOpenApiPwd = PWForm.SavePassword;
                            // continue jumps to the while test, which holds because nErrNo is
                            // still the password error, so another attempt runs.
                            continue;
                        }
                        else
                        {
                            // Outside Normal startup the user is asked whether to go on; anything
                            // but Yes sets isNotContinueProcess. In Normal startup no prompt
                            // appears and the flag is left unchanged.
                            if (startupMode != StartupMode.Normal)
                            {
                                if (MessageBox.Show(FdResource.GetString("TeldaDor_String_LoginErrorMsg1"),
                                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Error) != DialogResult.Yes)
                                {
                                    isNotContinueProcess = true;
                                }
                            }
                            bRet = false;
                            break;
                        }
                    }
                    else
                    {
                        //パスワードエラー以外では何もしない
                        bRet = false;
                        break;
                    }
                } while (nErrNo != eFdSDKIFError.ERROR_NONE);

                return bRet;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// SDKログイン処理です。
        /// </summary>
        /// <param name="cls_lSDKv2">SDKｺﾝﾄﾛｰﾙｸﾗｽ</param>
        /// <param name="fdDevInfo"></param>
        /// <param name="bTestflg"></param>
        /// <param name="isNotContinueProcess">
        /// SDK接続失敗時、処理を続行する（trueでウィンドウを終了しない）
        /// </param>
        /// <returns></returns>
        protected bool DevLogin(DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3 cls_lSDKv2,
            FdDevInfo fdDevInfo, bool bTestflg, ref bool isNotContinueProcess)
        {
            try
            {
                bool bRet = false;
                int iLoginCount = 0;
                eFdSDKIFError nErrNo = eFdSDKIFError.ERROR_OTHER;
                // The default admin password is used only when defaults are on, the password is
                // not saved, and the current value is null or empty.
                string curPassWord = fdDevInfo.AdminPassword;

                if (fdInfo.DefaultInfo.DefaultOnOff
                    && !fdDevInfo.SaveAdminPwd
                    && (curPassWord == null || curPassWord.Length == 0))
                {
                    curPassWord = fdInfo.DefaultInfo.AdminPassword;
                }

                do
                {
                    // With no saved password the admin password dialog opens before the first
                    // attempt. The ERROR_PASSWORD test skips it on a retry, because the retry
                    // branch below has just shown it. Cancelling ends with false.
                    if (fdDevInfo.SaveAdminPwd == false && nErrNo != eFdSDKIFError.ERROR_PASSWORD)
                    {
                        if (showAdminPassSettingForm(fdDevInfo))
                        {
                            curPassWord = fdDevInfo.AdminPassword;
                        }
                        else
                        {
                            if (startupMode != StartupMode.Normal)
                            {
                                if (MessageBox.Show(FdResource.GetString("TeldaDor_String_LoginErrorMsg1"),
                                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Error) != DialogResult.Yes)
                                {
                                    isNotContinueProcess = true;
                                }
                            }
                            bRet = false;
                            break;
                        }
                    }

                    // DevConnect runs on every pass, including retries after a wrong admin
                    // password, and always with bTestflg false. If it fails, the method returns
                    // false at once and skips the SSL dialogs.
                    if (!DevConnect(fdInfo.cls_lSDKv2, fdDevInfo, false, ref isNotContinueProcess))
                    {
                        return false;
                    }
                    OpenAPISDKIFForm sdkForm;

                    if (bTestflg == false)
                    {
                        sdkForm
                            = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);    // Open接続中モードで表示
                    }
                    else
                    {
                        sdkForm
                            = new OpenAPISDKIFForm(fdDevInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo); // Open接続中モードで表示
                    }
                    sdkForm.Show();
                    sdkForm.Update();            // ロゴ画面描画
                    if (fdDevInfo.IsProductModeMirage3rd())
                    {
                        nErrNo = FdSDKIF.M3DevLogin(fdInfo.m3_ISDKv2, curPassWord, true);
                    }
                    else
                    {
                        nErrNo = FdSDKIF.DevLogin(fdInfo.cls_lSDKv2, curPassWord, true);
                    }

                    sdkForm.Close();

                    if (nErrNo != eFdSDKIFError.ERROR_NONE)
                    {
                        // iLoginCount < 1 allows a single re-prompt after a wrong admin password:
                        // at most two login attempts, with DevConnect run before each.
                        if (nErrNo == eFdSDKIFError.ERROR_PASSWORD && iLoginCount < 1)
                        {
                            iLoginCount++;

                            if (showAdminPassSettingForm(fdDevInfo))
                            {
                                curPassWord = fdDevInfo.AdminPassword;
                                continue;
                            }
                            else
                            {
                                if (startupMode != StartupMode.Normal)
                                {
                                    if (MessageBox.Show(FdResource.GetString("TeldaDor_String_LoginErrorMsg1"),
                                            FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                            MessageBoxButtons.YesNo, MessageBoxIcon.Error) != DialogResult.Yes)
                                    {
                                        isNotContinueProcess = true;
                                    }
                                }
                                bRet = false;
                                break;
                            }
                        }
                        else
                        {
                            //パスワードエラー以外では何もしない
                            bRet = false;
                            break;
                        }
                    }
                    else
                    {
                        bRet = true;
                        break;
                    }
                }
                while (nErrNo != eFdSDKIFError.ERROR_NONE);
                // A successful login still needs the user's confirmation: a certificate dialog
                // when FdSDKIF.Ssl is set, or a no-SSL dialog otherwise. Any result but OK turns
                // the return value to false.
                if ( bRet )
                {
                    if(FdSDKIF.Ssl)
                    {
                        FSSLWarning = new FSSLWarning();
                        // The dialog labels come from fdInfo's current connected device, not from
                        // fdDevInfo.
                        FSSLWarning.txtRegistName_No.Text = fdInfo.GetCurConDevInfo().RegDevName;
                        FSSLWarning.txtModelName_No.Text = fdInfo.GetCurConDevInfo().ModelName;
                        FSSLWarning.txtAddress_No.Text = fdInfo.GetCurConDevInfo().IpAddress;

                        int iRetVal = 0;
                        cGetDevSSLCertificateOPData data = new cGetDevSSLCertificateOPData();

                        //sslが有効な場合の証明書情報取得
                        //SSL無効時は取得しない
                        if (cls_lSDKv2.Get_DevSSLCertificate(ref data, ref iRetVal) == 1)
                        {
                            FSSLWarning.txtName.Text = data.tbsCertificateInf.Subject;
                            FSSLWarning.txtIssuerName.Text = data.tbsCertificateInf.Issuer;
                            // Shown as "notBefore - notAfter", using the default string form of
                            // each value.
                            FSSLWarning.txtPeriod.Text = data.tbsCertificateInf.Validity.notBefore + " - " + data.tbsCertificateInf.Validity.notAfter;
                        }
                        if( FSSLWarning.ShowDialog() != System.Windows.Forms.DialogResult.OK )
                        {
                            // Cancel.
                            bRet = false;
                        }
                    }
                    else
                    {
                        // The no-SSL dialog also shows the group name, which the certificate
                        // dialog does not.
                        FSSLNone = new FSSLNone();
                        FSSLNone.txtRegistName_No.Text = fdInfo.GetCurConDevInfo().RegDevName;
                        FSSLNone.txtGroupName_No.Text = fdInfo.GetCurConDevInfo().GroupeName;
                        FSSLNone.txtModelName_No.Text = fdInfo.GetCurConDevInfo().ModelName;
                        FSSLNone.txtAddress_No.Text = fdInfo.GetCurConDevInfo().IpAddress;
                        if ( FSSLNone.ShowDialog() != System.Windows.Forms.DialogResult.OK )
                        {
                            // Cancel.
                            bRet = false;
                        }  
                    }
                 }

                // true only when connect, login and the confirmation dialog all succeed.
                return bRet;
            }
            catch (Exception)
            {
                return false;
            }
        }


        /// <summary>
        /// SDK更新
        /// </summary>
        /// <param name="cls_lSDKv2"></param>
        /// <param name="fdDevInfo"></param>
        /// <param name="bTestflg"></param>
        /// <param name="isNotContinueProcess"></param>
        /// <returns></returns>
        protected bool DevUpdate(DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3 cls_lSDKv2,
            FdDevInfo fdDevInfo, bool bTestflg, ref bool isNotContinueProcess)
        {
            try
            {
                bool bRet = false;

                eFdSDKIFError nErrNo = eFdSDKIFError.ERROR_OTHER;
                string curPassWord = fdDevInfo.AdminPassword;

                if (fdInfo.DefaultInfo.DefaultOnOff
                    && !fdDevInfo.SaveAdminPwd
                    && (curPassWord == null || curPassWord.Length == 0))
                {
                        // Same default rule as DevLogin: the default is used only when defaults
                        // are on, the password is not saved, and the current value is empty.
                        curPassWord = fdInfo.DefaultInfo.AdminPassword;
                }

                // Only the admin login is repeated here, with no connect step, no first password
                // dialog and no SSL dialog.
                do
                {
                    OpenAPISDKIFForm sdkForm;

                    if (bTestflg == false)
                    {
                        sdkForm
                            = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);    // Open接続中モードで表示
                    }
                    else
                    {
                        sdkForm
                            = new OpenAPISDKIFForm(fdDevInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo); // Open接続中モードで表示
                    }
                    sdkForm.Show();
                    sdkForm.Update();            // ロゴ画面描画
                    if (fdDevInfo.IsProductModeMirage3rd())
                    {
                        nErrNo = FdSDKIF.M3DevLogin(fdInfo.m3_ISDKv2, curPassWord, true);
                    }
                    else
                    {
                        nErrNo = FdSDKIF.DevLogin(fdInfo.cls_lSDKv2, curPassWord, true);
                    }
                    sdkForm.Close();

                    if (nErrNo != eFdSDKIFError.ERROR_NONE)
                    {
                        // There is no retry cap. Each wrong password reopens the dialog until the
                        // login succeeds, fails another way, or the user cancels.
                        if (nErrNo == eFdSDKIFError.ERROR_PASSWORD)
                        {
                            if (showAdminPassSettingForm(fdDevInfo))
                            {
                                curPassWord = fdDevInfo.AdminPassword;
                                continue;
                            }
                            else
                            {
                                // Same rule as in the other loops: outside Normal startup, an
                                // answer other than Yes sets isNotContinueProcess.
                                if (startupMode != StartupMode.Normal)
                                {
                                    if (MessageBox.Show(FdResource.GetString("TeldaDor_String_LoginErrorMsg1"),
                                            FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                            MessageBoxButtons.YesNo, MessageBoxIcon.Error) != DialogResult.Yes)
                                    {
                                        isNotContinueProcess = true;
                                    }
                                }
                                bRet = false;
                                break;
                            }
                        }
                        else
                        {
                            //パスワードエラー以外では何もしない
                            bRet = false;
                            break;
                        }
                    }
                    else
                    {
                        bRet = true;
                        break;
                    }
                }
                while (nErrNo != eFdSDKIFError.ERROR_NONE);

                return bRet;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
