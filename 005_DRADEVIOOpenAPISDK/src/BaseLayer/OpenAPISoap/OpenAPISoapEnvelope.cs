/*
 * Builds and holds a SOAP envelope for an OpenAPI call. MakeXmlEnvelope gets XML from an
 * OpenAPISoapHeader and an OpenAPISoapBody, creating either from the stored name, version,
 * credentials and parameters when it is missing. It drops a leading XML declaration and rewrites
 * the outer <Header> and <Body> elements into SOAP-ENV:Header and SOAP-ENV:Body. It then joins
 * them inside the fixed Envelope start and end strings and parses the result into an XmlDocument.
 * The Get methods return that document as UTF-8 bytes, a string or the document itself, always
 * without an XML declaration. SetSoapMessage replaces it with a parsed incoming message. A Get
 * method returns null until one of the two setters has run.
 */
using System.Xml;

using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.Common.SdkException;

namespace DRADEVIO.OpenAPISDK.BaseLayer.OpenAPISoap
{
	/// <SUMMARY>
	/// SOAPエンベロープのデータクラス自動生成クラス
	/// </SUMMARY>
	public class OpenAPISoapEnvelope
	{
		#region 定数とフィールド
		/// <SUMMARY>
		/// SOAP_ENV Soap Messageの基本形の定義
		/// </SUMMARY>
		private const string SOAP_ENV_START =
			"<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\" xmlns:SOAP-ENC=\"http://schemas.xmlsoap.org/soap/encoding/\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\">";

		/// <SUMMARY>
		/// SOAP_ENV Soap Messageの基本形の定義
		/// </SUMMARY>
		private const string SOAP_ENV_END = "</SOAP-ENV:Envelope>";

		/// <SUMMARY>
		/// OpenAPI機能名称
		/// </SUMMARY>
		private string m_OpenAPIName;

		/// <SUMMARY>
		/// OpenAPIバージョン
		/// </SUMMARY>
		private ExVersion m_OpenAPIVer;

		/// <SUMMARY>
		/// アプリケーションID
		/// </SUMMARY>
		private int m_ApplicationID;

		/// <SUMMARY>
		/// 利用者
		/// </SUMMARY>
		private string m_UserName;

		/// <SUMMARY>
		/// パスワード
		/// </SUMMARY>
		private string m_Password;

		/// <SUMMARY>
		/// アプリケーション管理ID
		/// </SUMMARY>
		private int m_AppManagementID;

		/// <SUMMARY>
		/// Header領域のOpenAPIデータクラス
		/// </SUMMARY>
		private OpenAPISoapHeader m_Header;

		/// <SUMMARY>
		/// Body領域のOpenAPIデータクラス
		/// </SUMMARY>
		private OpenAPISoapBody m_Body;
		
		/// <SUMMARY>
		/// Soap Message
		/// </SUMMARY>
		private XmlDocument m_XmlEnvelope;
        
		/// <SUMMARY>
		/// Body領域に設定するパラメータ
		/// </SUMMARY>
		private XmlDocument m_Parameters;


		#region OpenApiバージョン情報保持

		// Function Version(SDKのみの情報)
		private FunctionVersion m_FunctionVersion;

		#endregion
		
		#endregion

		#region OpenAPISoapEnvelopeクラスのコンストラクタ
		/// <SUMMARY>
		/// OpenAPISoapEnvelopeクラスの初期化
		/// </SUMMARY>
		public OpenAPISoapEnvelope() : this(null, null)
		{
		}

		/// <SUMMARY>
		/// OpenAPISoapEnvelopeクラスの初期化
		/// </SUMMARY>
		public OpenAPISoapEnvelope(OpenAPISoapHeader header, OpenAPISoapBody body)
		{
			// Either argument may be null; MakeXmlEnvelope then builds the missing part from the
			// stored fields, which this constructor leaves at their defaults.
			this.m_Header = header;
			this.m_Body = body;
		}

		/// <SUMMARY>
		/// OpenAPISoapEnvelopeクラスの初期化
		/// </SUMMARY>
		public OpenAPISoapEnvelope(
			string openAPIName,
			ExVersion openAPIVer,
			int applicationID,
			string userName,
			string password,
			int appManagementID,
			FunctionVersion functionVersion,
            XmlDocument Parameters
			)
		{
			m_OpenAPIName = openAPIName;
			m_OpenAPIVer = openAPIVer;
			m_ApplicationID = applicationID;
			m_UserName = userName;
			m_Password = password;
			m_AppManagementID = appManagementID;
			m_FunctionVersion = functionVersion;
            m_Parameters = Parameters;
		}

