using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using DRADEVIO.OpenAPISDK.BaseLayer.Discovery;
using Xunit;

namespace DRADEVIO.OpenAPISDK.Tests
{
	/// <summary>
	/// Snmp against a tiny SNMP v1 responder on a free UDP port of 127.0.0.1.
	/// </summary>
	public class SnmpTests : IDisposable
	{
		readonly UdpClient m_Agent = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0));
		readonly Dictionary<string, byte[]> m_Mib = new Dictionary<string, byte[]>();
		int Port { get { return ((IPEndPoint)m_Agent.Client.LocalEndPoint).Port; } }

		public SnmpTests()
		{
			m_Mib["2B06010201010100"] = Encoding.ASCII.GetBytes("Test printer");	// sysDescr.0
			m_Mib["2B06010201010500"] = Encoding.ASCII.GetBytes("printer1");		// sysName.0
			m_Mib["2B060102010202010601"] = new byte[] { 0x00, 0x11, 0x22, 0x33, 0x44, 0xAB };	// ifPhysAddress.1
			Thread t = new Thread(Serve);
			t.IsBackground = true;
			t.Start();
		}

		public void Dispose()
		{
			m_Agent.Close();
		}

		// Answers a v1 GetRequest: each varbind's NULL becomes the OCTET STRING from m_Mib, or noSuchName.
		void Serve()
		{
			try
			{
				while (true)
				{
					IPEndPoint from = null;
					byte[] req = m_Agent.Receive(ref from);
					int p = 0;
					Enter(req, ref p);					// message
					byte[] version = Take(req, ref p);
					byte[] community = Take(req, ref p);
					Enter(req, ref p);					// PDU
					byte[] id = Take(req, ref p);
					Take(req, ref p); Take(req, ref p);
					int end = Enter(req, ref p) + p;
					var binds = new List<byte>();
					int status = 0;
					while (p < end)
					{
						Enter(req, ref p);
						byte[] oid = Take(req, ref p);
						Take(req, ref p);
						string key = BitConverter.ToString(oid, 2).Replace("-", "");
						byte[] value;
						if (!m_Mib.TryGetValue(key, out value)) { status = 2; value = new byte[0]; }
						binds.AddRange(Tlv(0x30, Join(oid, Tlv(0x04, value))));
					}
					byte[] pdu = Tlv(0xA2, Join(id, Tlv(0x02, new byte[] { (byte)status }), Tlv(0x02, new byte[] { (byte)(status == 0 ? 0 : 1) }), Tlv(0x30, binds.ToArray())));
					byte[] res = Tlv(0x30, Join(version, community, pdu));
					m_Agent.Send(res, res.Length, from);
				}
			}
			catch (Exception) { }
		}

		static int Enter(byte[] b, ref int p) { int len = b[p + 1]; p += 2; return len; }
		static byte[] Take(byte[] b, ref int p) { int len = b[p + 1] + 2; byte[] r = new byte[len]; Array.Copy(b, p, r, 0, len); p += len; return r; }
		static byte[] Tlv(byte tag, byte[] body) { return Join(new byte[] { tag, (byte)body.Length }, body); }
		static byte[] Join(params byte[][] parts) { var l = new List<byte>(); foreach (var x in parts) l.AddRange(x); return l.ToArray(); }

		[Fact]
		public void BroadcastFindsTheAgentWithItsMacAddress()
		{
			Snmp snmp = new Snmp();
			var found = new List<string>();
			snmp.SearchCallback += (s, e) => { lock (found) found.Add(e.deviceInfo.IPAddress + " " + e.deviceInfo.MacAddress); return 0; };
			snmp.BroadCastTime = 1500;
			snmp.Port = Port;
			bool result = false;
			Assert.True(snmp.Broadcast(new[] { "127.0.0.1" }, "public", ref result));
			Assert.True(result);
			Assert.True(snmp.IsBroadcastRunning());
			for (int i = 0; i < 50 && snmp.IsBroadcastRunning(); i++) Thread.Sleep(100);
			Assert.False(snmp.IsBroadcastRunning());
			Assert.Equal(new[] { "127.0.0.1 00.11.22.33.44.AB" }, found);
		}

		[Fact]
		public void BroadcastCancelStopsTheSearch()
		{
			Snmp snmp = new Snmp();
			snmp.BroadCastTime = 30000;
			snmp.Port = Port;
			bool result = false;
			snmp.Broadcast(new[] { "127.0.0.1" }, "public", ref result);
			snmp.BroadcastCancel();
			for (int i = 0; i < 20 && snmp.IsBroadcastRunning(); i++) Thread.Sleep(100);
			Assert.False(snmp.IsBroadcastRunning());
		}

		[Fact]
		public void PingCheckOidsReadsTextAndGivesNothingWithoutAnswer()
		{
			Snmp snmp = new Snmp();
			snmp.Port = Port;
			snmp.SessionTime = 300000;
			Assert.Equal("printer1", snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.1.5.0"));
			Assert.Equal("00.11.22.33.44.AB", snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.2.2.1.6.1"));
			Assert.Null(snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.1.6.0"));
			m_Agent.Close();
			Assert.Null(snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.1.5.0"));
		}
	}
}
