/*
 * Bundles one device request message with the callback to invoke, the requesting device's
 * description and a listening port, so that one object can travel through a delegate call. The
 * parameterless constructor leaves the references null and the port 0.
 */
using System;

using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
	/***************************************************************************/
	/// <summary>
	/// OpenStream用デリゲート呼び出しの引数となるクラス。
	/// </summary>
    /// <version>  1.0.0.0 </version>
	/***************************************************************************/
	internal class DevReqDat
	{
		public DevReqDat()
		{
		}

		public DevReqDat(
			string DevReqMessage,
			System.Object Callback,
			DeviceNetDescription DeviceInfo, int listenPort)
		{
			this.m_DevReqMessage = DevReqMessage;
			this.m_Callback = Callback;
			this.m_DeviceInfo = DeviceInfo;
			this.m_listenPort = listenPort;
		}


		/// <summary>
		/// Releases nothing. It is virtual so a subclass can add cleanup, and the class itself does
		/// not implement IDisposable.
		/// </summary>
		public virtual void Dispose()
		{
		}

		/// <summary>
		/// The callback is typed as object, so the receiver must cast it back to the delegate type
		/// it expects.
		/// </summary>
		public System.Object Callback
		{
			get { return m_Callback; }
			set { m_Callback = value; }
		}

		public string DevReqMessage
		{
			get { return m_DevReqMessage; }
			set { m_DevReqMessage = value; }
		}

		public DeviceNetDescription DeviceInfo
		{
			get { return m_DeviceInfo; }
			set { m_DeviceInfo = value; }
		}

		public int ListeningPort
		{
			get { return m_listenPort; }
			set { m_listenPort = value; }
		}

		private string       m_DevReqMessage;
		private System.Object m_Callback;
		private DeviceNetDescription m_DeviceInfo;
		private int m_listenPort;
	}
}
