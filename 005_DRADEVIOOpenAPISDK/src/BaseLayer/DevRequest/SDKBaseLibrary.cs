/*
 * Registers callbacks for messages that devices send, and runs one SOAP listener per listen port
 * to receive them. DevReqManager keeps a synchronized list of SoapServer objects, and each server
 * keeps its own list of DevReqDat registrations (message name, callback, device filter). Adding a
 * callback reuses the server already bound to that port or creates and starts a new one. Removing
 * the last callback on a port disposes that server. Settings such as timeout, SSL, certificate and
 * host address are copied into a server only when it is created, so set them before the first
 * AddDevReqCallback for a port. The rest of the file declares callback delegates, parameter-check
 * error codes and SNMP/ASN.1 constant enums.
 */
using System;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Security.Cryptography;
using System.Xml.Schema;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using SdkException = DRADEVIO.OpenAPISDK.Common.SdkException;
using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.Common.Util;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.Common;
using System.Net.NetworkInformation;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest {
	#region Delegate

	/// <summary>
	/// Device Request Callback Message
	/// </summary>
	public delegate DevResponse DevReqHandler(object sender,DevReqCallbackArg e);

	/// <summary>
	/// Handler Delegate of Report Message Callback
	/// </summary>
	public delegate void DevRptHandler(object sender,DevReqCallbackArg e);

	#endregion

	/// <summary>
	/// Device Request Manager
	/// </summary>
	public class DevReqManager : IDisposable{ 
		/// <summary>
		/// Callback Timeout Time
		/// </summary>
		public const int DEFAULT_CALLBACK_TIMEOUT=5000;		// 5 seconds.	

		/// <summary>
		/// KeepAlive Timeout Time
		/// </summary>
		public const int DEFAULT_KEEPALIVE_TIMEOUT=10000;		// 10 second.	

		/// <summary>
		/// Device Request Description
		/// </summary>
		ArrayList m_ServerList;

		/// <summary>
		/// CallBack Timeout Time
		/// </summary>
		int m_CallbackTimeout;

		/// <summary>
		/// KeepAlive Timeout Time
		/// </summary>
		int m_KeepAliveTimeout;

		/// <summary>
		/// SSL Filter
		/// </summary>
		bool m_IsSSL;

		/// <summary>
		/// Serve使用証明書ファイル
		/// </summary>
		string m_CertificateFile;
		
		/// <summary>
		/// Device Request Server IP Address
		/// </summary>
		string m_HostIpAddr;

		/// <summary>
		/// for Log output
		/// </summary>
		LoggingAbstract m_Log;

		/// <summary>
		/// Port of the server most recently created by AddDevReqCallback; DummyAppRequestSend reads
		/// it on its own thread to know where to send the loopback request.
		/// </summary>
		int m_WlistenPort;

		/// <summary>
		/// Constructor
		/// </summary>
		public DevReqManager() {
			// The log starts null and can only be attached later through the Log property, so the
			// lookup below always runs without logging.
			m_Log = null;
			// The synchronized wrapper's SyncRoot doubles as the single lock for every setting and
			// registration change in this class.
			m_ServerList = ArrayList.Synchronized(new ArrayList());
			m_CallbackTimeout = DEFAULT_CALLBACK_TIMEOUT;
			m_IsSSL = false;
			m_CertificateFile = null;
			// The host address is resolved once here; SetHostIpAddr can override it, but only
			// servers created afterwards see the new value.
			m_HostIpAddr = DnsUtil.GetOwnIPAddress(null, m_Log);
			m_KeepAliveTimeout = DEFAULT_KEEPALIVE_TIMEOUT;
		}

		/// <summary>
		/// Call back SSL use The file wi.
		/// </summary>
		public string CertificateFile
		{
			// The setter takes the list lock so that a server being created in CreateDevReqServer
			// never reads a half-updated set of values. A null value is accepted and logged as
			// "null".
			set
			{
				lock(m_ServerList.SyncRoot)
				{
					if (m_Log!=null)
					{
						m_Log.Trace(m_HostIpAddr,"DevReqManager.CertificateFile set "+(value == null	? "null"	: "[" + value + "]"),null);
					}

					m_CertificateFile = value;
				}
			}
		}

		/// <summary>
		/// SSL filter whether to use is seen.
		/// </summary>
		public bool IsSSL
		{
			// The getter reads without the lock; a bool read cannot tear.
			get
			{
				if (m_Log!=null)
				{
					m_Log.Trace(m_HostIpAddr,"DevReqManager.IsSSL get ["+m_IsSSL.ToString()+"]",null);
				}
				return m_IsSSL;	
			}

			// Changing this affects only servers created later, and also decides whether
			// AddDevReqCallback starts the dummy SSL request.
			set
			{
				if (m_Log!=null)
				{
					m_Log.Trace(m_HostIpAddr,"DevReqManager.IsSSL set ["+value.ToString()+"]",null);
				}
				lock(m_ServerList.SyncRoot)
				{
					m_IsSSL = value;
				}
			}
		}

		/// <summary>
		/// SDK's log.
		/// </summary>
		public LoggingAbstract Log
		{
			get
			{
				return m_Log;
			}
			// Servers copy this reference when they are created, so a log set afterwards is not
			// seen by servers already running.
			set
			{
				lock(m_ServerList.SyncRoot)
				{
					m_Log = value;	
				}
			}
		}
		#region Public Methods

		/// <summary>
		/// Timeout time to set up to call back return is.
		/// The second 
		/// </summary>
		/// <param name="timeout">タイムアウト時間（秒）</param>
		public void SetCallBackTimeout(int timeout){
			// No range check is done; the value, 0 or negative included, is stored as given and
			// passed on to each later-created server's CallbackTimeout.
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"-> public void SetCallBackTimeout(int timeout)",null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.SetCallBackTimeout set ["+timeout.ToString() +"]",null);
			}
			lock(m_ServerList.SyncRoot)
			{
				m_CallbackTimeout = timeout;
			}
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"<- public void SetCallBackTimeout(int timeout)",null);
			}
		}

		/// <summary>
		/// Set up the time to detect the disconnection of the device.
		/// </summary>
		/// <param name="timeout">時間（秒）</param>
		public void SetKeepAliveTimeout(int timeout){
		}

		/// <summary>
		/// Client local IP address to set up.
		/// </summary>
		/// <param name="ipaddr">Client IP address</param>
		public void SetHostIpAddr(string ipaddr)
		{
			// Both debug lines log the current (old) host address as the log source, since the
			// assignment comes later.
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"-> public void SetHostIpAddr(string ipaddr)",null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.SetHostIpAddr set "+(ipaddr==null? "null":"["+ipaddr.ToString()+"]"),null);
			}
			lock(m_ServerList.SyncRoot)
			{
				try
				{
					// Parse is used only as a validator: a null or malformed string throws before
					// the assignment, so m_HostIpAddr keeps its previous value and the error is
					// rethrown wrapped in SdkException.
					IPAddress.Parse(ipaddr);
					m_HostIpAddr = ipaddr;
				}
				catch (Exception e)
				{
					if (m_Log!=null)
					{
						m_Log.Fatal(m_HostIpAddr,"DevReqManager.SetHostIpAddr() catch Exception",e);
					}
					throw new SdkException.SdkException("DevReqManager.SetHostIpAddr() Catch Exception",e);
				}
			}
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"<- public void SetHostIpAddr(string ipaddr)",null);
			}
		}

		/// <summary>
		/// Device from the notification to respond.
		/// (There is no filter opportunities)
		/// </summary>
		/// <param name="DevReqMessage">デバイスからの通知に対する応答処理 Name</param>
		/// <param name="callback">デバイスからの通知に対する応答処理</param>
		/// <param name="listenPort">listen port</param>
		public void AddDevReqCallback(string messageName, object callback, int listenPort) 
		{
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"-> public void AddDevReqCallback(string messageName, object callback, int listenPort)",null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.AddDevReqCallback() messageName "+(messageName==null? "null":"["+messageName+"]"),null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.AddDevReqCallback() callback "+(callback==null? "null":"[not null]"),null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.AddDevReqCallback() listenPort ["+listenPort.ToString()+"]",null);
			}
			try
			{
				// "NOT_SELECT" is the filter value for "any device"; DelDevReqCallback's
				// unfiltered overload uses the same value, so the two overloads match the same
				// registration. Only one unfiltered registration per message name per port is
				// allowed.
				DeviceNetDescription deviceInfo = new DeviceNetDescription();
				deviceInfo.IPAddress = "NOT_SELECT";
				AddDevReqCallback(messageName, callback, deviceInfo, listenPort);
			}
			catch (SdkException.SdkException)
			{
				// SdkException from the inner overload (for example a duplicate registration)
				// passes through unchanged; any other exception is wrapped once.
				throw;
			}
			catch (Exception e)
			{
				if (m_Log!=null)
				{
					m_Log.Fatal(m_HostIpAddr,"DevReqManager.AddDevReqCallback() catch Exception",e);
				}
				throw new SdkException.SdkException("DevReqManager.AddDevReqCallback() Catch Exception",e);
			}
			finally
			{
				if (m_Log!=null)
				{
					m_Log.Trace(m_HostIpAddr,"<- public void AddDevReqCallback(string messageName, object callback, int listenPort)",null);
				}
			}
		}

		/// <summary>
		/// Device from the notification to respond.
		/// (Filter can be located)
		/// </summary>
		/// <param name="DevReqMessage">デバイスからの通知に対する応答処理 Name</param>
		/// <param name="callback">デバイスからの通知に対する応答処理</param>
		/// <param name="deviceInfo">Device filter</param>
		/// <param name="listenPort">listen port</param>
		public void AddDevReqCallback(string messageName, object callback, DeviceNetDescription  deviceInfo, int listenPort)
		{
			if (m_Log!=null)
			{
				// The logging block dereferences deviceInfo before the null check in its own
				// message text, so a null deviceInfo fails here when a log is attached.
				m_Log.Trace(deviceInfo.IPAddress,"-> public void AddDevReqCallback(string messageName, object callback, DeviceNetDescription  deviceInfo, int listenPort)",null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.AddDevReqCallback() messageName "+(messageName==null? "null":"["+messageName+"]"),null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.AddDevReqCallback() callback "+(callback==null? "null":"[not null]"),null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.AddDevReqCallback() deviceInfo "+(deviceInfo==null? "null":"["+deviceInfo.IPAddress+"]"),null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.AddDevReqCallback() listenPort ["+listenPort.ToString()+"]",null);
			}
			try
			{
				// リング-ロ-カルアドレスのゾーン情報を削除
				int zoneIndex = deviceInfo.IPAddress.IndexOf("%");
				// Example: "[fe80::1%4]" has '%' at index 8, so Substring gives "[fe80::1", and
				// the bracket step below turns it into "fe80::1". "fe80::1%4" becomes "fe80::1".
				// An address without '%' keeps any brackets, because the bracket check runs only
				// inside this branch.
				if(zoneIndex != -1)
				{
					// The caller's DeviceNetDescription object is changed in place, so the caller
					// sees the stripped address afterwards.
					deviceInfo.IPAddress = deviceInfo.IPAddress.Substring(0, zoneIndex);

					if(deviceInfo.IPAddress[0] == '[')
					{
						deviceInfo.IPAddress = deviceInfo.IPAddress.Substring(1, deviceInfo.IPAddress.Length - 1);
					}
				}

				// Holding the lock across both the search and the insert keeps two callers from
				// creating two servers for the same port.
				lock(m_ServerList.SyncRoot)
				{
					// 既に使われているか?
					foreach (SoapServer bs in m_ServerList)
					{
						// At most one server exists per port, because a new one is created only
						// when this search finds none, so the first match is the only match.
						if(bs.ListeningPort == listenPort)
						{
							// already using listen port
							foreach (DevReqDat ds in bs.DevReqList)
							{
								// A registration is a duplicate only when port, filter address and
								// message name all match. The same message name on the same port
								// with a different device address is allowed.
								if (ds.DeviceInfo.IPAddress == deviceInfo.IPAddress && ds.DevReqMessage == messageName )
								{
									if (m_Log!=null)
									{
										m_Log.Fatal(deviceInfo.IPAddress,"DevReqManager.AddDevReqCallback() Already Regist:"+ds.DeviceInfo.IPAddress+":"+ds.ListeningPort.ToString(),null);
									}
									throw new SdkException.SdkException("DevReqManager.AddDevReqCallback() Already Regist:"+ds.DeviceInfo.IPAddress+":"+ds.ListeningPort.ToString());
								}
							}

							// Joining an existing server does not restart it or reapply current
							// settings; the return skips server creation.
							bs.DevReqList.Add(new DevReqDat(messageName, callback, deviceInfo, listenPort));
							if (m_Log!=null)
							{
								m_Log.Trace(deviceInfo.IPAddress,"DevReqList = " + bs.DevReqList.Count,null);
							}
							return;
						}
					}
					// not use

					// Create SoapServer
					if (m_Log!=null)
					{
						m_Log.Trace(deviceInfo.IPAddress,"Create new DevReqServer",null);
					}
					// If server creation throws, the server is never added to the list and the
					// exception is wrapped by the catch below.
					SoapServer server = CreateDevReqServer(listenPort);
					// This must be set before the SSL thread starts below, because that thread
					// reads this field to pick its target port.
					m_WlistenPort = listenPort;
					m_ServerList.Add(server);
					server.DevReqList.Add(new DevReqDat(messageName, callback, deviceInfo, listenPort));

					// データを持っていないデータを送ってnetsnmpに証明書リストを取りに行かせる
					if(m_IsSSL)
					{
						// The dummy request runs on a background thread so the caller, who still
						// holds the lock here, is not blocked waiting for the listener to answer.
						Thread tr = new Thread(new ThreadStart(DummyAppRequestSend));
						tr.IsBackground = true;
						tr.Start();
					}
				}
			}
			catch (SdkException.SdkException)
			{
				throw;
			}
			catch (Exception e)
			{
				if (m_Log!=null)
				{
					// The stack trace is logged with the device address first; the Fatal entry
					// then logs the same exception with the host address.
					m_Log.Info(deviceInfo.IPAddress,e.StackTrace,null);
				}

				if (m_Log!=null)
				{
					m_Log.Fatal(m_HostIpAddr,"DevReqManager.AddDevReqCallback() catch Exception",e);
				}
				throw new SdkException.SdkException("DevReqManager.AddDevReqCallback() Catch Exception",e);
			}
			finally
			{
				if (m_Log!=null)
				{
					m_Log.Trace(deviceInfo.IPAddress,"<- public void AddDevReqCallback(string messageName, object callback, DeviceNetDescription  deviceInfo,int listenPort)",null);
				}
			}
		}

		/// <summary>
		/// Delete the Callback。
		/// (Filter can be located)
		/// </summary>
		/// <param name="DevReqMessage">デバイスからの通知に対する応答処理 Name</param>
		/// <param name="listenPort">listen port</param>
		public void DelDevReqCallback(string messageName, int listenPort)
		{
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"-> public void DelDevReqCallback(string DevReqMessage, int listenPort)",null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.DelDevReqCallback() messageName "+(messageName==null? "null":"["+messageName+"]"),null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.DelDevReqCallback() listenPort ["+listenPort.ToString()+"]",null);
			}
			try
			{
				DeviceNetDescription deviceInfo = new DeviceNetDescription();
				deviceInfo.IPAddress = "NOT_SELECT";
				DelDevReqCallback(messageName, deviceInfo, listenPort);
			}
			catch
			{
				throw;
			}
			finally
			{
				if (m_Log!=null)
				{
					m_Log.Trace(m_HostIpAddr,"<- public void DelDevReqCallback(string DevReqMessage, int listenPort)",null);
				}
			}
		}

		/// <summary>
		/// Delete the Callback。
		/// (Filter can be located)
		/// </summary>
		/// <param name="DevReqMessage">デバイスからの通知に対する応答処理 Name</param>
		/// <param name="deviceInfo">Device filter</param>
		/// <param name="listenPort">listen port</param>
		public void DelDevReqCallback(string messageName, DeviceNetDescription deviceInfo, int listenPort)
		{
			if (m_Log!=null)
			{
				m_Log.Trace(deviceInfo.IPAddress,"-> public void DelDevReqCallback(string messageName, DeviceNetDescription  deviceInfo, int listenPort)",null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.DelDevReqCallback() messageName "+(messageName==null? "null":"["+messageName+"]"),null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.DelDevReqCallback() deviceInfo "+(deviceInfo==null? "null":"["+deviceInfo.ToString()+"]"),null);
				m_Log.Debug(deviceInfo.IPAddress,"DevReqManager.DelDevReqCallback() listenPort ["+listenPort.ToString()+"]",null);
			}
			try
			{
				// Removing the same registration twice, or one that never existed, is not an
				// error; the search simply finds nothing.
				lock(m_ServerList.SyncRoot)
				{
					foreach (SoapServer bs in m_ServerList)
					{
						if(bs.ListeningPort == listenPort)
						{
							foreach (DevReqDat ds in bs.DevReqList)
							{
								// Only the first matching registration is removed. The break is
								// required, because removing from an ArrayList inside foreach
								// makes the next enumerator step throw InvalidOperationException.
								if (ds.DeviceInfo.IPAddress == deviceInfo.IPAddress && ds.DevReqMessage == messageName)
								{
									bs.DevReqList.Remove(ds);
									break;
								}
							}
		
							if (m_Log!=null)
							{
								m_Log.Trace(deviceInfo.IPAddress,"DevReqList = " + bs.DevReqList.Count,null);
							}
							// An emptied server is disposed and dropped, so a later
							// AddDevReqCallback on this port builds a fresh server with the
							// settings current at that time. This check also runs when nothing was
							// removed.
							if (bs.DevReqList.Count == 0)
							{
								bs.Dispose();
								m_ServerList.Remove(bs);
							}
							// Ends the outer loop right after a possible removal from
							// m_ServerList, for the same enumerator reason as above.
							break;
						}
					}
				}
			}
			catch (SdkException.SdkException)
			{
				throw;
			}
			catch (Exception e)
			{
				if (m_Log!=null)
				{
					m_Log.Fatal(m_HostIpAddr,"DevReqManager.DelDevReqCallback() catch Exception",e);
				}
				throw new SdkException.SdkException("DevReqManager.DelDevReqCallback() Catch Exception",e);
			}
			finally
			{
				if (m_Log!=null)
				{
					m_Log.Trace(deviceInfo.IPAddress,"<- public void DelDevReqCallback(string messageName, DeviceNetDescription  deviceInfo,int listenPort)",null);
				}
			}
		}
		#endregion 

		#region Protected Methods

    	/// <summary>
		/// Destructor
		/// </summary>
		protected virtual void Finalize()
		{
			if (m_Log!=null)
			{
				// Disposes every server under the lock; the list itself is left unchanged.
				m_Log.Trace(m_HostIpAddr,"-> protected virtual void Finalize()",null);
			}
			lock(m_ServerList.SyncRoot)
			{
				foreach (SoapServer bs in m_ServerList)
				{
					bs.Dispose();
				}
			}
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"<- protected virtual void Finalize()",null);
			}
		}

		#endregion 

		/// <summary>
		/// Soap Service Creation
		/// </summary>
		/// <param name="listenPort"></param>
		/// <returns></returns>
		private SoapServer CreateDevReqServer(int listenPort)
		{
			// Returns a server whose listener threads are already started. Only
			// ThreadAbortException is caught here; any other exception propagates to
			// AddDevReqCallback.
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"-> private void CreateDevReqServer(int listenPort)",null);
				m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() listenPort ["+listenPort.ToString()+"]",null);
			}

			SoapServer server = new SoapServer();
			try
			{
				// All settings are snapshotted into the server before any thread starts, so the
				// listener threads read consistent values.
				server.Log = m_Log;
				server.ListeningPort = listenPort;
				server.CallbackTimeout = m_CallbackTimeout;
				server.KeepAliveTimeout = m_KeepAliveTimeout;
				server.IsSSL = m_IsSSL;
				server.CertificateFile = m_CertificateFile;
				server.HostIpAddr = m_HostIpAddr;

				// IPv6対応するか
				if(Socket.SupportsIPv6)
				{
					// Windowsの場合はデュアルソケットがサポートされているので順序は関係しない
					// Linux系の場合は先にIPv6でListenすれば自動的にv4-mappedも接続可能
					// 先にIPv4でListenすると、IPv6で接続に失敗することがある不具合を確認

					if(OperatingSystemCheck.GetOS() == OperatingSystemCheck.EnumOperatingSystem.Linux ||
					   OperatingSystemCheck.GetOS() == OperatingSystemCheck.EnumOperatingSystem.Darwin)
					{
						// On Linux/Darwin only the IPv6 listener is started, and it is relied on
						// to accept IPv4-mapped connections too.
						if (m_Log!=null)
						{
							m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() OperatingSystemCheck Linux or Darwin",null);
						}

						// IPv6を同時に対応可能
						server.ServerIPv6 = new Thread(new ThreadStart(server.DevReqServerIPv6Thread));
						server.ServerIPv6.IsBackground = true;
						server.ServerIPv6.Start();

						if (m_Log!=null)
						{
							m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() IPv6thread started",null);
						}
					}
					else
					{
						if (m_Log!=null)
						{
							m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() OperatingSystemCheck Windows",null);
						}

						// initial server
						server.Server = new Thread(new ThreadStart(server.DevReqServerThread));
						server.Server.IsBackground = true;
						server.Server.Start();
						if (m_Log!=null)
						{
							m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() IPv4thread started",null);
						}

						// 受信ソケット起動を待つ
						Thread.Sleep(500);

						// IPv6実行　サブスレッド
						server.ServerIPv6 = new Thread(new ThreadStart(server.DevReqServerIPv6Thread));
						server.ServerIPv6.IsBackground = true;
						server.ServerIPv6.Start();
						if (m_Log!=null)
						{
							m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() IPv6thread started",null);
						}
					}
				}
				else
				{
					// IPv6未対応はIPv4
					if (m_Log!=null)
					{
						m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() IPv6 is not supported",null);
					}
					// thread execution
					server.Server = new Thread(new ThreadStart(server.DevReqServerThread));
					server.Server.IsBackground = true;
					server.Server.Start();
					Thread.Sleep(200);
					if (m_Log!=null)
					{
						m_Log.Debug(m_HostIpAddr,"DevReqManager.CreateDevReqServer() IPv4thread started",null);
					}
				}
			}
			catch(ThreadAbortException)
			{
				// An abort is only logged and the server is still returned, possibly with threads
				// that never started.
				if (m_Log!=null)
				{
					m_Log.Info(m_HostIpAddr,"DevReqServerThread() Aborted",null);
				}
			}
			finally
			{
				if (m_Log!=null)
				{
					m_Log.Trace(m_HostIpAddr,"<- private void CreateDevReqServer(int listenPort)",null);
				}
			}

			return server;
		}

		/// <summary>
		/// Runs on its own background thread, so every failure is caught and logged here instead of
		/// escaping the thread.
		/// </summary>
		private void DummyAppRequestSend()
		{
			try
			{
				// Version Information Create
				ExVersion exVersion = new ExVersion(101, 0, null);
				
				// new object
				AppRequest.AppRequest clt = new AppRequest.AppRequest("127.0.0.1", m_WlistenPort, false, "user", "usdk", exVersion);
				if (m_Log!=null)
				{
					clt.Log = m_Log;
				}
				
				// set SSL use
				clt.UseSSL = true;

				// ダミー引数
				XmlDocument doc = new XmlDocument();
				// A document holding only an empty AppReqDummy root element is sent as the body.
				doc.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\"?><AppReqDummy></AppReqDummy>");
				// 処理バージョン作成
				FunctionVersion functionVersion = new FunctionVersion(1, 3, 3, null);

				// 送信数とレスポンス受信数を同数にする為のダミー処理
				clt.Request("AppReqDummy", 0, 1000, doc, functionVersion);
			}
			catch(Exception e)
			{
				if (m_Log!=null)
				{
					m_Log.Fatal(m_HostIpAddr,"thread DummyAppRequestSend() Aborted",e);
				}
			}
		}
		#region IDisposable メンバ

		/// <summary>
		/// Disposes each server under the lock but leaves them in m_ServerList. Finalize does the
		/// same.
		/// </summary>
		public void Dispose()
		{
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"-> public void Dispose()",null);
			}
			lock(m_ServerList.SyncRoot)
			{
				foreach (SoapServer bs in m_ServerList)
				{
					bs.Dispose();
				}
			}
			if (m_Log!=null)
			{
				m_Log.Trace(m_HostIpAddr,"<- public void Dispose()",null);
			}
		}

		#endregion
	}

}



