// Stand-in for the farm's controllers (a device): one folder per controller, laid out as the
// gateway stand-in (stubs/GatewayCommService) keeps them, so that both reach one simulated farm.
//   {farm}/{unit}/            the unit is on the line when its folder exists
//   {farm}/{unit}/unit.txt    "type subtype bigendian(0|1) protocol-version" (all 0 when missing)
//   {farm}/{unit}/{cmd}.bin   the command's table; its length is the command size, and it keeps
//                             what is written to it
// Lay writes a unit of one of the families the engine tells apart (Families), its tables zero-filled.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ControllerSimulator
{
    public class Unit
    {
        public byte Id, Type, SubType, ProtocolVersion;
        public bool BigEndian;
        public string Folder;
    }

    public class Farm
    {
        private readonly string m_folder;

        static readonly byte[] Signatures = { 0, 0x50, 0x8F, 0x5D, 1, 0x50, 0x8F, 0x5D, 2, 0x50, 0x8F, 0x5D, 3, 0x50, 0x8F, 0x5D };
        static readonly int[] Ac2000 = { 21, 56, 23, 220, 25, 1, 49, 3, 50, 38, 2, 12, 52, 4, 18, 28, 10, 140, 38, 70 };

        // Each family as the engine's ping and scan read it: its unit.txt (the ping's unit type and byte
        // order), its version (command 1: UInt16 sub type << 8 | memory version, then UInt32 major << 16 |
        // minor << 8 | revision, in the unit's byte order), then the tables (command, bytes) it reads at
        // the scan and on the main screen, in the sizes of ControllersCommands.DB or, where the engine
        // asks the unit for the size, any. The signatures (4) are four DOS date-times.
        public static readonly Dictionary<string, Tuple<string, byte[], Dictionary<int, int>>> Families = new Dictionary<string, Tuple<string, byte[], Dictionary<int, int>>>
        {
            // sub type 4 (virtual type 1104), memory version 11, 8.1.0; configuration (14), IO map (28),
            // device groups (33, 35), installation (144), the web cache's signatures (43, 267), the
            // dashboard (261) and overview (260), time (93) with date (92), growth day (11), flock (13),
            // new flock (94), the security user (266), what the operator confirms (262, 265, 319) and the
            // daily history's header (339: signatures and last record index, zeros for no record yet)
            { "PlatinumPro", Family("20 0 0 5", Version(4, 11, 8, 1, 0, false), new[] { 4, 16, 14, 1024, 28, 1024, 33, 1024, 35, 1024, 144, 1024, 43, 1024, 261, 1024, 260, 1024, 267, 1024,
                93, 16, 92, 16, 11, 16, 13, 16, 94, 16, 18, 16, 266, 16, 262, 16, 265, 10, 319, 2, 339, 12 }) },
            // 7.5.0: relay layout (21), system variables (23), flock number (25), communication settings
            // (49), main screen (50), alarms (2), time (52), configuration (18), temperature curve (10), foggers (38)
            { "AC2000Broiler", Family("2 0 1 5", Version(0, 0, 7, 5, 0, true), Ac2000) },
            { "AC2000Breeder", Family("3 0 1 5", Version(0, 0, 7, 5, 0, true), Ac2000) },
            // 7.5.0: set up by table 53 (from 7.3), its main screen (44), time (43), date (19), growth day
            // (17); the alarms (2) of these last three families
            { "RSW2", Family("4 0 1 5", Version(0, 0, 7, 5, 0, true), new[] { 53, 4, 44, 32, 43, 2, 19, 4, 17, 2, 2, 12 }) },
            // 3.0.0 (configuration from 3): system (174), output and input groups (175, 176), device map
            // (177), program (147), main screen (12, 60)
            { "Irrigation", Family("91 0 0 5", Version(0, 1, 3, 0, 0, false), new[] { 4, 16, 174, 60, 175, 60, 176, 60, 177, 60, 147, 7, 12, 90, 60, 202, 2, 12 }) },
            // 1.0.0: its setup (12) and main screen (11), and the tables read with them
            { "Smart", Family("61 0 0 5", Version(0, 0, 1, 0, 0, false), new[] { 11, 153, 12, 105, 16, 12, 19, 4, 20, 12, 21, 4, 24, 16, 26, 460, 27, 70, 2, 12 }) },
        };

        static Tuple<string, byte[], Dictionary<int, int>> Family(string attributes, byte[] version, int[] tables)
        {
            var sizes = new Dictionary<int, int>();
            for (int i = 0; i < tables.Length; i += 2) sizes[tables[i]] = tables[i + 1];
            return Tuple.Create(attributes, version, sizes);
        }

        public static byte[] Version(int subType, int memory, int major, int minor, int revision, bool bigEndian)
        {
            byte[] a = BitConverter.GetBytes((ushort)(subType << 8 | memory)), b = BitConverter.GetBytes((uint)(major << 16 | minor << 8 | revision));
            if (bigEndian) { Array.Reverse(a); Array.Reverse(b); }
            return a.Concat(b).ToArray();
        }

        /// <summary>Lays unit {id} of the family in the farm folder; the given tables are written over its own.</summary>
        public static void Lay(string folder, int id, string family, IDictionary<int, byte[]> tables = null)
        {
            var f = Families[family];
            string unit = Path.Combine(folder, id.ToString());
            Directory.CreateDirectory(unit);
            File.WriteAllText(Path.Combine(unit, "unit.txt"), f.Item1);
            File.WriteAllBytes(Path.Combine(unit, "1.bin"), f.Item2);
            foreach (var t in f.Item3) File.WriteAllBytes(Path.Combine(unit, t.Key + ".bin"), t.Key == 4 ? Signatures : new byte[t.Value]);
            foreach (var t in tables ?? new Dictionary<int, byte[]>()) File.WriteAllBytes(Path.Combine(unit, t.Key + ".bin"), t.Value);
        }

        public Farm(string folder)
        {
            m_folder = folder;
        }

        public Unit GetUnit(byte id)
        {
            string folder = Path.Combine(m_folder, id.ToString());
            if (!Directory.Exists(folder)) return null;
            string attributes = Path.Combine(folder, "unit.txt");
            byte[] f = File.Exists(attributes) ? File.ReadAllText(attributes).Split((char[])null, System.StringSplitOptions.RemoveEmptyEntries).Select(byte.Parse).ToArray() : new byte[4];
            return new Unit { Id = id, Type = f[0], SubType = f[1], BigEndian = f[2] == 1, ProtocolVersion = f[3], Folder = folder };
        }

        public byte[] ReadTable(Unit unit, int command)
        {
            string file = Path.Combine(unit.Folder, command + ".bin");
            return File.Exists(file) ? File.ReadAllBytes(file) : null;
        }

        public void WriteTable(Unit unit, int command, byte[] table)
        {
            File.WriteAllBytes(Path.Combine(unit.Folder, command + ".bin"), table);
        }
    }
}