		#endregion

		#region プロパティの取得、設定
		/// <SUMMARY>
		/// OpenAPI機能名称を返す
		/// </SUMMARY>
		public string OpenAPIName
		{
			get { return m_OpenAPIName; }
			set { m_OpenAPIName = value; }
		}

		/// <SUMMARY>
		/// OpenAPIバージョンを返す
		/// </SUMMARY>
		public ExVersion OpenAPIVer
		{
			get { return m_OpenAPIVer; }
			set { m_OpenAPIVer = value; }
		}

		/// <SUMMARY>
		/// アプリケーションID
		/// </SUMMARY>
		public int ApplicationID
		{
			get { return this.m_ApplicationID; }
			set { this.m_ApplicationID = value; }
		}

		/// <SUMMARY>
		/// アプリケーション管理ID
		/// </SUMMARY>
		public int AppManagementID
		{
			get { return this.m_AppManagementID; }
			set { this.m_AppManagementID = value; }
		}
		
		/// <SUMMARY>
		/// パスワード
		/// </SUMMARY>
		public string Password
		{
			get { return this.m_Password; }
			set { this.m_Password = value; }
		}

		/// <SUMMARY>
		/// 利用者
		/// </SUMMARY>
		public string UserName
		{
			get { return this.m_UserName; }
			set { this.m_UserName = value; }
		}

		/// <SUMMARY>
		/// Header領域のOpenAPIデータを返す
		/// </SUMMARY>
		public OpenAPISoapHeader SoapHeader
		{
			get { return m_Header; }
			set { m_Header = value; }
		}

		/// <SUMMARY>
		/// Body領域のOpenAPIデータを返す
		/// </SUMMARY>
		public OpenAPISoapBody SoapBody
		{
			get { return m_Body; }
			set { m_Body = value; }
		}

		/// <SUMMARY>
		/// Body領域に設定するパラメータ
		/// </SUMMARY>
		public XmlDocument Parameters
		{
			get { return m_Parameters; }
			set { m_Parameters = value; }
		}

		/// <SUMMARY>
		/// Function Version
		/// </SUMMARY>
		public FunctionVersion FunctionVersion
		{
			get { return m_FunctionVersion; }
			set { m_FunctionVersion = value; }
		}

		#endregion

		#region XML Soap電文のDataModelを変換

