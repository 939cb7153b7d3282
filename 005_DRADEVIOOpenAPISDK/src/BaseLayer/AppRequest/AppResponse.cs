/*
 * Holds one device reply for the application: the SOAP Body message and an attachment stream, both
 * fixed by the constructor and read-only afterward. OpenAPIMessageString gives the message's XML
 * text, or null when there is no message.
 */
using System.IO;
using System.Xml;

namespace DRADEVIO.OpenAPISDK.BaseLayer.AppRequest
{
	/// <summary>
	/// 装置からの応答（SOAP Body の電文と添付）
	/// </summary>
	public class AppResponse
	{
		private XmlDocument m_OpenAPIMessage;
		private Stream m_AttachStream;

		public AppResponse(XmlDocument openAPIMessage, Stream attachStream)
		{
			m_OpenAPIMessage = openAPIMessage;
			m_AttachStream = attachStream;
		}

		public XmlDocument OpenAPIMessage
		{
			get { return m_OpenAPIMessage; }
		}

		public string OpenAPIMessageString
		{
			get { return m_OpenAPIMessage == null ? null : m_OpenAPIMessage.OuterXml; }
		}

		public Stream AttachStream
		{
			get { return m_AttachStream; }
		}
	}
}
