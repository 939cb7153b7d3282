/*
 * Runs a user-supplied device request or report handler for a caller that waits on a shared lock
 * object, and hands back the outcome. A caller builds a CallbackDevRequestObject or
 * CallbackDevReportObject from the log, event arguments, handler, timeout timer and sync object,
 * then invokes the parameterless callback method. That method takes the lock, calls the handler
 * and records a DevResArg with status OK, TIMEOUT or EXCEPTIOIN. It then disposes the timer and
 * pulses the sync object to wake the waiter. Dispose afterwards closes any attached stream left in
 * the response.
 */
using System;
using System.Threading;
using System.Resources;
using System.Security.AccessControl;

using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.Common.Http;
using DRADEVIO.OpenAPISDK.BaseLayer.ResponseSchema;
using DRADEVIO.OpenAPISDK.BaseLayer.RequestSchema;
using DRADEVIO.OpenAPISDK.IO;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.Common;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
	// CallbackDevRequest()のパラメータがひとつしか使用できないので、パラメータを作成するクラスを定義する。
	internal class CallbackDevRequestObject : IDisposable
	{
		/// <summary>
		/// Private event that holds the handler only for the duration of one callback call.
		/// </summary>
		private event DevReqHandler m_EventDevRequest;
		protected LoggingAbstract m_Log;
		protected DevReqCallbackArg m_EventArgs;
		private DevReqHandler m_EventHander;
		protected System.Threading.Timer m_TimeoutTimer;
		protected DevResArg m_DevResponse;
		protected object m_SyncObject;

		/// <summary>
		/// syncObject must not be null, because both callback methods lock on it and lock throws on
		/// a null object.
		/// </summary>
		public CallbackDevRequestObject(LoggingAbstract log, DevReqCallbackArg eventArgs, DevReqHandler eventHander, System.Threading.Timer timer, object syncObject)
		{
			m_Log = log;
			m_EventArgs = eventArgs;
			m_EventHander = eventHander;
			m_TimeoutTimer = timer;
			m_SyncObject = syncObject;
		}

		// ユーザーアプリケーションのイベントをコールバックする非同期処理
		public void CallbackDevRequest()
		{
			if (m_Log != null) m_Log.Trace(m_EventArgs.DeviceInfo.IPAddress, "-> private void CallbackDevRequest()");
			// A new DevResArg starts with Status OK, the enum's zero value, so a handler that
			// returns normally leaves OK together with the Response it returned.
			m_DevResponse = new DevResArg();
			lock ( m_SyncObject )
			{
				try
				{
					//DevReqHandler デリゲート
					m_EventDevRequest += m_EventHander;
					if ( m_Log != null ) m_Log.Info( m_EventArgs.DeviceInfo.IPAddress, "DevRequest.CallbackDevRequest() DevReqEvent call" );
					// The handler is attached, invoked once with itself as sender, and then
					// detached, so its return value becomes the Response.
					m_DevResponse.Response = m_EventDevRequest( m_EventHander, m_EventArgs );
					m_EventDevRequest -= m_EventHander;
				}
				catch ( System.Threading.ThreadAbortException e )
				{
					// A thread abort during the handler is recorded as TIMEOUT rather than
					// EXCEPTIOIN.
					if ( m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null ) m_Log.Error( m_EventArgs.DeviceInfo.IPAddress, "Timeout.", e );
					m_DevResponse.Status = DevResArg.StatusType.TIMEOUT;
				}
				catch ( Exception e )
				{
					if ( m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null ) m_Log.Error( m_EventArgs.DeviceInfo.IPAddress, "DevRequest.CallbackDevRequest() catch Exception", e );
					m_DevResponse.Status = DevResArg.StatusType.EXCEPTIOIN;
				}
				finally
				{
					// The timer is disposed on every path, so no further timeout callbacks are
					// scheduled once the handler has finished.
					if ( m_TimeoutTimer != null ) m_TimeoutTimer.Dispose();
					if ( m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null ) m_Log.Info( m_EventArgs.DeviceInfo.IPAddress, "DevRequest.CallbackDevRequest() Timer dispose" );
					// Pulse requires the lock to be held, which is why it sits in the finally
					// inside the lock; it wakes one thread waiting on the same object with
					// Monitor.Wait.
					if ( m_SyncObject != null ) System.Threading.Monitor.Pulse( m_SyncObject );
					if ( m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null ) m_Log.Trace( m_EventArgs.DeviceInfo.IPAddress, "<- private void CallbackDevRequest()" );
				}
			}
		}

		// リソースの開放
		public void Dispose()
		{
			// Disposing the timer again after the callback has already disposed it does no harm,
			// and it covers the case where the callback never ran.
			if ( m_TimeoutTimer != null ) m_TimeoutTimer.Dispose();
            if ( m_DevResponse != null && m_DevResponse.Response != null && 
                        m_DevResponse.Response.AttachStream != null )
            {
                // Setting the stream to null after closing it makes a second Dispose skip it.
                m_DevResponse.Response.AttachStream.Close();
                m_DevResponse.Response.AttachStream = null;
            }
		}

		// プロパティ
		public DevResArg DevResponse
		{
			get { return m_DevResponse; }
		}
	}

	// CallbackDevReport()のパラメータがひとつしか使用できないので、パラメータを作成するクラスを定義する。
	internal class CallbackDevReportObject : CallbackDevRequestObject
	{
		private event DevRptHandler m_EventDevReport;
		private DevRptHandler m_EventHander;

		public CallbackDevReportObject(LoggingAbstract log, DevReqCallbackArg eventArgs, DevRptHandler eventHander, System.Threading.Timer timer, object syncObject)
		: base(log, eventArgs, null, timer, syncObject) 
		{
			m_EventHander = eventHander;
		 }

		// ユーザーアプリケーションのイベントをコールバックする非同期処理
		public void CallbackDevReport()
		{
			if (m_Log != null) m_Log.Trace(m_EventArgs.DeviceInfo.IPAddress, "-> private void CallbackDevReport()");
			m_DevResponse = new DevResArg();
			lock (m_SyncObject)
			{
				try
				{
					//DevRptHandler デリゲート
					m_EventDevReport += m_EventHander;
					if (m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null) m_Log.Info(m_EventArgs.DeviceInfo.IPAddress, "DevRequest.CallbackDevReport() DevRptEvent call");
					// A report handler returns nothing, so on success Response stays null and only
					// Status OK is set.
					m_EventDevReport(m_EventHander, m_EventArgs);
					m_EventDevReport -= m_EventHander;
				}
				catch (System.Threading.ThreadAbortException e)
				{
					if (m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null) m_Log.Error(m_EventArgs.DeviceInfo.IPAddress, "Timeout.", e);
					m_DevResponse.Status = DevResArg.StatusType.TIMEOUT;
				}
				catch (Exception e)
				{
					if (m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null) m_Log.Error(m_EventArgs.DeviceInfo.IPAddress, "DevRequest.CallbackDevReport() catch Exception", e);
					m_DevResponse.Status = DevResArg.StatusType.EXCEPTIOIN;
				}
				finally
				{
					if (m_TimeoutTimer != null) m_TimeoutTimer.Dispose();
					if (m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null) m_Log.Info(m_EventArgs.DeviceInfo.IPAddress, "DevRequest.CallbackDevReport() Timer dispose");
					if (m_SyncObject != null) System.Threading.Monitor.Pulse(m_SyncObject);
					if (m_Log != null && m_EventArgs.DeviceInfo != null && m_EventArgs.DeviceInfo.IPAddress != null) m_Log.Trace(m_EventArgs.DeviceInfo.IPAddress, "<- private void CallbackDevReport()");
				}
			}
		}
	}

	// CallbackDevRequestスレッドの戻り値をセットする構造体
	internal class DevResArg
	{
		public enum StatusType
		{
			OK = 0,						// 通常終了
			TIMEOUT = 1,				// タイムアウトによる異常終了
			EXCEPTIOIN = 2				// 例外発生による異常終了
		}
		public StatusType	Status;		// 終了ステータス
		public DevResponse Response;	// 中身は、ApplicationResponse オブジェクトか null、もしくはReport処理のときは例外
	}
}