		/// <SUMMARY>
		/// Soap Messageの作成
		/// </SUMMARY>
		/// <PARAM name="Parameters">送信するファンクション指定以外のプロパティ</PARAM>
		public void MakeXmlEnvelope(XmlDocument Parameters)
		{
			try
			{
				// ヘッダー領域からXMLへ変換
				string strHeader = "";
				// The header is created once and reused by later calls, but MakeXmlHeader runs
				// again on every call.
				if (m_Header == null)
				{
					// Headerタグの中身を作る
                    m_Header = new OpenAPISoapHeader(m_OpenAPIName, m_OpenAPIVer, m_ApplicationID, m_UserName, m_Password, m_AppManagementID, m_FunctionVersion);
				}
				m_Header.MakeXmlHeader();
				if (m_Header.XmlHeader != null)
				{
					// With a declaration, InnerXml begins with "<?xml" and FirstChild is the
					// declaration node, so its NextSibling is the <Header> element; if FirstChild
					// is null, strHeader stays empty.
					if (m_Header.XmlHeader.InnerXml.Substring(0, 5) == "<?xml")
					{
						if (m_Header.XmlHeader.FirstChild != null)
							strHeader = m_Header.XmlHeader.FirstChild.NextSibling.OuterXml;
					}
					else
						strHeader = m_Header.XmlHeader.OuterXml;
				}
				// The header must start with exactly "<Header>", with no attributes. An empty
				// string makes Substring throw; like every other failure here, that is wrapped in
				// SdkException by the catch below.
				if (strHeader.Substring(0, 8) == "<Header>")
				{
					// SOAP-ENVタグを作るため、Headerタグを抜く
					strHeader = strHeader.Remove(strHeader.Length - 9, 9);
					// Trace: "<Header><a/></Header>" loses its 9-character "</Header>" and then
					// its leading "<", giving "Header><a/>", which the next line turns into
					// "<SOAP-ENV:Header><a/></SOAP-ENV:Header>".
					strHeader = strHeader.Remove(0, 1);
				}
				else
				{
					throw new SdkException("MakeXmlHeader");
				}
				strHeader = "<SOAP-ENV:" + strHeader + "</SOAP-ENV:Header>";

				// ボディ領域からXMLへ変換
				string strBody = "";
				if (m_Body == null)
				{
					// Bodyタグの中身を作る
					m_Body = new OpenAPISoapBody(m_OpenAPIName, m_OpenAPIVer, Parameters, null, null, m_FunctionVersion);
				}
				else
				{
					// The existing body is replaced by a new one that keeps only its OpenAPIName
					// and OpenAPIVer; it takes the Parameters argument and this envelope's
					// FunctionVersion, and the stored m_Parameters is ignored in this overload.
					m_Body = new OpenAPISoapBody(m_Body.OpenAPIName, m_Body.OpenAPIVer, Parameters, null, null, m_FunctionVersion);
				}
				m_Body.MakeXmlBody();
				if (m_Body.Parameters != null)
				{
					if (m_Body.Parameters.InnerXml.Substring(0, 5) == "<?xml")
					{
						if (m_Body.Parameters.FirstChild != null)
							strBody = m_Body.Parameters.FirstChild.NextSibling.OuterXml;
					}
					else
						strBody = m_Body.Parameters.OuterXml;
				}
				if (strBody.Substring(0, 6) == "<Body>")
				{
					// SOAP-ENVタグを作るため、Bodyタグを抜く
					strBody = strBody.Remove(strBody.Length - 7, 7);
					// Same rewrite as the header, using the 7-character "</Body>":
					// "<Body><x/></Body>" becomes "Body><x/>", and then
					// "<SOAP-ENV:Body><x/></SOAP-ENV:Body>".
					strBody = strBody.Remove(0, 1);
				}
				else
				{
					throw new SdkException("MakeXmlHeader");
				}
				strBody = "<SOAP-ENV:" + strBody + "</SOAP-ENV:Body>";

				// Soap-Envelope領域からXMLへ変換
				m_XmlEnvelope = new XmlDocument();
				m_XmlEnvelope.PreserveWhitespace = true;
				// PreserveWhitespace keeps the spacing from the header and body fragments; LoadXml
				// also checks that the joined text is well formed.
				m_XmlEnvelope.LoadXml(SOAP_ENV_START + strHeader + strBody + SOAP_ENV_END);
			}
			catch (System.Exception e)
			{
				throw new SdkException("MakeXmlHeader", e);
			}
		}

		/// <SUMMARY>
		/// Soap Messageの作成(全プロパティバージョン)
		/// </SUMMARY>
		public void MakeXmlEnvelope()
		{
			try
			{
				// ヘッダー領域からXMLへ変換
				string strHeader = "";
				if (m_Header == null)
				{
					// Headerタグの中身を作る
					m_Header = new OpenAPISoapHeader(m_OpenAPIName, m_OpenAPIVer, m_ApplicationID, m_UserName, m_Password, m_AppManagementID, m_FunctionVersion);
				}
				m_Header.MakeXmlHeader();
				if (m_Header.XmlHeader != null)
				{
					if (m_Header.XmlHeader.InnerXml.Substring(0, 5) == "<?xml")
					{
						if (m_Header.XmlHeader.FirstChild != null)
							strHeader = m_Header.XmlHeader.FirstChild.NextSibling.OuterXml;
					}
					else
						strHeader = m_Header.XmlHeader.OuterXml;
				}
				if (strHeader.Substring(0, 8) == "<Header>")
				{
					// SOAP-ENVタグを作るため、Headerタグを抜く
					strHeader = strHeader.Remove(strHeader.Length - 9, 9);
					strHeader = strHeader.Remove(0, 1);
				}
				else
				{
					throw new SdkException("MakeXmlHeader");
				}
				strHeader = "<SOAP-ENV:" + strHeader + "</SOAP-ENV:Header>";

				// ボディ領域からXMLへ変換
				string strBody = "";
				// Unlike the overload above, an existing body is used as it is, and a new one is
				// built from the stored m_Parameters.
				if (m_Body == null)
				{
					// Bodyタグの中身を作る
					m_Body = new OpenAPISoapBody(m_OpenAPIName, m_OpenAPIVer, m_Parameters, null, null, m_FunctionVersion);
				}
				m_Body.MakeXmlBody();
				if (m_Body.Parameters != null)
				{
					if (m_Body.Parameters.InnerXml.Substring(0, 5) == "<?xml")
					{
						if (m_Body.Parameters.FirstChild != null)
							strBody = m_Body.Parameters.FirstChild.NextSibling.OuterXml;
					}
					else
						strBody = m_Body.Parameters.OuterXml;
				}
				if (strBody.Substring(0, 6) == "<Body>")
				{
					// SOAP-ENVタグを作るため、Bodyタグを抜く
					strBody = strBody.Remove(strBody.Length - 7, 7);
					strBody = strBody.Remove(0, 1);
				}
				else
				{
					throw new SdkException("MakeXmlHeader");
				}
				strBody = "<SOAP-ENV:" + strBody + "</SOAP-ENV:Body>";

				// Soap-Envelope領域からXMLへ変換
				m_XmlEnvelope = new XmlDocument();
				m_XmlEnvelope.PreserveWhitespace = true;
				m_XmlEnvelope.LoadXml(SOAP_ENV_START + strHeader + strBody + SOAP_ENV_END);
			}
			catch (System.Exception e)
			{
				throw new SdkException("MakeXmlHeader", e);
			}
		}

