/*
 * Provides a WinForms base for bulk device operations. Subclasses turn bean lists into temporary
 * device entries, raise lock and access events around each device, and collect job error details.
 * ConfirmDevice logs in to a device whose font-retrieved-success bit is clear, runs the settings
 * check dialog, logs out, and reports 1, 0 or -1. The protected raise methods invoke the handler
 * fields behind the public events, so subscribers must be attached before a subclass calls them. A
 * subclass must also assign errDetailList before the error handler runs.
 */
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

namespace TeldaDor.PluginGui
{
    public class BulkProcessBase : BaseForm
    {
        public static readonly int maxList = 256;

        /// <summary>
        /// ロック開始デリゲート宣言
        /// </summary>
        public delegate void StartDeviceLockDelegate(FdDevInfo targetInfo);

        /// <summary>
        /// ロック終了デリゲート宣言
        /// </summary>
        public delegate void EndDeviceLockDelegate(FdDevInfo targetInfo);

        /// <summary>
        /// 個別処理開始デリゲート宣言
        /// </summary>
        public delegate void StartDeviceAccessDelegate(FdDevInfo targetInfo);

        /// <summary>
        /// 個別処理終了デリゲート宣言
        /// </summary>
        public delegate void EndDeviceAccessDelegate(FdDevInfo targetInfo, int status, string msg1, string msg2);

        /// <summary>
        /// Filled by errorJobToDeivceHandler. It starts null, so it has to be set before any error
        /// event arrives or Add throws.
        /// </summary>
        protected FdErrorDetailsJobCollection errDetailList = null;
        /// <summary>
        /// Set true on the first reported error and not reset anywhere in this class.
        /// </summary>
        protected bool isExistError = false;

        // 機器情報変更通知デリゲート
        public delegate void ChangeDeviceInfoDelegete(FdDevInfo backupDev, FdDevInfo changedDev);

        public BulkProcessBase()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Each bean yields one entry marked TemporaryAdd, kept in input order; an empty list gives
        /// an empty ArrayList.
        /// </summary>
        protected ArrayList CreateDeviceInfoList( List<Bean> devBeanList )
        {
            ArrayList devInfoList = new ArrayList();
            FdDevInfo devInfo;
            foreach (Bean bean in devBeanList)
            {
                devInfo = CreateDeviceInfo(bean);
                // The OR keeps any attribute bits that CreateDeviceInfo already set.
                devInfo.Attribute |= (uint)DevInfoAttribute.TemporaryAdd;
                devInfoList.Add(devInfo);
            }
            return devInfoList;
        }

        /// <summary>
        /// Meant to handle ErrorJobToDevice events; each call records one detail, duplicates
        /// included.
        /// </summary>
        public void errorJobToDeivceHandler(object sender, ErrorJobToDeviceEventArgs e)
        {
            this.isExistError = true;
            this.errDetailList.Add(e.Detail);
        }

        private StartDeviceLockDelegate startDeviceLockHandler;
        private EndDeviceLockDelegate endDeviceLockHandler;
        private StartDeviceAccessDelegate startDeviceAccessHandler;
        private EndDeviceAccessDelegate endDeviceAccessHandler;
        private ChangeDeviceInfoDelegete changeDeviceInfoHandler;
        private System.ComponentModel.IContainer components;
        
        /// <summary>
        /// Each accessor is Synchronized, so adds and removes lock on the instance and concurrent
        /// subscriptions cannot lose delegates from the combined field.
        /// </summary>
        public event StartDeviceLockDelegate StartDeviceLockEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { startDeviceLockHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { startDeviceLockHandler -= value; }
        }

        public event EndDeviceLockDelegate EndDeviceLockEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { endDeviceLockHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { endDeviceLockHandler -= value; }
        }

        public event StartDeviceAccessDelegate StartDeviceAccessEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { startDeviceAccessHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { startDeviceAccessHandler -= value; }
        }

        public event EndDeviceAccessDelegate EndDeviceAccessEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { endDeviceAccessHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { endDeviceAccessHandler -= value; }
        }

        public event ChangeDeviceInfoDelegete ChangeDeviceInfoEvent
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { changeDeviceInfoHandler += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { changeDeviceInfoHandler -= value; }
        }

