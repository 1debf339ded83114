// Stand-in for the farm controllers on the serial line (a device). It answers the RNP protocol
// exactly as GalneNix.clsRNP speaks it, on one end of a socat pseudo-terminal pair, and
// keeps what is written to it in the farm folder.
// Start: mono ControllerSimulator.exe <pty path> <farm folder>   (layout in Farm.cs)
// Lay a farm: mono ControllerSimulator.exe lay <farm folder> <unit>=<family> ...   (Farm.Families)
//
// Request (18 bytes): FF 'A' 'T' 'T' 'E' link-control, then b0..b10 = address>>16, command>>8,
// request type, 0, unit, version, command low byte, direction, address low, address>>8, block
// size, then the low byte of (b0 + .. + b10 + link control).
// Answer header (6 bytes): unit, endian bit | unit type, sub-type, 0, answer, low byte of the
// sum of the five; a read answer follows it with the block and the low byte of its sum.
// A write is acknowledged twice: after its header, and after its block and checksum.
// EOT, "MAC" and anything else outside a request are dropped. An unknown unit gets no answer; a
// command the unit does not hold, or a block past its end, gets NackAdd; a bad header checksum
// NackHeader; a written block with a bad checksum NackChecksum.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GalneNix;

namespace ControllerSimulator
{
    public static class Program
    {
        // Answer codes as ProtocolError in Communication and VelvonoInterfaces names them.
        const byte AckOK = 0x01, NackAdd = 0x74, NackHeader = 0x7E, NackChecksum = 0x80;
        static readonly byte[] ATTE = RNPBytes._ATTE;

        static Farm m_farm;
        static Stream m_line;
        static readonly List<byte> m_input = new List<byte>();
        // The write whose block is awaited after its header was acknowledged.
        static Unit m_writeUnit;
        static int m_writeCommand, m_writeAddress, m_writeBlock;
        static bool m_expectData;

        public static void Main(string[] args)
        {
            if (args[0] == "lay")
            {
                foreach (string[] unit in args.Skip(2).Select(a => a.Split('='))) Farm.Lay(args[1], int.Parse(unit[0]), unit[1]);
                return;
            }
            m_farm = new Farm(args[1]);
            m_line = new FileStream(args[0], FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
            Console.WriteLine("ready " + args[0]);
            var buffer = new byte[4096];
            while (true)
            {
                int count = m_line.Read(buffer, 0, buffer.Length);
                if (count <= 0) { System.Threading.Thread.Sleep(5); continue; }
                m_input.AddRange(buffer.Take(count));
                Handle();
            }
        }

        static void Handle()
        {
            while (true)
            {
                if (m_expectData)
                {
                    if (m_input.Count < m_writeBlock + 1) return;
                    byte[] data = Take(m_writeBlock + 1);
                    m_expectData = false;
                    if (Sum(data, m_writeBlock) != data[m_writeBlock]) { Answer(m_writeUnit, NackChecksum); continue; }
                    byte[] table = m_farm.ReadTable(m_writeUnit, m_writeCommand);
                    Array.Copy(data, 0, table, m_writeAddress, m_writeBlock);
                    m_farm.WriteTable(m_writeUnit, m_writeCommand, table);
                    Answer(m_writeUnit, AckOK);
                    continue;
                }
                int start = m_input.IndexOf(0xFF);
                if (start < 0) { m_input.Clear(); return; }
                m_input.RemoveRange(0, start);
                if (m_input.Count < 18) return;
                if (!m_input.Skip(1).Take(4).SequenceEqual(ATTE)) { m_input.RemoveAt(0); continue; }
                Request(Take(18));
            }
        }

        static void Request(byte[] request)
        {
            byte linkControl = request[5];
            byte[] b = request.Skip(6).Take(11).ToArray();
            Unit unit = m_farm.GetUnit(b[4]);
            if (unit == null) return;
            if ((byte)(Sum(b, 11) + linkControl) != request[17]) { Answer(unit, NackHeader); return; }

            int command = b[1] << 8 | b[6];
            int address = b[0] << 16 | b[9] << 8 | b[8];
            int block = b[10];
            byte[] table = m_farm.ReadTable(unit, command);
            bool known = table != null;
            Console.WriteLine("unit {0} command {1} type {2} direction {3} address {4} block {5}", unit.Id, command, (Request_Type)b[2], (Data_Direction)b[7], address, block);

            switch ((Request_Type)b[2])
            {
                case Request_Type.ReqProtocolVersion:
                    Answer(unit, AckOK, Block(new[] { unit.ProtocolVersion }, 0, block));
                    return;
                case Request_Type.ReqFileLength:
                    if (!known) { Answer(unit, NackAdd); return; }
                    byte[] size = BitConverter.GetBytes(table.Length);
                    if (unit.BigEndian) Array.Reverse(size);
                    Answer(unit, AckOK, Block(size, 0, block));
                    return;
                case Request_Type.ReqDbFile:
                    // The address bytes carry a record index; records are one block long.
                    address *= block;
                    break;
            }
            if (!known) { Answer(unit, NackAdd); return; }
            if (address + block > table.Length) { Answer(unit, NackAdd); return; }
            if ((Data_Direction)b[7] == Data_Direction.UPDATE_CONTROLLER_DATA)
            {
                m_writeUnit = unit; m_writeCommand = command; m_writeAddress = address; m_writeBlock = block;
                m_expectData = true;
                Answer(unit, AckOK);
            }
            else
                Answer(unit, AckOK, Block(table, address, block));
        }

        static void Answer(Unit unit, byte answer, byte[] data = null)
        {
            var bytes = new List<byte> { unit.Id, (byte)((unit.BigEndian ? 0x80 : 0) | unit.Type), unit.SubType, 0, answer };
            bytes.Add(Sum(bytes.ToArray(), 5));
            if (data != null)
            {
                bytes.AddRange(data);
                bytes.Add(Sum(data, data.Length));
            }
            m_line.Write(bytes.ToArray(), 0, bytes.Count);
            m_line.Flush();
        }

        static byte[] Block(byte[] source, int offset, int count)
        {
            var block = new byte[count];
            Array.Copy(source, offset, block, 0, Math.Min(count, source.Length - offset));
            return block;
        }

        static byte[] Take(int count)
        {
            byte[] taken = m_input.Take(count).ToArray();
            m_input.RemoveRange(0, count);
            return taken;
        }

        static byte Sum(byte[] data, int count)
        {
            int sum = 0;
            for (int i = 0; i < count; i++) sum += data[i];
            return (byte)sum;
        }
    }
}
