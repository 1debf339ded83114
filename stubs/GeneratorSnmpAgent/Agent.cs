// Stand-in for the generator's SNMP agent (a device): answers SNMP v1/v2c GETs for community "public" on 127.0.0.1
// (port 161 by default) from the values it holds (an integer, or an octet string given as hex bytes, e.g. the 64-bit
// alarm word "00 00 00 00 00 00 00 05"); an OID it does not hold gets noSuchObject.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using SnmpSharpNet;

namespace GeneratorSnmpAgent
{
    public class Agent : IDisposable
    {
        public const string Base = "1.3.6.1.4.1.41567.4.20.";
        private readonly UdpClient _socket;
        private readonly Thread _thread;
        /// <summary>OID (dotted, no leading dot) to value: a long for INTEGER, a byte[] for OCTET STRING.</summary>
        public readonly ConcurrentDictionary<string, object> Values = new ConcurrentDictionary<string, object>();

        public Agent(int port = 161)
        {
            _socket = new UdpClient(new IPEndPoint(IPAddress.Loopback, port));
            Values[Base + "30.50.0"] = 80L;   // fuel level
            Values[Base + "10.20.0"] = 2L;    // unit state: auto
            Values[Base + "30.10.0"] = 0L;    // at rest
            Values[Base + "30.20.0"] = 40L;   // oil pressure
            _thread = new Thread(Serve) { IsBackground = true };
            _thread.Start();
        }

        private void Serve()
        {
            while (true)
            {
                try
                {
                    var from = new IPEndPoint(IPAddress.Any, 0);
                    byte[] request = _socket.Receive(ref from);
                    int version, requestId, errorStatus;
                    string community;
                    List<KeyValuePair<Oid, AsnType>> bindings;
                    if (Ber.Parse(request, out version, out community, out requestId, out errorStatus, out bindings) != 0xA0 || community != "public")
                        continue;
                    var values = bindings.Select(b => Encode(b.Key.ToString())).ToList();
                    byte[] answer = Ber.Message(version, community, 0xA2, requestId, bindings.Select(b => b.Key), values);
                    _socket.Send(answer, answer.Length, from);
                }
                catch (ObjectDisposedException) { return; }
                catch (SocketException) { return; }
                catch (Exception e) { Console.Error.WriteLine(e.Message); }
            }
        }

        private byte[] Encode(string oid)
        {
            object value;
            if (!Values.TryGetValue(oid, out value)) return new byte[] { 0x80, 0x00 };
            if (value is byte[]) return Ber.Tlv(0x04, (byte[])value);
            if (value is string) return Ber.Tlv(0x04, Encoding.ASCII.GetBytes((string)value));
            return Ber.Integer(Convert.ToInt64(value));
        }

        public void Dispose() { _socket.Close(); }

        // GeneratorSnmpAgent.exe [port] [oid=value ...]   (a value of hex bytes separated by spaces is an octet string)
        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 161;
            var agent = new Agent(port);
            foreach (var pair in args.Skip(1).Select(a => a.Split(new[] { '=' }, 2)))
            {
                long number;
                agent.Values[pair[0].TrimStart('.')] = long.TryParse(pair[1], out number) ? (object)number
                    : pair[1].Split(' ').Select(h => Convert.ToByte(h, 16)).ToArray();
            }
            Console.WriteLine("Generator SNMP agent on 127.0.0.1:" + port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
