/*
 * Runs a DevReqManager server and an AppRequest client on the same loopback port, registers
 * callbacks by message name (optionally narrowed by source address), and checks what reaches the
 * callback and what the client gets back. Each test creates the manager in a using block, adds
 * callbacks, pauses 500 ms, then sends requests. Server-side failures come back as a document
 * whose root is Fault, and the faultstring text tells a thrown callback apart from a timed-out
 * one. Once the callback is removed or the manager is disposed, requests are expected to throw
 * SdkException.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Xml;
using DRADEVIO.OpenAPISDK.BaseLayer.AppRequest;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;
using DRADEVIO.OpenAPISDK.BaseLayer.DevRequest;
using DRADEVIO.OpenAPISDK.Common.SdkException;
using Xunit;
using AppRequest = DRADEVIO.OpenAPISDK.BaseLayer.AppRequest.AppRequest;
using static DRADEVIO.OpenAPISDK.Tests.AppRequestTests;

namespace DRADEVIO.OpenAPISDK.Tests
{
	/// <summary>
	/// AppRequest (client) against DevReqManager (server) on 127.0.0.1.
	/// </summary>
	public class DevReqManagerTests
	{
		/// <summary>
		/// Builds a description with only IPAddress set, used as the source-address filter for
		/// AddDevReqCallback.
		/// </summary>
		static DeviceNetDescription From(string ip)
		{
			DeviceNetDescription d = new DeviceNetDescription();
			d.IPAddress = ip;
			return d;
		}

		static AppRequest Client(int port, bool ssl)
		{
			// Every client uses the same credentials and ExVersion(1, 2, null), which the server
			// reports as OpenAPIVersion "1.2".
			return new AppRequest("127.0.0.1", port, ssl, "user", "pass", new ExVersion(1, 2, null));
		}

		static DevResponse Answer(string xml, Stream attach = null)
		{
			return new DevResponse(Xml(xml), attach);
		}

		[Fact]
		public void RequestReachesTheCallbackAndItsResponseAndAttachmentComeBack()
		{
			int port = FreePort();
			DevReqCallbackArg got = null;
			byte[] gotAttach = null;
			using (DevReqManager manager = new DevReqManager())
			{
				manager.AddDevReqCallback("DevReqGetX", new DevReqHandler((s, e) =>
				{
					got = e;
					// Asks for up to 100 bytes, but the stream holds only the five bytes sent, so
					// ReadBytes stops at end of stream and returns exactly those five.
					gotAttach = new BinaryReader(e.AttachmentStream).ReadBytes(100);
					return Answer("<DevResGetX><Value>ok</Value></DevResGetX>", new MemoryStream(new byte[] { 0, 1, 2, 255 }));
				}), port);
				// Gives the server on this port time to be ready before the first request is sent.
				Thread.Sleep(500);
				// This overload takes the message as a string plus a FunctionVersion and an
				// attachment, and returns an AppResponse; the overloads that take Xml(...) return
				// an XmlDocument instead.
				AppResponse res = Client(port, false).Request("DevReqGetX", 0, 1000, "<DevReqGetX><A>1</A></DevReqGetX>",
					new FunctionVersion(1, 3, 3, null), new MemoryStream(new byte[] { 9, 0, 13, 10, 200 }));
				Assert.Equal("<DevResGetX><Value>ok</Value></DevResGetX>", res.OpenAPIMessageString);
				Assert.Equal(new byte[] { 0, 1, 2, 255 }, new BinaryReader(res.AttachStream).ReadBytes(100));
				Assert.Equal("DevReqGetX", got.OpenAPIMsgName);
				Assert.Equal("<DevReqGetX><A>1</A></DevReqGetX>", got.OpenAPIMessageString);
				Assert.Equal("127.0.0.1", got.DeviceInfo.IPAddress);
				// ToStringFull keeps all three parts of FunctionVersion(1, 3, 3, null), giving
				// "1.3.3".
				Assert.Equal("1.3.3", got.FunctionVersion.ToStringFull());
				Assert.Equal("1.2", got.OpenAPIVersion.ToString());
				Assert.Equal(new byte[] { 9, 0, 13, 10, 200 }, gotAttach);

				// With its only callback removed, the same message name is expected to make the
				// client throw rather than return a Fault document.
				manager.DelDevReqCallback("DevReqGetX", port);
				Assert.Throws<SdkException>(() => Client(port, false).Request("DevReqGetX", 0, 1000, Xml("<DevReqGetX/>")));
			}
		}

		[Fact]
		public void CallbackIsChosenByMessageNameAndSourceAddress()
		{
			int port = FreePort();
			using (DevReqManager manager = new DevReqManager())
			{
				// Two callbacks share "DevReqA": one for any source, and one only for 127.0.0.1.
				manager.AddDevReqCallback("DevReqA", new DevReqHandler((s, e) => Answer("<DevResA>any</DevResA>")), port);
				manager.AddDevReqCallback("DevReqA", new DevReqHandler((s, e) => Answer("<DevResA>mine</DevResA>")), From("127.0.0.1"), port);
				manager.AddDevReqCallback("DevReqB", new DevReqHandler((s, e) => Answer("<DevResB>other</DevResB>")), From("127.0.0.2"), port);
				// A second any-source callback for the same name and port is rejected, although
				// the address-specific one above was accepted.
				Assert.Throws<SdkException>(() => manager.AddDevReqCallback("DevReqA", new DevReqHandler((s, e) => null), port));
				Thread.Sleep(500);
				Assert.Equal("<DevResA>mine</DevResA>", Client(port, false).Request("DevReqA", 0, 0, Xml("<DevReqA/>")).OuterXml);
				XmlDocument fault = Client(port, false).Request("DevReqB", 0, 0, Xml("<DevReqB/>"));
				Assert.Equal("Fault", fault.DocumentElement.LocalName);
			}
			// After disposal nothing answers on the port, so the request throws.
			Assert.Throws<SdkException>(() => Client(port, false).Request("DevReqA", 0, 0, Xml("<DevReqA/>")));
		}

		[Fact]
		public void CallbackExceptionComesBackAsSoapFault()
		{
			int port = FreePort();
			using (DevReqManager manager = new DevReqManager())
			{
				// A callback that throws reaches the client as a Fault whose faultstring is
				// "Internal Server Error".
				manager.AddDevReqCallback("DevReqX", new DevReqHandler((s, e) => { throw new InvalidOperationException(); }), port);
				Thread.Sleep(500);
				XmlDocument res = Client(port, false).Request("DevReqX", 0, 0, Xml("<DevReqX/>"));
				Assert.Equal("Fault", res.DocumentElement.LocalName);
				Assert.Equal("Internal Server Error", res.DocumentElement["faultstring"].InnerText);
			}
		}

		[Fact]
		public void CallbackOverrunningTheTimeoutGivesTheTimeoutResult()
		{
			int port = FreePort();
			using (DevReqManager manager = new DevReqManager())
			{
				// 300 ms callback limit against a handler that sleeps 4000 ms.
				manager.SetCallBackTimeout(300);
				manager.AddDevReqCallback("DevRptX", new DevRptHandler((s, e) => Thread.Sleep(4000)), port);
				Thread.Sleep(500);
				Stopwatch sw = Stopwatch.StartNew();
				XmlDocument res = Client(port, false).Request("DevRptX", 0, 0, Xml("<DevRptX/>"));
				// Finishing under 3000 ms shows the reply was sent when the limit passed, not when
				// the handler returned.
				Assert.True(sw.ElapsedMilliseconds < 3000);
				Assert.Equal("Callback Timeout", res.DocumentElement["faultstring"].InnerText);
			}
		}

		[Fact]
		public void SslServerAnswersOverTlsWithItsCertificate()
		{
			string dir = Path.Combine(Path.GetTempPath(), "sdkcert-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			string pem = Path.Combine(dir, "server.pem");
			Process p = Process.Start(new ProcessStartInfo("openssl", "req -x509 -newkey rsa:2048 -nodes -days 1 -subj /CN=127.0.0.1 -keyout \"" + pem + "\" -out \"" + pem + ".crt\"") { UseShellExecute = false, RedirectStandardError = true });
			// Reads standard error to the end before waiting, so the child cannot block on a full
			// error pipe.
			p.StandardError.ReadToEnd();
			p.WaitForExit();
			// Appends the certificate to the key file, so server.pem holds both the key and the
			// certificate.
			File.AppendAllText(pem, File.ReadAllText(pem + ".crt"));
			int port = FreePort();
			try
			{
				using (DevReqManager manager = new DevReqManager())
				{
					manager.IsSSL = true;
					manager.CertificateFile = pem;
					manager.AddDevReqCallback("DevReqX", new DevReqHandler((s, e) => Answer("<DevResX>tls</DevResX>")), port);
					Thread.Sleep(500);
					AppRequest client = Client(port, true);
					Assert.Equal("<DevResX>tls</DevResX>", client.Request("DevReqX", 0, 0, Xml("<DevReqX/>")).OuterXml);
					// After the TLS exchange, the client exposes the server's certificate, whose
					// subject carries the CN given to openssl.
					Assert.Contains("CN=127.0.0.1", client.Certificate.Subject);
				}
			}
			finally
			{
				// Removes the key and certificate even when an assertion fails.
				Directory.Delete(dir, true);
			}
		}
	}
}
