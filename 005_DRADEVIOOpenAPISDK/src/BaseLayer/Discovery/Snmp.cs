/*
 * Builds SNMP messages by hand in BER and sends them over UDP, either to many addresses to find
 * devices or as one GET to read a single MIB value. Broadcast sends one request per address, then
 * a background thread collects replies for BroadCastTime ms. That thread reports each new source
 * IP once through SearchCallback and clears the running flag when done or cancelled. PingCheckOids
 * goes through Exchange, which resends and matches replies by request ID. For v3 it first takes
 * the engineID, boots and time from a Report. Decode flattens a reply into a ten-slot array, and
 * FormatValue turns one typed value into text.
 */
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using DRADEVIO.OpenAPISDK.BaseLayer.DataModels;

namespace DRADEVIO.OpenAPISDK.BaseLayer.Discovery
{
	/// <summary>
	/// SNMPによる機器検索と MIB 値の取得（UDP, SNMP v1 コミュニティ / v3 noAuthNoPriv）
	/// </summary>
	public class Snmp
	{
		/// <summary>
		/// 検索で応答した機器ごとに呼ばれる
		/// </summary>
		public event SEARCH_CALLBACK SearchCallback;

		private int m_BroadCastTime = 10000;		// ms
		private int m_BroadCastAddressMaxNum = 0;	// 0 は制限なし
		private int m_Port = 161;
		private int m_SessionTime = 1000000;		// μs (net-snmp と同じ単位)
		private volatile bool m_Running;
		private volatile bool m_Cancel;
		/// <summary>
		/// Seeded from the tick count limited to 0–32767. NextID increments it atomically and masks
		/// the sign bit, so IDs stay non-negative.
		/// </summary>
		private int m_RequestID = Environment.TickCount & 0x7fff;

		public Snmp()
		{
		}

		#region プロパティ
		/// <summary>検索時間（ms）</summary>
		public int BroadCastTime
		{
			get { return m_BroadCastTime; }
			set { m_BroadCastTime = value; }
		}
		/// <summary>送信先アドレスの最大数</summary>
		public int BroadCastAddressMaxNum
		{
			get { return m_BroadCastAddressMaxNum; }
			set { m_BroadCastAddressMaxNum = value; }
		}
		/// <summary>SNMP の UDP ポート</summary>
		public int Port
		{
			get { return m_Port; }
			set { m_Port = value; }
		}
		/// <summary>1回の要求の応答待ち時間（μs）</summary>
		public int SessionTime
		{
			get { return m_SessionTime; }
			set { m_SessionTime = value; }
		}
		#endregion

		#region 検索
		/// <summary>
		/// SNMP v1 で検索を開始する。result は全アドレスへの送信に成功したかどうか。
		/// </summary>
		public bool Broadcast(string[] addrs, string community, ref bool result)
		{
			SnmpSendStateObject send = new SnmpSendStateObject();
			send.CommunityName = community;
			return StartBroadcast(addrs, send, false, ref result);
		}

		/// <summary>
		/// SNMP v3 (noAuthNoPriv) で検索を開始する。
		/// </summary>
		public bool Broadcast(string[] addrs, string user, string context, ref bool result)
		{
			SnmpSendStateObject send = new SnmpSendStateObject();
			send.UserName = user;
			send.ContextName = context;
			return StartBroadcast(addrs, send, true, ref result);
		}

		public bool IsBroadcastRunning()
		{
			return m_Running;
		}

		public void BroadcastCancel()
		{
			m_Cancel = true;
		}

