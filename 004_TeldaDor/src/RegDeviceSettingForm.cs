/*
 * Dialog for adding a registered device or editing one, with a name and an IP address or host
 * name. A null device puts it in add mode with a new FdDevInfo; otherwise it edits the instance it
 * was given and fills the fields from it. On OK, it checks both fields for content, looks up any
 * device in fdInfo with the same address or name, and refuses duplicates. Only then does it copy
 * the values into fdDevInfo and set DialogResult to OK. The caller reads the public fdDevInfo
 * afterwards; the form never adds the device to fdInfo itself.
 */
namespace TeldaDor {
    using System;
    using System.Diagnostics;
    using System.Resources;
    using System.Drawing;
    using System.ComponentModel;
    using System.Windows.Forms;
    

    // *****************************************************************************
    // FormName:  RegDeviceSettingForm
    // Function：Add or Edit the Regsited Devices Properties
    // *****************************************************************************

    public class RegDeviceSettingForm : System.Windows.Forms.Form {
        // add static variable to use to outout trace file
        private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

        private System.Windows.Forms.Button RegDevcieSettingHelpButton;
        private System.Windows.Forms.Button RegDeviceSettingCancelButton;
        private System.Windows.Forms.Button RegDeviceSettingOKButton;
        private System.Windows.Forms.TextBox RegDeviceIPAddressDNSTextBox;
        private System.Windows.Forms.TextBox RegDeviceNameTextBox;
        private System.Windows.Forms.Label RegDeviceIPAddresDNSLabel;
        private System.Windows.Forms.Label RegDeviceNameLabel;
        private System.Windows.Forms.GroupBox RegDeviceSettingGroupBox;
        /// <summary>
        /// 必要なデザイン変数です。
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Used only to look up existing devices for the duplicate check.
        /// </summary>
        private FdInfo fdInfo;
        /// <summary>
        /// In edit mode this is the caller's own instance, so a successful OK changes it in place.
        /// </summary>
        public FdDevInfo fdDevInfo;
        private bool bAddMode = true;
        
        public RegDeviceSettingForm(FdDevInfo d, FdInfo f)
        {
            // Runs before the try block so the text boxes exist when the constructor fills them;
            // exceptions after this point are only traced, and the dialog still opens.
            InitializeComponent();

            try {
                fdInfo = f;

                if (d == null) {
                    bAddMode = true;
                    fdDevInfo = new FdDevInfo();
                    // New entries start with Attribute 1.
                    fdDevInfo.Attribute = 1;
                }
                else {
                    bAddMode = false;
                    fdDevInfo = d;
                    RegDeviceNameTextBox.Text = fdDevInfo.RegDevName;
                    // A non-empty DNS name is shown in preference to the IP address.
                    if (fdDevInfo.DnsName != null && fdDevInfo.DnsName.Length > 0) {
                        RegDeviceIPAddressDNSTextBox.Text = fdDevInfo.DnsName;
                    }
                    else {
                        RegDeviceIPAddressDNSTextBox.Text = fdDevInfo.IpAddress;
                    }
                }
            }
            catch {
                Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDeviceSettingForm] Exception");
            }
        }