namespace DRADEVIO.OpenAPISDK.BaseLayer.Discovery {

	#region Delegate for Event

	/// <summary>
	/// SsdpAdvertiseEventHandlerを使用するためのハンドラ
	/// </summary>
	public delegate int SEARCH_CALLBACK(object sender, cEventArgs_Search e);

	/// <summary>
	/// SsdpAdvertiseEventHandlerを使用するためのハンドラ
	/// </summary>
	public delegate int ADVERTISE_CALLBACK(object sender, cEventArgs_Advertise e);

	/// <summary>
	/// SsdpByeByeEventHandlerを使用するためのハンドラ
	/// </summary>
	public delegate int BYEBYE_CALLBACK(object sender, cEventArgs_ByeBye e);

	#endregion 

}

namespace DRADEVIO.OpenAPISDK.BaseLayer.ParameterChk {
    #region enum ErrorCodeList
	/// <summary>
	/// Error code list of Parameter check
	/// </summary>
	public enum ErrorCodeList
	{
		/// <summary>
		/// DataVersion Error
		/// </summary>
		DataVersionError = 0, 

		/// <summary>
		/// WSDLVersion Error
		/// </summary>
		WsdlVersionError = 1,

		/// <summary>
		/// Not wsld element Error
		/// </summary>
		NonWsdlElement = 2, 

