using System;
using System.Collections;
using System.Security.Cryptography.X509Certificates;
using System.Xml;
using DRADEVIO.OpenAPISDK.BaseLayer.AppRequest;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenApiSDKv3.Outer.Struct;
using DRADEVIO.OpenApiSDKv3.Struct;

namespace DRADEVIO.OpenApiSDKv3.Outer
{
	/// <summary>
	/// 装置SDK (v3) の外部インターフェース: the font program's device calls (session with the OpenAPI
	/// user, administrator login, device information, font/form list, add and delete), each one
	/// SOAP message sent with AppRequest to http(s)://device:port/OpenAPI.
	/// Messages (Body): AppReqGetModel, AppReqGetDeviceInfo, AppReqLogin{AdminPassword},
	/// AppReqLogout{SessionID}, AppReqGetFontList, AppReqAddFont{SessionID, Font} with the file as
	/// attachment, AppReqDeleteFont{SessionID, Font}. A refused request answers a SOAP Fault whose
	/// faultstring is "Authentication" (OpenAPI user/password), "AdminPassword" or another reason.
	/// </summary>
	public class OpenApiSDKv3
	{
		/// <summary>戻り値</summary>
		public const int RESULT_OK = 1;
		public const int RESULT_ERROR = 0;
		public const int RESULT_AUTH_ERROR = -1;
		public const int RESULT_COMM_ERROR = -2;

		private const int APP_ID = 0;
		private const int MANAGEMENT_ID = 1000;

		private ExVersion m_Version;
		private AppRequest m_Request;
		private string m_SessionID;
		private cDeviceInfo m_DeviceInfo;
		private string m_LastError;

		public OpenApiSDKv3()
		{
		}

		/// <summary>SDKの初期化: the OpenAPI version used (an open session stays)</summary>
		public void Initialize()
		{
			m_Version = new ExVersion(1, 0, null);
		}

		public bool IsConnected
		{
			get { return m_Request != null; }
		}

		public bool UseSSL
		{
			get { return m_Request != null && m_Request.UseSSL; }
		}

		/// <summary>the device information read when connecting</summary>
		public cDeviceInfo DeviceInfo
		{
			get { return m_DeviceInfo; }
		}

		/// <summary>the reason of the last failure (the device's faultstring or the exception's text)</summary>
		public string LastError
		{
			get { return m_LastError; }
		}

		/// <summary>
		/// 製品モードの取得 (no OpenAPI user needed). null when the device does not answer.
		/// </summary>
		public string GetModel(string host, int port, bool useSsl)
		{
			XmlElement res = GetModelAnswer(host, port, useSsl);
			return res == null ? null : Text(res, "ProductMode");
		}

		/// <summary>
		/// 対応する OpenAPI のバージョン (no OpenAPI user needed: AppReqGetModel answers them too). null when the device does not answer.
		/// </summary>
		public cVersion[] GetOpenAPIVersions(string host, int port, bool useSsl)
		{
			XmlElement res = GetModelAnswer(host, port, useSsl);
			return res == null ? null : ReadDeviceInfo(res).OpenAPIVersions;
		}

		/// <summary>AppReqGetModel without an OpenAPI user: the answer, or null when the device does not answer</summary>
		private XmlElement GetModelAnswer(string host, int port, bool useSsl)
		{
			AppRequest req = new AppRequest(host, port, useSsl, "", "", Version());
			XmlDocument res;
			return Send(req, "AppReqGetModel", "<AppReqGetModel/>", null, out res) == RESULT_OK ? res.DocumentElement : null;
		}

		/// <summary>
		/// 接続: opens the session with the OpenAPI user and reads the device information.
		/// </summary>
		public int Connect(string host, int port, bool useSsl, string userName, string password)
		{
			Disconnect();
			AppRequest req = new AppRequest(host, port, useSsl, userName ?? "", password ?? "", Version());
			XmlDocument res;
			int ret = Send(req, "AppReqGetDeviceInfo", "<AppReqGetDeviceInfo/>", null, out res);
			if (ret != RESULT_OK)
				return ret;
			m_Request = req;
			m_DeviceInfo = ReadDeviceInfo(res.DocumentElement);
			return RESULT_OK;
		}

		/// <summary>切断 (the session is local: nothing is sent)</summary>
		public void Disconnect()
		{
			m_Request = null;
			m_SessionID = null;
			m_DeviceInfo = null;
		}

		/// <summary>管理者ログイン</summary>
		public int Login(string adminPassword)
		{
			XmlDocument res;
			int ret = Send("AppReqLogin", "<AppReqLogin><AdminPassword>" + Esc(adminPassword) + "</AdminPassword></AppReqLogin>", null, out res);
			if (ret == RESULT_OK)
				m_SessionID = Text(res.DocumentElement, "SessionID");
			return ret;
		}

		/// <summary>ログアウト</summary>
		public int Logout()
		{
			if (m_SessionID == null)
				return RESULT_OK;
			XmlDocument res;
			int ret = Send("AppReqLogout", "<AppReqLogout>" + Session() + "</AppReqLogout>", null, out res);
			m_SessionID = null;
			return ret;
		}

		/// <summary>機器情報の再取得</summary>
		public int GetDeviceInfo(ref cDeviceInfo info)
		{
			XmlDocument res;
			int ret = Send("AppReqGetDeviceInfo", "<AppReqGetDeviceInfo/>", null, out res);
			if (ret == RESULT_OK)
				info = m_DeviceInfo = ReadDeviceInfo(res.DocumentElement);
			return ret;
		}

