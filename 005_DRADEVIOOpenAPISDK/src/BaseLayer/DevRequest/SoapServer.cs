/*
 * Listens for incoming TCP connections on ListeningPort, with one thread per address family:
 * DevReqServerThread for IPv4 and DevReqServerIPv6Thread for IPv6. Each thread loops by posting
 * BeginAccept and blocking on its own ManualResetEvent until the accept callback signals it. The
 * callback hands the accepted socket either to a DevRequest that continues through an asynchronous
 * receive, or to a DevReqSSL run on a background thread. Both share the one DevReqDatList. The
 * log, address, certificate and timeouts are copied into each handler at accept time, so changes
 * affect only later connections. Dispose sets Stoped, wakes both loops, closes both listening
 * sockets and spins until the shared listener count drops to zero.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using CL = DRADEVIO.OpenAPISDK.Common.Logging;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
	/// <SUMMARY>
	/// 各通知要求サーバー.
	/// <para>
	/// 各通知要求サーバーの受信待ちを行い、
	/// 要求の受付、SOAP通信の終了を管理する。
	/// </para>
	/// </SUMMARY>
	internal class SoapServer : IDisposable
	{
		/// <summary>
		/// Listening sockets, created by the listener threads and closed by Dispose.
		/// </summary>
		private System.Net.Sockets.Socket m_Sock = null;
		private System.Net.Sockets.Socket m_SockV6 = null;
		private System.Threading.Thread m_Server = null;
		private System.Threading.Thread m_ServerIPv6 = null;
		private DevReqDatList m_DevReqList = null;

		/// <summary>
		/// Each event is reset before an accept is posted and set by the accept callback or
		/// Dispose; this keeps exactly one outstanding BeginAccept per loop.
		/// </summary>
		private System.Threading.ManualResetEvent m_AllDone = new System.Threading.ManualResetEvent(false);
		private System.Threading.ManualResetEvent m_AllDoneV6 = new System.Threading.ManualResetEvent(false);

		/// <SUMMARY>
		/// ポート番号
		/// </SUMMARY>
		private int m_ListenPort = 80;

		/// <SUMMARY>
		/// コールバックのタイムアウト
		/// </SUMMARY>
		private int m_CallbackTimeout;
		/// <SUMMARY>
		/// キープアライブのタイムアウト
		/// </SUMMARY>
		private int m_KeepAliveTimeout;

		/// <SUMMARY>
		/// ポート番号
		/// </SUMMARY>
		public int ListeningPort
		{
			get
			{
				return m_ListenPort;
			}
			set
			{
				m_ListenPort = value;
			}
		}

		/// <SUMMARY>
		/// コールバックタイムアウトを取得、設定する
		/// </SUMMARY>
		public int CallbackTimeout
		{
			get
			{
				return this.m_CallbackTimeout;
			}
			set
			{
				this.m_CallbackTimeout = value;
			}
		}

		/// <SUMMARY>
		/// キープアライブタイムアウトを取得、設定する
		/// </SUMMARY>
		public int KeepAliveTimeout
		{
			get
			{
				return this.m_KeepAliveTimeout;
			}
			set
			{
				this.m_KeepAliveTimeout = value;
			}
		}

		/// <SUMMARY>
		/// 証明書ファイル
		/// </SUMMARY>
		private string m_CertificateFile = null;

		/// <SUMMARY>
		/// 証明書ファイル
		/// </SUMMARY>
		public string CertificateFile
		{
			get
			{
				return m_CertificateFile;
			}
			set
			{
				m_CertificateFile = value;
			}
		}

		/// <SUMMARY>
		/// SSLか？
		/// </SUMMARY>
		private bool m_IsSSL = false;

		/// <SUMMARY>
		/// SSLか？を取得、設定する
		/// </SUMMARY>
		public bool IsSSL
		{
			get
			{
				return m_IsSSL;
			}
			set
			{
				m_IsSSL = value;
			}
		}

		/// <SUMMARY>
		/// IPアドレス
		/// </SUMMARY>
		private string m_HostIpAddr = null;

		/// <SUMMARY>
		/// IPアドレスを取得、設定する
		/// </SUMMARY>
		public string HostIpAddr
		{
			get
			{
				return m_HostIpAddr;
			}
			set
			{
				m_HostIpAddr = value;
			}
		}

		/// <SUMMARY>
		/// 終了フラグ
		/// </SUMMARY>
		private bool m_Stoped = false;

		/// <SUMMARY>
		/// 終了フラグを取得、設定する
		/// </SUMMARY>
		public bool Stoped
		{
			get
			{
				return m_Stoped;
			}
			set
			{
				m_Stoped = value;
			}
		}

		/// <SUMMARY>
		/// リスナ―個数
		/// </SUMMARY>
		private int m_ListenerCount = 0;

		/// <SUMMARY>
		/// ログ
		/// </SUMMARY>
		private CL.LoggingAbstract m_Log;

		/// <SUMMARY>
		/// ログを取得、設定する
		/// </SUMMARY>
		public CL.LoggingAbstract Log
		{
			get
			{
				return m_Log;
			}
			set
			{
				m_Log = value;
			}
		}


		/// <SUMMARY>
		/// SoapServerクラスの初期化.
		/// </SUMMARY>
		public SoapServer()
		{
			this.m_ListenPort = 80;
			this.m_DevReqList = new DevReqDatList();
		}

		/// <summary>
		/// Stores the thread reference and port only; the caller still starts the thread, which
		/// should run one of the listener methods.
		/// </summary>
		public SoapServer(Thread server, int port)
			: this()
		{
			this.m_Server = server;
			this.m_ListenPort = port;
		}

		/// <SUMMARY>
		/// 各通知要求を受信する
		/// </SUMMARY>
		public void DevReqServerThread()
		{
			if (m_Log != null)
			{
				m_Log.Trace(m_HostIpAddr, "-> private void DevReqServerThread()");
			}
			// IPAddress.Any binds to every IPv4 interface on the port; a port already in use makes
			// Bind throw SocketException.
			IPEndPoint localEP = new IPEndPoint(IPAddress.Any,this.ListeningPort);
			this.m_Sock = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
			bool counted = false;

			try
			{
				this.m_Sock.Bind(localEP);
				// Listen開始
				this.m_Sock.Listen(100);
				System.Threading.Thread.Sleep(100);

				// Counted only after Bind and Listen succeed; the finally block decrements it
				// only in that case, and Dispose waits on this count reaching zero.
				Interlocked.Increment(ref this.m_ListenerCount);
				counted = true;
				if (m_Log != null)
				{
					m_Log.Info(m_HostIpAddr, "Listener start");
				}

				// Stoped is checked only after each wake-up, so the loop exits once Dispose has
				// set the flag and signalled the event.
				while (!Stoped)
				{
					this.m_AllDone.Reset();
					//このスレッドをしばらく一時停止し、呼応を待つ
					this.m_Sock.BeginAccept(new AsyncCallback(this.AcceptCallback), this.m_Sock);
					// Wait until a connection is made before continuing.
					this.m_AllDone.WaitOne();
				}
			}
			catch (System.Net.Sockets.SocketException Exc)
			{
				if (m_Log != null)
				{
					m_Log.Fatal(m_HostIpAddr, "DevReqServerThread.Start() catch SocketException", Exc);
				}
				// The socket error is logged and rethrown as SdkException on this listener thread;
				// counted is still false if Bind or Listen failed, so Dispose does not wait for
				// it.
				throw new DRADEVIO.OpenAPISDK.Common.SdkException.SdkException("SocketException", Exc);
			}
			finally
			{
				if (counted)
				{
					Interlocked.Decrement(ref m_ListenerCount);
				}
				if (m_Log != null)
				{
					m_Log.Trace(m_HostIpAddr, "<- private void DevReqServerThread()");
				}
			}
		}


		public void DevReqServerIPv6Thread()
		{
			if (m_Log != null)
			{
				m_Log.Trace(m_HostIpAddr, "-> private void DevReqServerIPv6Thread()");
			}

			// IPv6Any binds to every IPv6 interface on the same port number as the IPv4 listener.
			IPEndPoint localEP = new IPEndPoint(IPAddress.IPv6Any, this.ListeningPort);
			this.m_SockV6 = new Socket(AddressFamily.InterNetworkV6, SocketType.Stream, ProtocolType.Tcp);
			bool counted = false;

			try
			{
				this.m_SockV6.Bind(localEP);
				// Listen開始
				this.m_SockV6.Listen(100);
				System.Threading.Thread.Sleep(100);

				// Shares m_ListenerCount with the IPv4 thread; the increment and decrement are interlocked.
				Interlocked.Increment(ref this.m_ListenerCount);
				counted = true;
				if (m_Log != null)
				{
					m_Log.Info(m_HostIpAddr, "Listener start");
				}

				while (!Stoped)
				{
					this.m_AllDoneV6.Reset();
					//このスレッドをしばらく一時停止し、呼応を待つ
					this.m_SockV6.BeginAccept(new AsyncCallback(AcceptCallbackV6), this.m_SockV6);
					// Wait until a connection is made before continuing.
					this.m_AllDoneV6.WaitOne();
				}
			}
			catch (System.Net.Sockets.SocketException Exc)
			{
				if (m_Log != null)
				{
					m_Log.Fatal(m_HostIpAddr, "DevReqServerIPv6Thread.Start() catch SocketException", Exc);
				}
				throw new DRADEVIO.OpenAPISDK.Common.SdkException.SdkException("SocketException", Exc);
			}
			finally
			{
				if (counted)
				{
					Interlocked.Decrement(ref m_ListenerCount);
				}
				if (m_Log != null)
				{
					m_Log.Trace(m_HostIpAddr, "<- private void DevReqServerIPv6Thread()");
				}
			}
		}


		/// <SUMMARY>
		/// 呼応し、新しいSocketオブジェクトを作成する
		/// </SUMMARY>
		/// <PARAM name="ar">
		/// 非同期コールバックから渡された情報
		/// </PARAM>
		private void AcceptCallback(IAsyncResult ar)
		{
			// Signalling before the connection is handled lets the listener loop post the next
			// BeginAccept while this one is still being set up.
			this.m_AllDone.Set();
			this.AcceptCallbackMain(ar);

		}

		private void AcceptCallbackV6(IAsyncResult ar)
		{
			this.m_AllDoneV6.Set();
			this.AcceptCallbackMain(ar);
		}

		private void AcceptCallbackMain(IAsyncResult ar)
		{
			// AsyncState is the listening socket passed to BeginAccept, so one method serves both
			// address families.
			Socket workSocket = (Socket)ar.AsyncState;
			StateObject SocketState;
			DevRequest DevReq;
			DevReqSSL DevReqSSL;

			try
			{
				// After Dispose closes the listening socket, the pending accept completes and
				// EndAccept throws; the empty catch below discards that, and discards any other
				// setup failure, leaving that connection without a handler.
				Socket handler = workSocket.EndAccept(ar);
				handler.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1);

				// SSLか？
				if (!this.m_IsSSL)
				{
					// 通常処理
					SocketState = new StateObject();
					SocketState.workSocket = handler;
					SocketState.devReqDatList = this.m_DevReqList;

					DevReq = new DevRequest(handler);
					DevReq.Log = this.m_Log;
					DevReq.HostIpAddr = m_HostIpAddr;
					DevReq.CallbackTimeout = m_CallbackTimeout;
					DevReq.KeepAliveTimeout = m_KeepAliveTimeout;

					// Reads up to 1024 bytes into the state's buffer; DevReq.ReceiveEvent
					// continues the exchange with the StateObject, which carries the socket and
					// the shared request list.
					handler.BeginReceive(SocketState.buffer, 0, 1024, SocketFlags.None,
						new AsyncCallback(DevReq.ReceiveEvent), SocketState);
				}
				else
				{
					// SSL処理
					DevReqSSL = new DevReqSSL(handler, this.m_CertificateFile, this.m_DevReqList);
					DevReqSSL.Log = this.m_Log;
					DevReqSSL.HostIpAddr = m_HostIpAddr;
					DevReqSSL.CallbackTimeout = m_CallbackTimeout;
					DevReqSSL.KeepAliveTimeout = m_KeepAliveTimeout;

					Thread th = new Thread(new ThreadStart(DevReqSSL.ReceiveEvent));
					// Background threads do not keep the process alive, so an open SSL connection
					// does not block exit.
					th.IsBackground = true;
					th.Start();
				}
			}
			catch
			{
			}
		}

		/// <SUMMARY>
		/// 要求受付スレッド
		/// </SUMMARY>
		public Thread Server
		{
			get
			{
				return m_Server;
			}
			set
			{
				m_Server = value;
			}
		}
		public Thread ServerIPv6
		{
			get
			{
				return m_ServerIPv6;
			}
			set
			{
				m_ServerIPv6 = value;
			}
		}

		/// <SUMMARY>
		/// 各要求リスト
		/// </SUMMARY>
		public DevReqDatList DevReqList
		{
			get
			{
				return m_DevReqList;
			}
			set
			{
				m_DevReqList = value;
			}
		}

		/// <SUMMARY>
		/// Dispose
		/// </SUMMARY>
		public void Dispose()
		{
			// サーバー終了
			this.m_Stoped = true;
			// Setting both events releases any loop blocked in WaitOne so it can see Stoped and
			// leave.
			this.m_AllDone.Set();
			this.m_AllDoneV6.Set();
			if (this.m_Sock != null)
			{
				if (m_Log != null)
				{
					m_Log.Trace("UnkownHost", "SoapServer IPv4 LISTEN Socket_Close(" + (int)m_Sock.Handle + ")");
				}
				this.m_Sock.Close();

			}
			if (this.m_SockV6 != null)
			{
				if (m_Log != null)
				{
					m_Log.Trace("UnkownHost", "SoapServer IPv6 LISTEN Socket_Close(" + (int)m_SockV6.Handle + ")");
				}
				this.m_SockV6.Close();
			}

			// Busy-waits in 10 ms steps until both listener threads have run their finally blocks;
			// if neither thread ever counted itself, the loop ends at once.
			while (this.m_ListenerCount != 0) // リスナーが終わるのを待つ
			{
				System.Threading.Thread.Sleep(10);
			}
		}
	}
}