		/// <summary>
		/// Not xml element Error
		/// </summary>
		NonXmlElement = 3, 

		/// <summary>
		/// Max Range Over Error
		/// </summary>
		MaxError = 4, 

		/// <summary>
		/// Min Range Over Error
		/// </summary>
		MinError = 5, 

		/// <summary>
		/// Data overflow Error
		/// </summary>
		Overflow = 6, 

		/// <summary>
		/// Lack Of Mandatory Error
		/// </summary>
		NoExist = 7, 

		/// <summary>
		/// Execed MaxLength Error
		/// </summary>
		LengthError = 8, 

		/// <summary>
		/// The sentences were invalid. error
		/// </summary>
		InvalidChar = 9, 

		/// <summary>
		/// The occurrence frequency the set for excess error
		/// </summary>
		MaltiError = 10, 

		/// <summary>
		/// The arrangement is invalid. error
		/// </summary>
		ArrayError = 11, 

		/// <summary>
		/// Numerical format error
		/// </summary>
		NumericFormatError = 12, 

		/// <summary>
		/// OperationName unmatch Error.		
		/// </summary>
		OperationNameUnmatch = 13, 

		/// <summary>
		/// Unidentified Error.		
		/// </summary>
		Unidentified = 14
	}
	#endregion

}

namespace DRADEVIO.OpenAPISDK.NetSnmp
{
	#region Enum Definition
	/// <summary>
	/// The SNMP constant enums below map to plain C# values; several names share a value, and for
	/// such aliases Enum.ToString may return either name.
	/// </summary>
	public enum EnumNETSNMPV3_IGNORE
	{
		SNMPV3_IGNORE_UNAUTH_REPORTS			= 0,
	}
	/// <summary>
	/// Bit flags meant to be combined with OR; for example, AUTH | PRIV gives 0x03.
	/// </summary>
	public enum EnumNETSNMPV3_MSG_FLAG : byte
	{
		SNMP_MSG_FLAG_AUTH_BIT = 0x01,
		SNMP_MSG_FLAG_PRIV_BIT = 0x02,
		SNMP_MSG_FLAG_RPRT_BIT = 0x04,
	}
	/// <summary>
	/// BER identifier-octet parts: the class sits in the top two bits and 0x20 marks a constructed
	/// encoding. UNIVERSAL and PRIMITIVE are both 0, so they alias.
	/// </summary>
	public enum EnumNETSNMP_ASNBASETYPE : byte
	{
		ASN_UNIVERSAL		=	( 0x00 ),
		ASN_APPLICATION		=	( 0x40 ),
		ASN_CONTEXT		=	( 0x80 ),
		ASN_PRIVATE		=	( 0xC0 ),