		/// <summary>フォント／フォーム一覧</summary>
		public int GetFontList(ref cFontInfo[] fonts)
		{
			XmlDocument res;
			int ret = Send("AppReqGetFontList", "<AppReqGetFontList/>", null, out res);
			if (ret != RESULT_OK)
				return ret;
			ArrayList list = new ArrayList();
			foreach (XmlElement e in res.DocumentElement.GetElementsByTagName("Font"))
			{
				cFontInfo f = new cFontInfo();
				f.Pdl = Text(e, "Pdl");
				f.Type = Text(e, "Type");
				f.Source = Text(e, "Source");
				f.Name = Text(e, "Name");
				f.ID = int.Parse(Text(e, "ID") ?? "0");
				list.Add(f);
			}
			fonts = (cFontInfo[])list.ToArray(typeof(cFontInfo));
			return RESULT_OK;
		}

		/// <summary>フォント／フォームの追加: the file goes as the attachment</summary>
		public int AddFont(cFontInfo font, string filePath)
		{
			XmlDocument res;
			return Send("AppReqAddFont", "<AppReqAddFont>" + Session() + FontXml(font) + "</AppReqAddFont>", filePath, out res);
		}

		/// <summary>フォント／フォームの削除</summary>
		public int DeleteFont(cFontInfo font)
		{
			XmlDocument res;
			return Send("AppReqDeleteFont", "<AppReqDeleteFont>" + Session() + FontXml(font) + "</AppReqDeleteFont>", null, out res);
		}

		/// <summary>
		/// 装置のSSL証明書 (the one the last request over SSL was answered with). Returns 1 when one was read.
		/// </summary>
		public int Get_DevSSLCertificate(ref cGetDevSSLCertificateOPData data, ref int retVal)
		{
			X509Certificate c = m_Request == null ? null : m_Request.Certificate;
			if (c == null)
			{
				retVal = RESULT_ERROR;
				return retVal;
			}
			X509Certificate2 c2 = new X509Certificate2(c);
			data.tbsCertificateInf.Issuer = c2.Issuer;
			data.tbsCertificateInf.Subject = c2.Subject;
			data.tbsCertificateInf.Validity.notBefore = c2.NotBefore.ToString();
			data.tbsCertificateInf.Validity.notAfter = c2.NotAfter.ToString();
			retVal = RESULT_OK;
			return retVal;
		}

		private ExVersion Version()
		{
			if (m_Version == null)
				m_Version = new ExVersion(1, 0, null);
			return m_Version;
		}

		private int Send(string name, string message, string attachPath, out XmlDocument res)
		{
			res = null;
			if (m_Request == null)
			{
				m_LastError = "not connected";
				return RESULT_ERROR;
			}
			return Send(m_Request, name, message, attachPath, out res);
		}

		private int Send(AppRequest req, string name, string message, string attachPath, out XmlDocument res)
		{
			res = null;
			try
			{
				XmlDocument doc = new XmlDocument();
				doc.LoadXml(message);
				res = attachPath == null
					? req.Request(name, APP_ID, MANAGEMENT_ID, doc)
					: req.Request(name, APP_ID, MANAGEMENT_ID, doc, attachPath, true);
			}
			catch (Exception e)
			{
				m_LastError = e.InnerException != null ? e.InnerException.Message : e.Message;
				return RESULT_COMM_ERROR;
			}
			if (res == null || res.DocumentElement == null)
			{
				m_LastError = "no answer";
				return RESULT_ERROR;
			}
			if (res.DocumentElement.LocalName == "Fault")
			{
				m_LastError = Text(res.DocumentElement, "faultstring");
				return m_LastError == "Authentication" || m_LastError == "AdminPassword" ? RESULT_AUTH_ERROR : RESULT_ERROR;
			}
			m_LastError = null;
			return RESULT_OK;
		}

		private string Session()
		{
			return "<SessionID>" + Esc(m_SessionID) + "</SessionID>";
		}

		private static string FontXml(cFontInfo f)
		{
			return "<Font><Pdl>" + Esc(f.Pdl) + "</Pdl><Type>" + Esc(f.Type) + "</Type><Source>" + Esc(f.Source)
				+ "</Source><Name>" + Esc(f.Name) + "</Name><ID>" + f.ID + "</ID></Font>";
		}

		private static cDeviceInfo ReadDeviceInfo(XmlElement e)
		{
			cDeviceInfo d = new cDeviceInfo();
			d.ModelName = Text(e, "ModelName");
			d.SysName = Text(e, "SysName");
			d.MacAddress = Text(e, "MacAddress");
			d.ProductMode = Text(e, "ProductMode");
			d.RamInstalled = Text(e, "Ram") == "true";
			d.HddInstalled = Text(e, "Hdd") == "true";
			ArrayList pdls = new ArrayList();
			foreach (XmlElement p in e.GetElementsByTagName("Pdl"))
				pdls.Add(new cPdlInfo(Text(p, "Type"), Text(p, "Control")));
			d.PdlList = (cPdlInfo[])pdls.ToArray(typeof(cPdlInfo));
			ArrayList vers = new ArrayList();
			foreach (XmlElement v in e.GetElementsByTagName("OpenAPIVersion"))
				vers.Add(new cVersion(int.Parse(Text(v, "Major")), int.Parse(Text(v, "Minor"))));
			d.OpenAPIVersions = (cVersion[])vers.ToArray(typeof(cVersion));
			return d;
		}

		private static string Text(XmlElement e, string name)
		{
			foreach (XmlNode n in e.GetElementsByTagName(name))
				return n.InnerText;
			return null;
		}

		private static string Esc(string s)
		{
			return System.Security.SecurityElement.Escape(s ?? "");
		}
	}
}
