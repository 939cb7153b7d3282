/*
 * Starts a fresh SNMP agent on loopback for each test, points Snmp at the agent's port, and stops
 * the agent on disposal. Covers discovery through SearchCallback, cancelling a search, and
 * single-OID reads.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Threading;
using DeviceStandIn;
using DRADEVIO.OpenAPISDK.BaseLayer.Discovery;
using Xunit;

namespace DRADEVIO.OpenAPISDK.Tests
{
	/// <summary>
	/// Snmp against the stand-in printer's SNMP agent on a free UDP port of 127.0.0.1.
	/// </summary>
	public class SnmpTests : IDisposable
	{
		readonly SnmpAgent m_Agent = new SnmpAgent();

		public SnmpTests()
		{
			// Port 0 lets the system pick a free UDP port, which is read back through
			// m_Agent.Port.
			m_Agent.Start(IPAddress.Loopback, 0);
		}

		public void Dispose()
		{
			m_Agent.Stop();
		}

		[Fact]
		public void BroadcastFindsTheAgentWithItsMacAddress()
		{
			Snmp snmp = new Snmp();
			var found = new List<string>();
			// The callback may run off the test thread, so the list is locked before each add.
			snmp.SearchCallback += (s, e) => { lock (found) found.Add(e.deviceInfo.IPAddress + " " + e.deviceInfo.MacAddress); return 0; };
			snmp.BroadCastTime = 1500;
			snmp.Port = m_Agent.Port;
			bool result = false;
			Assert.True(snmp.Broadcast(new[] { "127.0.0.1" }, "public", ref result));
			Assert.True(result);
			// Broadcast returns at once while the search keeps running, so it is still active
			// here.
			Assert.True(snmp.IsBroadcastRunning());
			for (int i = 0; i < 50 && snmp.IsBroadcastRunning(); i++) Thread.Sleep(100);
			Assert.False(snmp.IsBroadcastRunning());
			// Exactly one entry means the agent was reported once, with its IP address and MAC
			// address.
			Assert.Equal(new[] { "127.0.0.1 02.00.00.00.00.01" }, found);
		}

		[Fact]
		public void BroadcastCancelStopsTheSearch()
		{
			Snmp snmp = new Snmp();
			// 30 s is far longer than the 2 s polling below, so only the cancel can end the search
			// in time.
			snmp.BroadCastTime = 30000;
			snmp.Port = m_Agent.Port;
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
			snmp.Port = m_Agent.Port;
			snmp.SessionTime = 300000;
			Assert.Equal("standin", snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.1.5.0"));
			Assert.Equal("02.00.00.00.00.01", snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.2.2.1.6.1"));
			Assert.Equal("127.0.0.1", snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"));
			// An unknown OID and a wrong community both give null, as does an agent that no longer
			// answers.
			Assert.Null(snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.1.99.0"));
			Assert.Null(snmp.PingCheckOids("127.0.0.1", "other", "1.3.6.1.2.1.1.5.0"));
			m_Agent.Stop();
			Assert.Null(snmp.PingCheckOids("127.0.0.1", "public", "1.3.6.1.2.1.1.5.0"));
		}
	}
}