		ASN_PRIMITIVE		=	( 0x00 ),
		ASN_CONSTRUCTOR		=	( 0x20 ),
	}
	public enum EnumNETSNMP_ASNTYPE : byte
	{
		/// <summary>
		/// Universal tags sit in the low bits. SEQUENCE 0x30 is CONSTRUCTOR 0x20 combined with tag
		/// 0x10.
		/// </summary>
		ASN_BOOLEAN    		=	( 0x01 ),
		ASN_INTEGER    		=	( 0x02 ),
		ASN_BITS       		=	( 0x03 ),
		ASN_OCTETSTRING		= 	( 0x04 ),
		ASN_NULL       		=	( 0x05 ),
		ASN_OBJECTIDENTIFIER 	= 	( 0x06 ),

		/// <summary>
		/// INTEGER32 aliases INTEGER (0x02), SEQUENCEOF aliases SEQUENCE (0x30), and below LONG_LEN
		/// and BIT8 share 0x80.
		/// </summary>
		ASN_INTEGER32	   	= 	( 0x02 ),
		ASN_SEQUENCE		=	( 0x30 ),
		ASN_SEQUENCEOF		=	( 0x30 ),
		/// <summary>
		/// Application-class types: 0x40 plus a small tag number, e.g. COUNTER32 0x41 = 0x40 | 1.
		/// </summary>
		ASN_IPADDRESS		= 	( 0x40 ),
		ASN_COUNTER32		=	( 0x41 ),
		ASN_GAUGE32		=	( 0x42 ),
		ASN_TIMETICKS		=	( 0x43 ),
		ASN_OPAQUE		=	( 0x44 ),
		ASN_COUNTER64		=	( 0x46 ),
		ASN_UINTEGER32		=	( 0x47 ),

