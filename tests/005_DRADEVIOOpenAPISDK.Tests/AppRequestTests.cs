/*
 * Tests AppRequest against a raw socket so the bytes it sends can be inspected. A TcpListener on a
 * free loopback port runs CaptureOne on a background thread, which reads one HTTP request head,
 * drains the body by its Content-Length and writes a fixed SOAP envelope back. The tests check the
 * SOAPAction header and path the client sent, and that only the Body's child reaches the caller.
 * FreePort gives a port with no listener for the refused-connection case.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.Common.SdkException;
using Xunit;
using AppRequest = DRADEVIO.OpenAPISDK.BaseLayer.AppRequest.AppRequest;
using AppResponse = DRADEVIO.OpenAPISDK.BaseLayer.AppRequest.AppResponse;

namespace DRADEVIO.OpenAPISDK.Tests
{
	public class AppRequestTests
	{
		internal static int FreePort()
		{
			TcpListener l = new TcpListener(IPAddress.Loopback, 0);
			l.Start();
			int port = ((IPEndPoint)l.LocalEndpoint).Port;
			// The port is released before it is returned, so nothing is listening on it when the
			// client connects.
			l.Stop();
			return port;
		}

		internal static XmlDocument Xml(string text)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(text);
			return doc;
		}

		// Takes one HTTP request on a raw socket, keeps its head, and answers with the given SOAP body.
		static string CaptureOne(TcpListener listener, string answer)
		{
			using (TcpClient c = listener.AcceptTcpClient())
			{
				NetworkStream ns = c.GetStream();
				string head = "";
				while (!head.Contains("\r\n\r\n")) head += (char)ns.ReadByte();
				// A client that sends Expect: 100-continue waits for this interim answer before
				// sending the body.
				if (head.Contains("100-continue")) { byte[] cont = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue\r\n\r\n"); ns.Write(cont, 0, cont.Length); }
				// 16 is the length of "Content-Length: "; the number runs up to the next carriage
				// return.
				int len = int.Parse(head.Substring(head.IndexOf("Content-Length: ") + 16).Split('\r')[0]);
				for (int i = 0; i < len; i++) ns.ReadByte();
				byte[] body = Encoding.UTF8.GetBytes(answer);
				// Connection: close makes the client open a new connection for its next request,
				// which matches one AcceptTcpClient per call.
				byte[] res = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Type: text/xml\r\nConnection: close\r\nContent-Length: " + body.Length + "\r\n\r\n");
				ns.Write(res, 0, res.Length);
				ns.Write(body, 0, body.Length);
				return head;
			}
		}

		[Fact]
		public void SoapActionNamesTheVersionForInternalAndExtOpenAPIForExternalApis()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			string answer = "<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\"><SOAP-ENV:Body><AppResGetX><Value>1</Value></AppResGetX></SOAP-ENV:Body></SOAP-ENV:Envelope>";
			string head = null;
			// Two requests are captured one after the other and their heads joined, so both
			// SOAPAction assertions search the same string.
			Thread t = new Thread(() => { head = CaptureOne(listener, answer); head += CaptureOne(listener, answer); });
			t.Start();
			// ExVersion(1, 2) puts version 1-2 into the first call's SOAPAction. The second call's
			// FunctionVersion switches it to the ExtOpenAPI form.
			AppRequest req = new AppRequest("127.0.0.1", port, false, "user", "pass", new ExVersion(1, 2, null));
			XmlDocument res = req.Request("AppReqGetX", 0, 1000, Xml("<AppReqGetX/>"));
			req.Request("AppReqGetX", 0, 1000, "<AppReqGetX/>", new FunctionVersion(1, 3, 3, null));
			// Waits at most 10 seconds, so a missed request cannot hang the test.
			t.Join(10000);
			listener.Stop();
			Assert.Contains("SOAPAction: \"http://www.dradevio.com/service/OpenAPI-1-2#AppReqGetX\"", head);
			Assert.Contains("SOAPAction: \"http://www.dradevio.com/service/ExtOpenAPI#AppReqGetX\"", head);
			Assert.Contains("POST /OpenAPI ", head);
			Assert.Equal("<AppResGetX><Value>1</Value></AppResGetX>", res.OuterXml);
		}

		[Fact]
		public void RequestWithHugeAttachReadsTheAnswerOverALongerOlderTempFile()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			Thread t = new Thread(() => CaptureOne(listener, "<SOAP-ENV:Envelope xmlns:SOAP-ENV=\"http://schemas.xmlsoap.org/soap/envelope/\"><SOAP-ENV:Body><AppResGetX/></SOAP-ENV:Body></SOAP-ENV:Envelope>"));
			t.Start();
			string temp = Path.GetTempFileName();
			// The 4096 bytes are longer than the answer written over them, so the parse only
			// succeeds if the response is read to its own end and not to the file's old length.
			File.WriteAllText(temp, new string('x', 4096));
			AppRequest req = new AppRequest("127.0.0.1", port, false, "user", "pass", new ExVersion(1, 2, null));
			AppResponse res = req.RequestWithHugeAttach("AppReqGetX", 0, 1000, "<AppReqGetX/>", null, temp);
			t.Join(10000);
			listener.Stop();
			File.Delete(temp);
			Assert.Equal("<AppResGetX />", res.OpenAPIMessage.OuterXml);
		}

		[Fact]
		public void RefusedConnectionRaisesSdkException()
		{
			AppRequest req = new AppRequest("127.0.0.1", FreePort(), false, "user", "pass", new ExVersion(1, 0, null));
			// With nothing listening, the failure surfaces as SdkException rather than a socket or
			// web exception.
			Assert.Throws<SdkException>(() => req.Request("AppReqGetX", 0, 1000, Xml("<AppReqGetX/>")));
		}
	}
}
