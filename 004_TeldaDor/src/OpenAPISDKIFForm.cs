/*
 * A progress dialog that runs one device job. Its Shown handler starts a background thread only
 * when the form is shown modally. RunJob picks the job by kind: GetFonts, SendJob or Search, or
 * Initialize on the normal SDK handle. ThreadProc posts the resulting DialogResult back to the UI
 * thread with BeginInvoke, which closes the form. Cancel only sets the volatile bCancel flag;
 * SendJob and Search poll it, and ThreadProc turns any result into Cancel once it is set. The jobs
 * exchange data through FdInfo's lists: GetFonts fills a font list, SendJob reads its Adding or
 * Deleting entries, and Search fills SrchDevInfoList.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using DRADEVIO.OpenApiSDKv3.Outer;
using DRADEVIO.OpenApiSDKv3.Struct;
using DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel;
using DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.SNMP;

namespace TeldaDor
{
	/// <summary>
	/// 機器アクセス画面: shown modeless it is the wait window of the caller's own SDK call (kinds
	/// InitLocaleData, GetRegInfo); shown modal it runs the device job of its kind on a worker thread
	/// and closes with OK (done) or Cancel (failed or cancelled). The job works on the current device
	/// (FdInfo.GetCurConDevInfo, Attribute bit 2).
	/// </summary>
	public class OpenAPISDKIFForm : System.Windows.Forms.Form
	{
		private static TraceSwitch trcSwitch = MainForm.TrcSwitch;

		/// <summary>最低限のOpenAPIバージョン (major)</summary>
		private const int MIN_OPENAPI_MAJOR = 1;

		/// <summary>the plug-in's names of some kinds</summary>
		public enum ThreadAPIMode
		{
			/// <summary>
			/// Each value is cast from eOpenAPISDKIFKind, so the plug-in's numbers (8, 4, 2) reach
			/// the int constructor as the same kinds.
			/// </summary>
			GetDeviceInfo = (int)FdSDKIF.eOpenAPISDKIFKind.GetRegInfo,
			GetFontSettingsInformation = (int)FdSDKIF.eOpenAPISDKIFKind.GetFonts,
			DeleteFontMacro = (int)FdSDKIF.eOpenAPISDKIFKind.DeleteFonts
		}

		public delegate void ErrorJobToDeviceDelegete(object sender, ErrorJobToDeviceEventArgs e);

		/// <summary>one event a font/form the job could not add or delete</summary>
		public event ErrorJobToDeviceDelegete ErrorJobEvent;

		/// <summary>the plug-in's bulk delete sets it (the collective lists are chosen by MainForm.startupMode)</summary>
		public bool IsBulkProcess;

		/// <summary>
		/// Static, so it holds the thread of the most recent modal start by any instance; each
		/// start replaces it.
		/// </summary>
		private static Thread s_thread;

		private System.Windows.Forms.Label MessageLabel;
		private System.Windows.Forms.ProgressBar JobProgressBar;
		private System.Windows.Forms.Button JobCancelButton;

		private FdInfo fdInfo;
		private FdDevInfo fdDevInfo;
		private FdSDKIF.eOpenAPISDKIFKind kind;
		/// <summary>
		/// Written on the UI thread by the cancel click and read on the worker; volatile makes the
		/// worker see the write.
		/// </summary>
		private volatile bool bCancel;
		private System.ComponentModel.ComponentResourceManager resources;

		public OpenAPISDKIFForm(FdInfo f, FdSDKIF.eOpenAPISDKIFKind k)
		{
			fdInfo = f;
			kind = k;
			InitializeComponent();
		}

		/// <summary>
		/// Chains with a null FdInfo and keeps the given device in fdDevInfo.
		/// </summary>
		public OpenAPISDKIFForm(FdDevInfo d, FdSDKIF.eOpenAPISDKIFKind k) : this((FdInfo)null, k)
		{
			fdDevInfo = d;
		}

		/// <summary>
		/// Casts with no range check; a number that names no kind, such as 6, reaches RunJob's
		/// fallback and gives OK.
		/// </summary>
		public OpenAPISDKIFForm(FdInfo f, uint k) : this(f, (FdSDKIF.eOpenAPISDKIFKind)k)
		{
		}

		public OpenAPISDKIFForm(FdInfo f, int k) : this(f, (FdSDKIF.eOpenAPISDKIFKind)k)
		{
		}

		public OpenAPISDKIFForm(FdDevInfo d, int k) : this(d, (FdSDKIF.eOpenAPISDKIFKind)k)
		{
		}

		/// <summary>a device job is running</summary>
		public static bool IsThreadAlive()
		{
			// Reads the static field once into a local, so the null check and IsAlive both look at
			// the same thread.
			Thread t = s_thread;
			return t != null && t.IsAlive;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			resources = new System.ComponentModel.ComponentResourceManager(typeof(OpenAPISDKIFForm));
			this.MessageLabel = new System.Windows.Forms.Label();
			this.JobProgressBar = new System.Windows.Forms.ProgressBar();
			this.JobCancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			resources.ApplyResources(this.MessageLabel, "MessageLabel");
			this.MessageLabel.Name = "MessageLabel";
			resources.ApplyResources(this.JobProgressBar, "JobProgressBar");
			this.JobProgressBar.Name = "JobProgressBar";
			this.JobProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
			resources.ApplyResources(this.JobCancelButton, "JobCancelButton");
			this.JobCancelButton.Name = "JobCancelButton";
			this.JobCancelButton.Click += new System.EventHandler(this.JobCancelButtonClick);
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.MessageLabel);
			this.Controls.Add(this.JobProgressBar);
			this.Controls.Add(this.JobCancelButton);
			this.ControlBox = false;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "OpenAPISDKIFForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Shown += new System.EventHandler(this.OpenAPISDKIFFormShown);
			this.ResumeLayout(false);
		}
		#endregion

		private void OpenAPISDKIFFormShown(object sender, EventArgs e)
		{
			// The resource key is "Kind." plus the enum name, for example "Kind.GetFonts"; if that
			// resource is missing, GetString returns null and the designer text stays.
			string text = resources.GetString("Kind." + kind);
			MessageLabel.Text = text ?? MessageLabel.Text;
			// 非モーダル: the wait window of the caller's own call
			JobCancelButton.Enabled = Modal;
			// A modeless form starts no thread and runs no job.
			if (!Modal)
				return;
			// A background thread does not keep the process alive when the application exits.
			s_thread = new Thread(new ThreadStart(ThreadProc));
			s_thread.IsBackground = true;
			s_thread.Start();
		}

		private void JobCancelButtonClick(object sender, EventArgs e)
		{
			// This only raises the flag; an SDK call already in progress runs to its end.
			// Disabling the button stops repeated clicks.
			bCancel = true;
			JobCancelButton.Enabled = false;
		}

		private void ThreadProc()
		{
			// Defaults to Cancel, so an exception from RunJob is traced and the dialog still
			// closes with Cancel.
			DialogResult result = DialogResult.Cancel;
			try
			{
				result = RunJob();
			}
			catch (Exception ex)
			{
				Trace.WriteLineIf(trcSwitch.TraceError, "[OpenAPISDKIFForm.ThreadProc] " + ex);
			}
			// Once the flag is set, even a successful job reports Cancel.
			if (bCancel)
				result = DialogResult.Cancel;
			// Assigning DialogResult on the UI thread closes the modal form, and ShowDialog
			// returns this result.
			BeginInvoke(new MethodInvoker(delegate { DialogResult = result; }));
		}

		private DialogResult RunJob()
		{
			Trace.WriteLineIf(trcSwitch.TraceInfo, "[OpenAPISDKIFForm.RunJob] " + kind);
			switch (kind)
			{
				case FdSDKIF.eOpenAPISDKIFKind.InitLocaleData:
					fdInfo.cls_lSDKv2.Initialize();
					return DialogResult.OK;
				case FdSDKIF.eOpenAPISDKIFKind.GetFonts:
				case FdSDKIF.eOpenAPISDKIFKind.RefreshFonts:
				case FdSDKIF.eOpenAPISDKIFKind.CheckDevSettings:
					return GetFonts();
				case FdSDKIF.eOpenAPISDKIFKind.AddFonts:
				case FdSDKIF.eOpenAPISDKIFKind.AddFontsCollectively:
				case FdSDKIF.eOpenAPISDKIFKind.DeleteFonts:
					// bAdd is true for AddFonts and AddFontsCollectively, and false for
					// DeleteFonts.
					return SendJob(kind != FdSDKIF.eOpenAPISDKIFKind.DeleteFonts);
				case FdSDKIF.eOpenAPISDKIFKind.Search:
					return Search();
			}
			// GetRegInfo, and any number that names no kind, return OK without touching the
			// device.
			return DialogResult.OK;
		}

		/// <summary>
		/// 機器情報とフォント一覧の取得 on the open session. CheckDevSettings reads the device
		/// information only; RefreshFonts the fonts only.
		/// </summary>
		private DialogResult GetFonts()
		{
			// Uses whatever session is already open on the device's handle; this method opens
			// none.
			FdDevInfo dev = fdInfo.GetCurConDevInfo();
			OpenApiSDKv3 sdk = fdInfo.GetSDK(dev);
			if (kind != FdSDKIF.eOpenAPISDKIFKind.RefreshFonts)
			{
				cDeviceInfo info = null;
				if (sdk.GetDeviceInfo(ref info) != OpenApiSDKv3.RESULT_OK)
					return DialogResult.Cancel;
				FdSDKIF.SetDevInfo(info, dev);
				bool bVersion = false;
				// The checks are ORed together: versions 0.9 and 1.2 give true, and an empty list
				// gives false, which leads to Cancel.
				foreach (FdDevVerInfo v in dev.GetOpenApiVerInfoList())
					bVersion |= v.Major >= MIN_OPENAPI_MAJOR;
				if (!bVersion)
					return DialogResult.Cancel;
				if (kind == FdSDKIF.eOpenAPISDKIFKind.CheckDevSettings)
					return DialogResult.OK;
			}
			cFontInfo[] fonts = null;
			// A failure here returns before the list is cleared, so the list keeps its previous
			// contents.
			if (sdk.GetFontList(ref fonts) != OpenApiSDKv3.RESULT_OK)
				return DialogResult.Cancel;
			// The DeleteCollectively startup mode fills DevFontInfoList3; every other mode fills
			// DevFontInfoList.
			ArrayList list = MainForm.startupMode == MainForm.StartupMode.DeleteCollectively ? fdInfo.DevFontInfoList3 : fdInfo.DevFontInfoList;
			list.Clear();
			foreach (cFontInfo f in fonts)
			{
				FdDevFontInfo d = new FdDevFontInfo();
				// Unmatched PDL, type or source strings become Unknown. The ID is stored as given,
				// and SendJob later sends its absolute value.
				d.PdlType = f.Pdl == "PCL5" ? FdPdlType.PCL5 : f.Pdl == "PS" ? FdPdlType.PS : FdPdlType.Unknown;
				d.FileType = f.Type == "Font" ? FdFileType.Font : f.Type == "Macro" ? FdFileType.Macro : FdFileType.Unknown;
				d.Source = f.Source == "Internal" ? FdSource.Internal : f.Source == "Ram" ? FdSource.Ram : f.Source == "Hdd" ? FdSource.Hdd : FdSource.Unknown;
				d.Name = f.Name;
				d.Id = f.ID;
				list.Add(d);
			}
			return DialogResult.OK;
		}

		/// <summary>
		/// フォント／フォームの追加・削除: opens its own session (the one-device mode reuses an open
		/// connection; the collective modes connect to each device; admin login), sends each Adding
		/// (Deleting) entry, then logs out. In the one-device mode the
		/// entries become Added (Deleted); the collective lists keep their flags for the next device.
		/// Each entry that fails is reported through ErrorJobEvent; without a listener a failure
		/// ends the job with Cancel.
		/// </summary>
		private DialogResult SendJob(bool bAdd)
		{
			FdDevInfo dev = fdInfo.GetCurConDevInfo();
			// Resolves an Unknown mode first, asking through the normal handle, so GetSDK can pick
			// the right handle. If the device does not answer, the mode stays Unknown and the
			// normal handle is used.
			if (dev.IsProductModeUnkown())
				dev.ModelId = FdSDKIF.GetModel(fdInfo.cls_lSDKv2, dev, null);
			OpenApiSDKv3 sdk = fdInfo.GetSDK(dev);
			bool bCollective = MainForm.startupMode != MainForm.StartupMode.AddDelete;
			// In one-device mode the list is DevFontInfoList; a collective add uses
			// DevFontInfoList2, and a collective delete uses DevFontInfoList3.
			ArrayList list = !bCollective ? fdInfo.DevFontInfoList : bAdd ? fdInfo.DevFontInfoList2 : fdInfo.DevFontInfoList3;
			FdExecFlags doing = bAdd ? FdExecFlags.Adding : FdExecFlags.Deleting;
			FdExecFlags done = bAdd ? FdExecFlags.Added : FdExecFlags.Deleted;

			// An open connection is reused only in the AddDelete mode; the collective modes always
			// connect anew.
			bool bConnected = !bCollective && sdk.IsConnected;
			bool bSession = bConnected || OpenSession(sdk, dev);
			// Login is attempted only when a connection exists, and a failed login also clears
			// bSession.
			bSession = bSession && sdk.Login(Credential(dev.AdminPassword, fdInfo.DefaultInfo.AdminPassword, dev.SaveAdminPwd)) == OpenApiSDKv3.RESULT_OK;
			bool bError = false;
			// Iterates over a copy, so changes made to the list while an event handler runs do not
			// disturb this loop.
			foreach (FdDevFontInfo f in list.ToArray())
			{
				// After a cancel the remaining entries are skipped, but the loop still ends with
				// logout and disconnect.
				if ((f.ExecFlags & doing) == 0 || bCancel)
					continue;
				cFontInfo font = new cFontInfo();
				font.Pdl = f.PdlType == FdPdlType.PCL5 ? "PCL5" : f.PdlType == FdPdlType.PS ? "PS" : "";
				font.Type = f.FileType == FdFileType.Font ? "Font" : f.FileType == FdFileType.Macro ? "Macro" : "";
				font.Source = f.Source == FdSource.Hdd ? "Hdd" : f.Source == FdSource.Ram ? "Ram" : f.Source == FdSource.Internal ? "Internal" : "";
				// A stored ID of -5, for example, is sent as 5.
				font.ID = Math.Abs(f.Id);
				// An add sends only the file name as the font name and passes the full path as the
				// file to upload; a delete sends the stored name.
				font.Name = bAdd ? Path.GetFileName(f.Name) : f.Name;
				// Without a session no SDK call is made; every flagged entry fails with
				// RESULT_ERROR and is reported.
				int ret = !bSession ? OpenApiSDKv3.RESULT_ERROR : bAdd ? sdk.AddFont(font, f.Name) : sdk.DeleteFont(font);
				if (ret == OpenApiSDKv3.RESULT_OK)
				{
					if (!bCollective)
						f.ExecFlags = (f.ExecFlags & ~doing) | done;
					continue;
				}
				Trace.WriteLineIf(trcSwitch.TraceWarning, "[OpenAPISDKIFForm.SendJob] " + f.Name + " : " + sdk.LastError);
				bError = true;
				ErrorJobToDeviceEventArgs e = new ErrorJobToDeviceEventArgs();
				e.IsExistError = true;
				e.Detail = new FdErrorDetailsJobToDevice();
				e.Detail.DeviceAddress = dev.IpAddress ?? dev.DnsName;
				e.Detail.DeviceRegistName = dev.RegDevName;
				e.Detail.FontFileName = f.Name;
				if (ErrorJobEvent != null)
					Invoke(ErrorJobEvent, new object[] { this, e });
			}
			if (bSession)
				sdk.Logout();
			// A reused connection stays open; one opened here is closed, including after a failed
			// login.
			if (!bConnected)
				sdk.Disconnect();
			// With a listener, failures count as reported and the result is OK.
			return bError && ErrorJobEvent == null ? DialogResult.Cancel : DialogResult.OK;
		}

		private bool OpenSession(OpenApiSDKv3 sdk, FdDevInfo dev)
		{
			// The user name is also chosen using SaveOpenApiPwd.
			string user = Credential(dev.OpenApiLoginName, fdInfo.DefaultInfo.OpenApiLoginName, dev.SaveOpenApiPwd);
			string pwd = Credential(dev.OpenApiPassword, fdInfo.DefaultInfo.OpenApiPassword, dev.SaveOpenApiPwd);
			return FdSDKIF.SDKConnect(sdk, dev, dev.IpAddress ?? dev.DnsName, user, pwd) == eFdSDKIFError.ERROR_NONE;
		}

		// the device's own value, else the default one when defaults are on (as MainForm.DevConnect)
		private string Credential(string own, string def, bool bSaved)
		{
			// Example: own value empty, defaults on and not saved gives the default. Any other
			// case gives the device's own value, even an empty one.
			if (string.IsNullOrEmpty(own) && fdInfo.DefaultInfo.DefaultOnOff && !bSaved)
				return def;
			return own;
		}

		/// <summary>
		/// 機器の探索 on the ranges of DevSrchInfoList into SrchDevInfoList
		/// </summary>
		private DialogResult Search()
		{
			List<CSnmpSearchSetting> settings = new List<CSnmpSearchSetting>();
			foreach (FdDevSrchInfo r in fdInfo.DevSrchInfoList)
			{
				CSnmpSearchSetting s = new CSnmpSearchSetting();
				s.SearchMode = CSnmpSettingManager.SearchModeEnum.Ipv4Broadcast;
				s.IpAddress = r.IPAddress;
				s.SubnetMask = r.SubnetMask;
				s.Port = r.SnmpPortNum;
				// SNMPv3 is used whenever a v3 user name is given; otherwise the v1 community name
				// applies.
				s.IsSnmpV3 = !string.IsNullOrEmpty(r.Snmpv3UserName);
				s.CommunityName = r.Snmpv1ComName;
				s.DiscoveryUserName = r.Snmpv3UserName;
				s.ContextName = r.Snmpv3ContextName;
				settings.Add(s);
			}
			// Cleared before the search; found devices are appended under a lock on the list.
			fdInfo.SrchDevInfoList.Clear();
			ManualResetEvent done = new ManualResetEvent(false);
			CDeviceDiscover discover = new CDeviceDiscover(settings);
			discover.OnDeviceDiscover += delegate(object sender, DeviceDiscoverEventArgs e)
			{
				// The final callback carries DiscoverEnd and no device; it releases the wait loop
				// below.
				if (e.DiscoverEnd)
				{
					done.Set();
					return;
				}
				CSnmpDevice d = e.DiscoveredDevice;
				FdDevInfo dev = new FdDevInfo();
				// Falls back to the searched address when the device reports no IPv4 address.
				dev.IpAddress = string.IsNullOrEmpty(d.IpV4Address) ? d.SearchedAddress : d.IpV4Address;
				dev.MacAddress = d.MacAddress;
				dev.SysName = d.SysName;
				dev.ModelName = d.SysDescription;
				Uri uri;
				// The port is set only when OpenApiUri parses as an absolute URI; otherwise it
				// keeps its initial value.
				if (Uri.TryCreate(d.OpenApiUri, UriKind.Absolute, out uri))
					dev.OpenApiPortNum = uri.Port;
				lock (fdInfo.SrchDevInfoList)
					fdInfo.SrchDevInfoList.Add(dev);
			};
			discover.Execute();
			// Checks for a cancel every 200 ms. On cancel it stops the search, waits up to 5 s for
			// the end signal, and returns Cancel either way.
			while (!done.WaitOne(200))
			{
				if (bCancel)
				{
					discover.CancelSearch();
					done.WaitOne(5000);
					return DialogResult.Cancel;
				}
			}
			return DialogResult.OK;
		}
	}
}