		ASN_SET        		=	( 0x11 ),
		/// <summary>
		/// In a BER length octet the 0x80 bit marks the long form, where the low bits give how many
		/// length octets follow.
		/// </summary>
		ASN_LONG_LEN		=	( 0x80 ),
		/// <summary>
		/// Low five identifier bits all set (0x1F) mean the tag number continues in following
		/// octets.
		/// </summary>
		ASN_EXTENSION_ID     	=	( 0x1F ),
		ASN_BIT8		=	( 0x80 ),
	}
	public enum EnumNETSNMP_CALLBACK
	{
		/// <summary>
		/// Operation codes reported to a session callback, numbered 1 to 5.
		/// </summary>
		NETSNMP_CALLBACK_OP_RECEIVED_MESSAGE	        = (1),
		NETSNMP_CALLBACK_OP_TIMED_OUT		        = (2),
		NETSNMP_CALLBACK_OP_SEND_FAILED	                = (3),
		NETSNMP_CALLBACK_OP_CONNECT		        = (4),
		NETSNMP_CALLBACK_OP_DISCONNECT		        = (5),
	}
	public enum EnumNETSNMP_CONFIG
	{
		/// <summary>
		/// A single-bit flag, 1&lt;&lt;0 = 1, meant for OR-combination with other configuration
		/// bits.
		/// </summary>
		SNMPBLOCK                              = (1<<0),
	}
	public enum EnumNETSNMP_DEFAULT
	{
		/// <summary>
		/// Several defaults share -1 or 0, so their names alias each other.
		/// </summary>
		SNMP_DEFAULT_COMMUNITY_LEN     =    ( 0 ),
		SNMP_DEFAULT_RETRIES           =    (-1),
		SNMP_DEFAULT_TIMEOUT           =    (-1),
		SNMP_DEFAULT_REMPORT           =    ( 0 ),
		SNMP_DEFAULT_REQID             =    (-1),
		SNMP_DEFAULT_MSGID             =    (-1),
		SNMP_DEFAULT_ERRSTAT           =    (-1),
		SNMP_DEFAULT_ERRINDEX          =    (-1),
		SNMP_DEFAULT_ADDRESS           =    ( 0 ),
		SNMP_DEFAULT_ENTERPRISE_LENGTH = 	( 0 ),
		SNMP_DEFAULT_TIME              =    ( 0 ),
		SNMP_DEFAULT_VERSION           =    (-1),
		SNMP_DEFAULT_SECMODEL          =    (-1),
		SNMP_DEFAULT_AUTH_PROTOLEN     =    ( 10 ),
		SNMP_DEFAULT_PRIV_PROTOLEN     =    ( 10 ),
	}
	public enum EnumNETSNMP_ERRORSTATUS
	{
		/// <summary>
		/// The standard SNMP error-status codes 0 through 18, in order.
		/// </summary>
		SNMP_ERR_NOERROR               = 0,
		SNMP_ERR_TOOBIG                = 1,
		SNMP_ERR_NOSUCHNAME            = 2,
		SNMP_ERR_BADVALUE              = 3,
		SNMP_ERR_READONLY              = 4,
		SNMP_ERR_GENERR                = 5,
		SNMP_ERR_NOACCESS              = 6,
		SNMP_ERR_WRONGTYPE             = 7,
		SNMP_ERR_WRONGLENGTH           = 8,
		SNMP_ERR_WRONGENCODING         = 9,
		SNMP_ERR_WRONGVALUE            = 10,
		SNMP_ERR_NOCREATION            = 11,
		SNMP_ERR_INCONSISTENTVALUE     = 12,
		SNMP_ERR_RESOURCEUNAVAILABLE   = 13,
		SNMP_ERR_COMMITFAILED          = 14,
		SNMP_ERR_UNDOFAILED            = 15,
		SNMP_ERR_AUTHORIZATIONERROR    = 16,
		SNMP_ERR_NOTWRITABLE           = 17,
		SNMP_ERR_INCONSISTENTNAME      = 18,
	}
	public enum EnumNETSNMP_EXCEPTION
	{
		/// <summary>
		/// Context-class tags 0x80 to 0x82, used as varbind exception values instead of real data.
		/// </summary>
		SNMP_NOSUCHOBJECT                 = (0x80),
		SNMP_NOSUCHINSTANCE               = (0x81),
		SNMP_ENDOFMIBVIEW                 = (0x82),
	}
	public enum EnumNETSNMP_FLAGS
	{
		/// <summary>
		/// One distinct bit per flag, so flags can be OR-combined and tested with AND.
		/// </summary>
		SNMP_FLAGS_DONT_PROBE		= ( 0x100 ),
		SNMP_FLAGS_STREAM_SOCKET	= ( 0x80 ),
		SNMP_FLAGS_LISTENING		= ( 0x40 ),
		SNMP_FLAGS_SUBSESSION		= ( 0x20 ),
		SNMP_FLAGS_STRIKE2		= ( 0x02 ),
		SNMP_FLAGS_STRIKE1		= ( 0x01 ),
	}
	public enum EnumNETSNMP_LEN
	{
		/// <summary>
		/// MAX_OID_LEN and SNMP_MAX_OIDS are both 128 and so alias each other.
		/// </summary>
		MIN_OID_LEN		= (   2 ),
		MAX_OID_LEN		= ( 128 ),

