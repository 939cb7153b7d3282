/*
 * Posts OpenAPI messages to a device as SOAP over HTTP or HTTPS and returns the reply as an
 * AppResponse, XmlDocument or string. The Request overloads parse strings to XML, open or save
 * attachment files and generate a content ID, and all of them end in the
 * XmlDocument/Stream/ContentID overload. That overload builds the envelope, optionally wraps it as
 * MIME, posts it and splits the reply with Mime. RequestWithHugeAttach does the same but writes
 * the reply to a temporary file. The keep-alive flag and the captured device certificate are
 * static, so every instance shares them.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Collections;
using System.Threading;
using System.Xml;
using System.Text;
using System.Security.Cryptography.X509Certificates;

using DRADEVIO.OpenAPISDK.Common.Logging;
using DRADEVIO.OpenAPISDK.Common.Util;
using DRADEVIO.OpenAPISDK.Common.SdkException;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.BaseLayer.OpenAPISoap;

namespace DRADEVIO.OpenAPISDK.BaseLayer.AppRequest
{
	// ****************************************************************
	// クラス名： AppRequest
	// 機能   ： OpenAPIにリクエストを通知する。
	// ****************************************************************
	public class AppRequest
	{
		// ****************************************************************
		// フィールド
		// ****************************************************************
		#region フィールド
		// 自装置IPアドレス
		private string m_HostIpAddr;
		// 認証等を行う装置のIPアドレス
		private string m_DevIpAddr;
		// 認証等を行う装置のポート番号
		private int m_DevPortNo;
		// SSLの使用
		private bool m_UseSSL;
		// OpenAPIを操作するユーザー名
		private string m_OpenAPIUserName;
		// OpenAPIを操作するパスワード
		private string m_OpenAPIPassword;
		// OpenAPIバージョン
		private ExVersion m_OpenAPIVersion;
		// プロキシのサーバーIPアドレス
		private string m_ProxyIpAddr;
		// プロキシのサーバーポート番号
		private int m_ProxyPortNo;
		// HTTPヘッダ
		private WebHeaderCollection m_HTTPHeader;
		// ログ
		private LoggingAbstract m_Log;
		#endregion

		// ****************************************************************
		// コンストラクタ
		// ****************************************************************
		#region コンストラクタ
		// private コンストラクタ
		private AppRequest()
		{
			// The logger is cleared before the host address lookup, so DnsUtil gets no logger. A
			// logger can only be attached afterwards through the Log property, which means
			// construction itself never writes log output.
			m_Log = null;
			// The host's own address is later passed to Mime.CreateContentID. That call builds the
			// content ID used by each request that can carry an attachment.
			m_HostIpAddr = DnsUtil.GetOwnIPAddress(null,m_Log);
			// The public constructors overwrite these device and credential fields right after
			// this constructor runs. The proxy fields stay null and 0 unless the proxy constructor
			// sets them.
			m_DevIpAddr = null;
			m_DevPortNo = 0;
			m_UseSSL = false;
			m_OpenAPIUserName = null;
			m_OpenAPIPassword = null;
			m_OpenAPIVersion = null;
			// A null or empty proxy address makes every request choose the direct-connection
			// branch when it builds its HttpWebRequest.
			m_ProxyIpAddr = null;
			m_ProxyPortNo = 0;
			// ServicePointManager.ServerCertificateValidationCallback is process-wide. Each new
			// AppRequest therefore replaces the callback with its own instance method. From then
			// on, that instance's logger and host address are the ones the callback logs with.
			ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(RemoteCertificateValidationCallback);
		}
		
		/// <summary>
		/// AppRequestクラスのコンストラクタ
		/// </summary>
		/// <param name="DevIpAddr">認証等を行う装置のIPアドレス</param>
		/// <param name="DevPortNo">認証等を行う装置のポート番号</param>
		/// <param name="UseSSL">SSLの使用 true:使用 false:不使用</param>
		/// <param name="OpenAPIUserName">OpenAPIを操作するユーザー名</param>
		/// <param name="OpenAPIPassword">OpenAPIを操作するパスワード</param>
		/// <param name="OpenAPIVersion">OpenAPIのバージョン[例：1.0]</param>
		public AppRequest(string DevIpAddr,int DevPortNo,bool UseSSL,string OpenAPIUserName,string OpenAPIPassword,ExVersion OpenAPIVersion) : this()
		{
			// Values are stored as given, with no checks. An empty message name or message is
			// rejected per request by the core Request method, not here.
			m_DevIpAddr = DevIpAddr;
			m_DevPortNo = DevPortNo;
			m_UseSSL = UseSSL;
			m_OpenAPIUserName = OpenAPIUserName;
			m_OpenAPIPassword = OpenAPIPassword;
			// The version is copied into every SOAP envelope. When no FunctionVersion is passed,
			// its Major and Minor values are also formatted into the SOAPAction header.
			m_OpenAPIVersion = OpenAPIVersion;
		}
		
		/// <summary>
		/// AppRequestクラスのコンストラクタ(Proxy版)
		/// </summary>
		/// <param name="DevIpAddr">認証等を行う装置のIPアドレス</param>
		/// <param name="DevPortNo">認証等を行う装置のポート番号</param>
		/// <param name="UseSSL">SSLの使用 true:使用 false:不使用</param>
		/// <param name="OpenAPIUserName">OpenAPIを操作するユーザー名</param>
		/// <param name="OpenAPIPassword">OpenAPIを操作するパスワード</param>
		/// <param name="OpenAPIVersion">OpenAPIのバージョン[例：1.0]</param>
		/// <param name="ProxyIpAddr">プロキシのサーバーIPアドレス</param>
		/// <param name="ProxyPortNo">プロキシのサーバーポート番号</param>
		public AppRequest(string DevIpAddr,int DevPortNo,bool UseSSL,string OpenAPIUserName,string OpenAPIPassword,ExVersion OpenAPIVersion,
		          		  string ProxyIpAddr,int ProxyPortNo) : this(DevIpAddr,DevPortNo,UseSSL,OpenAPIUserName,OpenAPIPassword,OpenAPIVersion)
		{
			// The proxy address is later joined with the port as "address:port" and handed to
			// WebProxy. Leaving the address null or empty keeps requests on a direct connection.
			m_ProxyIpAddr = ProxyIpAddr;
			m_ProxyPortNo = ProxyPortNo;
		}
		#endregion
		
		// ****************************************************************
		// プロパティ
		// ****************************************************************
		#region プロパティ
		// 自装置IPアドレス
		public string HostIpAddr{
			get{
				// Each property accessor writes a Debug line only when a logger is attached. The
				// device address is used as the log key, and null values are logged as the word
				// null rather than in brackets.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.HostIpAddr get " + ((m_HostIpAddr==null)?"null":"["+m_HostIpAddr+"]"),null);
				return m_HostIpAddr;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.HostIpAddr set " + ((value==null)?"null":"["+value+"]"),null);
				m_HostIpAddr = value;
			}
		}
		// 認証等を行う装置のIPアドレス
		public string DevIpAddr{
			get{
				// Changing DevIpAddr takes effect on the next request, because the request URI is
				// rebuilt from this field each time.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.DevIpAddr get " + ((m_DevIpAddr==null)?"null":"["+m_DevIpAddr+"]"),null);
				return m_DevIpAddr;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.DevIpAddr set " + ((value==null)?"null":"["+value+"]"),null);
				m_DevIpAddr = value;
			}
		}
		
		// 認証等を行う装置のポート番号
		public int DevPortNo{
			get{
				// The port is written into the request URI after the host, so changing it affects
				// only later requests.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.DevPortNo get [" + m_DevPortNo.ToString() + "]",null);
				return m_DevPortNo;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.DevPortNo set [" + value.ToString() + "]",null);
				m_DevPortNo = value;
			}
		}
		
		// SSLの使用
		public bool UseSSL{
			get{
				// UseSSL chooses both the https scheme and whether the static certificate lock is
				// taken around the exchange.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.UseSSL get [" + m_UseSSL.ToString() + "]",null);
				return m_UseSSL;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.UseSSL set [" + value.ToString() + "]",null);
				m_UseSSL = value;
			}
		}

		// OpenAPIを操作するユーザー名
		public string OpenAPIUserName{
			get{
				// The user name is logged in clear text and copied into each SOAP envelope by
				// CreateSoapMessage.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.OpenAPIUserName get " + ((m_OpenAPIUserName==null)?"null":"["+m_OpenAPIUserName+"]"),null);
				return m_OpenAPIUserName;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.OpenAPIUserName set " + ((value==null)?"null":"["+value+"]"),null);
				m_OpenAPIUserName = value;
			}
		}
		
		// OpenAPIを操作するパスワード
		public string OpenAPIPassword{
			get{
				// Both the getter and the setter log only "[****]" or "null", never the password
				// value itself.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.OpenAPIPassword get " + ((m_OpenAPIPassword==null)?"null":"[****]"),null);
				return m_OpenAPIPassword;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.OpenAPIPassword set " + ((value==null)?"null":"[****]"),null);
				m_OpenAPIPassword = value;
			}
		}
		
		// OpenAPIバージョン
		public ExVersion OpenAPIVersion{
			get{
				// The version object's own string form is what appears in the log line.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.OpenAPIVersion get " + ((m_OpenAPIVersion==null)?"null":"["+m_OpenAPIVersion+"]"),null);
				return m_OpenAPIVersion;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.OpenAPIVersion set " + ((value==null)?"null":"["+value+"]"),null);
				m_OpenAPIVersion = value;
			}
		}
		
		// プロキシのサーバーIPアドレス
		public string ProxyIpAddr{
			get{
				// The proxy address is read at request time, so changing it applies to the next
				// HttpWebRequest built.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.ProxyIpAddr get " + ((m_ProxyIpAddr==null)?"null":"["+m_ProxyIpAddr+"]"),null);
				return m_ProxyIpAddr;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.ProxyIpAddr set " + ((value==null)?"null":"["+value+"]"),null);
				m_ProxyIpAddr = value;
			}
		}
		
		// プロキシのサーバーポート番号
		public int ProxyPortNo{
			get{
				// The port is only used together with a non-empty proxy address.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.ProxyPortNo get [" + m_ProxyPortNo.ToString() + "]",null);
				return m_ProxyPortNo;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.ProxyPortNo set [" + value.ToString() + "]",null);
				m_ProxyPortNo = value;
			}
		}
		
		// Timeout
		public int Timeout{
			get{
				// The value is in milliseconds and is copied onto each HttpWebRequest. The default
				// is 5000, so a reply that has not arrived after five seconds ends in a
				// WebException.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.Timeout get [" + m_Timeout.ToString() + "]",null);
				return m_Timeout;
			}
			set{
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.Timeout set [" + value.ToString() + "]",null);
				m_Timeout = value;
			}
		}

		// HTTPヘッダ
		public WebHeaderCollection HTTPHeader{
			get{
				// HTTPHeader is read-only from outside. It holds the header collection of the most
				// recent request, assigned just before sending, and stays null until the first
				// request builds its headers.
				if (m_Log != null) m_Log.Debug(m_DevIpAddr,"AppRequest.HTTPHeader get " + ((m_HTTPHeader==null)?"null":"["+m_HTTPHeader.ToString()+"]"),null);
				return m_HTTPHeader;
			}
		}

		// ログ
		public LoggingAbstract Log{
			// Log has no logging of its own. Assigning null turns off all output from this
			// instance, including the validation callback installed by this instance.
			get{
				return m_Log;
			}
			set{
				m_Log = value;
			}
		}
		
		// KeepAliveフラグ
		private static bool m_KeepAlive = false;

		

		//SSL接続している装置の証明書の保持
		private static	System.Security.Cryptography.X509Certificates.X509Certificate m_Certificate = new System.Security.Cryptography.X509Certificates.X509Certificate();

		//ロック用
		private static	object m_CertificateLock = new object();
		
		//取得対象の証明書を保持する変数
		X509Certificate m_MyCertificate;
		
		/// <summary>
		/// Certificate returns this instance's copy of the device certificate, made after its last
		/// SSL exchange. It is null before any SSL request, or if making the copy failed.
		/// </summary>
		public X509Certificate Certificate {
			get {
				return m_MyCertificate;
			}
		}
		//Timeout
		// HttpWebRequestオブジェクトのTimeoutを5秒に設定
		private int m_Timeout = 5000;

		// 失敗時のKeepAlive接続の試行回数
		protected const int KEEP_ALIVE_FAILER_RETRY_COUNT = 1;
		
		/// <summary>
		/// KeepAlive reads and writes a static field. Setting it on one instance changes the flag
		/// for every AppRequest, and each request copies the current value when it builds its
		/// HttpWebRequest.
		/// </summary>
		public bool KeepAlive
		{
			get { return m_KeepAlive;}
			set { m_KeepAlive = value;}
		}
		#endregion

		// ****************************************************************
		// メソッド
		// ****************************************************************
		#region メソッド

		// ****************************************************************
		#region リクエスト
		// ****************************************************************

		#region Request
		// ****************************************************************
		// Requestメソッド(XmlDocumetn版)
		// ****************************************************************
		public XmlDocument Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,XmlDocument OpenAPIMessage)
		{
			// Forwards with no FunctionVersion, a null path and a false flag, so neither an upload
			// nor a download of an attachment file happens.
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"-> public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage)",null);
			XmlDocument ret = null;
			try{
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,null,null,false);
			}catch(SdkException){
				// An SdkException passes through untouched, so only foreign exceptions are logged
				// as Fatal and wrapped here. This avoids wrapping the same error twice.
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage)",null);
			}
			return ret;
		}
		
		/// <summary>
		/// A non-null FunctionVersion makes the core request use the external SOAPAction form.
		/// </summary>
		public XmlDocument Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,XmlDocument OpenAPIMessage,FunctionVersion FunctionVersion)
		{
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"-> public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion)",null);
			XmlDocument ret = null;
			try{
				// The null path and false flag keep this overload free of attachment file
				// handling.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,FunctionVersion,null,false);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion)",null);
			}
			return ret;
		}

		/// <summary>
		/// AttachFlg true uploads the file at AttachFilePath. False together with a non-empty path
		/// instead saves the reply's attachment into that path.
		/// </summary>
		public XmlDocument Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,XmlDocument OpenAPIMessage,
		                           string AttachFilePath, bool AttachFlg)
		{
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"-> public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, string AttachFilePath, bool AttachFlg)",null);
			XmlDocument ret = null;
			try{
				// Passing null for FunctionVersion selects the internal SOAPAction built from the
				// configured OpenAPI version.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,null,AttachFilePath,AttachFlg);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, string AttachFilePath, bool AttachFlg)",null);
			}
			return ret;
		}
		
		public XmlDocument Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,XmlDocument OpenAPIMessage,
		                           FunctionVersion FunctionVersion,string AttachFilePath, bool AttachFlg)
		{
			// The attachment path and flag are logged up front, because they decide which of the
			// upload or download branches runs.
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> public XmlDocument AppRequest.Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion, string AttachFilePath, bool AttachFlg)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() AttachFilePath " + ((AttachFilePath==null)?"null":"["+AttachFilePath+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() AttachFlg [" + AttachFlg.ToString() + "]",null);
			}
			XmlDocument ret = null;
			FileStream readstream = null;
			FileStream writestream = null;
			AppResponse appResponse = null;
			try{
				// In the upload case, the file is checked and opened before any network traffic. A
				// missing or unopenable file therefore fails as an SdkException without contacting
				// the device.
				if (AttachFlg == true && AttachFilePath != null && AttachFilePath.Length > 0) {
					if (!File.Exists(AttachFilePath)) {
						SdkException e = new SdkException("AppRequest.Request() Input Attachment file not found. [" + AttachFilePath + "]");
						if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() Input Attachment file not found. [" + AttachFilePath + "]",e);
						throw e;
					}
					try {
						// The stream is opened read-only. Any I/O error while opening is wrapped
						// so callers only ever see SdkException.
						readstream = new FileStream(AttachFilePath,FileMode.Open,FileAccess.Read);
						if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Input Attachment file opened. [" + AttachFilePath + "]",null);
					}catch(Exception e) {
						if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() Input Attachment file cannot open. [" + AttachFilePath + "]",e);
						throw new SdkException("AppRequest.Request() Input Attachment file cannot open. [" + AttachFilePath + "]",e);
					}
				}
				
				// A fresh content ID is made from the host address. When readstream is null, the
				// core overload skips MIME wrapping, because it requires a non-null stream.
				appResponse = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,FunctionVersion,readstream,(new Mime(m_DevIpAddr,m_Log)).CreateContentID(m_HostIpAddr));
				if (appResponse != null) {
					ret = appResponse.OpenAPIMessage;
					// The download case runs only when the flag is false and a path is given. For
					// example, a flag of false with path "out.bin" and a reply attachment copies
					// that attachment into out.bin.
					if (AttachFlg == false && AttachFilePath != null && AttachFilePath.Length > 0) {
						// If the reply carries no attachment, no output file is created and only a
						// warning is logged.
						if (appResponse.AttachStream != null) {
							// FileMode.Create replaces any existing file at the path, so an
							// earlier download is overwritten.
							writestream = new FileStream(AttachFilePath,FileMode.Create,FileAccess.Write);
							if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Output Attachment file opend. [" + AttachFilePath + "]",null);
							byte[] buf = new byte[1024];
							int ilen = 0;
							// Copies 1024 bytes at a time until Read returns 0. A 2500-byte
							// attachment takes three reads of 1024, 1024 and 452 bytes.
							while((ilen=appResponse.AttachStream.Read(buf,0,1024)) > 0) {
								writestream.Write(buf,0,ilen);
							}
						}else {
							if (m_Log != null) m_Log.Warn(m_DevIpAddr,"Response AttachmentStream is null",null);
						}
					}
				}else{
					// A null response is not an error here. The method then returns null.
					if (m_Log != null) m_Log.Warn(m_DevIpAddr,"Response is null",null);
				}
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				// The response's attachment stream is closed before returning. The XmlDocument
				// result therefore carries only the message, and the attachment survives only in
				// the saved file.
				if (appResponse != null && appResponse.AttachStream != null) {
					appResponse.AttachStream.Close();
					if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Response AttachmentStream closed.",null);
				}
				// The output file is closed even when copying failed, so a partially written file
				// may remain at the path.
				if (writestream != null) {
					writestream.Close();
					if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Output Attachment file closed. [" + AttachFilePath + "]",null);
				}
				// The input file is closed last, after the request that read from it has finished.
				if (readstream != null) {
					readstream.Close();
					if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Input Attachment file closed. [" + AttachFilePath + "]",null);
				}
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public XmlDocument Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion, string AttachFilePath, bool AttachFlg)",null);
			}
			return ret;
		}
		#endregion
		
		#region Request
		// ****************************************************************
		// Requestメソッド(string版)
		// ****************************************************************
		public string Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,string OpenAPIMessage)
		{
			// This is the string counterpart of the XmlDocument overloads: it returns the reply as
			// text instead of a parsed document.
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"-> public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage)",null);
			string ret = null;
			try{
				// Forwards with no FunctionVersion and no attachment file handling.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,null,null,false);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage)",null);
			}
			return ret;
		}
		
		public string Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,string OpenAPIMessage,FunctionVersion FunctionVersion)
		{
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"-> public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion)",null);
			string ret = null;
			try{
				// The FunctionVersion is passed on and selects the external SOAPAction.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,FunctionVersion,null,false);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion)",null);
			}
			return ret;
		}
		
		public string Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,string OpenAPIMessage,
		                      string AttachFilePath, bool AttachFlg)
		{
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"-> public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, string AttachFilePath, bool AttachFlg)",null);
			string ret = null;
			try{
				// A null FunctionVersion keeps the internal SOAPAction while the attachment path
				// and flag still apply.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,null,AttachFilePath,AttachFlg);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, string AttachFilePath, bool AttachFlg)",null);
			}
			return ret;
		}
		
		public string Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,string OpenAPIMessage,
		                      FunctionVersion FunctionVersion, string AttachFilePath, bool AttachFlg)
		{
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion, string AttachFilePath, bool AttachFlg)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() AttachFilePath " + ((AttachFilePath==null)?"null":"["+AttachFilePath+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() AttachFlg [" + AttachFlg.ToString() + "]",null);
			}
			string ret = null;
			FileStream readstream = null;
			FileStream writestream = null;
			AppResponse appResponse = null;
			try{
				// Uploading follows the same rules as the XmlDocument variant: a missing or
				// unopenable file fails before anything is sent.
				if (AttachFlg == true && AttachFilePath != null && AttachFilePath.Length > 0) {
					if (!File.Exists(AttachFilePath)) {
						SdkException e = new SdkException("AppRequest.Request() Input Attachment file not found. [" + AttachFilePath + "]");
						if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() Input Attachment file not found. [" + AttachFilePath + "]",e);
						throw e;
					}
					try {
						readstream = new FileStream(AttachFilePath,FileMode.Open,FileAccess.Read);
						if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Input Attachment file opened. [" + AttachFilePath + "]",null);
					}catch(Exception e) {
						if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() Input Attachment file cannot open. [" + AttachFilePath + "]",e);
						throw new SdkException("AppRequest.Request() Input Attachment file cannot open. [" + AttachFilePath + "]",e);
					}
				}
				// The string message goes to the string/ContentID overload, where it is parsed to
				// XML before reaching the core overload.
				appResponse = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,FunctionVersion,readstream,(new Mime(m_DevIpAddr,m_Log)).CreateContentID(m_HostIpAddr));
				if (appResponse != null) {
					// The reply is returned as OpenAPIMessageString rather than as the parsed
					// document.
					ret = appResponse.OpenAPIMessageString;
					// Download handling is identical to the XmlDocument variant, using 1024-byte
					// blocks into a file created fresh at the path.
					if (AttachFlg == false && AttachFilePath != null && AttachFilePath.Length > 0) {
						if (appResponse.AttachStream != null) {
							writestream = new FileStream(AttachFilePath,FileMode.Create,FileAccess.Write);
							if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Output Attachment file opend. [" + AttachFilePath + "]",null);
							byte[] buf = new byte[1024];
							int ilen = 0;
							while((ilen=appResponse.AttachStream.Read(buf,0,1024)) > 0) {
								writestream.Write(buf,0,ilen);
							}
						}else {
							if (m_Log != null) m_Log.Warn(m_DevIpAddr,"Response AttachmentStream is null",null);
						}
					}
				}else{
					if (m_Log != null) m_Log.Warn(m_DevIpAddr,"Response is null",null);
				}
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				// Closing the reply's attachment stream here means callers of this overload cannot
				// read it afterwards.
				if (appResponse != null && appResponse.AttachStream != null) {
					appResponse.AttachStream.Close();
					if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Response AttachmentStream closed.",null);
				}
				if (writestream != null) {
					writestream.Close();
					if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Output Attachment file closed. [" + AttachFilePath + "]",null);
				}
				if (readstream != null) {
					readstream.Close();
					if (m_Log != null) m_Log.Debug(m_DevIpAddr,"Input Attachment file closed. [" + AttachFilePath + "]",null);
				}
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public string Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion, string AttachFilePath, bool AttachFlg)",null);
			}
			return ret;
		}
		#endregion
		
		#region Request
		// ****************************************************************
		// Requestメソッド(AppResponse版)
		// ****************************************************************
		public AppResponse Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,string OpenAPIMessage,FunctionVersion FunctionVersion,Stream AttachmentsStream)
		{
			// The reply stream is left open in the returned AppResponse, so the caller of this
			// overload must close it.
			AppResponse ret = null;
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> public AppResponse Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion, Stream AttachmentsStream)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage " + ((OpenAPIMessage==null)?"null":"["+OpenAPIMessage+"]"),null);
			}
			// PreserveWhitespace keeps whitespace inside the caller's text when the document is
			// later copied into the envelope.
			XmlDocument xmlOpenAPIMessage = new XmlDocument();
			xmlOpenAPIMessage.PreserveWhitespace = true;
			try{
				try{
					// A string that is not well-formed XML becomes an SdkException whose message
					// includes the offending text.
					xmlOpenAPIMessage.LoadXml(OpenAPIMessage);
				}catch(XmlException ex){
					if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage is xml format error. [" + OpenAPIMessage + "]",ex);
					throw new SdkException("OpenAPIMessage is xml format error. [" + OpenAPIMessage + "]",ex);
				}
				// A new content ID is generated for each call. It only matters when
				// AttachmentsStream is non-null.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,xmlOpenAPIMessage,FunctionVersion,AttachmentsStream,(new Mime(m_DevIpAddr,m_Log)).CreateContentID(m_HostIpAddr));
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public AppResponse Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion, Stream AttachmentsStream)",null);
			}
			return ret;
		}
		
		/// <summary>
		/// This overload takes an already parsed document and generates the content ID itself.
		/// </summary>
		public AppResponse Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,XmlDocument OpenAPIMessage,FunctionVersion FunctionVersion,Stream AttachmentsStream)
		{
			AppResponse ret = null;
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> public AppResponse Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion, Stream AttachmentsStream)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage " + ((OpenAPIMessage==null)?"null":"["+OpenAPIMessage.OuterXml+"]"),null);
			}
			try{
				// The content ID comes from Mime, based on the host address, exactly as in the
				// string overload.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,OpenAPIMessage,FunctionVersion,AttachmentsStream,(new Mime(m_DevIpAddr,m_Log)).CreateContentID(m_HostIpAddr));
			}catch(XmlException ex){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage is xml format error. [" + OpenAPIMessage + "]",ex);
				throw new SdkException("OpenAPIMessage is xml format error. [" + OpenAPIMessage + "]",ex);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public AppResponse Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion, Stream AttachmentsStream)",null);
			}
			return ret;
		}
		
		/// <summary>
		/// Here the caller supplies the content ID. An empty or null ID makes the core overload
		/// send plain XML even if a stream is given.
		/// </summary>
		public AppResponse Request(string OpenAPIMsgName,int OpenAPIApplicationID,int OpenAPIManagementID,string OpenAPIMessage,FunctionVersion FunctionVersion,Stream AttachmentsStream,string ContentID)
		{
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> public AppResponse Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion, Stream AttachmentsStream, string ContentID)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage " + ((OpenAPIMessage==null)?"null":"["+OpenAPIMessage+"]"),null);
			}
			AppResponse ret = null;
			XmlDocument xmlOpenAPIMessage = new XmlDocument();
			xmlOpenAPIMessage.PreserveWhitespace = true;
			try{
				try{
					// Parse errors are reported with the original text before any network work
					// starts.
					xmlOpenAPIMessage.LoadXml(OpenAPIMessage);
				}catch(XmlException ex){
					if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage is xml format error. [" + OpenAPIMessage + "]",ex);
					throw new SdkException("OpenAPIMessage is xml format error. [" + OpenAPIMessage + "]",ex);
				}
				// The parsed document, the stream and the caller's ID go unchanged to the core
				// overload.
				ret = Request(OpenAPIMsgName,OpenAPIApplicationID,OpenAPIManagementID,xmlOpenAPIMessage,FunctionVersion,AttachmentsStream,ContentID);
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public AppResponse Request(string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, string OpenAPIMessage, FunctionVersion FunctionVersion, Stream AttachmentsStream, string ContentID)",null);
			}
			return ret;
		}
		
		public AppResponse Request(string openAPIMsgName,int openAPIApplicationID,int openAPIManagementID,XmlDocument openAPIMessage,
		                           FunctionVersion functionVersion,Stream attachmentsStream,string contentID)
		{
			// Every argument is logged in detail before validation, so a rejected call still
			// leaves its inputs in the log.
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> public AppResponse Request(string openAPIMsgName, int openAPIApplicationID, int openAPIManagementID, XmlDocument openAPIMessage, FunctionVersion functionVersion, Stream attachmentsStream, string contentID)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIMsgName " + ((openAPIMsgName==null)?"null":"["+openAPIMsgName+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIApplicationID [" + openAPIApplicationID + "]",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIManagementID [" + openAPIManagementID + "]",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIMessage " + ((openAPIMessage==null)?"null":"["+openAPIMessage.OuterXml+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() functionVersion " + ((functionVersion==null)?"null":"["+functionVersion.ToStringFull()+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() attachmentsStream " + ((attachmentsStream==null)?"null":"[not null]"),null);
			}
			// 引数チェック
			// 必須チェック
			if (openAPIMsgName == null || openAPIMsgName.Length <= 0) {
				SdkException ex =new SdkException("AppRequest.Request() OpenAPIMsgName is empty");
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMsgName is empty",ex);
				throw ex;
			}
			// An XmlDocument with no content serializes to an empty OuterXml, so a freshly created
			// document is rejected here.
			if (openAPIMessage == null || openAPIMessage.OuterXml == null || openAPIMessage.OuterXml.Length <= 0) {
				SdkException ex =new SdkException("AppRequest.Request() OpenAPIMessage is empty");
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage is empty",ex);
				throw ex;
			}

			AppResponse ret = null;
			HttpWebRequest request = null;
			HttpWebResponse response = null;
			Stream reqStream = null;
			BinaryReader br = null;
			// One Mime instance both builds the outgoing MIME body and splits the reply.
			Mime mime = new Mime(m_DevIpAddr,m_Log);
			try{
				// The envelope is serialized once. sendToDevString keeps the plain SOAP text for
				// the request log even after soapMessage is replaced by the MIME body.
				string soapMessage = CreateSoapMessage( openAPIMsgName,  openAPIApplicationID, openAPIManagementID, 
				                                       openAPIMessage, functionVersion).OuterXml;
				string sendToDevString = soapMessage;
				string sendToAppString = null;
				string contentType = null;
				bool bCreateAttchMessage = false;
				// MIME wrapping happens only with a non-null stream and a non-empty content ID.
				// Otherwise the request goes out as plain text/xml.
				if (attachmentsStream != null && contentID != null && contentID.Length > 0) {
					string cid = contentID;
					// The body part ID is derived from the attachment's content ID by replacing
					// "0002@" with "0001@". If the ID contains no "0002@", both parts get the same
					// ID.
					string bodyid = cid.Replace("0002@","0001@");
					// Attachments returns the multipart text in soapMessage and the attachment's
					// text for logging in sendToAppString. Its boolean result decides whether MIME
					// headers are sent.
					bCreateAttchMessage = mime.Attachments(bodyid,cid,attachmentsStream,soapMessage,out soapMessage,out sendToAppString);
					// The multipart Content-Type refers to the body part ID, so the device can
					// find the SOAP part.
					contentType = mime.CreateContentType(bodyid);
				}
				// The bytes are encoded once and reused on a retry. ContentLength counts bytes,
				// not characters, so a non-ASCII character adds more than one to the length.
				byte[] wdata = Encoding.UTF8.GetBytes(soapMessage);
				// The scheme follows UseSSL, the host is passed through IPv6Normalize, and the
				// path is always /OpenAPI.
				string reqUri = "http://" + IPv6Normalize(m_DevIpAddr) + ":" + m_DevPortNo.ToString() + "/OpenAPI";
				if (m_UseSSL) {
					reqUri = "https://" + IPv6Normalize(m_DevIpAddr) + ":" + m_DevPortNo.ToString() + "/OpenAPI";
				}
				// rdataBin is kept alongside the decoded text because Mime needs the raw bytes to
				// extract binary attachments.
				string soapResponseMessage = null;
				byte[] rdataBin = null;
				int retryCount = 0;
				// This loop makes at most two attempts. A first KeepAliveFailure raises retryCount
				// to 1, which is not above 1, so the send repeats. A second failure raises it to 2
				// and leaves the loop.
				while(true)
				{
					try{
						// A new HttpWebRequest is built for each attempt, since a request object
						// cannot be sent twice.
						request = (HttpWebRequest)WebRequest.Create(reqUri);
						//KeepAliveを設定。フラグが真の場合にはコネクションは優先的にPersistity接続される
						request.KeepAlive=m_KeepAlive;
						
						// HttpWebRequestオブジェクトにTimeoutを設定(1/1000秒)
						request.Timeout=m_Timeout;
						
						request.Method = "POST";
						// A non-empty proxy address routes the request through that proxy as
						// "address:port". The port is appended even when it is 0.
						if (m_ProxyIpAddr != null && m_ProxyIpAddr.Length > 0) {
							string proxyUri = m_ProxyIpAddr + ":" + m_ProxyPortNo.ToString();
							request.Proxy = new WebProxy(proxyUri);
							if (m_Log != null) m_Log.Trace(m_DevIpAddr," set to proxy was " + m_ProxyIpAddr + ":" + m_ProxyPortNo.ToString() ,null);
						}else{
							// The empty proxy forces a direct connection and bypasses any system
							// default proxy.
							request.Proxy = GlobalProxySelection.GetEmptyWebProxy();
							if (m_Log != null) m_Log.Trace(m_DevIpAddr," set to proxy was direct connection" ,null);
						}
						// The MIME-Version header goes only with the multipart content type. Plain
						// requests declare UTF-8 XML instead.
						if (bCreateAttchMessage == true) {
							request.ContentType = contentType;
							request.Headers.Set("MIME-Version", "1.0");
						}else {
							request.ContentType = "text/xml; charset=\"utf-8\"";
						}
						string soapActon = "";
						// Without a FunctionVersion, the action embeds the configured major and
						// minor version and the message name; version 1.0 yields a "-1-0" segment
						// before "#name". With one, the action carries only the message name.
						if (functionVersion == null) {
							soapActon = string.Format("\"http://www.dradevio.com/service/OpenAPI-{0}-{1}#{2}\"",m_OpenAPIVersion.Major,m_OpenAPIVersion.Minor,openAPIMsgName);
							if (m_Log != null) m_Log.Trace(m_DevIpAddr," soap action is internal" ,null);
						}else{
							soapActon = string.Format("\"http://www.dradevio.com/service/ExtOpenAPI#{0}\"",openAPIMsgName);
							if (m_Log != null) m_Log.Trace(m_DevIpAddr," soap action is external" ,null);
						}
						request.Headers.Set("SOAPAction",soapActon);
						// ContentLength must be set before GetRequestStream and must equal the
						// number of bytes written next.
						request.ContentLength= wdata.Length;
						// ログ出力(装置へのリクエストメッセージ)
						m_HTTPHeader = request.Headers;
						// ダミー送信の場合はログを出力しない
						if (m_Log != null && openAPIMsgName != TAG.OpenAPITag.AppReqDummy) m_Log.OpenAPIMessage(m_DevIpAddr,TAG.OpenAPITag.AppReq,openAPIMsgName,m_HTTPHeader,LoggingAbstract.XML_DECLARATION + sendToDevString,sendToAppString);
						
						// SSL接続の場合の装置証明書取得処理用
						if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Enter(m_CertificateLock) before",null);
						// For SSL, the static lock is taken before connecting. The handshake runs
						// the callback that fills the shared m_Certificate, and the copy into this
						// instance happens while the lock is still held. Another SSL request from
						// this class waits here.
						if (m_UseSSL) {
							Monitor.Enter(m_CertificateLock);
						}
						if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Enter(m_CertificateLock) after",null);
						try
						{
							// Opening the request stream starts the connection, including the TLS
							// handshake for https.
							reqStream = request.GetRequestStream();
							//デフォルトはBody属性
							reqStream.Write(wdata,0,wdata.Length);
							if (m_Log != null) m_Log.Trace(m_DevIpAddr," Request send" ,null);
							// GetResponse throws WebException for non-success statuses, including
							// 500. That exception reaches the catch below, is not a
							// KeepAliveFailure, and is rethrown to the outer handler.
							response = (HttpWebResponse)request.GetResponse();
							br = new BinaryReader(response.GetResponseStream());
							
							ArrayList rdata = new ArrayList();
							// EoSとなるまで1バイトずつ読込み、配列に格納する
							try{
								while(true){
									// BinaryReader.ReadByte throws EndOfStreamException at the end
									// of the stream. That exception is the only way out of this
									// loop, and it converts the collected bytes to an array.
									rdata.Add(br.ReadByte());
								}
							}catch(EndOfStreamException){
								rdataBin = (byte[])rdata.ToArray(typeof(byte));
							}
							// The whole reply is decoded as UTF-8 for text handling, while the raw
							// bytes stay in rdataBin.
							soapResponseMessage = System.Text.Encoding.UTF8.GetString(rdataBin);
						}
						finally
						{
							if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Request() finally block." ,null);
							// SSL接続の場合、スレッドセーフに装置証明書を取得する。
							if (m_UseSSL) {
								try{
									// The shared certificate is copied into this instance. A
									// failure while copying is only logged as a warning, so the
									// request result is not lost.
									if(m_Certificate != null){
										m_MyCertificate = new X509Certificate2(m_Certificate);
									}
								}
								catch (Exception e)
								{
									if (m_Log != null) m_Log.Warn(m_DevIpAddr,"AppRequest Finally block catched Exception " + e.StackTrace,e);
								}
								finally{
									if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Exit(m_CertificateLock) Before" ,null);
									Monitor.Exit(m_CertificateLock);
									if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Exit(m_CertificateLock) after" ,null);
								}
							}
						}
						// A completed exchange leaves the retry loop.
						break;
					}catch(WebException wex){
						// 切断された場合は、retryする。
						if(wex.Status!=WebExceptionStatus.KeepAliveFailure){
							if (m_Log != null) m_Log.Trace(m_DevIpAddr,"Not Keep-Alive failure, try to throw again.",null);
							// リトライに関係ないエラーならthrow
							throw wex;
						}
						if (m_Log != null) m_Log.Error(m_DevIpAddr,"Keep-Alive connection was broken.",null);
						retryCount++;
						if (retryCount > KEEP_ALIVE_FAILER_RETRY_COUNT) {
							break;
						}
					}
				}
				
				if (m_Log != null) m_Log.Trace(m_DevIpAddr," Response receive [" + soapResponseMessage.ToString() + "]" ,null);
				//プロトコルがhttpsであった場合には、証明書を取得する
				if(m_UseSSL && m_Log != null){
					if(m_MyCertificate != null){
						m_Log.Trace(m_DevIpAddr,"Certificate Name: "+m_MyCertificate.Subject,null);
						m_Log.Trace(m_DevIpAddr,"Certificate IssuerName: "+m_MyCertificate.Issuer,null);
						m_Log.Trace(m_DevIpAddr,"Certificate EffectiveDate: "+m_MyCertificate.GetEffectiveDateString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate ExpirationDate: "+m_MyCertificate.GetExpirationDateString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate HashCode: "+m_MyCertificate.GetHashCode(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate SerialNumberString: "+m_MyCertificate.GetSerialNumberString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate CertHashString: "+m_MyCertificate.GetCertHashString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate Format: "+m_MyCertificate.GetFormat(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate KeyAlgorithm: "+m_MyCertificate.GetKeyAlgorithm(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate KeyAlgorithmParametersString: "+m_MyCertificate.GetKeyAlgorithmParametersString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate PublicKeyString: "+m_MyCertificate.GetPublicKeyString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate RawCertDataString: "+m_MyCertificate.GetRawCertDataString(),null);
					}else{
						m_Log.Trace(m_DevIpAddr,"m_MyCertificate is null",null);
					}
				}
				// Mime.Dettachments splits the raw reply into the SOAP text, an attachment stream,
				// and the attachment's text for the log.
				string soapResponseMessageAfterDetachmentMessage = null;
				string rdataAttach = null;
				Stream sres = null;
				//SOAPEnvelopBodyタグの検索を行う。
				mime.Dettachments(soapResponseMessage,rdataBin,out soapResponseMessageAfterDetachmentMessage, 
				                  out sres, out rdataAttach);

				// ログ出力(装置からのレスポンスメッセージ)
				if (m_Log != null) {
					// The log name is chosen by prefix, because IndexOf == 0 means the name starts
					// with that request tag. Replace then swaps the tag for the matching response
					// tag. A name with none of the three prefixes is logged as "unkown".
					string logMsgName = "unkown";
					if (openAPIMsgName.IndexOf(TAG.OpenAPITag.AppReq) == 0) {
						logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.AppReq,TAG.OpenAPITag.AppRes);
					}else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.DevReq) == 0) {
						logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.DevReq,TAG.OpenAPITag.DevRes);
					}
					else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.IgcReq) == 0) {
						logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.IgcReq,TAG.OpenAPITag.IgcRes);
					}
					// ダミー送信の場合はログを出力しない
					if (openAPIMsgName.IndexOf(TAG.OpenAPITag.AppReqDummy) == -1) m_Log.OpenAPIMessage(m_DevIpAddr,TAG.OpenAPITag.AppRes + " receive",logMsgName,null,LoggingAbstract.XML_DECLARATION + soapResponseMessageAfterDetachmentMessage,rdataAttach);
				}
				
				XmlDocument soapResponse = null;
				// When Mime yields no SOAP text, the document stays null and the AppResponse is
				// built with a null message.
				if (soapResponseMessageAfterDetachmentMessage != null) {
					soapResponse = new XmlDocument();
					// With a null XmlResolver, loading the reply does not fetch external DTDs or
					// entities.
					soapResponse.XmlResolver = null;
					soapResponse.PreserveWhitespace = true;
					HttpMessage messageBody = new HttpMessage();
					// HttpMessage extracts the body from the detached text before it is parsed as
					// XML.
					messageBody.ParseBody(soapResponseMessageAfterDetachmentMessage);
					soapResponse.LoadXml(messageBody.GetBody());
				}
				// The attachment stream goes to the caller inside AppResponse, and whoever
				// receives it closes it.
				ret = new AppResponse(soapResponse,sres);
			}catch(WebException wex){
				// isErr starts true, so every WebException except an HTTP 500 ends as an
				// SdkException.
				bool isErr = true;
				byte[] rdataBinErr = null;
				if (m_Log != null) {
					m_Log.Warn(m_DevIpAddr,"AppRequest.Request() WebException catched. Message :" + wex.Message,null);
					m_Log.Warn(m_DevIpAddr,"AppRequest.Request() WebException catched. StackTrace :" + wex.StackTrace,null);
				}
				// Only a ProtocolError with status 500 is treated as a reply. SOAP over HTTP
				// reports faults with 500. Timeouts, refused connections and other statuses are
				// wrapped and thrown.
				if(wex.Status==WebExceptionStatus.ProtocolError){
					// The error response is stored in response so the finally block closes it.
					response = (HttpWebResponse)wex.Response;
					if(response.StatusCode == System.Net.HttpStatusCode.InternalServerError){
						// 500 エラーは絶対エラーではない
						isErr = false;
						if (m_Log != null) m_Log.Warn(m_DevIpAddr,"InternalServerError at AppRequest.Request()",null);
						//error message receive
						br = new BinaryReader(response.GetResponseStream());
						ArrayList rdataErr = new ArrayList();
						try{
							while(true)
							{
								rdataErr.Add(br.ReadByte());
							}
						}catch(EndOfStreamException)
						{
							//error message receive end
							rdataBinErr = (byte[])rdataErr.ToArray(typeof(byte));
						}
						// The error text and its raw bytes are kept together so Mime can split off
						// any attachment.
						string soapErrResponseMessage = System.Text.Encoding.UTF8.GetString(rdataBinErr);
						if (m_Log != null) m_Log.Trace(m_DevIpAddr," InternalServerError response [" + soapErrResponseMessage.ToString() + "]" ,null);
						
						// The same Mime split is applied to the error body as to a normal reply.
						string soapErrResponseMessageAfterDetachmentMessage = null;
						string rdataErrAttach = null;
						Stream sErrres = null;
						mime.Dettachments(soapErrResponseMessage,rdataBinErr,out soapErrResponseMessageAfterDetachmentMessage,
						                  out sErrres, out rdataErrAttach);
						// ログ出力(装置からのレスポンスメッセージ InternalServerError)
						if (m_Log != null) {
							string logMsgName = "unkown";
							// ダミー送信の場合はログを出力しない
							if (openAPIMsgName != TAG.OpenAPITag.AppReqDummy) {
								if (openAPIMsgName.IndexOf(TAG.OpenAPITag.AppReq) == 0) {
									logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.AppReq,TAG.OpenAPITag.AppRes);
								}else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.DevReq) == 0) {
									logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.DevReq,TAG.OpenAPITag.DevRes);
								}
								else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.IgcReq) == 0) {
									logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.IgcReq,TAG.OpenAPITag.IgcRes);
								}
								m_Log.OpenAPIMessage(m_DevIpAddr,TAG.OpenAPITag.AppRes + " receive (ProtocolError)",logMsgName,null,LoggingAbstract.XML_DECLARATION + soapErrResponseMessageAfterDetachmentMessage,rdataErrAttach);
							}
						}
						
						// A 500 body without SOAP text yields an AppResponse with a null message.
						XmlDocument soapErrResponse = null;
						if (soapErrResponseMessageAfterDetachmentMessage != null) {
							soapErrResponse = new XmlDocument();
							soapErrResponse.XmlResolver = null;
							soapErrResponse.PreserveWhitespace = true;
							HttpMessage messageBody = new HttpMessage();
							messageBody.ParseBody(soapErrResponseMessageAfterDetachmentMessage);
							soapErrResponse.LoadXml(messageBody.GetBody());
						}
						// The fault is returned like a normal reply, so callers must inspect the
						// message to tell a fault from a success.
						ret = new AppResponse(soapErrResponse,sErrres);
					}
				}
				// Errors other than 500 are logged as Fatal and wrapped, keeping the WebException
				// as the inner exception.
				if (isErr) {
					if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",wex);
					throw new SdkException("AppRequest.Request() catch Exception",wex);					
				}
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				// The reader, the response and then the request stream are closed. Each may still
				// be null if an error happened before it was created.
				if (br != null) {
					br.Close();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"HttpWebResponse Stream closed",null);
				}
				if (response != null) {
					response.Close();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"HttpWebResponse closed",null);
				}
				if (reqStream != null) {
					reqStream.Close();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"HttpWebRequest Stream closed",null);
				}
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public AppResponse Request(string openAPIMsgName, int openAPIApplicationID, int openAPIManagementID, XmlDocument openAPIMessage, FunctionVersion functionVersion, Stream attachmentsStream, string contentID)",null);
			}
			return ret;
		}
		#endregion
		
		#region Request
		/// <summary>
		/// Sends one request without an attachment and writes the raw reply to tempFilePathName, so
		/// a large body is never held in memory. There is no keep-alive retry here.
		/// </summary>
		public AppResponse RequestWithHugeAttach(string openAPIMsgName,int openAPIApplicationID,int openAPIManagementID,string openAPIMessage,
                                                 FunctionVersion functionVersion, string tempFilePathName)
		{
			if (m_Log != null) {
                m_Log.Trace(m_DevIpAddr, "-> public AppResponse Request(string openAPIMsgName, int openAPIApplicationID, int openAPIManagementID, XmlDocument openAPIMessage, FunctionVersion functionVersion, Stream attachmentsStream, string contentID)", null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIMsgName " + ((openAPIMsgName==null)?"null":"["+openAPIMsgName+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIApplicationID [" + openAPIApplicationID + "]",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() openAPIManagementID [" + openAPIManagementID + "]",null);
                m_Log.Debug(m_DevIpAddr, "AppRequest.Request() openAPIMessage " + ((openAPIMessage == null) ? "null" : "[" + openAPIMessage + "]"), null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.Request() functionVersion " + ((functionVersion==null)?"null":"["+functionVersion.ToStringFull()+"]"),null);
			}
			// 引数チェック
			// 必須チェック
			if (openAPIMsgName == null || openAPIMsgName.Length <= 0) {
				SdkException ex =new SdkException("AppRequest.Request() OpenAPIMsgName is empty");
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMsgName is empty",ex);
				throw ex;
			}
			if (openAPIMessage == null || openAPIMessage == null || openAPIMessage.Length <= 0) {
				SdkException ex =new SdkException("AppRequest.Request() OpenAPIMessage is empty");
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() OpenAPIMessage is empty",ex);
				throw ex;
			}

			AppResponse ret = null;
			HttpWebRequest request = null;
			HttpWebResponse response = null;
			Stream reqStream = null;
			BinaryReader br = null;
			Mime mime = new Mime(m_DevIpAddr,m_Log);
			try{
                // Parsing happens inside the try, so malformed text becomes an SdkException that
                // includes the text.
                XmlDocument xmlOpenAPIMessage = new XmlDocument();
                xmlOpenAPIMessage.PreserveWhitespace = true;
                try
                {
                    xmlOpenAPIMessage.LoadXml(openAPIMessage);
                }catch(XmlException ex){
					if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.RequestWithHugeAttach() OpenAPIMessage is xml format error. [" + openAPIMessage + "]",ex);
					throw new SdkException("OpenAPIMessage is xml format error. [" + openAPIMessage + "]",ex);
				}
				string soapMessage = CreateSoapMessage( openAPIMsgName,  openAPIApplicationID, openAPIManagementID, 
                                                       xmlOpenAPIMessage, functionVersion).OuterXml;
				// sendToAppString stays null because this method never sends an attachment.
				string sendToDevString = soapMessage;
				string sendToAppString = null;
				byte[] wdata = Encoding.UTF8.GetBytes(soapMessage);
				string reqUri = "http://" + IPv6Normalize(m_DevIpAddr) + ":" + m_DevPortNo.ToString() + "/OpenAPI";
				if (m_UseSSL) {
					reqUri = "https://" + IPv6Normalize(m_DevIpAddr) + ":" + m_DevPortNo.ToString() + "/OpenAPI";
				}
				// Only one attempt is made. A broken keep-alive connection surfaces as a wrapped
				// SdkException.
				request = (HttpWebRequest)WebRequest.Create(reqUri);
				//KeepAliveを設定。フラグが真の場合にはコネクションは優先的にPersistity接続される
				request.KeepAlive=m_KeepAlive;
							
				// HttpWebRequestオブジェクトにTimeoutを設定(1/1000秒)
				request.Timeout=m_Timeout;
							
				request.Method = "POST";
				// The proxy choice follows the same rules as the core overload.
				if (m_ProxyIpAddr != null && m_ProxyIpAddr.Length > 0) {
					string proxyUri = m_ProxyIpAddr + ":" + m_ProxyPortNo.ToString();
					request.Proxy = new WebProxy(proxyUri);
					if (m_Log != null) m_Log.Trace(m_DevIpAddr," set to proxy was " + m_ProxyIpAddr + ":" + m_ProxyPortNo.ToString() ,null);
				}else{
					request.Proxy = GlobalProxySelection.GetEmptyWebProxy();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr," set to proxy was direct connection" ,null);
				}
					// The content type is always plain UTF-8 XML, since nothing is attached.
					request.ContentType = "text/xml; charset=\"utf-8\"";

                string soapActon = "";
                if (functionVersion == null)
                {
                    // The SOAPAction rules match the core overload: version-based without a
                    // FunctionVersion, name-only with one.
                    soapActon = string.Format("\"http://www.dradevio.com/service/OpenAPI-{0}-{1}#{2}\"", m_OpenAPIVersion.Major, m_OpenAPIVersion.Minor, openAPIMsgName);
                    if (m_Log != null) m_Log.Trace(m_DevIpAddr, " soap action is internal", null);
                }
                else
                {
                    soapActon = string.Format("\"http://www.dradevio.com/service/ExtOpenAPI#{0}\"", openAPIMsgName);
                    if (m_Log != null) m_Log.Trace(m_DevIpAddr, " soap action is external", null);
                }
                request.Headers.Set("SOAPAction", soapActon);
                // ContentLength is the UTF-8 byte count of the envelope.
                request.ContentLength = wdata.Length;
				// ログ出力(装置へのリクエストメッセージ)
				m_HTTPHeader = request.Headers;
				// ダミー送信の場合はログを出力しない
				if (m_Log != null && openAPIMsgName != TAG.OpenAPITag.AppReqDummy) m_Log.OpenAPIMessage(m_DevIpAddr,TAG.OpenAPITag.AppReq,openAPIMsgName,m_HTTPHeader,LoggingAbstract.XML_DECLARATION + sendToDevString,sendToAppString);

				// SSL接続の場合の装置証明書取得処理用
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Enter(m_CertificateLock) before",null);
				// The SSL lock protects the shared certificate exactly as in the core overload.
				if (m_UseSSL) {
					Monitor.Enter(m_CertificateLock);
				}
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Enter(m_CertificateLock) after",null);
				try
				{
					reqStream = request.GetRequestStream();
					//デフォルトはBody属性
					reqStream.Write(wdata,0,wdata.Length);
					if (m_Log != null) m_Log.Trace(m_DevIpAddr," Request send" ,null);
					response = (HttpWebResponse)request.GetResponse();
					br = new BinaryReader(response.GetResponseStream());
					// A header block is rebuilt ahead of the body. Each response header becomes
					// "Name: value\n", and a blank line follows; headers A=x and B=y give "A:
					// x\nB: y\n\n". This block is written to the temp file before the body.
					string soapResponseMessage = "";
					for (int i=0;i<response.Headers.Count;i ++)
					{
						soapResponseMessage += response.Headers.Keys[i];
						soapResponseMessage += ": ";
						soapResponseMessage += response.Headers[i];
						soapResponseMessage += "\n";
					}
					soapResponseMessage += "\n";
					byte[] rdataBin = System.Text.Encoding.UTF8.GetBytes(soapResponseMessage);
					// The body is copied in 2048-byte blocks directly to the file.
					byte[] buffer = new Byte[2048];
					int readsize = 0;
					// File.Create overwrites any existing file. The using block closes it before
					// DettachmentsFromTempFile reads it.
					using(BinaryWriter bw = new BinaryWriter( File.Create(tempFilePathName)))
					{
						bw.Write(rdataBin,0,rdataBin.Length);
						while ((readsize = br.Read(buffer,0,2048))>0)
						{
							bw.Write(buffer,0,readsize);
						}
					}
				}
				finally
				{
					// The finally block releases the SSL lock even if writing the file threw.
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Request() finally block." ,null);
					// SSL接続の場合、スレッドセーフに装置証明書を取得する。
					if (m_UseSSL) {
						try{
							if(m_Certificate != null){
								// The shared certificate is copied into this instance, with
								// failures only logged.
								m_MyCertificate = new X509Certificate2(m_Certificate);
							}
						}
						catch (Exception e)
						{
							if (m_Log != null) m_Log.Warn(m_DevIpAddr,"AppRequest Finally block catched Exception " + e.StackTrace,e);
						}
						finally{
							if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Exit(m_CertificateLock) Before" ,null);
							Monitor.Exit(m_CertificateLock);
							if (m_Log != null) m_Log.Trace(m_DevIpAddr,"AppRequest Monitor.Exit(m_CertificateLock) after" ,null);
						}
					}
				}
				//プロトコルがhttpsであった場合には、証明書を取得する
				if(m_UseSSL && m_Log != null){
					// Certificate details are traced as in the core overload.
					if(m_MyCertificate != null){
						m_Log.Trace(m_DevIpAddr,"Certificate Name: "+m_MyCertificate.Subject,null);
						m_Log.Trace(m_DevIpAddr,"Certificate IssuerName: "+m_MyCertificate.Issuer,null);
						m_Log.Trace(m_DevIpAddr,"Certificate EffectiveDate: "+m_MyCertificate.GetEffectiveDateString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate ExpirationDate: "+m_MyCertificate.GetExpirationDateString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate HashCode: "+m_MyCertificate.GetHashCode(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate SerialNumberString: "+m_MyCertificate.GetSerialNumberString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate CertHashString: "+m_MyCertificate.GetCertHashString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate Format: "+m_MyCertificate.GetFormat(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate KeyAlgorithm: "+m_MyCertificate.GetKeyAlgorithm(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate KeyAlgorithmParametersString: "+m_MyCertificate.GetKeyAlgorithmParametersString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate PublicKeyString: "+m_MyCertificate.GetPublicKeyString(),null);
						m_Log.Trace(m_DevIpAddr,"Certificate RawCertDataString: "+m_MyCertificate.GetRawCertDataString(),null);
					}else{
						m_Log.Trace(m_DevIpAddr,"m_MyCertificate is null",null);
					}
				}
				// DettachmentsFromTempFile reads the temp file and returns the SOAP text and the
				// attachment's text for the log. No stream is returned, so the AppResponse gets a
				// null attachment.
				string soapResponseMessageAfterDetachmentMessage = null;
				string rdataAttach = null;
				//SOAPEnvelopBodyタグの検索を行う。
                 mime.DettachmentsFromTempFile(tempFilePathName, out soapResponseMessageAfterDetachmentMessage, out rdataAttach);

				// ログ出力(装置からのレスポンスメッセージ)
				if (m_Log != null) {
					// Name mapping and the exact-equality dummy check match the error path of the
					// core overload.
					string logMsgName = "unkown";
					// ダミー送信の場合はログを出力しない
					if (openAPIMsgName != TAG.OpenAPITag.AppReqDummy)
					{
						if (openAPIMsgName.IndexOf(TAG.OpenAPITag.AppReq) == 0)
						{
							logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.AppReq, TAG.OpenAPITag.AppRes);											}
						else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.DevReq) == 0)
						{
							logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.DevReq, TAG.OpenAPITag.DevRes);
						}
						else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.IgcReq) == 0)
						{
							logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.IgcReq, TAG.OpenAPITag.IgcRes);
						}
						m_Log.OpenAPIMessage(m_DevIpAddr, TAG.OpenAPITag.AppRes + " receive", logMsgName, null, LoggingAbstract.XML_DECLARATION + soapResponseMessageAfterDetachmentMessage, rdataAttach);
					}
				}
				
				// A missing SOAP text leaves a null message in the response.
				XmlDocument soapResponse = null;
				if (soapResponseMessageAfterDetachmentMessage != null) {
					soapResponse = new XmlDocument();
					soapResponse.XmlResolver = null;
					soapResponse.PreserveWhitespace = true;
					HttpMessage messageBody = new HttpMessage();
					messageBody.ParseBody(soapResponseMessageAfterDetachmentMessage);
					soapResponse.LoadXml(messageBody.GetBody());
				}
				// The attachment stream is null here; only the parsed message is returned.
				ret = new AppResponse(soapResponse,null);
			}catch(WebException wex){
				// As in the core overload, only an HTTP 500 reply is turned into a normal result.
				bool isErr = true;
				if (m_Log != null) {
					m_Log.Warn(m_DevIpAddr,"AppRequest.Request() WebException catched. Message :" + wex.Message,null);
					m_Log.Warn(m_DevIpAddr,"AppRequest.Request() WebException catched. StackTrace :" + wex.StackTrace,null);
				}
				if(wex.Status==WebExceptionStatus.ProtocolError){
					// Assigning the error response lets the finally block close it.
					response = (HttpWebResponse)wex.Response;
					if(response.StatusCode == System.Net.HttpStatusCode.InternalServerError){
						// 500 エラーは絶対エラーではない
						isErr = false;
						if (m_Log != null) m_Log.Warn(m_DevIpAddr,"InternalServerError at AppRequest.Request()",null);
                        byte[] buffer = new Byte[2048];
                        int readsize = 0;
						//error message receive
						br = new BinaryReader(response.GetResponseStream());
                        // The error body is written to the same temp file, replacing the earlier
                        // contents. Only the body is written here, with no header block before it.
                        using (BinaryWriter bw = new BinaryWriter(File.Create(tempFilePathName)))
                        {
                            while (true)
                            {
                                readsize = br.Read(buffer, 0, 2048);
                                if (readsize <= 0)
                                {
                                    break;
                                }
                                bw.Write(buffer, 0, readsize);
                            }
                        }

                        string soapErrResponseMessageAfterDetachmentMessage = null;
                        string rdataErrAttach = null;
                        // The temp file is parsed the same way as a successful reply.
                        mime.DettachmentsFromTempFile(tempFilePathName, out soapErrResponseMessageAfterDetachmentMessage, out rdataErrAttach);
						// ログ出力(装置からのレスポンスメッセージ InternalServerError)
						if (m_Log != null) {
							string logMsgName = "unkown";
							// ダミー送信の場合はログを出力しない
							if (openAPIMsgName != TAG.OpenAPITag.AppReqDummy) {
								if (openAPIMsgName.IndexOf(TAG.OpenAPITag.AppReq) == 0) {
									logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.AppReq,TAG.OpenAPITag.AppRes);
								}else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.DevReq) == 0) {
									logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.DevReq,TAG.OpenAPITag.DevRes);
								}
								else if (openAPIMsgName.IndexOf(TAG.OpenAPITag.IgcReq) == 0) {
									logMsgName = openAPIMsgName.Replace(TAG.OpenAPITag.IgcReq,TAG.OpenAPITag.IgcRes);
								}
								m_Log.OpenAPIMessage(m_DevIpAddr,TAG.OpenAPITag.AppRes + " receive (ProtocolError)",logMsgName,null,LoggingAbstract.XML_DECLARATION + soapErrResponseMessageAfterDetachmentMessage, rdataErrAttach);
							}
						}
						
						XmlDocument soapErrResponse = null;
						if (soapErrResponseMessageAfterDetachmentMessage != null) {
							soapErrResponse = new XmlDocument();
							soapErrResponse.XmlResolver = null;
							soapErrResponse.PreserveWhitespace = true;
							HttpMessage messageBody = new HttpMessage();
							messageBody.ParseBody(soapErrResponseMessageAfterDetachmentMessage);
							soapErrResponse.LoadXml(messageBody.GetBody());
						}
						// The fault is returned as a response with a null attachment.
						ret = new AppResponse(soapErrResponse,null);
					}
				}
				if (isErr) {
					if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",wex);
					throw new SdkException("AppRequest.Request() catch Exception",wex);					
				}
			}catch(SdkException){
				throw;
			}catch(Exception e){
				if (m_Log != null) m_Log.Fatal(m_DevIpAddr,"AppRequest.Request() catch Exception",e);
				throw new SdkException("AppRequest.Request() catch Exception",e);
			}finally{
				// Cleanup mirrors the core overload: reader, response, then request stream.
				if (br != null) {
					br.Close();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"HttpWebResponse Stream closed",null);
				}
				if (response != null) {
					response.Close();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"HttpWebResponse closed",null);
				}
				if (reqStream != null) {
					reqStream.Close();
					if (m_Log != null) m_Log.Trace(m_DevIpAddr,"HttpWebRequest Stream closed",null);
				}
				if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- public AppResponse Request(string openAPIMsgName, int openAPIApplicationID, int openAPIManagementID, XmlDocument openAPIMessage, FunctionVersion functionVersion, Stream attachmentsStream, string contentID)",null);
			}
			return ret;
		}
		#endregion

		#endregion

		// ****************************************************************
		#region  private
		// ****************************************************************
		// ----------------------------------------------------------------
		// CreateSoapMessage
		// ----------------------------------------------------------------
		private XmlDocument CreateSoapMessage(	string OpenAPIMsgName,int OpenAPIApplicationID, int OpenAPIManagementID,
		                                      XmlDocument OpenAPIMessage,FunctionVersion FunctionVersion)
		{
			// Builds the SOAP envelope from this instance's version, user name and password plus
			// the per-call name, IDs, parameters and function version.
			if (m_Log != null) {
				m_Log.Trace(m_DevIpAddr,"-> private XmlDocument CreateSoapMessage( string OpenAPIMsgName, int OpenAPIApplicationID, int OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion)",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.CreateSoapMessage() OpenAPIMsgName " + ((OpenAPIMsgName==null)?"null":"["+OpenAPIMsgName+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.CreateSoapMessage() OpenAPIApplicationID [" + OpenAPIApplicationID + "]",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.CreateSoapMessage() OpenAPIManagementID [" + OpenAPIManagementID + "]",null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.CreateSoapMessage() OpenAPIMessage " + ((OpenAPIMessage==null)?"null":"["+OpenAPIMessage.OuterXml+"]"),null);
				m_Log.Debug(m_DevIpAddr,"AppRequest.CreateSoapMessage() FunctionVersion " + ((FunctionVersion==null)?"null":"["+FunctionVersion.ToStringFull()+"]"),null);
			}
			// Every property is set before MakeXmlEnvelope runs, and the result is then read back
			// with GetXmlSoapMessage.
			OpenAPISoapEnvelope spe = new OpenAPISoapEnvelope();
			spe.OpenAPIVer = m_OpenAPIVersion;
			spe.OpenAPIName = OpenAPIMsgName;
			spe.UserName = m_OpenAPIUserName;
			spe.Password = m_OpenAPIPassword;
			spe.ApplicationID = OpenAPIApplicationID;
			spe.AppManagementID = OpenAPIManagementID;
			// The caller's document becomes the envelope's parameters. Its preserved whitespace
			// carries into the serialized request.
			spe.Parameters = OpenAPIMessage;
			spe.FunctionVersion = FunctionVersion;
			spe.MakeXmlEnvelope();
			if (m_Log != null) m_Log.Trace(m_DevIpAddr,"<- private XmlDocument CreateSoapMessage( string OpenAPIMsgName, int OpenAPIApplicationID,\tint OpenAPIManagementID, XmlDocument OpenAPIMessage, FunctionVersion FunctionVersion)",null);
			return spe.GetXmlSoapMessage();
		}

		// ----------------------------------------------------------------
		// IPアドレスに[]を付与する
		// ----------------------------------------------------------------
		private string IPv6Normalize(string ipOrHostName){
			// Returns host names and IPv4 addresses unchanged, and wraps IPv6 literals in square
			// brackets so the port can follow in the URI.
			string ret = null;
			bool bIpAddress = false;
			IPAddress ip = null;
			try{
				// A host name is not an IP literal, so Parse throws FormatException for it.
				ip = IPAddress.Parse(ipOrHostName);
			}catch(FormatException ){
				// IPアドレスでない場合は、FormatExceptionが発生する
				// ホスト名はそのまま返す
				ret = ipOrHostName;
				// For the host name case, the flag is set so the address-family checks below are
				// skipped and the name is returned as given.
				bIpAddress = true;
			}
			if (!bIpAddress) {
				// An IPv6 literal is bracketed only if it is not already enclosed in brackets, so
				// brackets are never doubled.
				if(ip.AddressFamily ==  System.Net.Sockets.AddressFamily.InterNetworkV6) {
					// 入力済みの場合は、2回目は入れない
					if (ipOrHostName[0] == '[' && ipOrHostName[ipOrHostName.Length-1] == ']') {
						ret = ipOrHostName;
					}else{
						ret = "[" + ipOrHostName + "]";
					}
				}else if(ip.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork) {
					// An IPv4 address needs no brackets. Any family other than IPv4 or IPv6 leaves
					// the result null.
					ret = ipOrHostName;
				}
			}
			return ret;
		}
		
		/// <summary>
		/// 証明書検証処理を行う
		/// </summary>
		/// <param name="certificate">装置の証明書情報</param>
		private bool RemoteCertificateValidationCallback (object sender , X509Certificate certificate , X509Chain chain , SslPolicyErrors sslPolicyErrors){
		    // Runs during each TLS handshake and records the device's certificate for the
		    // requesting code. It logs with the logger of the instance that installed it.
		    try {
				if (m_Log != null) {
					m_Log.Trace(m_DevIpAddr,"RemoteCertificateValidationCallback IN ",null);
					if (certificate != null) {
						m_Log.Trace(m_DevIpAddr,"certificate ::" + certificate.GetName(),null);
					}else{
						m_Log.Trace(m_DevIpAddr,"certificate is null :Callback IN",null);
					}
				}
				// The certificate is copied as an X509Certificate2 into the static field shared by
				// every instance. Requests copy it out while holding the static lock.
				if (certificate != null) {
					m_Certificate = new X509Certificate2(certificate);
					if (m_Log != null) {
						m_Log.Trace(m_DevIpAddr,"RemoteCertificateValidationCallback OUT ",null);
						if (m_Certificate != null) {
							m_Log.Trace(m_DevIpAddr,"Certificate ::" + m_Certificate.GetHashCode().ToString(),null);
						}else{
							m_Log.Trace(m_DevIpAddr,"Certificate is null :Callback OUT",null);
						}
					}
				}else{
					// With no certificate presented, the shared field keeps whatever an earlier
					// handshake stored.
					if (m_Log != null) {
						m_Log.Trace(m_DevIpAddr,"RemoteCertificateValidationCallback OUT ",null);
						m_Log.Trace(m_DevIpAddr,"certificate is null :Callback OUT",null);
					}
				}
			}catch (Exception e) {
				// Exceptions during capture are logged as Fatal with the host address as the key,
				// and they do not propagate into the handshake.
				if (m_Log != null) m_Log.Fatal(m_HostIpAddr,"RemoteCertificateValidationCallback() Catch exception",e);
			}
			return true;//イベントの処理では成功を返す
		}
		#endregion
		#endregion
	}
}
