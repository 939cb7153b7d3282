// Stand-in for the commercial nsoftware.IPWorks component, which cannot be had here: only the members that
// parts 006 and 001 call. Snmpmgr does real SNMP v1/v2c (BER over UDP, SnmpMessage.cs); Ping and Ipinfo
// hand on to System.Net.NetworkInformation.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using SnmpWire;

namespace nsoftware.IPWorks
{
    public enum SnmpmgrSNMPVersions { snmpverV1 = 1, snmpverV2c = 2 }

    /// <summary>Value types of the objects; the values are the BER tags. The files use two generations of names.</summary>
    public enum SnmpmgrObjTypes
    {
        otInteger = 2, otOctetString = 4, otIPAddress = 0x40,
        snmptypeInteger = 2, snmptypeOctetString = 4, snmptypeObjectId = 6, snmptypeIPAddress = 0x40,
    }

    public class SnmpmgrResponseEventArgs : EventArgs
    {
        public int ErrorStatus { get; internal set; }
        public string SourceAddress { get; internal set; }
    }

    public class SnmpmgrErrorEventArgs : EventArgs { }

    public delegate void OnResponseHandler(object sender, SnmpmgrResponseEventArgs e);
    public delegate void OnErrorHandler(object sender, SnmpmgrErrorEventArgs e);

    /// <summary>An indexed property: the files write ObjId(i), ObjValue(i) ... (indexed from 1).</summary>
    public sealed class SnmpmgrObjList<T>
    {
        readonly Func<int, T> m_get; readonly Action<int, T> m_set;
        internal SnmpmgrObjList(Func<int, T> get, Action<int, T> set) { m_get = get; m_set = set; }
        public T this[int index] { get => m_get(index); set => m_set(index, value); }
    }

    /// <summary>
    /// SNMP manager. Fill ObjCount and ObjId/ObjValue/ObjType, then SendGetRequest or SendSetRequest.
    /// Timeout (seconds) above 0 blocks until the answer (OnResponse is raised inside the call) and throws when
    /// none comes in time or when a handler calls Interrupt; 0 sends and returns, the answer raising OnResponse later.
    /// The answer's varbinds replace the objects.
    /// </summary>
    public class Snmpmgr : Component
    {
        sealed class Obj { public string Id = ""; public string Text; public byte[] Bytes; public SnmpmgrObjTypes Type = (SnmpmgrObjTypes)SnmpMessage.TagNull; }

        readonly List<Obj> m_objs = new List<Obj>();
        readonly object m_lock = new object();
        UdpClient m_udp;
        int m_requestId = Environment.TickCount & 0x7FFF;
        int m_pendingId = -1;
        bool m_interrupted;

        public Snmpmgr() { }
        public Snmpmgr(IContainer container) : this() { container?.Add(this); }

        public event OnResponseHandler OnResponse;
        public event OnErrorHandler OnError;

        public string About { get; set; } = "";
        public string LocalEngineId { get; set; } = "";
        public byte[] LocalEngineIdB { get; set; } = new byte[0];
        public string RemoteEngineId { get; set; } = "";
        public byte[] RemoteEngineIdB { get; set; } = new byte[0];
        public string RemoteHost { get; set; } = "";
        public int RemotePort { get; set; } = 161;
        public string Community { get; set; } = "public";
        public SnmpmgrSNMPVersions SNMPVersion { get; set; } = SnmpmgrSNMPVersions.snmpverV2c;
        public int Timeout { get; set; } = 60;

        /// <summary>Settings such as "ShareLocalPort=True": each manager has a local UDP port of its own, so none is needed.</summary>
        public string Config(string configurationString) => "";

        public int ObjCount
        {
            get { lock (m_lock) return m_objs.Count; }
            set
            {
                lock (m_lock)
                {
                    while (m_objs.Count > value) m_objs.RemoveAt(m_objs.Count - 1);
                    while (m_objs.Count < value) m_objs.Add(new Obj());
                }
            }
        }

        public SnmpmgrObjList<string> ObjId => new SnmpmgrObjList<string>(i => At(i).Id, (i, v) => At(i).Id = v);

        public SnmpmgrObjList<string> ObjValue => new SnmpmgrObjList<string>(
            i => At(i).Text ?? SnmpMessage.ValueText((byte)At(i).Type, At(i).Bytes ?? new byte[0]),
            (i, v) => { At(i).Text = v; At(i).Bytes = null; });

        public SnmpmgrObjList<byte[]> ObjValueB => new SnmpmgrObjList<byte[]>(
            i => At(i).Bytes ?? SnmpMessage.EncodeValue((byte)At(i).Type, At(i).Text ?? ""),
            (i, v) => { At(i).Bytes = v; At(i).Text = null; });

        public SnmpmgrObjList<SnmpmgrObjTypes> ObjType => new SnmpmgrObjList<SnmpmgrObjTypes>(i => At(i).Type, (i, v) => At(i).Type = v);

