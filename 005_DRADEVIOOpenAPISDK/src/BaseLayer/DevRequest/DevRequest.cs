/*
 * Serves the HTTP requests a device sends over one accepted socket. ReceiveEvent finishes the
 * first asynchronous receive, then loops: ReadHttpRequest frames one request, DoEvent turns it
 * into response bytes, and the response is sent. The loop stops on Connection: close, on a read of
 * zero or less, or on an exception, and the socket is closed in every case. DoEvent unpacks the
 * MIME body and parses the SOAP envelope. It runs the callback registered in DevReqDatList for the
 * message name and sender IP on its own thread under a timer, then wraps the result through
 * CreateResponseMessage. ReadHttpRequest is static, so the TLS path can reuse it.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.BaseLayer.OpenAPISoap;
using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.Common.Util;
using Version = DRADEVIO.OpenAPISDK.BaseLayer.DataModels.Version;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
	/// <summary>
	/// デバイス要求に対するアプリケーションの応答
	/// </summary>
	public class DevResponse
	{
		private XmlDocument m_OpenAPIMessage;
		private Stream m_AttachStream;

		public DevResponse()
		{
		}

		public DevResponse(XmlDocument openAPIMessage, Stream attachStream)
		{
			m_OpenAPIMessage = openAPIMessage;
			m_AttachStream = attachStream;
		}

		/// <summary>応答電文（SOAP Body の中身）</summary>
		public XmlDocument OpenAPIMessage
		{
			get { return m_OpenAPIMessage; }
			set { m_OpenAPIMessage = value; }
		}

		/// <summary>添付（送信後に SDK が閉じる）</summary>
		public Stream AttachStream
		{
			get { return m_AttachStream; }
			set { m_AttachStream = value; }
		}
	}

	// 非同期受信の状態
	internal class StateObject
	{
		public Socket workSocket;
		public DevReqDatList devReqDatList;
		/// <summary>
		/// The first asynchronous receive fills at most these 1024 bytes. ReceiveEvent copies what
		/// arrived into a pending stream and reads the rest synchronously.
		/// </summary>
		public byte[] buffer = new byte[1024];
	}

	// 受信した HTTP 要求1件
	internal class RequestContainer
	{
		public int requestLength;
		public byte[] requestByte;
		public string requestString;
	}

	// 受信関数（受信バイト数、0 以下は切断、-2 はタイムアウト）
	internal delegate int ReadBytes(byte[] buffer);

	/// <summary>
	/// デバイスからの要求（HTTP）を1接続分処理する
	/// </summary>
	internal class DevRequest
	{
		protected const string HTTP_HEADER_OK = "HTTP/1.1 200 OK";
		protected const string HTTP_HEADER_SERVER_ERR = "HTTP/1.1 500 Internal Server Error";
		private const string SOAP_FAULT = "<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\"><SOAP-ENV:Body><SOAP-ENV:Fault><faultcode>SOAP-ENV:Server</faultcode><faultstring>{0}</faultstring></SOAP-ENV:Fault></SOAP-ENV:Body></SOAP-ENV:Envelope>";
		protected static readonly string HTTP_BODY_SOAP_FAULT = string.Format(SOAP_FAULT, "Internal Server Error");

		protected Socket m_ClientSocket;
		protected LoggingAbstract m_Log;
		protected string m_HostIpAddr;
		/// <summary>
		/// These defaults and the other setters only affect a connection if they are set before
		/// ReceiveEvent runs.
		/// </summary>
		protected int m_CallbackTimeout = DevReqManager.DEFAULT_CALLBACK_TIMEOUT;
		protected int m_KeepAliveTimeout = DevReqManager.DEFAULT_KEEPALIVE_TIMEOUT;

		public DevRequest(Socket socket)
		{
			m_ClientSocket = socket;
		}

		public LoggingAbstract Log
		{
			set { m_Log = value; }
		}

		public string HostIpAddr
		{
			set { m_HostIpAddr = value; }
		}

		public int CallbackTimeout
		{
			set { m_CallbackTimeout = value; }
		}

		public int KeepAliveTimeout
		{
			set { m_KeepAliveTimeout = value; }
		}

		/// <summary>
		/// 最初の受信の完了。以後この接続の要求を Connection: close か KeepAlive のタイムアウトまで処理する。
		/// </summary>
		public void ReceiveEvent(IAsyncResult ar)
		{
			StateObject state = (StateObject)ar.AsyncState;
			DevReqDatList list = state.devReqDatList;
			try
			{
				// Zero bytes here means the peer closed before sending anything, so the loop is
				// skipped and the socket is closed.
				int len = m_ClientSocket.EndReceive(ar);
				MemoryStream pending = new MemoryStream();
				pending.Write(state.buffer, 0, len);
				// A blocking Receive that idles past the keep-alive time throws. The read delegate
				// turns that SocketException into -2, which ends the loop.
				m_ClientSocket.ReceiveTimeout = m_KeepAliveTimeout;
				ReadBytes read = delegate(byte[] buf)
				{
					try { return m_ClientSocket.Receive(buf); }
					catch (SocketException) { return -2; }
				};
				// len is not changed inside the loop, so once the first receive got data, the loop
				// ends only through a break or an exception.
				while (len > 0)
				{
					byte[] request;
					// The write delegate lets ReadHttpRequest answer Expect: 100-continue on this
					// socket.
					if (ReadHttpRequest(pending, read, delegate(byte[] b) { m_ClientSocket.Send(b); }, out request) <= 0)
					{
						break;
					}
					RequestContainer reqcon = new RequestContainer();
					reqcon.requestLength = request.Length;
					reqcon.requestByte = request;
					reqcon.requestString = Encoding.UTF8.GetString(request);
					byte[] response;
					try
					{
						response = DoEvent(GetIPAddressFromSocket(m_ClientSocket), reqcon, ref list);
					}
					catch (Exception e)
					{
						if (m_Log != null) m_Log.Error(m_HostIpAddr, "DevRequest.ReceiveEvent() catch Exception", e);
						// Failures in parsing or in the callback become a 500 SOAP fault, so one
						// bad request does not drop the connection.
						response = CreateResponseMessage(HTTP_HEADER_SERVER_ERR, HTTP_BODY_SOAP_FAULT);
					}
					if (response != null)
					{
						m_ClientSocket.Send(response);
					}
					// Only the header part, up to the first blank line, is searched. Multiline
					// lets ^ match at each header line, so "connection: Close" also ends the loop
					// once the response has been sent.
					if (Regex.IsMatch(reqcon.requestString.Substring(0, reqcon.requestString.IndexOf("\r\n\r\n")), "^Connection:.*close", RegexOptions.IgnoreCase | RegexOptions.Multiline))
					{
						break;
					}
				}
			}
			catch (Exception e)
			{
				if (m_Log != null) m_Log.Error(m_HostIpAddr, "DevRequest.ReceiveEvent() catch Exception", e);
			}
			finally
			{
				m_ClientSocket.Close();
			}
		}

		/// <summary>
		/// HTTP 要求1件（ヘッダと Content-Length 分の本文）を読む。"Expect: 100-continue" には 100 を返す。
		/// 読み過ぎた分は pending に残す。戻り値は要求のバイト数、読めなければ read の戻り値。
		/// </summary>
		internal static int ReadHttpRequest(MemoryStream pending, ReadBytes read, Action<byte[]> write, out byte[] request)
		{
			request = null;
			byte[] buf = new byte[16384];
			bool continued = false;
			while (true)
			{
				byte[] data = pending.ToArray();
				// ASCII decoding maps each byte to exactly one character, so headEnd is also a
				// byte offset into data.
				string text = Encoding.ASCII.GetString(data);
				int headEnd = text.IndexOf("\r\n\r\n");
				if (headEnd >= 0)
				{
					string head = text.Substring(0, headEnd);
					Match m = Regex.Match(head, @"^Content-Length:\s*(\d+)", RegexOptions.IgnoreCase | RegexOptions.Multiline);
					// The request length is the header plus the blank line plus Content-Length
					// bytes of body, with no body when that header is absent. For example, headEnd
					// 100 and Content-Length 50 give 154.
					int total = headEnd + 4 + (m.Success ? int.Parse(m.Groups[1].Value) : 0);
					if (data.Length >= total)
					{
						request = new byte[total];
						Array.Copy(data, request, total);
						// Bytes past total belong to the next request. With 200 bytes pending and
						// total 154, the last 46 stay in pending for the next call.
						pending.SetLength(0);
						pending.Write(data, total, data.Length - total);
						return total;
					}
					// The 100 Continue is sent at most once per call, and only while the body is
					// still incomplete.
					if (!continued && head.IndexOf("100-continue", StringComparison.OrdinalIgnoreCase) >= 0)
					{
						write(Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n"));
						continued = true;
					}
				}
				int n = read(buf);
				// A read of zero or less is returned unchanged, so callers can tell a close or
				// error apart from the -2 idle timeout.
				if (n <= 0)
				{
					return n;
				}
				pending.Write(buf, 0, n);
			}
		}

		/// <summary>
		/// 送信元IPアドレス（IPv4 射影アドレスは IPv4 に、IPv6 のゾーンは除く）
		/// </summary>
		protected string GetIPAddressFromSocket(Socket socket)
		{
			// IPv4-mapped IPv6 addresses are turned back into plain IPv4 text. This text is the
			// key for the callback lookup and the logs.
			IPAddress address = ((IPEndPoint)socket.RemoteEndPoint).Address;
			if (address.IsIPv4MappedToIPv6)
			{
				address = address.MapToIPv4();
			}
			else if (address.AddressFamily == AddressFamily.InterNetworkV6)
			{
				// Rebuilding the address from its bytes drops the scope ID, so the text has no
				// "%zone" suffix.
				address = new IPAddress(address.GetAddressBytes());
			}
			return address.ToString();
		}

		/// <summary>
		/// 要求を解析し、電文名と送信元で登録されたコールバックを呼んで HTTP 応答を作る。
		/// </summary>
		protected byte[] DoEvent(string ip, RequestContainer rc, ref DevReqDatList list)
		{
			string text = rc.requestString;
			int headEnd = text.IndexOf("\r\n\r\n");
			// requestString was decoded as UTF-8, so re-encoding its header part gives the
			// header's byte length. For example, requestLength 300 with a 120-byte header leaves a
			// 180-byte body copied from offset 120.
			byte[] body = new byte[rc.requestLength - Encoding.UTF8.GetByteCount(text.Substring(0, headEnd + 4))];
			Array.Copy(rc.requestByte, rc.requestLength - body.Length, body, 0, body.Length);
			Mime mime = new Mime(ip, m_Log);
			string soap, mimeLog;
			Stream attach;
			// Mime's outputs are the SOAP text parsed next, a stream handed to the callback as
			// attachment, and text for the message log.
			mime.Dettachments(Encoding.UTF8.GetString(body), body, out soap, out attach, out mimeLog);

			XmlDocument envelope = new XmlDocument();
			envelope.XmlResolver = null;
			envelope.PreserveWhitespace = true;
			envelope.LoadXml(soap);
			XmlElement header = null;
			XmlDocument message = null;
			// Children are matched by LocalName only, so any envelope prefix is accepted. Only the
			// first element inside Body becomes the message, copied into its own document.
			foreach (XmlNode node in envelope.DocumentElement.ChildNodes)
			{
				if (node.LocalName == "Header")
				{
					header = (XmlElement)node;
				}
				else if (node.LocalName == "Body")
				{
					foreach (XmlNode child in node.ChildNodes)
					{
						if (child.NodeType == XmlNodeType.Element)
						{
							message = new XmlDocument();
							message.PreserveWhitespace = true;
							message.LoadXml(child.OuterXml);
							break;
						}
					}
				}
			}
			if (message == null)
			{
				throw new Common.SdkException.SdkException("DevRequest.DoEvent() no message in SOAP Body");
			}
			string msgName = message.DocumentElement.LocalName;
			Version version = null;
			FunctionVersion functionVersion = null;
			if (header != null)
			{
				// These paths carry no prefix, so they only match children in no namespace. Both
				// Major and Minor must exist, and short.Parse throws on other text, which
				// ReceiveEvent turns into a 500 fault.
				XmlNode major = header.SelectSingleNode("OpenAPIVersion/Major");
				XmlNode minor = header.SelectSingleNode("OpenAPIVersion/Minor");
				if (major != null && minor != null)
				{
					version = new Version(short.Parse(major.InnerText), short.Parse(minor.InnerText));
				}
				XmlNode fv = header.SelectSingleNode("FunctionVersion");
				functionVersion = fv == null ? null : FunctionVersion.Parse(fv.InnerText);
			}
			if (m_Log != null) m_Log.OpenAPIMessage(ip, TAG.OpenAPITag.DevReq + " receive", msgName, null, LoggingAbstract.XML_DECLARATION + soap, mimeLog);

			// The callback is looked up by both the Body element's local name and the sender IP.
			// With no match, the device gets a 500 fault naming the message.
			object callback = list.GetCallback(msgName, ip);
			if (callback == null)
			{
				if (m_Log != null) m_Log.Warn(ip, "DevRequest.DoEvent() no callback for " + msgName, null);
				return CreateResponseMessage(HTTP_HEADER_SERVER_ERR, string.Format(SOAP_FAULT, "No callback for " + msgName));
			}
			DeviceNetDescription deviceInfo = new DeviceNetDescription();
			deviceInfo.IPAddress = ip;
			DevReqCallbackArg arg = new DevReqCallbackArg(version, deviceInfo, msgName, message, functionVersion, attach);

			// コールバックは別スレッドで呼び、CallbackTimeout を過ぎたら中断する
			object sync = new object();
			Thread thread = null;
			// The timer starts disarmed and is armed only after the thread exists. When it fires
			// after CallbackTimeout, it aborts that thread.
			Timer timer = new Timer(delegate(object o) { thread.Abort(); }, null, Timeout.Infinite, Timeout.Infinite);
			CallbackDevRequestObject cbo;
			// A DevRptHandler registration runs through the report wrapper; anything else is cast
			// to DevReqHandler. cbo is the object whose result is read afterward.
			if (callback is DevRptHandler)
			{
				CallbackDevReportObject rpt = new CallbackDevReportObject(m_Log, arg, (DevRptHandler)callback, timer, sync);
				thread = new Thread(rpt.CallbackDevReport);
				cbo = rpt;
			}
			else
			{
				cbo = new CallbackDevRequestObject(m_Log, arg, (DevReqHandler)callback, timer, sync);
				thread = new Thread(cbo.CallbackDevRequest);
			}
			thread.IsBackground = true;
			try
			{
				// Starting the thread and arming the timer while holding sync means code that must
				// lock sync to pulse it can only do so once Wait releases the lock, so an early
				// pulse is not lost.
				lock (sync)
				{
					thread.Start();
					timer.Change(m_CallbackTimeout, Timeout.Infinite);
					// Wait gives up 5 s after the timer's deadline, for example 15000 ms for a
					// 10000 ms CallbackTimeout, so DoEvent returns even if no pulse comes.
					Monitor.Wait(sync, m_CallbackTimeout + 5000);
				}
				DevResArg result = cbo.DevResponse;
				if (result == null || result.Status == DevResArg.StatusType.TIMEOUT)
				{
					return CreateResponseMessage(HTTP_HEADER_SERVER_ERR, string.Format(SOAP_FAULT, "Callback Timeout"));
				}
				if (result.Status != DevResArg.StatusType.OK)
				{
					return CreateResponseMessage(HTTP_HEADER_SERVER_ERR, HTTP_BODY_SOAP_FAULT);
				}
				XmlDocument resMessage = result.Response == null ? null : result.Response.OpenAPIMessage;
				string resName = resMessage == null ? null : resMessage.DocumentElement.LocalName;
				// The reply echoes the request's OpenAPI version without extension, and its
				// FunctionVersion. A null result message gives a null message name.
				OpenAPISoapEnvelope spe = new OpenAPISoapEnvelope(resName, version == null ? null : new ExVersion(version.Major, version.Minor, null),
					0, null, null, 0, functionVersion, resMessage);
				spe.MakeXmlEnvelope();
				string resSoap = spe.GetStringSoapMessage();
				string okHeader = HTTP_HEADER_OK;
				string resLog = null;
				if (result.Response != null && result.Response.AttachStream != null)
				{
					string cid = mime.CreateContentID(m_HostIpAddr);
					string bodyId = cid.Replace("0002@", "0001@");
					mime.Attachments(bodyId, cid, result.Response.AttachStream, resSoap, out resSoap, out resLog);
					// Adding Content-Type here keeps CreateResponseMessage from adding its
					// text/xml default.
					okHeader += "\r\nMIME-Version: 1.0\r\nContent-Type: " + mime.CreateContentType(bodyId);
				}
				if (m_Log != null) m_Log.OpenAPIMessage(ip, TAG.OpenAPITag.DevRes + " send", resName, null, resSoap, resLog);
				return CreateResponseMessage(okHeader, resSoap);
			}
			finally
			{
				// Runs on every return after the wrapper was created, including timeouts and
				// faults.
				cbo.Dispose();
			}
		}

		/// <summary>
		/// HTTP 応答を作る。header はステータス行（と追加のヘッダ行）。
		/// </summary>
		protected byte[] CreateResponseMessage(string header, string body)
		{
			byte[] content = Encoding.UTF8.GetBytes(body);
			if (header.IndexOf("Content-Type:") < 0)
			{
				header += "\r\nContent-Type: text/xml; charset=\"utf-8\"";
			}
			// Content-Length counts UTF-8 bytes, not characters. The case-sensitive check above
			// decides whether the text/xml default was added.
			byte[] head = Encoding.ASCII.GetBytes(header + "\r\nContent-Length: " + content.Length + "\r\n\r\n");
			byte[] all = new byte[head.Length + content.Length];
			head.CopyTo(all, 0);
			content.CopyTo(all, head.Length);
			return all;
		}
	}
}
