/*
 * A dialog for adding or editing one search entry: IP address, subnet mask, SNMPv1 community name,
 * SNMPv3 user and context names, and SNMP port. The constructor takes the list of existing entries
 * and an optional entry to edit, then loads the text boxes from fdDevSrchInfo. The OK handler
 * checks the fields in a fixed order, stopping at the first failure with a message box, and then
 * rejects duplicates of listed entries. Only after that does it write the text back into
 * fdDevSrchInfo and set DialogResult to OK, so the caller reads the public field after the dialog
 * closes.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Diagnostics;

namespace TeldaDor
{
	/// <summary>
	/// 探索設定画面クラス
	/// </summary>
	public class DetectSettingForm : Form
	{
        #region メンバ変数

        /// <summary>
        /// Shared with MainForm; every catch block here logs through it only when its error level
        /// is enabled.
        /// </summary>
        static TraceSwitch trcSwitch = MainForm.TrcSwitch;

        /// <summary>
        /// The caller reads this result; OK fills it only after every check passes.
        /// </summary>
        public FdDevSrchInfo fdDevSrchInfo;                     // 探索情報
        /// <summary>
        /// Set only in edit mode and null otherwise; the duplicate check uses it so the entry being
        /// edited is not rejected as a copy of itself.
        /// </summary>
        public FdDevSrchInfo fEditSrchInfo;                     // 変更前の探索情報
        private bool bEditMode = false;                         // 編集モードフラグ
        /// <summary>
        /// Entries are read as FdDevSrchInfo in the duplicate loop; an item of another type throws
        /// there and ends in the OK handler's catch.
        /// </summary>
        private ArrayList sLst;                                 // 設定されている探索情報リスト

        private System.ComponentModel.Container components = null;
        private System.Windows.Forms.GroupBox PortNoGroupBox;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox SNMPPortNumTextBox;
        private System.Windows.Forms.Label PortNoLabel;
        private System.Windows.Forms.GroupBox SNMPv3SettingGroupBox;
        private System.Windows.Forms.TextBox SNMPUserNameTextBox;
        private System.Windows.Forms.Label SNMPUserNameLabel;
        private System.Windows.Forms.TextBox SNMPContextNameTextBox;
        private System.Windows.Forms.Label SNMPv3ContextLabel;
        private System.Windows.Forms.Button DetectRangeSettingHelpButton;
        private System.Windows.Forms.Button DetectRangeSettingCancelButton;
        private System.Windows.Forms.Button DetectRangeSettingOKButton;
        private System.Windows.Forms.GroupBox DetectRangeIPAddressSettingGroupBox;
        private System.Windows.Forms.TextBox SubnetMaskTextBox;
        private System.Windows.Forms.Label EndIPAddressLabel;
        private System.Windows.Forms.TextBox IPAddressTextBox;
        private System.Windows.Forms.Label StartIPAddressLabel;
        private System.Windows.Forms.GroupBox SNMPv1SettingGroupBox;
        private System.Windows.Forms.TextBox SNMPCommunityNameTextBox;
        private System.Windows.Forms.Label SNMPCommunityNameLabel;

        #endregion

		/// <summary>
		/// DetectSettingFormクラスのコンストラクタ
		/// </summary>
        public DetectSettingForm(ArrayList sl, FdDevSrchInfo s)
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();

            // A failure here is only traced, so the dialog still opens with whatever fields were
            // set before the exception.
            try
            {
                sLst = sl;
                if (s != null)
                {
                    // This must be set before InitializeDetectSettingForm runs, because without it
                    // that method replaces fdDevSrchInfo with a fresh instance.
                    bEditMode = true;
                    // Both fields hold what s.CopyTo() returns: the first is edited by OK, and the
                    // second keeps the pre-edit values for the duplicate check.
                    fdDevSrchInfo = s.CopyTo();
                    fEditSrchInfo = s.CopyTo();
                }
                else
                {
                    // In add mode InitializeDetectSettingForm creates yet another instance and
                    // replaces this one.
                    fdDevSrchInfo = new FdDevSrchInfo();
                }

                InitializeDetectSettingForm();

                UpdateEnableControl();
            }
            catch
            {
                Trace.WriteLineIf(trcSwitch.TraceError, "[DetectSettingForm.DetectSettingForm] Exception");
            }
		}

		#region 後始末
        
        /// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
        protected override void Dispose(bool disposing)
        {
            // This is the designer's disposal of its component container, followed by the base
            // Form cleanup.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
		#endregion

		#region Windows フォーム デザイナで生成されたコード 
		/// <summary>
		/// デザイナ サポートに必要なメソッドです。このメソッドの内容を
		/// コード エディタで変更しないでください。
		/// </summary>
		private void InitializeComponent() 
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DetectSettingForm));
            this.PortNoGroupBox = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.SNMPPortNumTextBox = new System.Windows.Forms.TextBox();
            this.PortNoLabel = new System.Windows.Forms.Label();
            this.SNMPv3SettingGroupBox = new System.Windows.Forms.GroupBox();
            this.SNMPUserNameTextBox = new System.Windows.Forms.TextBox();
            this.SNMPUserNameLabel = new System.Windows.Forms.Label();
            this.SNMPContextNameTextBox = new System.Windows.Forms.TextBox();
            this.SNMPv3ContextLabel = new System.Windows.Forms.Label();
            this.DetectRangeSettingHelpButton = new System.Windows.Forms.Button();
            this.DetectRangeSettingCancelButton = new System.Windows.Forms.Button();
            this.DetectRangeSettingOKButton = new System.Windows.Forms.Button();
            this.DetectRangeIPAddressSettingGroupBox = new System.Windows.Forms.GroupBox();
            this.SubnetMaskTextBox = new System.Windows.Forms.TextBox();
            this.EndIPAddressLabel = new System.Windows.Forms.Label();
            this.IPAddressTextBox = new System.Windows.Forms.TextBox();
            this.StartIPAddressLabel = new System.Windows.Forms.Label();
            this.SNMPv1SettingGroupBox = new System.Windows.Forms.GroupBox();
            this.SNMPCommunityNameLabel = new System.Windows.Forms.Label();
            this.SNMPCommunityNameTextBox = new System.Windows.Forms.TextBox();
            this.PortNoGroupBox.SuspendLayout();
            this.SNMPv3SettingGroupBox.SuspendLayout();
            this.DetectRangeIPAddressSettingGroupBox.SuspendLayout();
            this.SNMPv1SettingGroupBox.SuspendLayout();
            this.SuspendLayout();
            this.PortNoGroupBox.Controls.Add(this.label1);
            this.PortNoGroupBox.Controls.Add(this.SNMPPortNumTextBox);
            this.PortNoGroupBox.Controls.Add(this.PortNoLabel);
            resources.ApplyResources(this.PortNoGroupBox, "PortNoGroupBox");
            this.PortNoGroupBox.Name = "PortNoGroupBox";
            this.PortNoGroupBox.TabStop = false;
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            resources.ApplyResources(this.SNMPPortNumTextBox, "SNMPPortNumTextBox");
            this.SNMPPortNumTextBox.Name = "SNMPPortNumTextBox";
            this.SNMPPortNumTextBox.TextChanged += new System.EventHandler(this.SNMPPortNumTextBox_TextChanged);
            resources.ApplyResources(this.PortNoLabel, "PortNoLabel");
            this.PortNoLabel.Name = "PortNoLabel";
            this.SNMPv3SettingGroupBox.Controls.Add(this.SNMPUserNameTextBox);
            this.SNMPv3SettingGroupBox.Controls.Add(this.SNMPUserNameLabel);
            this.SNMPv3SettingGroupBox.Controls.Add(this.SNMPContextNameTextBox);
            this.SNMPv3SettingGroupBox.Controls.Add(this.SNMPv3ContextLabel);
            resources.ApplyResources(this.SNMPv3SettingGroupBox, "SNMPv3SettingGroupBox");
            this.SNMPv3SettingGroupBox.Name = "SNMPv3SettingGroupBox";
            this.SNMPv3SettingGroupBox.TabStop = false;
            resources.ApplyResources(this.SNMPUserNameTextBox, "SNMPUserNameTextBox");
            this.SNMPUserNameTextBox.Name = "SNMPUserNameTextBox";
            resources.ApplyResources(this.SNMPUserNameLabel, "SNMPUserNameLabel");
            this.SNMPUserNameLabel.Name = "SNMPUserNameLabel";
            resources.ApplyResources(this.SNMPContextNameTextBox, "SNMPContextNameTextBox");
            this.SNMPContextNameTextBox.Name = "SNMPContextNameTextBox";
            resources.ApplyResources(this.SNMPv3ContextLabel, "SNMPv3ContextLabel");
            this.SNMPv3ContextLabel.Name = "SNMPv3ContextLabel";
            resources.ApplyResources(this.DetectRangeSettingHelpButton, "DetectRangeSettingHelpButton");
            this.DetectRangeSettingHelpButton.Name = "DetectRangeSettingHelpButton";
            this.DetectRangeSettingHelpButton.Click += new System.EventHandler(this.DetectRangeSettingHelpButtonClick);
            this.DetectRangeSettingCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.DetectRangeSettingCancelButton, "DetectRangeSettingCancelButton");
            this.DetectRangeSettingCancelButton.Name = "DetectRangeSettingCancelButton";
            resources.ApplyResources(this.DetectRangeSettingOKButton, "DetectRangeSettingOKButton");
            this.DetectRangeSettingOKButton.Name = "DetectRangeSettingOKButton";
            this.DetectRangeSettingOKButton.Click += new System.EventHandler(this.DetectRangeSettingOKButton_Click);
            this.DetectRangeIPAddressSettingGroupBox.Controls.Add(this.SubnetMaskTextBox);
            this.DetectRangeIPAddressSettingGroupBox.Controls.Add(this.EndIPAddressLabel);
            this.DetectRangeIPAddressSettingGroupBox.Controls.Add(this.IPAddressTextBox);
            this.DetectRangeIPAddressSettingGroupBox.Controls.Add(this.StartIPAddressLabel);
            resources.ApplyResources(this.DetectRangeIPAddressSettingGroupBox, "DetectRangeIPAddressSettingGroupBox");
            this.DetectRangeIPAddressSettingGroupBox.Name = "DetectRangeIPAddressSettingGroupBox";
            this.DetectRangeIPAddressSettingGroupBox.TabStop = false;
            resources.ApplyResources(this.SubnetMaskTextBox, "SubnetMaskTextBox");
            this.SubnetMaskTextBox.Name = "SubnetMaskTextBox";
            this.SubnetMaskTextBox.TextChanged += new System.EventHandler(this.SubnetMaskTextBox_TextChanged);
            resources.ApplyResources(this.EndIPAddressLabel, "EndIPAddressLabel");
            this.EndIPAddressLabel.Name = "EndIPAddressLabel";
            resources.ApplyResources(this.IPAddressTextBox, "IPAddressTextBox");
            this.IPAddressTextBox.Name = "IPAddressTextBox";
            this.IPAddressTextBox.TextChanged += new System.EventHandler(this.IPAddressTextBox_TextChanged);
            resources.ApplyResources(this.StartIPAddressLabel, "StartIPAddressLabel");
            this.StartIPAddressLabel.Name = "StartIPAddressLabel";
            this.SNMPv1SettingGroupBox.Controls.Add(this.SNMPCommunityNameLabel);
            this.SNMPv1SettingGroupBox.Controls.Add(this.SNMPCommunityNameTextBox);
            resources.ApplyResources(this.SNMPv1SettingGroupBox, "SNMPv1SettingGroupBox");
            this.SNMPv1SettingGroupBox.Name = "SNMPv1SettingGroupBox";
            this.SNMPv1SettingGroupBox.TabStop = false;
            resources.ApplyResources(this.SNMPCommunityNameLabel, "SNMPCommunityNameLabel");
            this.SNMPCommunityNameLabel.Name = "SNMPCommunityNameLabel";
            resources.ApplyResources(this.SNMPCommunityNameTextBox, "SNMPCommunityNameTextBox");
            this.SNMPCommunityNameTextBox.Name = "SNMPCommunityNameTextBox";
            this.AcceptButton = this.DetectRangeSettingOKButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.DetectRangeSettingCancelButton;
            this.Controls.Add(this.PortNoGroupBox);
            this.Controls.Add(this.SNMPv3SettingGroupBox);
            this.Controls.Add(this.DetectRangeSettingHelpButton);
            this.Controls.Add(this.DetectRangeSettingCancelButton);
            this.Controls.Add(this.DetectRangeSettingOKButton);
            this.Controls.Add(this.DetectRangeIPAddressSettingGroupBox);
            this.Controls.Add(this.SNMPv1SettingGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DetectSettingForm";
            this.Load += new System.EventHandler(this.DetectSettingForm_Load);
            this.PortNoGroupBox.ResumeLayout(false);
            this.PortNoGroupBox.PerformLayout();
            this.SNMPv3SettingGroupBox.ResumeLayout(false);
            this.SNMPv3SettingGroupBox.PerformLayout();
            this.DetectRangeIPAddressSettingGroupBox.ResumeLayout(false);
            this.DetectRangeIPAddressSettingGroupBox.PerformLayout();
            this.SNMPv1SettingGroupBox.ResumeLayout(false);
            this.SNMPv1SettingGroupBox.PerformLayout();
            this.ResumeLayout(false);

        }
		#endregion

		#region メソッド

        /// <summary>
        /// 探索設定画面初期化
        /// </summary>
        private void InitializeDetectSettingForm()
        {
            try
            {
                Trace.WriteLineIf(trcSwitch.TraceError, "[DetectSettingForm.InitializeDetectSettingForm] Initialize.");

                // In add mode the text boxes show the defaults of a new FdDevSrchInfo.
                if (!bEditMode)
                {
                    fdDevSrchInfo = new FdDevSrchInfo();
                }

                IPAddressTextBox.Text = fdDevSrchInfo.IPAddress;
                SubnetMaskTextBox.Text = fdDevSrchInfo.SubnetMask;
                SNMPCommunityNameTextBox.Text = fdDevSrchInfo.Snmpv1ComName;
                SNMPUserNameTextBox.Text = fdDevSrchInfo.Snmpv3UserName;
                // The port is an int and is shown as its decimal text; the OK handler parses it
                // back.
                SNMPPortNumTextBox.Text = fdDevSrchInfo.SnmpPortNum.ToString();
                SNMPContextNameTextBox.Text = fdDevSrchInfo.Snmpv3ContextName;
            }
            catch
            {
                Trace.WriteLineIf(trcSwitch.TraceError, "[DetectSettingForm.InitializeDetectSettingForm] Exception");
            }
        }

        /// <summary>
        /// コントロールの有効・無効を設定します。
        /// </summary>
        private void UpdateEnableControl()
        {
        }

        #endregion

        #region イベントハンドラ

        /// <summary>
        /// ヘルプボタン押下
        /// </summary>
        private void DetectRangeSettingHelpButtonClick(object sender, System.EventArgs e)
        {
            try
            {
                // Opens the help topic Page6 with this form as the owner.
                FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page6);
            }
            catch
            {
                Trace.WriteLineIf(trcSwitch.TraceError, "[DetectSettingForm.DetectRangeSettingHelpButtonClick] Exception");
            }
        }

        /// <summary>
        /// OKボタン押下
        /// </summary>
        private void DetectRangeSettingOKButton_Click(object sender, System.EventArgs e)
        {
            // The checks run in this order: IP, mask, community, user name, context, port. Each
            // failure returns without setting DialogResult, so the dialog stays open for
            // correction.
            try
            {
                if (!FdArgParser.IsIpAddress(IPAddressTextBox.Text))
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg14"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return;
                }

                // The subnet mask is validated by the same IsIpAddress rule as the address itself.
                if (!FdArgParser.IsIpAddress(SubnetMaskTextBox.Text))
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return;
                }

                // The pattern is a character class of digits, ASCII letters, space and printable
                // ASCII punctuation, repeated zero or more times, so it also matches an empty
                // string. The same pattern is used for the user and context names.
                if (!FdParameterChk.StringCheck(SNMPCommunityNameTextBox.Text, "[0-9a-zA-Z !\"#$%&'()*+,\\-./:;<=>?@\\[\\\\\\]^_`{|}~]*"))
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg4"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return;
                }

                if (!FdParameterChk.StringCheck(SNMPUserNameTextBox.Text, "[0-9a-zA-Z !\"#$%&'()*+,\\-./:;<=>?@\\[\\\\\\]^_`{|}~]*"))
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg7"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return;
                }

                if (!FdParameterChk.StringCheck(SNMPContextNameTextBox.Text, "[0-9a-zA-Z !\"#$%&'()*+,\\-./:;<=>?@\\[\\\\\\]^_`{|}~]*"))
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg13"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return;
                }

                // The bounds are passed as strings; 1 to 65535 is the port range without 0. The
                // later int.Parse calls rely on this check having accepted the text.
                if (!FdParameterChk.IsMinMaxDecimal(SNMPPortNumTextBox.Text, "1", "65535"))
                {
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg11"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return;
                }

                // With no list, the duplicate check is skipped.
                if (sLst != null)
                {
                    foreach (FdDevSrchInfo s in sLst)
                    {
                        if ((s.IPAddress == IPAddressTextBox.Text)
                            && (s.SnmpPortNum == int.Parse(SNMPPortNumTextBox.Text))
                            && (s.Snmpv3ContextName == SNMPContextNameTextBox.Text)
                            && (s.Snmpv3UserName == SNMPUserNameTextBox.Text)
                            && (s.SubnetMask == SubnetMaskTextBox.Text)
                            && (s.Snmpv1ComName == SNMPCommunityNameTextBox.Text))
                        {
                            // When adding, any match is a duplicate.
                            if (!bEditMode)
                            {
                                MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg12"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error);

                                return;
                            }
                            else
                            {
                                // When editing, a match is rejected only if it differs from the
                                // pre-edit values. A match equal to fEditSrchInfo is treated as
                                // the entry itself, so saving unchanged passes. Changing entry A
                                // to equal a different entry B fails.
                                if ((fEditSrchInfo.IPAddress != s.IPAddress)
                                    || (fEditSrchInfo.SnmpPortNum != s.SnmpPortNum)
                                    || (fEditSrchInfo.Snmpv3ContextName != s.Snmpv3ContextName)
                                    || (fEditSrchInfo.Snmpv3UserName != s.Snmpv3UserName)
                                    || (fEditSrchInfo.SubnetMask != s.SubnetMask)
                                    || (fEditSrchInfo.Snmpv1ComName != s.Snmpv1ComName))
                                {
                                    MessageBox.Show(FdResource.GetString("TeldaDor_String_DRErrorMsg12"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Error);

                                    return;
                                }
                            }
                        }
                    }
                }

                // Fields are written only after all checks pass. An exception after this point
                // could leave them partly updated.
                fdDevSrchInfo.IPAddress = IPAddressTextBox.Text;
                fdDevSrchInfo.SubnetMask = SubnetMaskTextBox.Text;
                fdDevSrchInfo.Snmpv1ComName = SNMPCommunityNameTextBox.Text;
                fdDevSrchInfo.Snmpv3UserName = SNMPUserNameTextBox.Text;
                fdDevSrchInfo.Snmpv3ContextName = SNMPContextNameTextBox.Text;
                fdDevSrchInfo.SnmpPortNum = int.Parse(SNMPPortNumTextBox.Text);

                // Setting DialogResult closes the modal dialog. The Cancel button returns Cancel
                // through its designer-set DialogResult without touching these fields.
                DialogResult = DialogResult.OK;
            }
            catch
            {
                // Any exception, such as an invalid list item, leaves the dialog open without an
                // OK result.
                Trace.WriteLineIf(trcSwitch.TraceError, "[DetectSettingForm.DetectRangeSettingOKButton_Click] Exception");
            }
        }

        /// <summary>
        /// IPアドレステキストボックステキスト変更
        /// </summary>
        private void IPAddressTextBox_TextChanged(object sender, System.EventArgs e)
        {
            // Every edit of the address, mask or port box calls UpdateEnableControl, as the
            // constructor does once after loading the fields.
            UpdateEnableControl();
        }

        /// <summary>
        /// サブネットマスクテキストボックステキスト変更
        /// </summary>
        private void SubnetMaskTextBox_TextChanged(object sender, System.EventArgs e)
        {
            UpdateEnableControl();
        }

        /// <summary>
        /// SNMPポート番号テキストボックステキスト変更
        /// </summary>
        private void SNMPPortNumTextBox_TextChanged(object sender, System.EventArgs e)
        {
            UpdateEnableControl();
        }

        #endregion

        /// <summary>
        /// フォームのロード
        /// </summary>
        private void DetectSettingForm_Load(object sender, System.EventArgs e)
        {
            // Applies the shared form style on Load, after the constructor has filled the text
            // boxes.
            FdComFunc.InitFormStyle(this);
        }
    }
}