        Obj At(int index)
        {
            lock (m_lock)
            {
                if (index < 1 || index > m_objs.Count) throw new ArgumentOutOfRangeException(nameof(index));
                return m_objs[index - 1];
            }
        }

        public void SendGetRequest() => Send(SnmpMessage.GetRequest);
        public void SendSetRequest() => Send(SnmpMessage.SetRequest);

        /// <summary>Stops the request under way: a blocking send throws, a pending answer is no longer reported.</summary>
        public void Interrupt()
        {
            m_interrupted = true;
            m_pendingId = -1;
        }

        void Send(byte pduType)
        {
            var request = new SnmpMessage
            {
                Version = SNMPVersion == SnmpmgrSNMPVersions.snmpverV1 ? 0 : 1,
                Community = Community ?? "",
                PduType = pduType,
                RequestId = ++m_requestId,
            };
            lock (m_lock)
                foreach (var o in m_objs)
                {
                    var vb = new VarBind { Oid = o.Id };
                    if (pduType == SnmpMessage.SetRequest)
                    {
                        vb.Type = (byte)o.Type;
                        vb.Value = o.Bytes ?? SnmpMessage.EncodeValue(vb.Type, o.Text ?? "");
                    }
                    request.VarBinds.Add(vb);
                }
            var remote = new IPEndPoint(ResolveHost(RemoteHost), RemotePort);
            if (m_udp == null) m_udp = new UdpClient(remote.AddressFamily);
            m_interrupted = false;
            m_pendingId = request.RequestId;
            var bytes = request.Encode();
            m_udp.Send(bytes, bytes.Length, remote);
            if (Timeout <= 0)
            {
                m_udp.BeginReceive(OnReceived, m_udp);
                return;
            }
            var deadline = DateTime.UtcNow.AddSeconds(Timeout);
            while (true)
            {
                var left = deadline - DateTime.UtcNow;
                if (left <= TimeSpan.Zero) throw new TimeoutException("Timeout: no SNMP response from " + RemoteHost);
                m_udp.Client.ReceiveTimeout = Math.Max(1, (int)left.TotalMilliseconds);
                var from = new IPEndPoint(IPAddress.Any, 0);
                byte[] data;
                try { data = m_udp.Receive(ref from); }
                catch (SocketException ex) when (ex.SocketErrorCode == SocketError.TimedOut || ex.SocketErrorCode == SocketError.WouldBlock) { continue; }
                catch (SocketException) { continue; }  // e.g. ICMP port unreachable: wait on until the timeout, as for silence
                if (Deliver(data, from) && m_interrupted) throw new OperationCanceledException("Interrupted");
                if (m_pendingId == -1) return;
            }
        }

        void OnReceived(IAsyncResult ar)
        {
            var udp = (UdpClient)ar.AsyncState;
            var from = new IPEndPoint(IPAddress.Any, 0);
            byte[] data;
            try { data = udp.EndReceive(ar, ref from); }
            catch (ObjectDisposedException) { return; }
            catch (SocketException) { OnError?.Invoke(this, new SnmpmgrErrorEventArgs()); return; }
            bool delivered;
            try { delivered = Deliver(data, from); }
            catch (Exception) { OnError?.Invoke(this, new SnmpmgrErrorEventArgs()); return; }   // a handler's fault must not end the program
            if (!delivered && m_pendingId != -1 && udp == m_udp)
                udp.BeginReceive(OnReceived, udp);
        }

        /// <summary>Takes an answer to the pending request into the objects and raises OnResponse; false for anything else.</summary>
        bool Deliver(byte[] data, IPEndPoint from)
        {
            SnmpMessage msg;
            try { msg = SnmpMessage.Decode(data, data.Length); }
            catch (FormatException) { return false; }
            if (msg.PduType != SnmpMessage.GetResponse || msg.RequestId != m_pendingId) return false;
            m_pendingId = -1;
            lock (m_lock)
            {
                m_objs.Clear();
                foreach (var vb in msg.VarBinds)
                    m_objs.Add(new Obj { Id = vb.Oid, Type = (SnmpmgrObjTypes)vb.Type, Bytes = vb.Value });
            }
            OnResponse?.Invoke(this, new SnmpmgrResponseEventArgs { ErrorStatus = msg.ErrorStatus, SourceAddress = from.Address.ToString() });
            return true;
        }

        internal static IPAddress ResolveHost(string host)
        {
            IPAddress address;
            if (IPAddress.TryParse(host, out address)) return address;
            var all = Dns.GetHostAddresses(host);
            return all.FirstOrDefault(a => a.AddressFamily == AddressFamily.InterNetwork) ?? all[0];
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_pendingId = -1;
                m_udp?.Close();
                m_udp = null;
            }
            base.Dispose(disposing);
        }
    }
}