		#endregion

		#region OpenAPIデータクラスからMsgを返す
        /// <SUMMARY>
        /// Soap Messageを取得
        /// </SUMMARY>
        /// <RETURNS>Soap Message</RETURNS>
        public byte[] GetByteSoapMessage()
        {
            try
            {
                if (m_XmlEnvelope != null)
                {
                    // An envelope built by MakeXmlEnvelope starts with "<SOAP-ENV:Envelope" and
                    // takes the OuterXml branch; the declaration branch applies to messages loaded
                    // by SetSoapMessage.
                    if (m_XmlEnvelope.InnerXml.Substring(0, 5) == "<?xml")
                    {
                        if (m_XmlEnvelope.FirstChild != null && m_XmlEnvelope.FirstChild.NextSibling != null)
                            return System.Text.Encoding.UTF8.GetBytes(m_XmlEnvelope.FirstChild.NextSibling.OuterXml);
                    }
                    else
                        return System.Text.Encoding.UTF8.GetBytes(m_XmlEnvelope.OuterXml);
                }
                // Reached when no envelope exists, or when a declaration has no following node.
                return null;
            }
            catch (System.Exception e)
            {
                throw new SdkException("GetByteSoapMessage", e);
            }
        }
		/// <SUMMARY>
		/// Soap Messageを返す
		/// </SUMMARY>
		public string GetStringSoapMessage()
		{
			if (m_XmlEnvelope != null)
			{
				if (m_XmlEnvelope.InnerXml.Substring(0, 5) == "<?xml")
				{
					if (m_XmlEnvelope.FirstChild != null && m_XmlEnvelope.FirstChild.NextSibling != null)
						return m_XmlEnvelope.FirstChild.NextSibling.OuterXml;
				}
				else
					return m_XmlEnvelope.OuterXml;
			}
			return null;
		}
		/// <SUMMARY>
		/// Soap Messageを返す
		/// </SUMMARY>
		public XmlDocument GetXmlSoapMessage()
		{
			try
			{
				// Returns the held document itself, so a caller's edits change what the other Get
				// methods return.
				return m_XmlEnvelope;
			}
			catch (System.Exception e)
			{
				throw new SdkException("GetXmlSoapMessage", e);
			}
		}
		#endregion
		#region OpenAPIデータクラスにMsgを設定する

		/// <SUMMARY>
		/// Soap Messageを設定
		/// </SUMMARY>
		public void SetSoapMessage(byte[] SoapMsg)
		{
			try
			{
				// A null argument is ignored and leaves any previous envelope in place.
				if (SoapMsg != null)
				{
					m_XmlEnvelope = new XmlDocument();
					m_XmlEnvelope.PreserveWhitespace = true;
					// The new document is assigned before LoadXml, so malformed input leaves
					// m_XmlEnvelope as an empty document and throws SdkException.
					m_XmlEnvelope.LoadXml(System.Text.Encoding.UTF8.GetString(SoapMsg));
				}
			}
			catch (System.Exception e)
			{
				throw new SdkException("SetSoapMessage", e);
			}
		}
		#endregion
	}
}