		SNMP_MAX_OIDS		= (128),
		SNMP_MAXOID		= ( 64 ),
		SNMP_MAX_MSG_SIZE       = ( 1472 ),
		SNMP_MAX_MSG_V3_HDRS    = (51),  
		SNMP_MAX_ENG_SIZE       = ( 32 ),
		SNMP_MAX_SEC_NAME_SIZE  = ( 256 ),  
		SNMP_MAX_CONTEXT_SIZE   = ( 256 ),  
		SNMP_SEC_PARAM_BUF_SIZE = ( 256 ),  
		SNMP_DETAIL_SIZE        = ( 512 ),

	}
	public enum EnumNETSNMP_MSG
	{
		/// <summary>
		/// PDU tags: context class 0x80 | constructed 0x20 | tag number 0 to 8; for example,
		/// GETBULK 0xA5 = 0xA0 + 5.
		/// </summary>
		SNMP_MSG_GET			= ( 0xA0 ),
		SNMP_MSG_GETNEXT		= ( 0xA1 ),
		SNMP_MSG_RESPONSE		= ( 0xA2 ),
		SNMP_MSG_SET			= ( 0xA3 ),
		SNMP_MSG_TRAP			= ( 0xA4 ),
		SNMP_MSG_GETBULK		= ( 0xA5 ),
		SNMP_MSG_INFORM			= ( 0xA6 ),
		SNMP_MSG_TRAP2			= ( 0xA7 ),
		SNMP_MSG_REPORT			= ( 0xA8 ),

