/*
 * Frames a SOAP message with one attachment as multipart/related and takes such messages apart
 * again. TAG only names message prefixes. Sending uses CreateContentID for the attachment,
 * CreateContentType with the SOAP part's ID as start, and then Attachments. Receiving goes through
 * Dettachments, or DettachmentsFromTempFile for a saved request. HttpMessage takes the first
 * element inside an envelope's Body.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using DRADEVIO.OpenAPISDK.Common.Logging;

namespace DRADEVIO.OpenAPISDK.Common.Util
{
	/// <summary>
	/// OpenAPI の電文名の接頭辞
	/// </summary>
	public class TAG
	{
		public class OpenAPITag
		{
			public const string AppReq = "AppReq";
			public const string AppRes = "AppRes";
			public const string DevReq = "DevReq";
			public const string DevRes = "DevRes";
			public const string IgcReq = "IgcReq";
			public const string IgcRes = "IgcRes";
			public const string AppReqDummy = "AppReqDummy";
		}
	}

	/// <summary>
	/// SOAP 電文への添付（multipart/related, 添付は base64）の作成と分離
	/// </summary>
	public class Mime
	{
		private const string BOUNDARY = "MIME_boundary_OpenAPISDK";
		/// <summary>
		/// Shared by all instances and raised with Interlocked, so IDs made in the same
		/// millisecond, even on different threads, still differ by this counter.
		/// </summary>
		private static int s_Count;
		private string m_DevIpAddr;
		private LoggingAbstract m_Log;

		public Mime(string devIpAddr, LoggingAbstract log)
		{
			m_DevIpAddr = devIpAddr;
			m_Log = log;
		}

		/// <summary>
		/// 添付の Content-ID（本文は "0002@" を "0001@" にしたもの）
		/// </summary>
		public string CreateContentID(string hostIp)
		{
			// The ID is the millisecond timestamp, then the counter, then ".0002@" and the host
			// address.
			return DateTime.Now.ToString("yyyyMMddHHmmssfff") + "." + System.Threading.Interlocked.Increment(ref s_Count) + ".0002@" + hostIp;
		}

		public string CreateContentType(string bodyId)
		{
			return "multipart/related; type=\"text/xml\"; start=\"<" + bodyId + ">\"; boundary=\"" + BOUNDARY + "\"";
		}

		/// <summary>
		/// SOAP 電文と添付から送信用の本文を作る。logText は添付を除いたログ用の本文。
		/// </summary>
		public bool Attachments(string bodyId, string cid, Stream attach, string soapIn, out string soapOut, out string logText)
		{
			MemoryStream ms = new MemoryStream();
			// Copies attach from its current position to its end; that length is what the log text
			// reports.
			attach.CopyTo(ms);
			string head = "--" + BOUNDARY + "\r\nContent-Type: text/xml; charset=\"utf-8\"\r\nContent-Transfer-Encoding: 8bit\r\nContent-ID: <" + bodyId + ">\r\n\r\n"
				+ soapIn + "\r\n--" + BOUNDARY + "\r\nContent-Type: application/octet-stream\r\nContent-Transfer-Encoding: base64\r\nContent-ID: <" + cid + ">\r\n\r\n";
			string tail = "\r\n--" + BOUNDARY + "--\r\n";
			// InsertLineBreaks splits the base64 text into lines of 76 characters separated by
			// CRLF.
			soapOut = head + Convert.ToBase64String(ms.ToArray(), Base64FormattingOptions.InsertLineBreaks) + tail;
			// The log copy keeps both part headers and the SOAP text but shows only the
			// attachment's size, such as "(1024 bytes)".
			logText = head + "(" + ms.Length + " bytes)" + tail;
			return true;
		}

		/// <summary>
		/// 受信した本文を SOAP 電文と添付に分ける。multipart でなければ全体が SOAP 電文。
		/// </summary>
		public bool Dettachments(string msg, byte[] raw, out string soapBody, out Stream attach, out string logText)
		{
			soapBody = msg;
			attach = null;
			logText = null;
			if (raw == null)
			{
				return false;
			}
			// バイト位置と文字位置を一致させるため Latin-1 で扱う
			Encoding latin = Encoding.GetEncoding(28591);
			string text = latin.GetString(raw);
			// Leading whitespace is skipped. The first line must start with "--"; otherwise the
			// method returns false and soapBody stays the whole msg.
			string trimmed = text.TrimStart();
			if (!trimmed.StartsWith("--"))
			{
				return false;
			}
			int lineEnd = trimmed.IndexOf("\r\n");
			if (lineEnd < 0)
			{
				return false;
			}
			// The delimiter is taken from the message itself, for example
			// "--MIME_boundary_OpenAPISDK". Splitting on it leaves the text before the first
			// delimiter in parts[0] and the closing "--" remainder last, and neither has a blank
			// line.
			string boundary = trimmed.Substring(0, lineEnd);
			string[] parts = trimmed.Split(new string[] { boundary }, StringSplitOptions.None);
			StringBuilder log = new StringBuilder();
			// Part 1 is always taken as the SOAP part. Only the first later part with a blank line
			// becomes attach, and any further parts are ignored.
			for (int i = 1; i < parts.Length; i++)
			{
				int sep = parts[i].IndexOf("\r\n\r\n");
				if (sep < 0)
				{
					continue;
				}
				string headers = parts[i].Substring(0, sep);
				string content = parts[i].Substring(sep + 4);
				// Drops the CRLF that precedes the next delimiter, so the content ends where the
				// part's data ends.
				if (content.EndsWith("\r\n"))
				{
					content = content.Substring(0, content.Length - 2);
				}
				if (i == 1)
				{
					// Latin-1 turns the characters back into the exact received bytes, which are
					// then decoded as UTF-8.
					soapBody = Encoding.UTF8.GetString(latin.GetBytes(content));
					log.Append(boundary + headers + "\r\n\r\n" + soapBody + "\r\n");
				}
				else if (attach == null)
				{
					// "base64" anywhere in the part's headers, in any case, selects decoding.
					// Otherwise the raw bytes are kept.
					byte[] data = headers.IndexOf("base64", StringComparison.OrdinalIgnoreCase) >= 0
						? Convert.FromBase64String(content) : latin.GetBytes(content);
					attach = new MemoryStream(data);
					log.Append(boundary + headers + "\r\n\r\n(" + data.Length + " bytes)\r\n");
				}
			}
			logText = log.ToString();
			return true;
		}

		/// <summary>
		/// ヘッダ行（"Key: Value\n" と空行）に続いて本文が書かれたファイルから SOAP 電文を取り出す。
		/// </summary>
		public bool DettachmentsFromTempFile(string path, out string soapBody, out string logText)
		{
			// Only two consecutive LF bytes end the header lines. If none are found, start stays 0
			// and the whole file is parsed.
			byte[] all = File.ReadAllBytes(path);
			int start = 0;
			for (int i = 0; i + 1 < all.Length; i++)
			{
				if (all[i] == '\n' && all[i + 1] == '\n')
				{
					start = i + 2;
					break;
				}
			}
			byte[] body = new byte[all.Length - start];
			Array.Copy(all, start, body, 0, body.Length);
			Stream attach;
			bool ret = Dettachments(Encoding.UTF8.GetString(body), body, out soapBody, out attach, out logText);
			// The attachment is closed here, so a caller gets only the SOAP text and the log text.
			if (attach != null)
			{
				attach.Close();
			}
			return ret;
		}
	}

	/// <summary>
	/// 受信した HTTP の本文（SOAP Envelope）から Body の中の電文を取り出す
	/// </summary>
	public class HttpMessage
	{
		private string m_Body;

		public HttpMessage()
		{
		}

		public void ParseBody(string message)
		{
			XmlDocument doc = new XmlDocument();
			// With no resolver, external DTDs and entities are not fetched while loading.
			doc.XmlResolver = null;
			doc.PreserveWhitespace = true;
			// Text before the first '<' is dropped. A message with no '<' gives index -1, and
			// Substring throws.
			doc.LoadXml(message.Substring(message.IndexOf('<')));
			// This whole-root default is what GetBody returns when no Body child of the root holds
			// an element.
			m_Body = doc.DocumentElement.OuterXml;
			foreach (XmlNode node in doc.DocumentElement.ChildNodes)
			{
				// Only direct children of the root are checked, and matching by LocalName ignores
				// the prefix and namespace.
				if (node.LocalName == "Body")
				{
					foreach (XmlNode child in node.ChildNodes)
					{
						if (child.NodeType == XmlNodeType.Element)
						{
							m_Body = child.OuterXml;
							return;
						}
					}
				}
			}
		}

		public string GetBody()
		{
			return m_Body;
		}
	}
}
