// Stand-in for the farm's controllers (a device): one folder per controller, laid out as the
// gateway stand-in (stubs/GatewayCommService) keeps them, so that both reach one simulated farm.
//   {farm}/{unit}/            the unit is on the line when its folder exists
//   {farm}/{unit}/unit.txt    "type subtype bigendian(0|1) protocol-version" (all 0 when missing)
//   {farm}/{unit}/{cmd}.bin   the command's table; its length is the command size, and it keeps
//                             what is written to it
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