		/// <summary>
		/// The internal values below live on a separate, unrelated numeric range; -1 is valid
		/// because the underlying type is int.
		/// </summary>
		SNMP_MSG_INTERNAL_SET_BEGIN	        = (-1),
		SNMP_MSG_INTERNAL_SET_RESERVE1      	= (0),
		SNMP_MSG_INTERNAL_SET_RESERVE2      	= (1),
		SNMP_MSG_INTERNAL_SET_ACTION        	= (2),
		SNMP_MSG_INTERNAL_SET_COMMIT        	= (3),
		SNMP_MSG_INTERNAL_SET_FREE	        = (4),
		SNMP_MSG_INTERNAL_SET_UNDO          	= (5),
		SNMP_MSG_INTERNAL_SET_MAX           	= (6),
		
		SNMP_MSG_INTERNAL_CHECK_VALUE   	= (17),  
		SNMP_MSG_INTERNAL_ROW_CREATE        	= (18),  
		SNMP_MSG_INTERNAL_UNDO_SETUP        	= (19),  
		SNMP_MSG_INTERNAL_SET_VALUE         	= (20),  
		SNMP_MSG_INTERNAL_CHECK_CONSISTENCY 	= (21),  
		SNMP_MSG_INTERNAL_UNDO_SET          	= (22),  
		SNMP_MSG_INTERNAL_COMMIT            	= (23),  
		SNMP_MSG_INTERNAL_UNDO_COMMIT       	= (24),  
		SNMP_MSG_INTERNAL_IRREVERSIBLE_COMMIT 	= (25),  
		SNMP_MSG_INTERNAL_UNDO_CLEANUP      	= (26),  
		
