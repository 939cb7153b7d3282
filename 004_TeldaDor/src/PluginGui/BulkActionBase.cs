/*
 * Runs a bulk add or delete screen as a plug-in action. The host sets CanOperate and
 * TargetDeviceBeanList; Execute creates the screen through CreateForm, wires its events and shows
 * it. Devices the screen reports are matched back to their beans by IP address. Locks are taken
 * and released through public methods looked up by name on the parent window, and the lock objects
 * are kept per bean between start and end. Access events become OnDeviceAccess, saved credentials
 * are written into the bean, and the screen's closing raises OnExitAction.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using TeldaDor.Common;

namespace TeldaDor.PluginGui
{
	/// <summary>
	/// 一括処理のアクション (BulkAddAction, BulkDeleteAction): opens the bulk screen on the devices
	/// the device manager hands over and passes the screen's events on to it: the device locks to
	/// the host window's LockDevice/UnlockDevice, the accesses as OnDeviceAccess, changed
	/// credentials into the device's record, the closing as OnExitAction. Refused while an
	/// add/delete screen is open (CanOperate).
	/// </summary>
	public abstract class BulkActionBase : IAction
	{
		/// <summary>
		/// Defaults to true; when cleared, Execute shows a warning and returns false.
		/// </summary>
		private bool m_CanOperate = true;
		private List<Bean> m_DevBeanList;
		private BulkProcessBase m_Form;
		private Form m_Parent;
		/// <summary>
		/// Lock objects taken in StartDeviceLock, keyed by the device bean, so that EndDeviceLock
		/// unlocks the same object. An end with no recorded start does nothing.
		/// </summary>
		private Dictionary<Bean, Bean> m_Locks = new Dictionary<Bean, Bean>();

		public event EventHandler<DeviceAccessEventArgs> OnExitAction;
		public event EventHandler<DeviceAccessEventArgs> OnDeviceAccess;

		/// <summary>一括処理ができるか (no add/delete screen open when the action was made)</summary>
		public bool CanOperate
		{
			get { return m_CanOperate; }
			set { m_CanOperate = value; }
		}

		/// <summary>対象デバイスのBeanのリスト</summary>
		public List<Bean> TargetDeviceBeanList
		{
			get { return m_DevBeanList; }
			set { m_DevBeanList = value; }
		}

		/// <summary>一括処理画面の作成</summary>
		protected abstract BulkProcessBase CreateForm();

		public bool Init(Bean AppContext, Bean AccessInfo)
		{
			return true;
		}

		public bool Execute(Form parent)
		{
			// Returns false before any screen is created, so none of the events below can follow.
			if (!m_CanOperate)
			{
				MessageBox.Show(FdResource.GetString("TeldaDor_String_OAPIErrorMsg18"),
					FdResource.GetString("TeldaDor_String_TITLEMessageBox"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return false;
			}
			// Kept for the reflection calls to the host's lock methods.
			m_Parent = parent;
			m_Form = CreateForm();
			m_Form.TargetDeviceBeanList = m_DevBeanList;
			m_Form.StartDeviceLockEvent += new BulkProcessBase.StartDeviceLockDelegate(StartDeviceLock);
			m_Form.EndDeviceLockEvent += new BulkProcessBase.EndDeviceLockDelegate(EndDeviceLock);
			m_Form.StartDeviceAccessEvent += new BulkProcessBase.StartDeviceAccessDelegate(StartDeviceAccess);
			m_Form.EndDeviceAccessEvent += new BulkProcessBase.EndDeviceAccessDelegate(EndDeviceAccess);
			m_Form.ChangeDeviceInfoEvent += new BulkProcessBase.ChangeDeviceInfoDelegete(ChangeDeviceInfo);
			m_Form.FormClosed += new FormClosedEventHandler(FormClosed);
			if (parent != null && parent.IsMdiContainer)
				m_Form.MdiParent = parent;
			m_Form.Show();
			return true;
		}

		public bool ConfirmQuit()
		{
			return true;
		}

		/// <summary>
		/// Closing the screen fires its FormClosed event, which in turn raises OnExitAction.
		/// </summary>
		public void Dispose()
		{
			if (m_Form != null && !m_Form.IsDisposed)
				m_Form.Close();
		}

		private void FormClosed(object sender, FormClosedEventArgs e)
		{
			if (OnExitAction != null)
				OnExitAction(this, new DeviceAccessEventArgs(true));
		}

		/// <summary>機器のBean (HostAddress = IpAddress), or null</summary>
		private Bean FindBean(FdDevInfo dev)
		{
			// Compares the bean's host address with the device's IpAddress as plain strings, and
			// the first match wins. A null list, a null device or no match gives null.
			if (m_DevBeanList != null && dev != null)
			{
				foreach (Bean bean in m_DevBeanList)
				{
					if (bean.GetValueAsString(FntDLConst.HOSTADDRESS_STRING) == dev.IpAddress)
						return bean;
				}
			}
			return null;
		}

		/// <summary>ホスト画面の公開メソッド (GetLockObject, LockDevice, UnlockDevice), or null</summary>
		private object CallHost(string name, params object[] args)
		{
			// Looks up a public method by name on the parent's runtime type and invokes it. With
			// no parent, or no such method, nothing is called and null is returned. Type.GetMethod
			// throws if the name is overloaded.
			MethodInfo m = m_Parent == null ? null : m_Parent.GetType().GetMethod(name);
			return m == null ? null : m.Invoke(m_Parent, args);
		}

		private void StartDeviceLock(FdDevInfo dev)
		{
			Bean bean = FindBean(dev);
			// The host supplies the lock object. Its key is set to the device bean's key before
			// LockDevice receives it.
			Bean lockObject = bean == null ? null : CallHost("GetLockObject") as Bean;
			if (lockObject == null)
				return;
			lockObject.SetValue(FntDLConst.KEY_STRING, bean.GetValueAsString(FntDLConst.KEY_STRING));
			CallHost("LockDevice", lockObject);
			// Replaces any lock object already recorded for the same bean.
			m_Locks[bean] = lockObject;
		}

		private void EndDeviceLock(FdDevInfo dev)
		{
			Bean bean = FindBean(dev);
			Bean lockObject;
			if (bean != null && m_Locks.TryGetValue(bean, out lockObject))
			{
				CallHost("UnlockDevice", lockObject);
				m_Locks.Remove(bean);
			}
		}

		/// <summary>
		/// Both access handlers ignore the device and forward only the start (false) or the end
		/// (true).
		/// </summary>
		private void StartDeviceAccess(FdDevInfo dev)
		{
			if (OnDeviceAccess != null)
				OnDeviceAccess(this, new DeviceAccessEventArgs(false));
		}

		private void EndDeviceAccess(FdDevInfo dev, int status, string msg1, string msg2)
		{
			if (OnDeviceAccess != null)
				OnDeviceAccess(this, new DeviceAccessEventArgs(true));
		}

		/// <summary>
		/// 入力されたパスワードを機器のBeanへ (the keys BaseForm.CreateDeviceInfo reads; only those
		/// the user chose to save)
		/// </summary>
		private void ChangeDeviceInfo(FdDevInfo backupDev, FdDevInfo changedDev)
		{
			// backupDev is not read; the bean is found through the changed device's address.
			Bean bean = FindBean(changedDev);
			if (bean == null)
				return;
			// The admin password goes into the bean only when the user chose to save it; otherwise
			// the bean keeps its old value.
			if (changedDev.SaveAdminPwd)
			{
				bean.SetValue(FntDLConst.ADMINPASSWORD, changedDev.AdminPassword);
				bean.SetValue(FntDLConst.IS_ADMINPASSSAVED, true);
			}
			Bean openApi = bean.GetValueAsBean(FntDLConst.OPENAPI_STRING);
			// Login name, password and port go into the nested open-API bean together, and only
			// when the bean has one.
			if (changedDev.SaveOpenApiPwd && openApi != null)
			{
				openApi.SetValue(FntDLConst.OPENAPI_LOGINNAME, changedDev.OpenApiLoginName);
				openApi.SetValue(FntDLConst.OPENAPI_PASSWORD, changedDev.OpenApiPassword);
				openApi.SetValue(FntDLConst.OPENAPI_PORT, changedDev.OpenApiPortNum);
				openApi.SetValue(FntDLConst.OPENAPI_IS_PASSWORDSAVE, true);
			}
		}
	}

	/// <summary>
	/// フォント一括追加 (FontBulkAdd)
	/// </summary>
	public class BulkAddAction : BulkActionBase
	{
		/// <summary>
		/// Each subclass only picks the screen; all the wiring is done in BulkActionBase.Execute.
		/// </summary>
		protected override BulkProcessBase CreateForm()
		{
			return new BulkAddMainForm();
		}
	}

	/// <summary>
	/// フォント一括削除 (FontBulkDelete)
	/// </summary>
	public class BulkDeleteAction : BulkActionBase
	{
		protected override BulkProcessBase CreateForm()
		{
			return new BulkDeleteMainForm();
		}
	}
}
