// Stand-in for the gateway communication service's side of RNMultiCommPortAdapter's request folders (MultiPortAPI):
// GatewayStandIn hands it every "RNBL$..." file that appears in the InBox. It answers from the same
// farm folder as the controller stand-in on the serial line (stubs/ControllerSimulator/Farm.cs):
//   {farm}/{unit}/unit.txt "type subtype bigendian protocol", {farm}/{unit}/{cmd}.bin the tables,
//   and here also {farm}/{unit}/rooms.txt, the house's room numbers (none when missing). The tables
//   are answered as they lie: RNMultiCommPortAdapter reads every unit through the service little endian
//   (VelvonoNetAPI.Ping), so a unit served here is laid so (unit.txt bigendian 0).
// Request "RNBL${guid}{cmd_C}{ver_V}[{room_R}]${type}${unit}${C<<24|V<<16}${offset}${size}.req":
//   raw types: device_type, mdt (11 bytes: type, sub-type, unit, status 3 = connected, serial),
//   attribute (14 bytes: size, date, CRC, 0, 0), get, dbi (record {offset} of {size} bytes), set
//   (the request's bytes at offset); answered with "{name}.resp" in the OutBox, then
//   "{name}.complete" in the Complete folder.
//   XML types (the request is an XMLRequest, see RNMultiCommPortAdapter's GWCommAPI): COMMAND_ACTION on command 1
//   lists the houses (the units with a unit.txt, whose type it gives; an Element's folder and the
//   gateway's virtual table 0 have none), on command 0 the unit's rooms; GET answers the table as a hex "Data"
//   property, SET writes such a property; answered with "{name}.resp" in the OutBox only.
// Failures go to the Dumped folder: "{name}$ERR{code}.err" for raw requests, "{name}.err" holding
// <XMLRequest Result="ERR{code}"/> for XML, the code as ProtocolError numbers it: 119 (NackTimeout) when the unit is not on the line, 116
// (NackAdd) for a table it does not hold or a block past the table's end.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml.Linq;

namespace GatewayCommService
{
    public static class MultiPortRequests
    {
        public const string Header = "RNBL$";
        private const int NackAdd = 0x74, NackTimeout = 0x77, DeviceConnected = 3;

        private class Failure : Exception
        {
            public readonly int Code;
            public Failure(int code) { Code = code; }
        }

        public static void Serve(string path, string farm, string outBox, string complete, string dumped)
        {
            string name = Path.GetFileNameWithoutExtension(path);
            string[] parts = name.Split('$');
            string type = parts[2];
            string unitFolder = Path.Combine(farm, parts[3]);
            int command = (int)(ulong.Parse(parts[4]) >> 24);
            int offset = int.Parse(parts[5]), size = int.Parse(parts[6]);
            bool xml = type == "COMMAND_ACTION" || type == "GET" || type == "SET";
            try
            {
                if (!Directory.Exists(unitFolder) && !(xml && command == 1)) throw new Failure(NackTimeout);
                byte[] answer = xml ? Encoding(AnswerXml(ReadXml(path), type, farm, unitFolder, command, offset, size))
                                    : AnswerRaw(path, type, unitFolder, command, offset, size);
                string temporary = Path.Combine(outBox, name + ".tmp");
                File.WriteAllBytes(temporary, answer);
                File.Move(temporary, Path.Combine(outBox, name + ".resp"));
                if (!xml) File.WriteAllBytes(Path.Combine(complete, name + ".complete"), new byte[0]);
            }
            catch (Failure failure)
            {
                if (xml)
                    File.WriteAllBytes(Path.Combine(dumped, name + ".err"), Encoding(new XElement("XMLRequest", new XAttribute("Result", "ERR" + failure.Code))));
                else
                    File.WriteAllBytes(Path.Combine(dumped, name + "$ERR" + failure.Code + ".err"), new byte[0]);
            }
            File.Delete(path);
        }

        private static byte[] AnswerRaw(string path, string type, string unitFolder, int command, int offset, int size)
        {
            string[] attributes = File.Exists(Path.Combine(unitFolder, "unit.txt")) ? File.ReadAllText(Path.Combine(unitFolder, "unit.txt")).Split((char[])null, StringSplitOptions.RemoveEmptyEntries) : new[] { "0", "0" };
            switch (type)
            {
                case "device_type":
                case "mdt":
                    var metadata = new List<byte>();
                    metadata.AddRange(BitConverter.GetBytes(ushort.Parse(attributes[0])));
                    metadata.AddRange(BitConverter.GetBytes(ushort.Parse(attributes[1])));
                    metadata.AddRange(BitConverter.GetBytes(ushort.Parse(Path.GetFileName(unitFolder))));
                    metadata.Add(DeviceConnected);
                    metadata.AddRange(BitConverter.GetBytes(0u));
                    return metadata.ToArray();
                case "attribute":
                    var attribute = new byte[14];
                    BitConverter.GetBytes((uint)Table(unitFolder, command).Length).CopyTo(attribute, 0);
                    return attribute;
                case "set":
                    byte[] table = Table(unitFolder, command);
                    byte[] data = ReadWhole(path, size);
                    if (offset + size > table.Length) throw new Failure(NackAdd);
                    Array.Copy(data, 0, table, offset, size);
                    File.WriteAllBytes(Path.Combine(unitFolder, command + ".bin"), table);
                    return new byte[0];
                default: // get, dbi
                    if (type == "dbi") offset *= size;
                    return Block(Table(unitFolder, command), offset, size);
            }
        }

