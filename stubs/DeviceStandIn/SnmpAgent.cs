// The stand-in printer's SNMP agent (see Program.cs): v1/v2c GET, GETNEXT and SET on UDP over an in-memory MIB
// loaded from DeviceStandIn.mib.txt, answering senders on 127.0.0.0/8 only. Start it in a program or in a test:
// new SnmpAgent().Start(IPAddress.Loopback, 0), then Port is the UDP port it listens on (IPAddress.Any also hears
// broadcasts to 127.255.255.255).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using SnmpWire;

namespace DeviceStandIn
{
    public class SnmpAgent : IDisposable
    {
        public const string SysObjectIdOid = "1.3.6.1.2.1.1.2.0";
        const int NoSuchName = 2, BadValue = 3, NoAccess = 6, WrongType = 7, NotWritable = 17;

        readonly SortedList<string, VarBind> m_mib = new SortedList<string, VarBind>(Comparer<string>.Create(SnmpMessage.CompareOids));
        UdpClient m_udp;
        Thread m_thread;

        /// <summary>Community for GET and GETNEXT.</summary>
        public string ReadCommunity { get; set; } = "public";
        /// <summary>Community for SET (it may GET too). Requests with any other community go unanswered.</summary>
        public string WriteCommunity { get; set; } = "private";
        /// <summary>The UDP port the agent listens on, once started.</summary>
        public int Port { get; private set; }

        /// <summary>Loads the MIB from mibFile, by default DeviceStandIn.mib.txt beside this assembly.</summary>
        public SnmpAgent(string mibFile = null)
        {
            mibFile = mibFile ?? Path.Combine(Path.GetDirectoryName(typeof(SnmpAgent).Assembly.Location), "DeviceStandIn.mib.txt");
            foreach (var raw in File.ReadAllLines(mibFile))
            {
                var line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                var parts = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries);
                SetValue(parts[0], parts[1][0], parts.Length > 2 ? parts[2] : "");
            }
        }

        public string SysObjectId
        {
            get { return this[SysObjectIdOid]; }
            set { SetValue(SysObjectIdOid, 'o', value); }
        }

        /// <summary>The text of a value (OCTET STRING as text, IpAddress dotted, ...), or null for an OID the MIB lacks.</summary>
        public string this[string oid]
        {
            get { lock (m_mib) return m_mib.TryGetValue(oid, out var vb) ? SnmpMessage.ValueText(vb.Type, vb.Value) : null; }
        }

        /// <summary>The raw octets of a value, or null for an OID the MIB lacks.</summary>
        public byte[] Octets(string oid)
        {
            lock (m_mib) return m_mib.TryGetValue(oid, out var vb) ? vb.Value : null;
        }

        /// <summary>Adds or replaces an object; type is a letter of the MIB file (i, s, x, a, o, t).</summary>
        public void SetValue(string oid, char type, string text)
        {
            var vb = new VarBind { Oid = oid };
            switch (type)
            {
                case 'i': vb.Type = SnmpMessage.TagInteger; break;
                case 's': vb.Type = SnmpMessage.TagOctetString; break;
                case 'a': vb.Type = SnmpMessage.TagIpAddress; break;
                case 'o': vb.Type = SnmpMessage.TagObjectId; break;
                case 't': vb.Type = SnmpMessage.TagTimeTicks; break;
                case 'x':
                    vb.Type = SnmpMessage.TagOctetString;
                    var hex = text.Replace(" ", "");
                    vb.Value = Enumerable.Range(0, hex.Length / 2).Select(i => Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray();
                    break;
                default: throw new FormatException("unknown MIB type '" + type + "' for " + oid);
            }
            if (type != 'x') vb.Value = SnmpMessage.EncodeValue(vb.Type, text);
            lock (m_mib) m_mib[oid] = vb;
        }

        /// <summary>Listens on address:port (port 0 picks a free one; see Port) until Stop.</summary>
        public void Start(IPAddress address, int port)
        {
            m_udp = new UdpClient(new IPEndPoint(address, port));
            Port = ((IPEndPoint)m_udp.Client.LocalEndPoint).Port;
            m_thread = new Thread(Serve) { IsBackground = true, Name = "DeviceStandIn SNMP" };
            m_thread.Start(m_udp);
        }

        public void Stop()
        {
            m_udp?.Close();
            m_thread?.Join(2000);
            m_udp = null;
            m_thread = null;
        }

        public void Dispose() => Stop();

        void Serve(object state)
        {
            var udp = (UdpClient)state;
            while (true)
            {
                var from = new IPEndPoint(IPAddress.Any, 0);
                byte[] data;
                try { data = udp.Receive(ref from); }
                catch (ObjectDisposedException) { return; }
                catch (SocketException) { if (udp.Client == null) return; continue; }
                catch (NullReferenceException) { return; }   // closed before Receive began (Mono)
                if (from.Address.GetAddressBytes()[0] != 127) continue;   // answers this machine only (127.0.0.0/8)
                try
                {
                    var reply = Answer(SnmpMessage.Decode(data, data.Length));
                    if (reply != null)
                    {
                        var bytes = reply.Encode();
                        udp.Send(bytes, bytes.Length, from);
                    }
                }
                catch (FormatException) { }   // not SNMP: no answer
                catch (ObjectDisposedException) { return; }
            }
        }

        /// <summary>The response to one request, or null where an agent stays silent (unknown community or version).</summary>
        SnmpMessage Answer(SnmpMessage request)
        {
            bool v1 = request.Version == 0;
            bool write = request.Community == WriteCommunity;
            if (request.Version > 1 || (!write && request.Community != ReadCommunity)) return null;
            var response = new SnmpMessage { Version = request.Version, Community = request.Community, PduType = SnmpMessage.GetResponse, RequestId = request.RequestId };
            lock (m_mib)
            {
                for (int i = 0; i < request.VarBinds.Count && response.ErrorStatus == 0; i++)
                {
                    var vb = request.VarBinds[i];
                    VarBind found = null;
                    if (request.PduType == SnmpMessage.GetRequest)
                        m_mib.TryGetValue(vb.Oid, out found);
                    else if (request.PduType == SnmpMessage.GetNextRequest)
                        found = m_mib.Values.FirstOrDefault(x => SnmpMessage.CompareOids(x.Oid, vb.Oid) > 0);
                    else if (request.PduType == SnmpMessage.SetRequest)
                    {
                        m_mib.TryGetValue(vb.Oid, out found);
                        response.ErrorStatus = !write ? (v1 ? NoSuchName : NoAccess)
                            : found == null ? (v1 ? NoSuchName : NotWritable)
                            : found.Type != vb.Type ? (v1 ? BadValue : WrongType) : 0;
                        found = vb;
                    }
                    else return null;
                    if (response.ErrorStatus == 0 && found == null && v1) response.ErrorStatus = NoSuchName;
                    if (response.ErrorStatus != 0) response.ErrorIndex = i + 1;
                    response.VarBinds.Add(found ?? new VarBind { Oid = vb.Oid, Type = request.PduType == SnmpMessage.GetRequest ? SnmpMessage.NoSuchObject : SnmpMessage.EndOfMibView });
                }
                if (response.ErrorStatus != 0)
                    response.VarBinds = request.VarBinds;      // an error answer echoes the request's bindings
                else if (request.PduType == SnmpMessage.SetRequest)
                    foreach (var vb in request.VarBinds) m_mib[vb.Oid] = vb;
            }
            return response;
        }
    }
}