        /// <summary>
        /// The device is passed by ref, and its Attribute bits change in place. The result is 1
        /// when the font-retrieved-success bit is already set or the check completes. Otherwise it
        /// is 0, or -1 if DevLogin set bitAPIError, and the current-connection info is cleared.
        /// </summary>
        public int ConfirmDevice(ref FdDevInfo fdDevInfo)
        {
            bool bitAPIError = false;
            bool isFailed = false;
            if ((fdDevInfo.Attribute & (uint)DevInfoAttribute.FontRetrievedSuccess) == 0)
            {
                // Marks retrieval in progress; only the successful path below clears this flag
                // again.
                fdDevInfo.Attribute |= (uint)DevInfoAttribute.FontRetrieving;
                OpenAPISDKIFForm execForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetRegInfo);
                // Show and Update paint the progress form at once, because the login below blocks
                // this thread.
                execForm.Show();
                execForm.Update();

                // A fresh SDK instance is created and initialized for every confirmation before
                // logging in.
                fdInfo.cls_lSDKv2 = new DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3();
                fdInfo.cls_lSDKv2.Initialize();
                if (!DevLogin(fdInfo.cls_lSDKv2, fdDevInfo, false, ref bitAPIError))
                {
                    FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                    execForm.Close();
                    MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    isFailed = true;
                }
                else
                {
                    fdDevInfo.Attribute |= 1024u;
                    execForm.Close();

                    DialogResult ret = DialogResult.None;
                    // If a progress thread is still running, the outcome is set to Cancel and
                    // handled as a failure below.
                    if (OpenAPISDKIFForm.IsThreadAlive() == true)
                    {
                        // 既に非同期通信中フォームが起動しているので非同期通信中フォームは表示しない。
                        ret = DialogResult.Cancel;
                    }
                    else
                    {
                        // ここに来るのは非同期通信中フォーム起動失敗時のみのため、ここでの非同期通信中フォーム表示が失敗することは無い。
                        OpenAPISDKIFForm asyncForm = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.CheckDevSettings);
                        ret = asyncForm.ShowDialog();
                        asyncForm.Dispose();
                    }

                    // 非同期Connection確認ダイアログ
                    if (ret == DialogResult.Cancel)
                    {
                        // Mirage3rd devices log out and disconnect through the m3 SDK handle;
                        // other devices use the SDK instance created above.
                        if (fdDevInfo.IsProductModeMirage3rd() == true)
                        {
                            FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
                            FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
                        }
                        else
                        {
                            FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
                            FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                        }
                        MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        isFailed = true;
                    }
                    else
                    {
                        if (fdDevInfo.IsProductModeMirage3rd() == true)
                        {
                            FdSDKIF.M3DevLogout(fdInfo.m3_ISDKv2);
                            FdSDKIF.M3SDKDisConnect(fdInfo.m3_ISDKv2);
                        }
                        else
                        {
                            FdSDKIF.DevLogout(fdInfo.cls_lSDKv2);
                            FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
                        }

                        // On success, the stored registration data is cleared and
                        // SetFdDataToBinRegistryKey is called on BinData before the in-progress
                        // flag is removed.
                        fdInfo.ClearRegDevInfoDEL();
                        fdInfo.BinData.SetFdDataToBinRegistryKey();
                        fdDevInfo.Attribute &= ~((uint)DevInfoAttribute.FontRetrieving);
                    }
                }
            }

            if (isFailed)
            {
                fdInfo.ClearCurConDevInfo();
                // For example, a login failure with bitAPIError true returns -1, and a cancelled
                // check with bitAPIError false returns 0.
                return (bitAPIError == true) ? -1 : 0;
            }
            return 1;
        }

        /// <summary>
        /// Invokes the handler field directly. With no subscriber the field is null and the call
        /// throws NullReferenceException, so the event must be subscribed first; the same holds for
        /// the other raise methods.
        /// </summary>
        protected void StartDeviceLock( FdDevInfo targetInfo)
        {
            this.startDeviceLockHandler( targetInfo );
        }

        protected void EndDeviceLock( FdDevInfo targetInfo)
        {
            this.endDeviceLockHandler( targetInfo );
        }

        protected void StartDeviceAccess(FdDevInfo targetInfo)
        {
            this.startDeviceAccessHandler( targetInfo );
        }

        protected void EndDeviceAccess(FdDevInfo targetInfo, int status, String msg1, String msg2)
        {
            this.endDeviceAccessHandler( targetInfo, status, msg1, msg2 );
        }

        /// <summary>
        /// Raises EndDeviceAccess once per list entry with the same status and messages. Every
        /// entry must be an FdDevInfo, or the foreach cast throws.
        /// </summary>
        protected void MultiEndDeviceAccess(ArrayList targetList, int status, String msg1, String msg2 )
        {
            foreach ( FdDevInfo targetInfo in targetList )
            {
                this.EndDeviceAccess( targetInfo, status, msg1, msg2 );
            }
        }

        /// <summary>
        /// Passes the pre-change copy and the changed device to subscribers, in that order.
        /// </summary>
        protected void DeviceInfoChanged( FdDevInfo backupDev, FdDevInfo changedDev )
        {
            this.changeDeviceInfoHandler( backupDev, changedDev );
        }        
        /// <summary>
        /// Disposes the designer components only when called with disposing true, then lets the
        /// base form release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "BulkProcessBase";
        }
    }
}