        /// <summary>
        /// 使用されているリソースに後処理を実行します。
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Disposes the designer container only when called from Dispose(), not from the
            // finalizer.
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RegDeviceSettingForm));
            this.RegDevcieSettingHelpButton = new System.Windows.Forms.Button();
            this.RegDeviceSettingCancelButton = new System.Windows.Forms.Button();
            this.RegDeviceSettingOKButton = new System.Windows.Forms.Button();
            this.RegDeviceIPAddressDNSTextBox = new System.Windows.Forms.TextBox();
            this.RegDeviceNameTextBox = new System.Windows.Forms.TextBox();
            this.RegDeviceIPAddresDNSLabel = new System.Windows.Forms.Label();
            this.RegDeviceNameLabel = new System.Windows.Forms.Label();
            this.RegDeviceSettingGroupBox = new System.Windows.Forms.GroupBox();
            this.RegDeviceSettingGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // RegDevcieSettingHelpButton
            // 
            resources.ApplyResources(this.RegDevcieSettingHelpButton, "RegDevcieSettingHelpButton");
            this.RegDevcieSettingHelpButton.Name = "RegDevcieSettingHelpButton";
            this.RegDevcieSettingHelpButton.Click += new System.EventHandler(this.RegDeviceSettingHelpButtonClick);
            // 
            // RegDeviceSettingCancelButton
            // 
            this.RegDeviceSettingCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.RegDeviceSettingCancelButton, "RegDeviceSettingCancelButton");
            this.RegDeviceSettingCancelButton.Name = "RegDeviceSettingCancelButton";
            this.RegDeviceSettingCancelButton.Click += new System.EventHandler(this.RegDeviceSettingCancelButtonClick);
            // 
            // RegDeviceSettingOKButton
            // 
            resources.ApplyResources(this.RegDeviceSettingOKButton, "RegDeviceSettingOKButton");
            this.RegDeviceSettingOKButton.Name = "RegDeviceSettingOKButton";
            this.RegDeviceSettingOKButton.Click += new System.EventHandler(this.RegDevcieSettingOKButtonClick);
            // 
            // RegDeviceIPAddressDNSTextBox
            // 
            resources.ApplyResources(this.RegDeviceIPAddressDNSTextBox, "RegDeviceIPAddressDNSTextBox");
            this.RegDeviceIPAddressDNSTextBox.Name = "RegDeviceIPAddressDNSTextBox";
            // 
            // RegDeviceNameTextBox
            // 
            resources.ApplyResources(this.RegDeviceNameTextBox, "RegDeviceNameTextBox");
            this.RegDeviceNameTextBox.Name = "RegDeviceNameTextBox";
            // 
            // RegDeviceIPAddresDNSLabel
            // 
            resources.ApplyResources(this.RegDeviceIPAddresDNSLabel, "RegDeviceIPAddresDNSLabel");
            this.RegDeviceIPAddresDNSLabel.Name = "RegDeviceIPAddresDNSLabel";
            // 
            // RegDeviceNameLabel
            // 
            resources.ApplyResources(this.RegDeviceNameLabel, "RegDeviceNameLabel");
            this.RegDeviceNameLabel.Name = "RegDeviceNameLabel";
            // 
            // RegDeviceSettingGroupBox
            // 
            this.RegDeviceSettingGroupBox.Controls.Add(this.RegDeviceIPAddressDNSTextBox);
            this.RegDeviceSettingGroupBox.Controls.Add(this.RegDeviceNameTextBox);
            this.RegDeviceSettingGroupBox.Controls.Add(this.RegDeviceIPAddresDNSLabel);
            this.RegDeviceSettingGroupBox.Controls.Add(this.RegDeviceNameLabel);
            resources.ApplyResources(this.RegDeviceSettingGroupBox, "RegDeviceSettingGroupBox");
            this.RegDeviceSettingGroupBox.Name = "RegDeviceSettingGroupBox";
            this.RegDeviceSettingGroupBox.TabStop = false;
            // 
            // RegDeviceSettingForm
            // 
            this.AcceptButton = this.RegDeviceSettingOKButton;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.RegDeviceSettingCancelButton;
            this.Controls.Add(this.RegDevcieSettingHelpButton);
            this.Controls.Add(this.RegDeviceSettingCancelButton);
            this.Controls.Add(this.RegDeviceSettingOKButton);
            this.Controls.Add(this.RegDeviceSettingGroupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RegDeviceSettingForm";
            this.Load += new System.EventHandler(this.RegDeviceSettingForm_Load);
            this.RegDeviceSettingGroupBox.ResumeLayout(false);
            this.RegDeviceSettingGroupBox.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

        #region Event
        private void RegDeviceSettingHelpButtonClick(object sender, System.EventArgs e) {
            try {
                // Both branches open Page7, so the mode does not change the topic.
                if (bAddMode == true)
                {
                    FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page7);
                }
                else
                {
                    FdHelp.ShowHelp(this, FdHelp.ShowTopic.Page7);
                }
            }
            catch {
                Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDeviceSettingHelpButtonClick] Exception");
            }
        }

        private void RegDevcieSettingOKButtonClick(object sender, System.EventArgs e) {
            try {
                // Stays false for the empty-field warnings, so those cases leave the dialog open
                // and change nothing.
                bool bSus = false;
                string buf = null;
                string dnsname = null;

                if (RegDeviceNameTextBox.Text.Length == 0) {
                    // if regdevicename length is zero then display the following message box
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_RGDErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else if (RegDeviceIPAddressDNSTextBox.Text.Length == 0) {
                    // if IP Address / HostName length is zero then display the following message box
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_RGDErrorMsg2"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                else {
                    FdDevInfo p = null;

                    // Exactly one of buf and dnsname is set, and the other stays null; entering
                    // "printer01" sets dnsname, so saving clears the device's IpAddress.
                    if (FdArgParser.IsIpAddress(RegDeviceIPAddressDNSTextBox.Text) == true) {
                        buf = RegDeviceIPAddressDNSTextBox.Text;
                        p = fdInfo.GetDevInfoWithIpAddress(buf, false);

                        Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] IP address : " + buf);
                    }
                    else {
                        dnsname = RegDeviceIPAddressDNSTextBox.Text;
                        p = fdInfo.GetDevInfoWithDnsName(dnsname, false);

                        Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] DNS name : " + dnsname);
                    }

                    // In add mode, any match counts as a duplicate.
                    if (bAddMode == true) {

                        // Add mode
                        if (p != null) {
                            // if already exists
                            MessageBox.Show(FdResource.GetString("TeldaDor_String_RGDErrorMsg3"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);

                            bSus = false;
                        }
                        else {
                            bSus = true;
                        }
                    }
                    else {
                        // Edit mode
                        if (p != null) {
                            // if exists item in registed device information

                            if (p == fdDevInfo) {
                                // Same instance
                                bSus = true;
                            }
                            else {
                                // Different instance
                                MessageBox.Show(FdResource.GetString("TeldaDor_String_RGDErrorMsg3"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Warning);

                                // Another registered device already uses this address or name;
                                // comparing references lets a device keep its own value without
                                // being flagged as its own duplicate.
                                bSus = false;
                            }
                        }
                        else {
                            // No match means the edited device now uses an address or name that no
                            // other device holds.
                            bSus = true;
                        }
                    }
                }

                if (bSus == true) {
                    // Both fields are assigned, so the form of address not entered is overwritten
                    // with null.
                    fdDevInfo.IpAddress = buf;
                    fdDevInfo.DnsName = dnsname;
                    fdDevInfo.RegDevName = RegDeviceNameTextBox.Text;

                    // Setting DialogResult closes the modal dialog; the failure paths never set
                    // it, so they keep the dialog open for correction.
                    DialogResult = DialogResult.OK;

                    Trace.WriteLineIf(trcSwitch.TraceError, String.Format("[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] IP address : {0}, DNS name : {1}, RegDevName : {2}", fdDevInfo.IpAddress, fdDevInfo.DnsName, fdDevInfo.RegDevName));
                }
            }
            catch {
                // Exceptions are only traced, and the dialog stays open without saving.
                Trace.WriteLineIf(trcSwitch.TraceError, "[RegDeviceSettingForm.RegDevcieSettingOKButtonClick] Exception");
            }
        }

        /// <summary>
        /// Closing on Cancel relies on the button's DialogResult.Cancel set in InitializeComponent,
        /// not on this handler.
        /// </summary>
        private void RegDeviceSettingCancelButtonClick(object sender, System.EventArgs e) {
        }

        private void RegDeviceSettingForm_Load(object sender, System.EventArgs e) {
            // Applies the shared form style when the dialog loads.
            FdComFunc.InitFormStyle(this);
        }
        #endregion
    }
}