		private bool StartBroadcast(string[] addrs, SnmpSendStateObject send, bool isV3, ref bool result)
		{
			// Returning false with result false means nothing was sent, because addrs was null or
			// a search is already running.
			if (addrs == null || m_Running)
			{
				result = false;
				return false;
			}
			ReceiveStateObject state = new ReceiveStateObject();
			state.IsVerison3 = isV3;
			state.CommunityName = send.CommunityName;
			state.UserName = send.UserName;
			state.ContextName = send.ContextName;
			// Slot 0 holds the IPv4 socket and slot 1 the IPv6 one. Each is created when first
			// needed and bound to an ephemeral port, so replies come back to it.
			Socket[] sockets = new Socket[2];
			result = true;
			int count = 0;
			foreach (string addr in addrs)
			{
				// A positive limit counts addresses tried, failed ones included. For example, a
				// limit of 2 with five addresses sends to the first two only.
				if (m_BroadCastAddressMaxNum > 0 && count >= m_BroadCastAddressMaxNum)
				{
					break;
				}
				count++;
				try
				{
					send.BroadCastAddress = addr;
					IPAddress ip = IPAddress.Parse(addr);
					int i = ip.AddressFamily == AddressFamily.InterNetworkV6 ? 1 : 0;
					if (sockets[i] == null)
					{
						sockets[i] = new Socket(ip.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
						sockets[i].EnableBroadcast = (i == 0);
						sockets[i].Bind(new IPEndPoint(i == 0 ? IPAddress.Any : IPAddress.IPv6Any, 0));
					}
					// v1 は sysDescr と ifPhysAddress.1、v3 は空の engineID で送り Report を応答とみなす
					int id = NextID();
					byte[] msg = isV3 ? EncodeV3(id, null, 0, 0, "", "", "")
						: EncodeV1(id, send.CommunityName, Oid.SYSDESCR, Oid.IFPHYADDRESS + ".1");
					sockets[i].SendTo(msg, new IPEndPoint(ip, m_Port));
				}
				catch (Exception)
				{
					// A bad address or failed send clears result, but the search still starts for
					// the other addresses.
					result = false;
				}
			}
			m_Cancel = false;
			m_Running = true;
			Thread th = new Thread(delegate() { BroadcastReceive(sockets, state); });
			th.IsBackground = true;
			th.Start();
			return true;
		}

		private void BroadcastReceive(Socket[] sockets, ReceiveStateObject state)
		{
			Hashtable found = new Hashtable();
			DateTime end = DateTime.Now.AddMilliseconds(m_BroadCastTime);
			try
			{
				while (!m_Cancel && DateTime.Now < end)
				{
					ArrayList list = new ArrayList();
					foreach (Socket s in sockets)
					{
						if (s != null) list.Add(s);
					}
					if (list.Count == 0)
					{
						break;
					}
					// Select waits up to 100000 μs (100 ms) and leaves only readable sockets in
					// list, so the deadline and cancel flag are rechecked at least that often.
					Socket.Select(list, null, null, 100000);
					foreach (Socket s in list)
					{
						EndPoint ep = new IPEndPoint(s.AddressFamily == AddressFamily.InterNetworkV6 ? IPAddress.IPv6Any : IPAddress.Any, 0);
						int len;
						try
						{
							len = s.ReceiveFrom(state.Buffer, state.BufferSize, SocketFlags.None, ref ep);
						}
						catch (SocketException)
						{
							continue;
						}
						IPAddress from = ((IPEndPoint)ep).Address;
						if (from.IsIPv4MappedToIPv6) from = from.MapToIPv4();
						string ip = from.ToString();
						object[] values = Decode(state.Buffer, len);
						// Undecodable packets and sources already reported are skipped, so each IP
						// reaches SearchCallback at most once per search.
						if (values == null || found.ContainsKey(ip))
						{
							continue;
						}
						found[ip] = ip;
						cEventArgs_Search e = new cEventArgs_Search();
						e.deviceInfo = new DeviceNetDescription();
						e.deviceInfo.IPAddress = ip;
						// Slot 4 is the type of the second var-bind, which v1 replies carry for
						// ifPhysAddress.1. The MAC is set only when errorStatus is 0.
						if (values[4] != null && (int)values[1] == 0)
						{
							e.deviceInfo.MacAddress = FormatValue((byte)values[4], (byte[])values[5]);
						}
						SEARCH_CALLBACK cb = SearchCallback;
						if (cb != null)
						{
							try { cb(this, e); }
							catch (Exception) { }
						}
					}
				}
			}
			finally
			{
				// The sockets close and the running flag clears however the loop ends, which lets
				// the next Broadcast start.
				foreach (Socket s in sockets)
				{
					if (s != null) s.Close();
				}
				m_Running = false;
			}
		}
		#endregion

		#region MIB値取得
		/// <summary>
		/// SNMP v1 GET を1回行い、値を文字列で返す。応答が無い、またはエラーの時は null。
		/// </summary>
		public string PingCheckOids(string addr, string community, string oid)
		{
			ReceiveStateObject state = new ReceiveStateObject();
			state.CommunityName = community;
			return Get(addr, state, oid);
		}

		/// <summary>
		/// SNMP v3 (noAuthNoPriv) GET を1回行い、値を文字列で返す。
		/// </summary>
		public string PingCheckOids(string addr, string user, string context, string oid)
		{
			ReceiveStateObject state = new ReceiveStateObject();
			state.IsVerison3 = true;
			state.UserName = user;
			state.ContextName = context;
			return Get(addr, state, oid);
		}

		private string Get(string addr, ReceiveStateObject state, string oid)
		{
			try
			{
				// Brackets are stripped so that a bracketed IPv6 literal parses.
				IPAddress ip = IPAddress.Parse(addr.Trim('[', ']'));
				// SessionTime is in microseconds, so the default 1000000 gives a 1000 ms wait per
				// attempt.
				state.SessionTimeout = Math.Max(1, m_SessionTime / 1000);
				using (Socket s = new Socket(ip.AddressFamily, SocketType.Dgram, ProtocolType.Udp))
				{
					state.Socket = s;
					s.Connect(new IPEndPoint(ip, m_Port));
					object[] v;
					if (state.IsVerison3)
					{
						// engineID の発見（Report の msgSecurityParameters から engineID, boots, time を得る）
						int id = NextID();
						v = Exchange(state, EncodeV3(id, null, 0, 0, "", "", ""), id);
						if (v == null) return null;
						id = NextID();
						// The second request reuses the engineID, boots and time from slots 6–8 of
						// the discovery Report.
						v = Exchange(state, EncodeV3(id, (byte[])v[6], (int)v[7], (int)v[8], state.UserName, state.ContextName, oid), id);
					}
					else
					{
						int id = NextID();
						v = Exchange(state, EncodeV1(id, state.CommunityName, oid), id);
					}
					// Slot 1 is errorStatus. A nonzero errorStatus, or a Report (0xA8) in answer
					// to the real GET, gives null instead of a value.
					if (v == null || (int)v[1] != 0 || (int)v[0] == 0xA8)
					{
						return null;
					}
					return FormatValue((byte)v[2], (byte[])v[3]);
				}
			}
			catch (Exception)
			{
				return null;
			}
		}

		private object[] Exchange(ReceiveStateObject state, byte[] msg, int requestID)
		{
			// RetryCount comes from ReceiveStateObject. Each attempt resends the same bytes and
			// waits SessionTimeout ms.
			for (int retry = 0; retry < state.RetryCount; retry++)
			{
				state.Socket.Send(msg);
				DateTime end = DateTime.Now.AddMilliseconds(state.SessionTimeout);
				while (DateTime.Now < end)
				{
					// The remaining time is recomputed on each pass, and Poll takes microseconds,
					// hence the factor of 1000.
					int wait = (int)(end - DateTime.Now).TotalMilliseconds;
					if (wait <= 0 || !state.Socket.Poll(wait * 1000, SelectMode.SelectRead)) break;
					int len;
					try
					{
						len = state.Socket.Receive(state.Buffer, state.BufferSize, SocketFlags.None);
					}
					catch (SocketException)
					{
						// ICMP port unreachable
						return null;
					}
					object[] v = Decode(state.Buffer, len);
					// A reply with a different request ID is skipped, and waiting continues until
					// the attempt's deadline.
					if (v != null && (int)v[9] == requestID)
					{
						return v;
					}
				}
			}
			return null;
		}

		private int NextID()
		{
			return Interlocked.Increment(ref m_RequestID) & 0x7fffffff;
		}
		#endregion

		#region BER
		private static byte[] Tlv(int tag, params byte[][] parts)
		{
			MemoryStream body = new MemoryStream();
			foreach (byte[] p in parts) body.Write(p, 0, p.Length);
			MemoryStream ms = new MemoryStream();
			ms.WriteByte((byte)tag);
			int len = (int)body.Length;
			// Lengths below 0x80 use the short form; otherwise 0x81 or 0x82 is followed by one or
			// two length bytes. For example, 300 bytes encode as 82 01 2C.
			if (len < 0x80) ms.WriteByte((byte)len);
			else if (len < 0x100) { ms.WriteByte(0x81); ms.WriteByte((byte)len); }
			else { ms.WriteByte(0x82); ms.WriteByte((byte)(len >> 8)); ms.WriteByte((byte)len); }
			body.WriteTo(ms);
			return ms.ToArray();
		}

		private static byte[] Int(int value)
		{
			byte[] b = BitConverter.GetBytes(value);
			Array.Reverse(b);
			// Leading 00 or FF bytes are dropped while the next byte keeps the same sign, which
			// gives the shortest two's complement. For example, 65507 (00 00 FF E3) encodes as 00
			// FF E3, and -1 as FF.
			int i = 0;
			while (i < 3 && ((b[i] == 0 && b[i + 1] < 0x80) || (b[i] == 0xff && b[i + 1] >= 0x80))) i++;
			byte[] r = new byte[4 - i];
			Array.Copy(b, i, r, 0, r.Length);
			return Tlv(0x02, r);
		}

		private static byte[] Str(string s)
		{
			return Tlv(0x04, Encoding.UTF8.GetBytes(s ?? ""));
		}

		private static byte[] ObjectId(string oid)
		{
			string[] parts = oid.Trim('.').Split('.');
			MemoryStream ms = new MemoryStream();
			// The first two arcs share one byte as 40×first+second, so 1.3 becomes 0x2B.
			ms.WriteByte((byte)(int.Parse(parts[0]) * 40 + int.Parse(parts[1])));
			for (int i = 2; i < parts.Length; i++)
			{
				uint v = uint.Parse(parts[i]);
				// Each later arc is written in base 128, most significant group first, with the
				// high bit set on every byte but the last. For example, 200 becomes 81 48.
				int shift = 28;
				while (shift > 0 && (v >> shift) == 0) shift -= 7;
				for (; shift > 0; shift -= 7) ms.WriteByte((byte)(0x80 | ((v >> shift) & 0x7f)));
				ms.WriteByte((byte)(v & 0x7f));
			}
			return Tlv(0x06, ms.ToArray());
		}

		// GetRequest PDU
		private static byte[] GetPdu(int requestID, params string[] oids)
		{
			byte[][] binds = new byte[oids.Length][];
			for (int i = 0; i < oids.Length; i++)
			{
				binds[i] = Tlv(0x30, ObjectId(oids[i]), new byte[] { 0x05, 0x00 });
			}
			// 0xA0 is GetRequest. Error status and error index go out as 0, and each var-bind
			// carries a NULL (05 00) value.
			return Tlv(0xA0, Int(requestID), Int(0), Int(0), Tlv(0x30, binds));
		}

		private static byte[] EncodeV1(int requestID, string community, params string[] oids)
		{
			return Tlv(0x30, Int(0), Str(community), GetPdu(requestID, oids));
		}

		private static byte[] EncodeV3(int requestID, byte[] engineID, int boots, int time, string user, string context, string oid)
		{
			// The USM sequence holds engineID, boots, time and user name, then empty
			// authentication and privacy parameters for noAuthNoPriv. A null engineID encodes as
			// an empty string for discovery.
			byte[] usm = Tlv(0x30, Tlv(0x04, engineID ?? new byte[0]), Int(boots), Int(time), Str(user), Str(""), Str(""));
			// Header data: the message ID equals the request ID, maximum size is 65507, flags are
			// 0x04 (reportable only) and the security model is 3 (USM).
			byte[] header = Tlv(0x30, Int(requestID), Int(65507), Tlv(0x04, new byte[] { 0x04 }), Int(3));
			// An empty oid gives a GetRequest with no var-binds, which is used for engine
			// discovery.
			byte[] scoped = Tlv(0x30, Tlv(0x04, engineID ?? new byte[0]), Str(context), oid == "" ? GetPdu(requestID) : GetPdu(requestID, oid));
			return Tlv(0x30, Int(3), header, Tlv(0x04, usm), scoped);
		}

		private static int ReadTlv(byte[] buf, ref int pos, int end, out int tag, out int len)
		{
			tag = buf[pos++];
			// When the high bit of the length byte is set, its low bits count the length bytes
			// that follow, so 81 C8 means 200.
			len = buf[pos++];
			if (len >= 0x80)
			{
				int n = len & 0x7f;
				len = 0;
				while (n-- > 0) len = (len << 8) | buf[pos++];
			}
			// A value running past end throws, and Decode turns that into null. The return is the
			// value's start while pos moves past it, so callers use pos -= len to step inside a
			// constructed value.
			if (pos + len > end) throw new InvalidDataException();
			int start = pos;
			pos += len;
			return start;
		}

		private static int ReadInt(byte[] buf, int start, int len)
		{
			// The result is sign-extended from the first byte: FF gives -1 and 00 FF gives 255.
			int v = len > 0 && buf[start] >= 0x80 ? -1 : 0;
			for (int i = 0; i < len; i++) v = (v << 8) | buf[start + i];
			return v;
		}

		/// <summary>
		/// 応答を解析する。
		/// { PDU種別, errorStatus, 1つ目の値の型, 値, 2つ目の値の型, 値, engineID, boots, time, requestID }
		/// </summary>
		private static object[] Decode(byte[] buf, int length)
		{
			try
			{
				object[] r = new object[10];
				int pos = 0, tag, len;
				// end bounds everything inside the outer SEQUENCE, and stepping pos back by len
				// moves inside it.
				int end = ReadTlv(buf, ref pos, length, out tag, out len) + len;
				pos -= len;
				int p = ReadTlv(buf, ref pos, end, out tag, out len);
				int version = ReadInt(buf, p, len);
				if (version == 3)
				{
					ReadTlv(buf, ref pos, end, out tag, out len);	// msgGlobalData
					ReadTlv(buf, ref pos, end, out tag, out len);	// msgSecurityParameters
					// up starts at the content of the security-parameters OCTET STRING, and its
					// inner SEQUENCE is entered the same way.
					int up = pos - len;
					ReadTlv(buf, ref up, pos, out tag, out len);
					up -= len;
					p = ReadTlv(buf, ref up, pos, out tag, out len);
					byte[] engineID = new byte[len];
					Array.Copy(buf, p, engineID, 0, len);
					r[6] = engineID;
					p = ReadTlv(buf, ref up, pos, out tag, out len);
					r[7] = ReadInt(buf, p, len);
					p = ReadTlv(buf, ref up, pos, out tag, out len);
					r[8] = ReadInt(buf, p, len);
					ReadTlv(buf, ref pos, end, out tag, out len);	// ScopedPDU
					pos -= len;
					ReadTlv(buf, ref pos, end, out tag, out len);	// contextEngineID
					ReadTlv(buf, ref pos, end, out tag, out len);	// contextName
				}
				else
				{
					ReadTlv(buf, ref pos, end, out tag, out len);	// community
				}
				int pduEnd = ReadTlv(buf, ref pos, end, out tag, out len) + len;
				pos -= len;
				r[0] = tag;
				// Only GetResponse (0xA2) and Report (0xA8) are decoded further; r[0] already
				// holds the tag.
				if (tag != 0xA2 && tag != 0xA8) return null;
				p = ReadTlv(buf, ref pos, pduEnd, out tag, out len);
				r[9] = ReadInt(buf, p, len);
				p = ReadTlv(buf, ref pos, pduEnd, out tag, out len);
				r[1] = ReadInt(buf, p, len);
				ReadTlv(buf, ref pos, pduEnd, out tag, out len);	// errorIndex
				int listEnd = ReadTlv(buf, ref pos, pduEnd, out tag, out len) + len;
				pos -= len;
				// At most two var-binds are kept, in slots 2–3 and 4–5. Further ones are ignored,
				// and missing ones leave null.
				for (int i = 2; i < 6 && pos < listEnd; i += 2)
				{
					ReadTlv(buf, ref pos, listEnd, out tag, out len);
					pos -= len;
					ReadTlv(buf, ref pos, listEnd, out tag, out len);	// name
					p = ReadTlv(buf, ref pos, listEnd, out tag, out len);
					byte[] value = new byte[len];
					Array.Copy(buf, p, value, 0, len);
					r[i] = (byte)tag;
					r[i + 1] = value;
				}
				return r;
			}
			catch (Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// 値を文字列にする。表示できない OCTET STRING は "00.11.22.33.44.55" の形式。
		/// NULL, noSuchObject, noSuchInstance, endOfMibView は null。
		/// </summary>
		private static string FormatValue(byte tag, byte[] value)
		{
			switch (tag)
			{
				case 0x04:
					bool printable = true;
					foreach (byte b in value)
					{
						// Only control bytes other than CR, LF and tab count as unprintable; bytes
						// 0x80 and above do not.
						if (b < 0x20 && b != '\r' && b != '\n' && b != '\t') printable = false;
					}
					if (printable)
					{
						return Encoding.UTF8.GetString(value);
					}
					// For example, bytes 00 1A FF give "00.1A.FF".
					string[] hex = new string[value.Length];
					for (int i = 0; i < value.Length; i++) hex[i] = value[i].ToString("X2");
					return string.Join(".", hex);
				case 0x06:
					StringBuilder sb = new StringBuilder();
					// This reverses ObjectId: a first byte of 0x2B gives "1.3", and later bytes
					// add 7 bits each until a byte below 0x80 ends the arc.
					sb.Append(value[0] / 40).Append('.').Append(value[0] % 40);
					long sub = 0;
					for (int i = 1; i < value.Length; i++)
					{
						sub = (sub << 7) | (uint)(value[i] & 0x7f);
						if (value[i] < 0x80) { sb.Append('.').Append(sub); sub = 0; }
					}
					return sb.ToString();
				// IpAddress (0x40) becomes dotted text. Counter32, Gauge32, TimeTicks (0x41–0x43)
				// and Counter64 (0x46) are read as unsigned big-endian numbers.
				case 0x40:
					return new IPAddress(value).ToString();
				case 0x02:
					return ReadInt(value, 0, value.Length).ToString();
				case 0x41:
				case 0x42:
				case 0x43:
				case 0x46:
					ulong u = 0;
					foreach (byte b in value) u = (u << 8) | b;
					return u.ToString();
				default:
					return null;
			}
		}
		#endregion
	}
}