        private static XElement AnswerXml(XElement request, string type, string farm, string unitFolder, int command, int offset, int size)
        {
            XElement entity = request.Descendants("Entity").First();
            string requestName = (string)entity.Attribute("name");
            switch (type)
            {
                case "COMMAND_ACTION":
                    IEnumerable<XElement> found = command == 1
                        ? Directory.GetDirectories(farm).Where(folder => File.Exists(Path.Combine(folder, "unit.txt"))).Select(folder => Device("House", folder, int.Parse(Path.GetFileName(folder))))
                        : Rooms(unitFolder).Select(room => Device("Room", unitFolder, room));
                    return new XElement("XMLRequest", new XAttribute("Result", "OK"),
                        new XElement("Entity", new XAttribute("name", "Gateway"), new XElement("Entities",
                            new XElement("Entity", new XAttribute("name", requestName), new XElement("Entities", found)))));
                case "SET":
                    string hex = (string)entity.Descendants("Property").Where(p => (string)p.Attribute("name") == "Data").Select(p => p.Attribute("value")).FirstOrDefault();
                    byte[] data = Enumerable.Range(0, (hex ?? "").Length / 2).Select(i => Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray();
                    byte[] table = Table(unitFolder, command);
                    if (offset + data.Length > table.Length) throw new Failure(NackAdd);
                    Array.Copy(data, 0, table, offset, data.Length);
                    File.WriteAllBytes(Path.Combine(unitFolder, command + ".bin"), table);
                    return new XElement("XMLRequest", new XAttribute("Result", "OK"));
                default: // GET
                    byte[] block = Block(Table(unitFolder, command), offset, size);
                    return new XElement("XMLRequest", new XAttribute("Result", "OK"),
                        new XElement("Entity", new XAttribute("name", requestName), new XAttribute("ID", Path.GetFileName(unitFolder)), new XAttribute("TableID", command),
                            new XElement("Properties", new XElement("Property", new XAttribute("name", "Data"), new XAttribute("value", BitConverter.ToString(block).Replace("-", ""))))));
            }
        }

        // A house or room as ValbeTix reads it into cXMLController: one property per member.
        private static XElement Device(string kind, string unitFolder, int address)
        {
            string[] attributes = File.Exists(Path.Combine(unitFolder, "unit.txt")) ? File.ReadAllText(Path.Combine(unitFolder, "unit.txt")).Split((char[])null, StringSplitOptions.RemoveEmptyEntries) : new[] { "0", "0" };
            var properties = new Dictionary<string, object>
            {
                { "DeviceModelType", attributes[0] }, { "DeviceModelSubTypeVersion", attributes[1] }, { "DeviceAddress", address },
                { "DeviceStatus", "DS_CONNECTED" }, { "DeviceSerialNumber", 0 }, { "NumberOfRooms", Rooms(unitFolder).Count() }
            };
            return new XElement("Entity", new XAttribute("name", kind), new XAttribute("ID", address),
                new XElement("Properties", properties.Select(p => new XElement("Property", new XAttribute("name", p.Key), new XAttribute("value", p.Value)))));
        }

        private static IEnumerable<int> Rooms(string unitFolder)
        {
            string rooms = Path.Combine(unitFolder, "rooms.txt");
            return File.Exists(rooms) ? File.ReadAllText(rooms).Split((char[])null, StringSplitOptions.RemoveEmptyEntries).Select(int.Parse) : Enumerable.Empty<int>();
        }

        private static byte[] Table(string unitFolder, int command)
        {
            string file = Path.Combine(unitFolder, command + ".bin");
            if (!File.Exists(file)) throw new Failure(NackAdd);
            return File.ReadAllBytes(file);
        }

        private static byte[] Block(byte[] table, int offset, int size)
        {
            if (offset + size > table.Length) throw new Failure(NackAdd);
            return table.Skip(offset).Take(size).ToArray();
        }

        private static byte[] Encoding(XElement answer)
        {
            return System.Text.Encoding.UTF8.GetBytes(answer.ToString());
        }

        // The request may still be being written when it is seen.
        private static XElement ReadXml(string path)
        {
            for (int attempt = 0; ; attempt++)
            {
                try { return XElement.Load(path); }
                catch (Exception) when (attempt < 50) { Thread.Sleep(20); }
            }
        }

        private static byte[] ReadWhole(string path, int size)
        {
            for (int attempt = 0; ; attempt++)
            {
                byte[] data = File.ReadAllBytes(path);
                if (data.Length >= size || attempt > 50) return data;
                Thread.Sleep(20);
            }
        }
    }
}
