// SNMP v1/v2c messages in BER (RFC 1157, RFC 1905): encode, decode, and the text form of each value type.
// One file shared by stubs/IPWorks (the manager side, Snmpmgr) and stubs/DeviceStandIn (the agent side);
// each project compiles it in as an internal type.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;

namespace SnmpWire
{
    /// <summary>One variable binding: the OID in dotted text, the BER tag of its value and the value's content octets.</summary>
    internal sealed class VarBind
    {
        public string Oid;
        public byte Type = SnmpMessage.TagNull;
        public byte[] Value = new byte[0];
    }

    /// <summary>
    /// Only SNMP v1 and v2c community messages are built and read here; an SNMPv3 message has a
    /// header sequence where a community string would be, so Decode throws FormatException for it.
    /// </summary>
    internal sealed class SnmpMessage
    {
        public const byte TagInteger = 0x02, TagOctetString = 0x04, TagNull = 0x05, TagObjectId = 0x06, TagSequence = 0x30;
        public const byte TagIpAddress = 0x40, TagCounter = 0x41, TagGauge = 0x42, TagTimeTicks = 0x43;
        public const byte NoSuchObject = 0x80, EndOfMibView = 0x82;
        public const byte GetRequest = 0xA0, GetNextRequest = 0xA1, GetResponse = 0xA2, SetRequest = 0xA3;

        public int Version;            // 0 = v1, 1 = v2c
        public string Community = "";
        public byte PduType;
        public int RequestId;
        public int ErrorStatus;
        public int ErrorIndex;
        public List<VarBind> VarBinds = new List<VarBind>();

        public byte[] Encode()
        {
            var binds = new MemoryStream();
            foreach (var vb in VarBinds)
                Tlv(binds, TagSequence, Concat(Tlv(TagObjectId, EncodeOid(vb.Oid)), Tlv(vb.Type, vb.Value)));
            var pdu = Concat(Tlv(TagInteger, EncodeInt(RequestId)), Tlv(TagInteger, EncodeInt(ErrorStatus)),
                             Tlv(TagInteger, EncodeInt(ErrorIndex)), Tlv(TagSequence, binds.ToArray()));
            return Tlv(TagSequence, Concat(Tlv(TagInteger, EncodeInt(Version)),
                                           Tlv(TagOctetString, Encoding.UTF8.GetBytes(Community)), Tlv(PduType, pdu)));
        }

        /// <summary>Reads one message; throws FormatException when the octets are not an SNMP v1/v2c message.</summary>
        public static SnmpMessage Decode(byte[] data, int length)
        {
            try
            {
                int pos = 0;
                var msg = new SnmpMessage();
                var body = Read(data, ref pos, length, TagSequence);
                int p = body.Item1, end = body.Item2;
                msg.Version = (int)DecodeInt(Slice(data, Read(data, ref p, end, TagInteger)));
                msg.Community = Encoding.UTF8.GetString(Slice(data, Read(data, ref p, end, TagOctetString)));
                msg.PduType = data[p];
                var pdu = Read(data, ref p, end, msg.PduType);
                p = pdu.Item1; end = pdu.Item2;
                msg.RequestId = (int)DecodeInt(Slice(data, Read(data, ref p, end, TagInteger)));
                msg.ErrorStatus = (int)DecodeInt(Slice(data, Read(data, ref p, end, TagInteger)));
                msg.ErrorIndex = (int)DecodeInt(Slice(data, Read(data, ref p, end, TagInteger)));
                var list = Read(data, ref p, end, TagSequence);
                p = list.Item1; end = list.Item2;
                while (p < end)
                {
                    var seq = Read(data, ref p, end, TagSequence);
                    int q = seq.Item1;
                    var vb = new VarBind { Oid = DecodeOid(Slice(data, Read(data, ref q, seq.Item2, TagObjectId))) };
                    vb.Type = data[q];
                    vb.Value = Slice(data, Read(data, ref q, seq.Item2, vb.Type));
                    msg.VarBinds.Add(vb);
                }
                return msg;
            }
            catch (IndexOutOfRangeException) { throw new FormatException("not an SNMP message"); }
            catch (ArgumentException) { throw new FormatException("not an SNMP message"); }
        }

        /// <summary>The content octets of a value given as text: decimal for the integer types, dotted for
        /// IpAddress and ObjectId, UTF-8 for OctetString.</summary>
        public static byte[] EncodeValue(byte type, string text)
        {
            // Tags other than the six listed, such as Counter64 (0x46, defined for SNMPv2), get
            // empty content octets here.
            switch (type)
            {
                case TagInteger: return EncodeInt(long.Parse(text));
                case TagCounter: case TagGauge: case TagTimeTicks: return EncodeInt(uint.Parse(text));
                case TagIpAddress: return IPAddress.Parse(text).GetAddressBytes();
                case TagObjectId: return EncodeOid(text);
                case TagOctetString: return Encoding.UTF8.GetBytes(text ?? "");
                default: return new byte[0];
            }
        }

