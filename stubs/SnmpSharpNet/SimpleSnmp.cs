// Stand-in for the SnmpSharpNet library (not served by the registry): a real SNMP v1/v2c GET over UDP,
// BER-encoded by hand, with only the members that CommunicatorII calls (SimpleSnmp, Oid, AsnType, SnmpVersion).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace SnmpSharpNet
{
    public enum SnmpVersion { Ver1 = 0, Ver2 = 1 }

    /// <summary>An object identifier, equal to another of the same numbers.</summary>
    public class Oid
    {
        private uint[] _ids = new uint[0];
        public Oid(string value) { Set(value); }
        internal Oid(uint[] ids) { _ids = ids; }
        public void Set(string value)
        {
            _ids = value.Split(new[] { '.' }, StringSplitOptions.RemoveEmptyEntries).Select(uint.Parse).ToArray();
        }
        internal uint[] Ids => _ids;
        public override string ToString() => string.Join(".", _ids);
        public override bool Equals(object obj) => obj is Oid other && other._ids.SequenceEqual(_ids);
        public override int GetHashCode() => ToString().GetHashCode();
    }

    /// <summary>A value of a variable binding: an integer, counter or gauge as its number, an octet string as its text
    /// (or its bytes in hex, space separated, where it is not printable).</summary>
    public class AsnType
    {
        public byte Type { get; }
        public byte[] Value { get; }
        internal AsnType(byte type, byte[] value) { Type = type; Value = value; }
        public override string ToString()
        {
            switch (Type)
            {
                case 0x02: // INTEGER: signed
                    long signedValue = (Value.Length > 0 && (Value[0] & 0x80) != 0) ? -1 : 0;
                    foreach (var b in Value) signedValue = (signedValue << 8) | b;
                    return signedValue.ToString();
                case 0x41: case 0x42: case 0x43: case 0x46: // Counter32, Gauge32, TimeTicks, Counter64: unsigned
                    ulong unsignedValue = 0;
                    foreach (var b in Value) unsignedValue = (unsignedValue << 8) | b;
                    return unsignedValue.ToString();
                case 0x04: // OCTET STRING
                    if (Value.All(b => b >= 0x20 && b < 0x7F)) return Encoding.ASCII.GetString(Value);
                    return string.Join(" ", Value.Select(b => b.ToString("X2")));
                case 0x40: // IpAddress
                    return string.Join(".", Value);
                case 0x06:
                    return Ber.DecodeOid(Value).ToString();
                default:
                    return "Null";
            }
        }
    }

    public class SimpleSnmp
    {
        private readonly IPEndPoint _peer;
        private readonly string _community;
        private int _requestId = new Random().Next(1, int.MaxValue / 2);
        public int Timeout { get; set; } = 2000;
        public int Retry { get; set; } = 1;
        public bool Valid { get; }

        public SimpleSnmp(string peerName, int peerPort, string community)
        {
            _community = community;
            IPAddress address;
            if (!IPAddress.TryParse(peerName ?? string.Empty, out address))
            {
                try { address = Dns.GetHostAddresses(peerName).FirstOrDefault(); } catch (Exception) { address = null; }
            }
            Valid = address != null && !string.IsNullOrEmpty(community);
            if (Valid) _peer = new IPEndPoint(address, peerPort);
        }

        /// <summary>GET of the given OIDs; null when no answer came or the agent answered with an error.</summary>
        public Dictionary<Oid, AsnType> Get(SnmpVersion version, string[] oidList)
        {
            if (!Valid) return null;
            int requestId = ++_requestId;
            byte[] request = Ber.Message((int)version, _community, 0xA0, requestId, oidList.Select(o => new Oid(o)));
            using (var client = new UdpClient(_peer.AddressFamily))
            {
                client.Client.ReceiveTimeout = Timeout;
                for (int attempt = 0; attempt <= Retry; attempt++)
                {
                    client.Send(request, request.Length, _peer);
                    try
                    {
                        var from = new IPEndPoint(IPAddress.Any, 0);
                        byte[] answer = client.Receive(ref from);
                        return Ber.ParseResponse(answer, requestId);
                    }
                    catch (SocketException) { }
                }
            }
            return null;
        }
    }

    /// <summary>The BER encoding of SNMP messages.</summary>
    public static class Ber
    {
        public static byte[] Tlv(byte type, byte[] content)
        {
            var stream = new MemoryStream();
            stream.WriteByte(type);
            if (content.Length < 0x80) stream.WriteByte((byte)content.Length);
            else
            {
                var length = BitConverter.GetBytes(content.Length).Reverse().SkipWhile(b => b == 0).ToArray();
                stream.WriteByte((byte)(0x80 | length.Length));
                stream.Write(length, 0, length.Length);
            }
            stream.Write(content, 0, content.Length);
            return stream.ToArray();
        }

        public static byte[] Integer(long value)
        {
            var bytes = BitConverter.GetBytes(value).Reverse().ToList();
            while (bytes.Count > 1 && ((bytes[0] == 0 && (bytes[1] & 0x80) == 0) || (bytes[0] == 0xFF && (bytes[1] & 0x80) != 0)))
                bytes.RemoveAt(0);
            return Tlv(0x02, bytes.ToArray());
        }

        public static byte[] EncodeOid(Oid oid)
        {
            var ids = oid.Ids;
            var stream = new MemoryStream();
            stream.WriteByte((byte)(ids[0] * 40 + (ids.Length > 1 ? ids[1] : 0)));
            foreach (var id in ids.Skip(2))
            {
                var groups = new List<byte>();
                uint rest = id;
                do { groups.Insert(0, (byte)(rest & 0x7F)); rest >>= 7; } while (rest > 0);
                for (int i = 0; i < groups.Count - 1; i++) groups[i] |= 0x80;
                stream.Write(groups.ToArray(), 0, groups.Count);
            }
            return Tlv(0x06, stream.ToArray());
        }

        public static Oid DecodeOid(byte[] content)
        {
            var ids = new List<uint> { (uint)(content[0] / 40), (uint)(content[0] % 40) };
            uint value = 0;
            foreach (var b in content.Skip(1))
            {
                value = (value << 7) | (uint)(b & 0x7F);
                if ((b & 0x80) == 0) { ids.Add(value); value = 0; }
            }
            return new Oid(ids.ToArray());
        }

        public static byte[] Sequence(byte type, params byte[][] items) => Tlv(type, items.SelectMany(i => i).ToArray());

        /// <summary>A whole message: version, community and a PDU of the given type holding the OIDs bound to the given values (NULL where none).</summary>
        public static byte[] Message(int version, string community, byte pduType, int requestId, IEnumerable<Oid> oids, IList<byte[]> values = null, int errorStatus = 0)
        {
            var bindings = oids.Select((oid, i) => Sequence(0x30, EncodeOid(oid), values != null ? values[i] : new byte[] { 0x05, 0x00 })).ToArray();
            return Sequence(0x30, Integer(version), Tlv(0x04, Encoding.ASCII.GetBytes(community)),
                Sequence(pduType, Integer(requestId), Integer(errorStatus), Integer(0), Sequence(0x30, bindings)));
        }

        /// <summary>Reads one TLV at the offset; returns its type and content and moves the offset past it.</summary>
        public static byte Read(byte[] data, ref int offset, out byte[] content)
        {
            byte type = data[offset++];
            int length = data[offset++];
            if ((length & 0x80) != 0)
            {
                int count = length & 0x7F;
                length = 0;
                for (int i = 0; i < count; i++) length = (length << 8) | data[offset++];
            }
            content = new byte[length];
            Array.Copy(data, offset, content, 0, length);
            offset += length;
            return type;
        }

        public static long ToInteger(byte[] content)
        {
            long value = (content.Length > 0 && (content[0] & 0x80) != 0) ? -1 : 0;
            foreach (var b in content) value = (value << 8) | b;
            return value;
        }

        /// <summary>Splits a message into its version, community, PDU type, request id, error status and bindings.</summary>
        public static byte Parse(byte[] message, out int version, out string community, out int requestId, out int errorStatus, out List<KeyValuePair<Oid, AsnType>> bindings)
        {
            int offset = 0;
            byte[] body, item, pdu;
            Read(message, ref offset, out body);
            offset = 0;
            Read(body, ref offset, out item); version = (int)ToInteger(item);
            Read(body, ref offset, out item); community = Encoding.ASCII.GetString(item);
            byte pduType = Read(body, ref offset, out pdu);
            offset = 0;
            Read(pdu, ref offset, out item); requestId = (int)ToInteger(item);
            Read(pdu, ref offset, out item); errorStatus = (int)ToInteger(item);
            Read(pdu, ref offset, out item);
            byte[] list;
            Read(pdu, ref offset, out list);
            bindings = new List<KeyValuePair<Oid, AsnType>>();
            offset = 0;
            while (offset < list.Length)
            {
                byte[] binding, oid, value;
                Read(list, ref offset, out binding);
                int inner = 0;
                Read(binding, ref inner, out oid);
                byte type = Read(binding, ref inner, out value);
                bindings.Add(new KeyValuePair<Oid, AsnType>(DecodeOid(oid), new AsnType(type, value)));
            }
            return pduType;
        }

        internal static Dictionary<Oid, AsnType> ParseResponse(byte[] message, int requestId)
        {
            int version, answeredId, errorStatus;
            string community;
            List<KeyValuePair<Oid, AsnType>> bindings;
            byte pduType = Parse(message, out version, out community, out answeredId, out errorStatus, out bindings);
            // noSuchObject (0x80), noSuchInstance (0x81) and endOfMibView (0x82) are no values either.
            if (pduType != 0xA2 || answeredId != requestId || errorStatus != 0 || bindings.Any(b => b.Value.Type >= 0x80 && b.Value.Type <= 0x82))
                return null;
            return bindings.ToDictionary(b => b.Key, b => b.Value);
        }
    }
}
