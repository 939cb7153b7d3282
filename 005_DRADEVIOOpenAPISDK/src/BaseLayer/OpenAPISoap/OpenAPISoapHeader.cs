/*
 * Builds the two XML pieces of a SOAP request. OpenAPISoapHeader turns the stored name, version,
 * IDs and credentials into a Header document, and OpenAPISoapBody wraps the caller's parameter
 * document in a Body element. Both work in two steps. The constructors only store values.
 * XmlHeader stays null until MakeXmlHeader runs, and Parameters holds the unwrapped document until
 * MakeXmlBody replaces it.
 */
using System.Xml;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;

namespace DRADEVIO.OpenAPISDK.BaseLayer.OpenAPISoap
{
	/// <summary>
	/// SOAP ヘッダー部。MakeXmlHeader で &lt;Header&gt;...&lt;/Header&gt; を作る。
	/// </summary>
	public class OpenAPISoapHeader
	{
		private string m_OpenAPIName;
		private ExVersion m_OpenAPIVer;
		private int m_ApplicationID;
		private string m_UserName;
		private string m_Password;
		private int m_AppManagementID;
		private FunctionVersion m_FunctionVersion;
		private XmlDocument m_XmlHeader;

		public OpenAPISoapHeader(string openAPIName, ExVersion openAPIVer, int applicationID, string userName, string password,
			int appManagementID, FunctionVersion functionVersion)
		{
			m_OpenAPIName = openAPIName;
			m_OpenAPIVer = openAPIVer;
			m_ApplicationID = applicationID;
			m_UserName = userName;
			m_Password = password;
			m_AppManagementID = appManagementID;
			m_FunctionVersion = functionVersion;
		}

		public XmlDocument XmlHeader
		{
			get { return m_XmlHeader; }
		}

		/// <summary>
		/// Builds a fresh document on every call, with the children in a fixed order: OpenAPIName,
		/// OpenAPIVersion (Major, Minor), FunctionVersion, ApplicationID, AppManagementID, then
		/// Authentication holding UserName and Password. The two optional elements are left out,
		/// not emptied, when their value is null.
		/// </summary>
		public void MakeXmlHeader()
		{
			m_XmlHeader = new XmlDocument();
			XmlElement header = m_XmlHeader.CreateElement("Header");
			m_XmlHeader.AppendChild(header);
			Add(header, "OpenAPIName", m_OpenAPIName);
			if (m_OpenAPIVer != null)
			{
				XmlElement ver = Add(header, "OpenAPIVersion", null);
				Add(ver, "Major", m_OpenAPIVer.Major.ToString());
				Add(ver, "Minor", m_OpenAPIVer.Minor.ToString());
			}
			if (m_FunctionVersion != null)
			{
				Add(header, "FunctionVersion", m_FunctionVersion.ToStringFull());
			}
			Add(header, "ApplicationID", m_ApplicationID.ToString());
			Add(header, "AppManagementID", m_AppManagementID.ToString());
			XmlElement auth = Add(header, "Authentication", null);
			Add(auth, "UserName", m_UserName);
			Add(auth, "Password", m_Password);
		}

		// 空の要素も <X></X> の形にする（Envelope は固定位置でタグを切り出すため）
		internal static XmlElement Add(XmlElement parent, string name, string text)
		{
			XmlElement e = parent.OwnerDocument.CreateElement(name);
			e.IsEmpty = false;
			// A null text leaves the element without a text node. Container elements such as
			// OpenAPIVersion and Authentication are made this way before their children are added.
			if (text != null)
			{
				e.InnerText = text;
			}
			parent.AppendChild(e);
			return e;
		}
	}

	/// <summary>
	/// SOAP ボディ部。MakeXmlBody で Parameters を &lt;Body&gt;電文&lt;/Body&gt; にする。
	/// </summary>
	public class OpenAPISoapBody
	{
		private string m_OpenAPIName;
		private ExVersion m_OpenAPIVer;
		private XmlDocument m_Parameters;
		private FunctionVersion m_FunctionVersion;

		public OpenAPISoapBody(string openAPIName, ExVersion openAPIVer, XmlDocument parameters, object reserved1, object reserved2,
			FunctionVersion functionVersion)
		{
			m_OpenAPIName = openAPIName;
			m_OpenAPIVer = openAPIVer;
			m_Parameters = parameters;
			m_FunctionVersion = functionVersion;
		}

		public string OpenAPIName
		{
			get { return m_OpenAPIName; }
		}

		public ExVersion OpenAPIVer
		{
			get { return m_OpenAPIVer; }
		}

		public XmlDocument Parameters
		{
			get { return m_Parameters; }
		}

		/// <summary>
		/// Example: Parameters whose root is AppReqGetModel becomes a document whose root Body
		/// holds a copy of that element. The result replaces the field, so a second call wraps the
		/// Body in another Body.
		/// </summary>
		public void MakeXmlBody()
		{
			XmlDocument body = new XmlDocument();
			// Keeps whitespace text from the parameters when their serialized form is loaded
			// again.
			body.PreserveWhitespace = true;
			// A null document, or one without a root, gives an empty Body. OuterXml serializes a
			// copy, so the caller's document itself is left unchanged.
			body.LoadXml("<Body>" + (m_Parameters == null || m_Parameters.DocumentElement == null ? "" : m_Parameters.DocumentElement.OuterXml) + "</Body>");
			((XmlElement)body.FirstChild).IsEmpty = false;
			m_Parameters = body;
		}
	}
}