        /// <summary>The text form of a value, the reverse of EncodeValue.</summary>
        public static string ValueText(byte type, byte[] value)
        {
            // Counter64, NoSuchObject, EndOfMibView and any other unlisted tag give an empty
            // string, so those cases cannot be told apart by their text.
            switch (type)
            {
                case TagInteger: return DecodeInt(value).ToString();
                case TagCounter: case TagGauge: case TagTimeTicks: return ((uint)DecodeInt(value)).ToString();
                case TagIpAddress: return new IPAddress(value).ToString();
                case TagObjectId: return DecodeOid(value);
                case TagOctetString: return Encoding.UTF8.GetString(value);
                default: return "";
            }
        }

        /// <summary>Orders OIDs arc by arc, as GETNEXT walks them.</summary>
        public static int CompareOids(string a, string b)
        {
            var x = a.Split('.'); var y = b.Split('.');
            for (int i = 0; i < Math.Min(x.Length, y.Length); i++)
            {
                int c = ulong.Parse(x[i]).CompareTo(ulong.Parse(y[i]));
                if (c != 0) return c;
            }
            return x.Length.CompareTo(y.Length);
        }

        static byte[] EncodeInt(long v)
        {
            var bytes = new List<byte>();
            do { bytes.Insert(0, (byte)v); v >>= 8; }
            while (!((v == 0 && (bytes[0] & 0x80) == 0) || (v == -1 && (bytes[0] & 0x80) != 0)));
            return bytes.ToArray();
        }

        static long DecodeInt(byte[] b)
        {
            long v = b.Length > 0 && (b[0] & 0x80) != 0 ? -1 : 0;
            foreach (var x in b) v = (v << 8) | x;
            return v;
        }

        static byte[] EncodeOid(string oid)
        {
            var arcs = oid.Trim('.').Split('.').Select(ulong.Parse).ToArray();
            var ms = new MemoryStream();
            ms.WriteByte((byte)(arcs[0] * 40 + (arcs.Length > 1 ? arcs[1] : 0)));
            for (int i = 2; i < arcs.Length; i++)
            {
                var chunk = new List<byte>();
                ulong a = arcs[i];
                do { chunk.Insert(0, (byte)((a & 0x7F) | (chunk.Count > 0 ? 0x80u : 0))); a >>= 7; } while (a != 0);
                ms.Write(chunk.ToArray(), 0, chunk.Count);
            }
            return ms.ToArray();
        }

        static string DecodeOid(byte[] b)
        {
            if (b.Length == 0) return "";
            var arcs = new List<ulong> { (ulong)(b[0] / 40), (ulong)(b[0] % 40) };
            ulong a = 0;
            for (int i = 1; i < b.Length; i++)
            {
                a = (a << 7) | (ulong)(b[i] & 0x7F);
                if ((b[i] & 0x80) == 0) { arcs.Add(a); a = 0; }
            }
            return string.Join(".", arcs);
        }

        static byte[] Tlv(byte tag, byte[] content)
        {
            var ms = new MemoryStream();
            Tlv(ms, tag, content);
            return ms.ToArray();
        }

        static void Tlv(Stream s, byte tag, byte[] content)
        {
            s.WriteByte(tag);
            int n = content.Length;
            if (n < 0x80) s.WriteByte((byte)n);
            else
            {
                var len = EncodeInt(n).SkipWhile(x => x == 0).ToArray();
                s.WriteByte((byte)(0x80 | len.Length));
                s.Write(len, 0, len.Length);
            }
            s.Write(content, 0, n);
        }

        static byte[] Concat(params byte[][] parts) => parts.SelectMany(x => x).ToArray();

        static byte[] Slice(byte[] data, Tuple<int, int> range)
        {
            var r = new byte[range.Item2 - range.Item1];
            Array.Copy(data, range.Item1, r, 0, r.Length);
            return r;
        }

        /// <summary>Reads the tag and length at pos, checks the tag, and returns the content's start and end; pos moves past it.</summary>
        static Tuple<int, int> Read(byte[] data, ref int pos, int limit, byte tag)
        {
            if (data[pos] != tag) throw new FormatException("unexpected BER tag");
            pos++;
            int len = data[pos++];
            if ((len & 0x80) != 0)
            {
                int n = len & 0x7F; len = 0;
                for (int i = 0; i < n; i++) len = (len << 8) | data[pos++];
            }
            int start = pos;
            pos += len;
            if (pos > limit || len < 0) throw new FormatException("BER length past the message");
            return Tuple.Create(start, pos);
        }
    }
}
