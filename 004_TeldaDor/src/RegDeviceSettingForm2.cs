/*
 * Dialog that adds or edits one registered device. The caller passes either null for a new entry
 * or an existing FdDevInfo, along with the list used for duplicate checks and a flag that makes
 * the fields read-only. The name, address, password and save-password fields are edited here.
 * OpenAPI login values are held in temporaries and edited through a detail dialog. A connection
 * test builds a separate FdDevInfo, connects, logs in, then logs out and disconnects. OK validates
 * the inputs, rejects an address already in the list, writes every value into the public fdDevInfo
 * and closes with DialogResult.OK.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;

namespace TeldaDor
{
    public class RegDeviceSettingForm2 : System.Windows.Forms.Form
    {
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// FdInfoオブジェクトへの参照
        /// </summary>
        private FdInfo fdInfo = null;

        /// <summary>
        /// OpenAPIパスワード
        /// </summary>
        private string strOpenApiPasTmp;

        /// <summary>
        /// OpenAPIパスワード保存フラグ
        /// </summary>
        private bool bSaveOpenApiPwdTmp;

        /// <summary>
        /// Login name for OpenAPI
        /// </summary>
        private string strOpenApiLoginTmp = null;

        /// <summary>
        /// 機器情報
        /// </summary>
        public FdDevInfo fdDevInfo = null;

        private Button ConnectTestButtun;

        private TextBox DevsysNameText;

        private Label DevsysNameLabel;

        private TextBox ModelNameText;
        private Label ModelNameLabel;
        private Button RegDeviceSetting2CancelButton;
        private Button RegDeviceSetting2OKButton;
        private Button RegDevcieSetting2HelpButton;
        private Button RegDeviceSettingDetailButton;
        private CheckBox SavePasswordCheckBox;
        private Label label1;
        private TextBox RegDeviceNameTextBox;
        private TextBox AdminPasswordTextBox;
        private Label label2;
        private Label label3;
        private TextBox RegDeviceIPAddressDNSTextBox;
        /// <summary>
        /// Scratch device used only by the connection test, so testing never writes into fdDevInfo.
        /// </summary>
        private FdDevInfo tmpDevInfo;
        /// <summary>
        /// True for a new device; false when editing, which lets the device's own original address
        /// pass the duplicate check.
        /// </summary>
        private bool bAddMode = true;
        /// <summary>
        /// Registered devices that the OK handler searches for an address clash.
        /// </summary>
        private System.Collections.ArrayList arDevInfoList;
        /// <summary>
        /// Original DNS name and IP address of the device being edited, compared in the OK handler
        /// so keeping the same address is not reported as a duplicate.
        /// </summary>
        private String strDnsName;
        private String strIpAddress;
        /// <summary>
        /// Shared with MainForm, so tracing for this dialog follows the main window's switch level.
        /// </summary>
        private static System.Diagnostics.TraceSwitch trcSwitch = MainForm.TrcSwitch;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="d">機器情報</param>
        /// <param name="f">Formの情報</param>
        /// <param name="ar">機器情報一覧</param>
        /// <param name="bflg">編集可能フラグ（false:表示のみ）</param>
        public RegDeviceSettingForm2(FdDevInfo d, FdInfo f, System.Collections.ArrayList ar, bool bflg)
        {
            // Controls must exist before the constructor fills or disables them.
            InitializeComponent();
            try
            {
                // メインウィンドウが持つFdInfoオブジェクトを参照する。
                fdInfo = f;
                // The connection test is disabled while the main window already has a connected
                // device.
                if (fdInfo.GetCurConDevInfo() != null)
                {
                    ConnectTestButtun.Enabled = false;
                }

                this.arDevInfoList = ar;

                // Null means add mode: empty device objects are created and the text boxes stay
                // blank.
                if (d == null)
                {
                    fdDevInfo = new FdDevInfo();
                    tmpDevInfo = new FdDevInfo();
                    bAddMode = true;
                }
                else
                {
                    this.tmpDevInfo = new FdDevInfo();
                    strDnsName = d.DnsName;
                    strIpAddress = d.IpAddress;
                    bAddMode = false;
                    // Later edits are written to the object from d.CopyTo(), which callers read
                    // through fdDevInfo.
                    fdDevInfo = d.CopyTo();
                    ModelNameText.Text = fdDevInfo.ModelName;
                    DevsysNameText.Text = fdDevInfo.SysName;
                    RegDeviceNameTextBox.Text = fdDevInfo.RegDevName;
                    RegDeviceIPAddressDNSTextBox.Text = (fdDevInfo.DnsName == null || fdDevInfo.DnsName.Length == 0) ? fdDevInfo.IpAddress : fdDevInfo.DnsName;
                    AdminPasswordTextBox.Text = fdDevInfo.AdminPassword;
                    SavePasswordCheckBox.Checked = fdDevInfo.SaveAdminPwd;
                    // OpenAPI values are kept in temporaries; they reach fdDevInfo only when the
                    // detail dialog opens or OK succeeds.
                    strOpenApiLoginTmp = fdDevInfo.OpenApiLoginName;
                    strOpenApiPasTmp = fdDevInfo.OpenApiPassword;
                    bSaveOpenApiPwdTmp = fdDevInfo.SaveOpenApiPwd;
                }

                // Display-only mode disables editing but enables OK. The Load handler later
                // recomputes OK from the text box contents.
                if (bflg == false)
                {
                    RegDeviceNameTextBox.Enabled = false;
                    RegDeviceIPAddressDNSTextBox.Enabled = false;
                    this.ConnectTestButtun.Enabled = false;
                    this.SavePasswordCheckBox.Enabled = false;
                    this.AdminPasswordTextBox.Enabled = false;
                    this.RegDeviceSettingDetailButton.Enabled = false;
                    this.RegDeviceSetting2OKButton.Enabled = true;
                }
            }
            catch
            {
                // Any failure during setup is only traced, and the form still opens with whatever
                // was filled in.
                Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm2.RegDeviceSettingForm] Exception");
            }
        }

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
        /// Windows Formデザイナによって生成されたメソッド
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RegDeviceSettingForm2));
            this.ConnectTestButtun = new System.Windows.Forms.Button();
            this.DevsysNameText = new System.Windows.Forms.TextBox();
            this.DevsysNameLabel = new System.Windows.Forms.Label();
            this.ModelNameText = new System.Windows.Forms.TextBox();
            this.ModelNameLabel = new System.Windows.Forms.Label();
            this.RegDeviceSetting2CancelButton = new System.Windows.Forms.Button();
            this.RegDeviceSetting2OKButton = new System.Windows.Forms.Button();
            this.RegDevcieSetting2HelpButton = new System.Windows.Forms.Button();
            this.RegDeviceSettingDetailButton = new System.Windows.Forms.Button();
            this.SavePasswordCheckBox = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.RegDeviceNameTextBox = new System.Windows.Forms.TextBox();
            this.AdminPasswordTextBox = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.RegDeviceIPAddressDNSTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // ConnectTestButtun
            // 
            resources.ApplyResources(this.ConnectTestButtun, "ConnectTestButtun");
            this.ConnectTestButtun.Name = "ConnectTestButtun";
            this.ConnectTestButtun.Click += new System.EventHandler(this.ConnectTestButtun_Click);
            // 
            // DevsysNameText
            // 
            resources.ApplyResources(this.DevsysNameText, "DevsysNameText");
            this.DevsysNameText.Name = "DevsysNameText";
            this.DevsysNameText.ReadOnly = true;
            // 
            // DevsysNameLabel
            // 
            resources.ApplyResources(this.DevsysNameLabel, "DevsysNameLabel");
            this.DevsysNameLabel.Name = "DevsysNameLabel";
            // 
            // ModelNameText
            // 
            resources.ApplyResources(this.ModelNameText, "ModelNameText");
            this.ModelNameText.Name = "ModelNameText";
            this.ModelNameText.ReadOnly = true;
            // 
            // ModelNameLabel
            // 
            resources.ApplyResources(this.ModelNameLabel, "ModelNameLabel");
            this.ModelNameLabel.Name = "ModelNameLabel";
            // 
            // RegDeviceSetting2CancelButton
            // 
            this.RegDeviceSetting2CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.RegDeviceSetting2CancelButton, "RegDeviceSetting2CancelButton");
            this.RegDeviceSetting2CancelButton.Name = "RegDeviceSetting2CancelButton";
            this.RegDeviceSetting2CancelButton.Click += new System.EventHandler(this.RegDeviceSetting2CancelButton_Click);
            // 
            // RegDeviceSetting2OKButton
            // 
            resources.ApplyResources(this.RegDeviceSetting2OKButton, "RegDeviceSetting2OKButton");
            this.RegDeviceSetting2OKButton.Name = "RegDeviceSetting2OKButton";
            this.RegDeviceSetting2OKButton.Click += new System.EventHandler(this.RegDeviceSetting2OKButton_Click);
            // 
            // RegDevcieSetting2HelpButton
            // 
            resources.ApplyResources(this.RegDevcieSetting2HelpButton, "RegDevcieSetting2HelpButton");
            this.RegDevcieSetting2HelpButton.Name = "RegDevcieSetting2HelpButton";
            this.RegDevcieSetting2HelpButton.Click += new System.EventHandler(this.RegDevcieSetting2HelpButton_Click);
            // 
            // RegDeviceSettingDetailButton
            // 
            resources.ApplyResources(this.RegDeviceSettingDetailButton, "RegDeviceSettingDetailButton");
            this.RegDeviceSettingDetailButton.Name = "RegDeviceSettingDetailButton";
            this.RegDeviceSettingDetailButton.Click += new System.EventHandler(this.RegDeviceSettingDetailButtonClick);
            // 
            // SavePasswordCheckBox
            // 
            resources.ApplyResources(this.SavePasswordCheckBox, "SavePasswordCheckBox");
            this.SavePasswordCheckBox.Name = "SavePasswordCheckBox";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // RegDeviceNameTextBox
            // 
            resources.ApplyResources(this.RegDeviceNameTextBox, "RegDeviceNameTextBox");
            this.RegDeviceNameTextBox.Name = "RegDeviceNameTextBox";
            this.RegDeviceNameTextBox.TextChanged += new System.EventHandler(this.RegDeviceNameTextBox_TextChanged);
            // 
            // AdminPasswordTextBox
            // 
            resources.ApplyResources(this.AdminPasswordTextBox, "AdminPasswordTextBox");
            this.AdminPasswordTextBox.Name = "AdminPasswordTextBox";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // RegDeviceIPAddressDNSTextBox
            // 
            resources.ApplyResources(this.RegDeviceIPAddressDNSTextBox, "RegDeviceIPAddressDNSTextBox");
            this.RegDeviceIPAddressDNSTextBox.Name = "RegDeviceIPAddressDNSTextBox";
            this.RegDeviceIPAddressDNSTextBox.TextChanged += new System.EventHandler(this.RegDeviceIPAddressDNSTextBox_TextChanged);
            // 
            // RegDeviceSettingForm2
            // 
            this.AcceptButton = this.RegDeviceSetting2OKButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.RegDeviceSetting2CancelButton;
            this.Controls.Add(this.ConnectTestButtun);
            this.Controls.Add(this.DevsysNameText);
            this.Controls.Add(this.ModelNameText);
            this.Controls.Add(this.RegDeviceNameTextBox);
            this.Controls.Add(this.AdminPasswordTextBox);
            this.Controls.Add(this.RegDeviceIPAddressDNSTextBox);
            this.Controls.Add(this.DevsysNameLabel);
            this.Controls.Add(this.ModelNameLabel);
            this.Controls.Add(this.RegDeviceSetting2CancelButton);
            this.Controls.Add(this.RegDeviceSetting2OKButton);
            this.Controls.Add(this.RegDevcieSetting2HelpButton);
            this.Controls.Add(this.RegDeviceSettingDetailButton);
            this.Controls.Add(this.SavePasswordCheckBox);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label3);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RegDeviceSettingForm2";
            this.Load += new System.EventHandler(this.RegDeviceSettingForm2_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void UpdateEnableControl()
        {
            try
            {
                // OK is enabled only when both the name and the address are non-empty. For
                // example, name "Dev1" with an empty address disables it.
                if ((0 < this.RegDeviceNameTextBox.Text.Length) &&
                    (0 < this.RegDeviceIPAddressDNSTextBox.Text.Length)
                    )
                {
                    RegDeviceSetting2OKButton.Enabled = true;
                }
                else
                {
                    RegDeviceSetting2OKButton.Enabled = false;
                }
            }
            catch (Exception e)
            {
                Trace.WriteLineIf(trcSwitch.TraceError, e.ToString());
            }
        }

        private void RegDeviceSettingDetailButtonClick(object sender, System.EventArgs e)
        {
            try
            {
                // The pending OpenAPI values are pushed into fdDevInfo first so the detail dialog
                // opens with them.
                fdDevInfo.OpenApiLoginName = strOpenApiLoginTmp;
                fdDevInfo.OpenApiPassword = strOpenApiPasTmp;
                fdDevInfo.SaveOpenApiPwd = this.bSaveOpenApiPwdTmp;
                bool bResult = false;
                RegDeviceSettingForm3 f = new RegDeviceSettingForm3(fdDevInfo);
                // Modal; only an OK result copies the detail dialog's values back into the
                // temporaries.
                bResult = (System.Windows.Forms.DialogResult.OK == f.ShowDialog()) ? true : false;

                if (bResult == true)
                {
                    //詳細設定フォームの内容を保持する。
                    strOpenApiLoginTmp = f.pFdDevInfo.OpenApiLoginName;
                    strOpenApiPasTmp = f.pFdDevInfo.OpenApiPassword;
                    bSaveOpenApiPwdTmp = f.pFdDevInfo.SaveOpenApiPwd;                  
                }
                // The detail dialog is disposed whether it returned OK or not; on cancel the
                // temporaries keep their previous values.
                f.Dispose();
            }
            catch
            {
                Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDeviceSettingDetailButtonClick] Exception");
            }
        }

        private void RegDeviceSetting2OKButton_Click(object sender, System.EventArgs e)
        {
            try
            {
                bool bResult = false;
                // Exactly one of strIp and strDns is set below; the other stays null and
                // overwrites the stored field on success.
                String strIp = null;
                String strDns = null;
                //IPアドレス/DNS名の形式チェック
                if (!FdParameterChk.StringCheck(RegDeviceIPAddressDNSTextBox.Text, @"[0-9a-zA-Z.-]*"))
                {
                    // The address text failed FdParameterChk.StringCheck against a pattern built
                    // from letters, digits, '.' and '-'. The handler returns without setting
                    // DialogResult.
                    MessageBox.Show(
                        FdResource.GetString("TeldaDor_String_RGDErrorMsg2"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error
                        );
                    return;
                }
                //管理者パスワードの形式チェック
                if (!FdParameterChk.StringCheck(AdminPasswordTextBox.Text, @"[0-9a-zA-Z !\""#$%&'()*+,\-./:;<=>?@\[\\\]^_`{|}~]*"))
                {
                    // The password failed the check against the pattern of printable ASCII
                    // characters listed above.
                    MessageBox.Show(
                        FdResource.GetString("TeldaDor_String_RGDErrorMsg5"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error
                        );
                    return;
                }

                //（１）「登録機器名」が空白の場合
                if (RegDeviceNameTextBox.Text.Length == 0)
                {
                    // Warns, and bResult stays false, so the dialog stays open with
                    // DialogResult.None.
                    MessageBox.Show(
                        FdResource.GetString("TeldaDor_String_RGDErrorMsg1"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning
                        );
                }
                //（２）（１）に該当しない場合、且つ「IPアドレス/ｎａｍｅ」が空白の場合
                else if (RegDeviceIPAddressDNSTextBox.Text.Length == 0)
                {
                    MessageBox.Show(
                        FdResource.GetString("TeldaDor_String_RGDErrorMsg2"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning
                        );
                }
                else
                {
                    if (FdArgParser.IsIpAddress(RegDeviceIPAddressDNSTextBox.Text))
                    {
                        strIp = RegDeviceIPAddressDNSTextBox.Text;
                        Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] IP address : " + strIp);
                    }
                    else
                    {
                        strDns = RegDeviceIPAddressDNSTextBox.Text;
                        Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] DNS name : " + strDns);
                    }
                    // Built only to ask IsAddressInList whether the entered address is already
                    // registered.
                    FdDevInfo v_devInfo = new FdDevInfo();
                    v_devInfo.IpAddress = strIp;
                    v_devInfo.DnsName = strDns;
                    if (bAddMode)
                    {
                        // In add mode any address already in the list is rejected.
                        if (v_devInfo.IsAddressInList(arDevInfoList))
                        {
                            MessageBox.Show(FdResource.GetString("TeldaDor_String_RGDErrorMsg3"),
                                FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning
                                );
                            bResult = false;
                        }
                        else
                        {
                            bResult = true;
                        }
                    }
                    else
                    {
                        if (v_devInfo.IsAddressInList(arDevInfoList))
                        {
                            // In edit mode a listed address is accepted if it equals the device's
                            // original one. For example, original DNS "dev-a" kept as "dev-a"
                            // passes, while another device's address is rejected.
                            if (strDnsName == v_devInfo.DnsName && v_devInfo.DnsName != null)
                                bResult = true;
                            else if (strIpAddress == v_devInfo.IpAddress && v_devInfo.IpAddress != null)
                                bResult = true;
                            else
                            {
                                MessageBox.Show(
                                    FdResource.GetString("TeldaDor_String_RGDErrorMsg3"),
                                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning
                                    );
                                bResult = false;
                            }
                        }
                        else
                            bResult = true;
                    }
                }
                // On success every edited value, including the OpenAPI temporaries, is copied into
                // fdDevInfo before the result is set.
                if (bResult)
                {
                    //機器情報をFdDevInfoクラスのメンバ変数に設定する
                    fdDevInfo.IpAddress = strIp;
                    fdDevInfo.DnsName = strDns;
                    fdDevInfo.RegDevName = RegDeviceNameTextBox.Text;
                    fdDevInfo.AdminPassword = AdminPasswordTextBox.Text;
                    fdDevInfo.SaveAdminPwd = SavePasswordCheckBox.Checked;
                    //詳細設定で取得した情報を保存する
                    fdDevInfo.OpenApiLoginName = strOpenApiLoginTmp;
                    fdDevInfo.OpenApiPassword = strOpenApiPasTmp;
                    fdDevInfo.SaveOpenApiPwd = this.bSaveOpenApiPwdTmp; 
                    // Setting DialogResult to OK closes the modal dialog so the caller can read
                    // fdDevInfo.
                    DialogResult = DialogResult.OK;
                    Trace.WriteLineIf(trcSwitch.TraceError, String.Format("[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] IP address : {0}, DNS name : {1}, RegDevName : {2}", fdDevInfo.IpAddress, fdDevInfo.DnsName, fdDevInfo.RegDevName));
                }
                else
                {
                    // None keeps the dialog open after a validation message.
                    DialogResult = DialogResult.None;
                }
            }
            catch
            {
                Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] Exception");
            }
        }

        private void RegDevcieSetting2HelpButton_Click(object sender, System.EventArgs e)
        {
            try
            {
                // Opens the help topic selected by FdHelp.ShowTopic.Page7 for this dialog.
                FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page7);
            }
            catch (Exception e1)
            {
                System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError, e1.ToString());
            }
        }

        /// <summary>
        /// Closing on cancel comes from the button's DialogResult.Cancel and the form's
        /// CancelButton, not from this handler.
        /// </summary>
        private void RegDeviceSetting2CancelButton_Click(object sender, EventArgs e)
        {
        }

        private void RegDeviceNameTextBox_TextChanged(object sender, System.EventArgs e)
        {
            UpdateEnableControl();
        }

        private void RegDeviceIPAddressDNSTextBox_TextChanged(object sender, System.EventArgs e)
        {
            UpdateEnableControl();
        }

        private void ConnectTestButtun_Click(object sender, EventArgs e)
        {
            try
            {
                // Only one of IpAddress or DnsName is written per click, depending on whether the
                // text parses as an IP address.
                bool bStat = false;
                //機器情報をFdDevInfoクラスのメンバ変数に設定する
                if (FdArgParser.IsIpAddress(RegDeviceIPAddressDNSTextBox.Text))
                {
                    tmpDevInfo.IpAddress = RegDeviceIPAddressDNSTextBox.Text;
                }
                else
                {
                    tmpDevInfo.DnsName = RegDeviceIPAddressDNSTextBox.Text;
                }


                tmpDevInfo.RegDevName = RegDeviceNameTextBox.Text;
                tmpDevInfo.AdminPassword = AdminPasswordTextBox.Text;
                tmpDevInfo.SaveAdminPwd = SavePasswordCheckBox.Checked;

                tmpDevInfo.OpenApiLoginName = strOpenApiLoginTmp;
                tmpDevInfo.OpenApiPassword = strOpenApiPasTmp;
                tmpDevInfo.SaveOpenApiPwd = this.bSaveOpenApiPwdTmp;
                // A failed connect shows the error and returns before any login is attempted.
                if (!MainForm.DevConnect(fdInfo.cls_lSDKv2, tmpDevInfo, true, ref bStat))
                {
                    MessageBox.Show(
                        FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error
                        );
                    return;
                }
                // Login
                else if (!MainForm.DevLogin(fdInfo.cls_lSDKv2, tmpDevInfo, true, ref bStat))
                {
                    // When the login fails, the open connection is closed before the error is
                    // shown.
                    FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                    MessageBox.Show(
                        FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"),
                        FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error
                        );
                    return;
                }
                // Logout
                if (tmpDevInfo.IsProductModeMirage3rd())
                {
                    // The logout and disconnect calls are chosen by IsProductModeMirage3rd: that
                    // mode uses m3_ISDKv2, the others use cls_lSDKv2.
                    FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
                    FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
                }
                else
                {
                    FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
                    FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                }
                // Reached only after connect and login both succeed; shows the success message.
                MessageBox.Show(
                    FdResource.GetString("TeldaDor_String_RGDErrorMsg4"),
                    FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.None);
            }
            catch (Exception e1)
            {
                System.Diagnostics.Trace.WriteLineIf(trcSwitch.TraceError, e1.ToString());
            }
        }

        private void RegDeviceSettingForm2_Load(object sender, EventArgs e)
        {
            FdComFunc.InitFormStyle(this);
            // Sets OK's initial enabled state from the text boxes, which the constructor has
            // already filled in edit mode.
            UpdateEnableControl();
        }
    }
}