		SNMP_MSG_INTERNAL_PRE_REQUEST       	= (128),  
		SNMP_MSG_INTERNAL_OBJECT_LOOKUP    	= (129),  
		SNMP_MSG_INTERNAL_POST_REQUEST     	= (130),  
		SNMP_MSG_INTERNAL_GET_STASH        	= (131),  
	}
	public enum EnumNETSNMP_REPORT
	{

		/// <summary>
		/// The two counter groups below reuse 1 and 2, so a number alone does not say which group
		/// it belongs to; the caller must know the context.
		/// </summary>
		REPORT_STATS_LEN		           = (9),

		// 本来はSMIPRIV.MIB内に定義されているオブジェクトとシリアル番号を引き出して使用すを推奨
		// 新規でSMIPRIV.MIBを作った場合には1になる
		REPORT_snmpUnknownSecurityModels_NUM       = (1),   // cevSnmpUnknownSecurityModels
		REPORT_snmpInvalidMsgs_NUM                 = (2),   // cevSnmpInvalidMsgs

		// 本来はSNMP-USER-BASED-SM-MIB内に定義されているオブジェクトとシリアル番号を引き出して使用すを推奨
		// NET-SNMPで定義されている値
		REPORT_usmStatsUnsupportedSecLevels_NUM    = (1), // usmStatsUnsupportedSecLevels
		REPORT_usmStatsNotInTimeWindows_NUM        = (2), // usmStatsNotInTimeWindows
		REPORT_usmStatsUnknownUserNames_NUM        = (3), // usmStatsUnknownUserNames
		REPORT_usmStatsUnknownEngineIDs_NUM        = (4), // usmStatsUnknownEngineIDs
		REPORT_usmStatsWrongDigests_NUM            = (5), // usmStatsWrongDigests
		REPORT_usmStatsDecryptionErrors_NUM        = (6), // usmStatsDecryptionErrors
	}
	#endregion
}
