using System;
using System.Windows.Forms;

namespace TeldaDor.PluginGui
{
	/// <summary>
	/// 追加・削除画面の基底 (AddFontForm, DeleteFontForm): tells the host program when the dialog
	/// starts and ends its access to the current device. The standalone program listens to neither
	/// event, so the calls then do nothing.
	/// </summary>
	public class AddDeleteConfirmBase : System.Windows.Forms.Form
	{
		/// <summary>個別処理開始デリゲート宣言</summary>
		public delegate void StartDeviceAccessDelegate(FdDevInfo targetInfo);

		/// <summary>個別処理終了デリゲート宣言</summary>
		public delegate void EndDeviceAccessDelegate(FdDevInfo targetInfo, int status, string msg1, string msg2);

		public event StartDeviceAccessDelegate StartDeviceAccessEvent;
		public event EndDeviceAccessDelegate EndDeviceAccessEvent;

		protected void StartDeviceAccess()
		{
			if (StartDeviceAccessEvent != null)
				StartDeviceAccessEvent(MainForm.fdInfo.GetCurConDevInfo());
		}

		protected void EndDeviceAccess(FdEndType endType)
		{
			EndDeviceAccess((int)endType, "", "");
		}

		protected void EndDeviceAccess(int status, string msg1, string msg2)
		{
			if (EndDeviceAccessEvent != null)
				EndDeviceAccessEvent(MainForm.fdInfo.GetCurConDevInfo(), status, msg1, msg2);
		}
	}
}
