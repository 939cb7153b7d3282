/*
 * Runs one device's font and form list as a plug-in action. The host sets TargetDeviceInfoBean,
 * and Init succeeds only once that bean is set. Execute then builds a one-device FdInfo from it,
 * creates the SDK object, shows the window and reads the list. Each refresh logs in, runs the
 * GetFonts SDK dialog, logs out and redraws the list from fdInfo.DevFontInfoList. The add and
 * delete dialogs work on the same fdInfo, and their device accesses are forwarded as
 * OnDeviceAccess pairs. Closing the window disconnects the SDK, then raises OnClosePluginEvent and
 * OnExitAction in that order.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using TeldaDor.Common;

namespace TeldaDor.PluginGui
{
	/// <summary>
	/// フォント追加・削除画面 (FontAddDelete): the font/form list of one device of the device manager,
	/// with the standalone program's add and delete dialogs (AddFontForm, DeleteFontForm), each screen
	/// on its own FdInfo. It is the action itself: Execute logs in and reads the device's list,
	/// the dialogs' device accesses go out as OnDeviceAccess, and closing it ends the action
	/// (OnClosePluginEvent to the plug-in, OnExitAction to the host).
	/// </summary>
	public class AddDeleteMainForm : BaseForm, IAction
	{
		/// <summary>
		/// Receives the string stored under FntDLConst.KEY_STRING in the target bean.
		/// </summary>
		public delegate void ClosePluginDelegate(string key);

		/// <summary>画面を閉じた (the device's Key)</summary>
		public event ClosePluginDelegate OnClosePluginEvent;
		/// <summary>
		/// Raised once from the FormClosed handler with isEnd true, after the SDK disconnect and
		/// after OnClosePluginEvent.
		/// </summary>
		public event EventHandler<DeviceAccessEventArgs> OnExitAction;
		/// <summary>
		/// Raised in pairs around each device access: isEnd false when an access starts and true
		/// when it ends. This covers both the list refresh and the add/delete dialogs' accesses.
		/// </summary>
		public event EventHandler<DeviceAccessEventArgs> OnDeviceAccess;

		/// <summary>
		/// Set by the host before Init. Execute builds the device from it and the close handler
		/// reads its key from it, so it has to be set before either runs.
		/// </summary>
		private Bean m_TargetBean;
		private ListView FontFormListView;
		private Button RefreshFontFormListButton;
		private Button AddFontFormButton;
		private Button DeleteFontFormButton;
		private Button CloseFormButton;

		public AddDeleteMainForm()
		{
			// the size first: the anchored controls keep their distances to the edges from here
			ClientSize = new System.Drawing.Size(650, 324);
			// The three upper captions come from MainForm's resources, so they read as on the
			// standalone screen; the Close caption is fixed text.
			ComponentResourceManager mr = new ComponentResourceManager(typeof(MainForm));
			FontFormListView = new ListView();
			FontFormListView.Name = "FontFormListView";
			FontFormListView.View = View.Details;
			FontFormListView.FullRowSelect = true;
			FontFormListView.SetBounds(12, 12, 520, 300);
			FontFormListView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			// The tops 12, 44 and 76 stack the buttons 32 pixels apart. Close at 289 ends level
			// with the list's bottom edge: 12 + 300 = 312 = 289 + 23.
			RefreshFontFormListButton = AddButton("RefreshFontFormListButton", mr.GetString("RefreshFontFormListButton.Text"), 12);
			AddFontFormButton = AddButton("AddFontFormButton", mr.GetString("AddFontFormButton.Text"), 44);
			DeleteFontFormButton = AddButton("DeleteFontFormButton", mr.GetString("DeleteFontFormButton.Text"), 76);
			CloseFormButton = AddButton("CloseFormButton", "Close", 289);
			CloseFormButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			RefreshFontFormListButton.Click += new EventHandler(RefreshFontFormListButtonClick);
			AddFontFormButton.Click += new EventHandler(AddFontFormButtonClick);
			DeleteFontFormButton.Click += new EventHandler(DeleteFontFormButtonClick);
			// The Close button and the window's own close box both end the action through the same
			// FormClosed handler.
			CloseFormButton.Click += new EventHandler(delegate { Close(); });
			Controls.Add(FontFormListView);
			Name = "AddDeleteMainForm";
			FormClosed += new FormClosedEventHandler(AddDeleteMainFormClosed);
		}

		/// <summary>
		/// Places a 94x23 button at x 544, just right of the 520-wide list (12 + 520 + 12). It is
		/// anchored top-right so it follows the right edge on resize; callers change the anchor
		/// where it must differ.
		/// </summary>
		private Button AddButton(string name, string text, int top)
		{
			Button b = new Button();
			b.Name = name;
			b.Text = text;
			b.SetBounds(544, top, 94, 23);
			b.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			Controls.Add(b);
			return b;
		}

		/// <summary>対象デバイスのBean</summary>
		public Bean TargetDeviceInfoBean
		{
			get { return m_TargetBean; }
			set { m_TargetBean = value; }
		}

		public bool Init(Bean AppContext, Bean AccessInfo)
		{
			// Only checks that the target bean was set; AppContext and AccessInfo are not read.
			return m_TargetBean != null;
		}

		/// <summary>
		/// 画面を開き機器のフォント一覧を取得する (as the standalone program's start with a device:
		/// the device becomes the current one, bit 2)
		/// </summary>
		public bool Execute(Form parent)
		{
			// Both the standalone screen's static mode and this form's own mode are set before the
			// device data is read.
			MainForm.startupMode = MainForm.StartupMode.AddDelete;
			startupMode = StartupMode.Plugin;
			GetBinData();
			FdDevInfo dev = CreateDeviceInfo(m_TargetBean);
			dev.Attribute |= 2u;
			// A new DevInfoList replaces any earlier one, so this device is its only entry. The
			// font list is emptied so nothing from an earlier run shows before RefreshFontFormList
			// reads the device.
			fdInfo.DevInfoList = new ArrayList();
			fdInfo.DevInfoList.Add(dev);
			fdInfo.DevFontInfoList.Clear();
			// A new SDK object for this screen; the close handler disconnects it.
			fdInfo.cls_lSDKv2 = new DRADEVIO.OpenApiSDKv3.Outer.OpenApiSDKv3();
			InitializeSDK();
			Text = FdResource.GetString("TeldaDor_String_TITLEMessageBox") + " - " + dev.RegDevName;
			// The window joins the host only when the host is an MDI container; otherwise it opens
			// as a top-level window.
			if (parent != null && parent.IsMdiContainer)
				MdiParent = parent;
			// Shown before the refresh, so the refresh's modal dialogs and message boxes open over
			// a visible owner.
			Show();
			RefreshFontFormList();
			return true;
		}

		public bool ConfirmQuit()
		{
			return true;
		}

		private void AddDeleteMainFormClosed(object sender, FormClosedEventArgs e)
		{
			FdSDKIF.SDKDisConnect(fdInfo.cls_lSDKv2);
			if (OnClosePluginEvent != null)
				OnClosePluginEvent(m_TargetBean.GetValueAsString(FntDLConst.KEY_STRING));
			if (OnExitAction != null)
				OnExitAction(this, new DeviceAccessEventArgs(true));
		}

		/// <summary>ログインしてフォント一覧を読む (MainForm.RefreshFontFormListButtonClick)</summary>
		private void RefreshFontFormList()
		{
			bool bAllFlg = false;
			FdDevInfo dev = fdInfo.GetCurConDevInfo();
			// On a failed login only the error box appears and no access events are raised. The
			// list is still redrawn from whatever DevFontInfoList holds.
			if (!DevLogin(fdInfo.cls_lSDKv2, dev, false, ref bAllFlg))
			{
				MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg15"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			else
			{
				// OnAccess(false) and OnAccess(true) bracket the fetch. A cancelled fetch still
				// reaches the logout and the end event, so every start is matched by an end.
				OnAccess(false);
				OpenAPISDKIFForm form = new OpenAPISDKIFForm(fdInfo, FdSDKIF.eOpenAPISDKIFKind.GetFonts);
				if (form.ShowDialog(this) == DialogResult.Cancel)
					MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg1"), FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Error);
				form.Dispose();
				FdSDKIF.DevLogout(fdInfo.GetSDK(dev));
				OnAccess(true);
			}
			FillFontFormListView();
		}

		private void FillFontFormListView()
		{
			// ListView.Clear removes the columns as well as the items, so the headers are added
			// again on each fill.
			FontFormListView.Clear();
			string[] header = FdResource.GetHeaderStringArrayOfFontListView(false);
			int[] width = FdResource.GetHeaderIntArrayOfFontListView(false);
			// One column per width entry; the header array must be at least as long as the width
			// array.
			for (int i = 0; i < width.Length; i++)
				FontFormListView.Columns.Add(header[i], width[i]);
			foreach (FdDevFontInfo f in fdInfo.DevFontInfoList)
			{
				ListViewItem lvi = FontFormListView.Items.Add(FdResource.GetPDLTypeToString(f.PdlType));
				// Entries flagged Added or Deleted are drawn light gray; the rest keep the default
				// color.
				if (f.ExecFlags == FdExecFlags.Added || f.ExecFlags == FdExecFlags.Deleted)
					lvi.ForeColor = System.Drawing.Color.LightGray;
				lvi.SubItems.Add(FdResource.GetFileTypeToString(f.FileType));
				lvi.SubItems.Add(FdResource.GetSourceToString(f.Source));
				lvi.SubItems.Add(f.Name);
				// No ID is shown for internal PCL5 fonts or for any PS entry; a spacer keeps the
				// column filled instead. Example: a PCL5 font with source Internal gets the
				// spacer, while the same font from another source shows f.Id.
				bool bNoId = (f.PdlType == FdPdlType.PCL5 && f.FileType == FdFileType.Font && f.Source == FdSource.Internal) || f.PdlType == FdPdlType.PS;
				lvi.SubItems.Add(bNoId ? FdResource.GetListViewSpaceChar() : f.Id.ToString());
			}
		}

		private void OnAccess(bool isEnd)
		{
			if (OnDeviceAccess != null)
				OnDeviceAccess(this, new DeviceAccessEventArgs(isEnd));
		}

		/// <summary>
		/// Matches AddDeleteConfirmBase.StartDeviceAccessDelegate; the device is ignored and only
		/// the start is forwarded.
		/// </summary>
		private void StartDeviceAccess(FdDevInfo dev)
		{
			OnAccess(false);
		}

		/// <summary>
		/// Status and messages are dropped; only the end of the access is forwarded.
		/// </summary>
		private void EndDeviceAccess(FdDevInfo dev, int status, string msg1, string msg2)
		{
			OnAccess(true);
		}

		private void RefreshFontFormListButtonClick(object sender, EventArgs e)
		{
			RefreshFontFormList();
		}

		private void AddFontFormButtonClick(object sender, EventArgs e)
		{
			// The dialog works on this screen's fdInfo, so its changes to DevFontInfoList appear
			// in the list once it closes.
			ShowAddDeleteDialog(new AddFontForm(fdInfo));
		}

		private void DeleteFontFormButtonClick(object sender, EventArgs e)
		{
			ShowAddDeleteDialog(new DeleteFontForm(fdInfo));
		}

		/// <summary>追加・削除ダイアログ (as MainForm's buttons), then the list as it now stands</summary>
		private void ShowAddDeleteDialog(AddDeleteConfirmBase dialog)
		{
			// Subscribed before ShowDialog, so every access made during the modal dialog reaches
			// the host.
			dialog.StartDeviceAccessEvent += new AddDeleteConfirmBase.StartDeviceAccessDelegate(StartDeviceAccess);
			dialog.EndDeviceAccessEvent += new AddDeleteConfirmBase.EndDeviceAccessDelegate(EndDeviceAccess);
			dialog.ShowDialog(this);
			dialog.Dispose();
			// Redrawn from the shared fdInfo without a new login, so it shows the Added/Deleted
			// flags the dialog left on the entries.
			FillFontFormListView();
		}
	}
}
