/*
 * Mirrors a native file-attribute record as sequential-layout structs: three 32-bit fields plus
 * two bytes. It also defines a device status enum and helpers that fill the struct from raw bytes
 * and render it as text.
 */
using System;
using System.Runtime.InteropServices;

using CommunicatorIICommon;

namespace NET_Wrapper.Embedded
{
    [StructLayout(LayoutKind.Sequential)] public struct T_BASE_FILE_ATTRIBUTES { public UInt32 size, timedate, CRC_VAL; }
    /// <summary>
    /// WrapperClass.FileAttributes sizes its request with Marshal.SizeOf of this struct, so any
    /// trailing alignment padding counts, not just the 14 bytes parsed below.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)] public struct T_FILE_ATTRIBUTES { public T_BASE_FILE_ATTRIBUTES bfa; public Byte CustomSize, CustomData; }

    public enum DEVICE_STATUS : byte
    {
        DS_UNKNOWN = 0,
        DS_SET_DISCONNECTED = 1,
        DS_DISCONNECTED = 2,
        DS_CONNECTED = 3,
        DS_SET_CONNECTED = 4,
    }

    public static class FileAttributesExtensions
    {
        /// <summary>
        /// Needs at least 4 bytes, or BitConverter throws. With 4 to 11 bytes only size is filled;
        /// 12 or 13 bytes add timedate and CRC_VAL; 14 or more also fill the custom bytes. Extra
        /// bytes are ignored.
        /// </summary>
        public static T_FILE_ATTRIBUTES ByteArrayToStructure(byte[] bytes)
        {
            Int32 i32Size = BitConverter.ToInt32(bytes, 0);

            T_FILE_ATTRIBUTES fa, s_fa = new T_FILE_ATTRIBUTES();
            fa = s_fa;
            // The unchecked cast keeps the bit pattern, so an Int32 of -1 becomes 4294967295.
            fa.bfa.size = unchecked((UInt32)i32Size);
            if (bytes.Length >= 12)
            {
                fa.bfa.timedate = BitConverter.ToUInt32(bytes, 4);
                fa.bfa.CRC_VAL = BitConverter.ToUInt32(bytes, 8);
            }
            if (bytes.Length >= 14)
            {
                fa.CustomSize = bytes[12];
                fa.CustomData = bytes[13];
            }

            return fa;
        }

        /// <summary>
        /// For size 10, timedate 5, CRC 7 and custom bytes 1 and 2, this yields "(fa (bfa,
        /// CustomSize, CustomData) = ((size, timedate, CRC_VAL) = (10, 5, 7), 1, 2)".
        /// </summary>
        public static string ConvertToString(this T_FILE_ATTRIBUTES fa)
        {
            string s_ba, ret;

            s_ba = string.Format("(size, timedate, CRC_VAL) = ({0}, {1}, {2})",
                fa.bfa.size, fa.bfa.timedate, fa.bfa.CRC_VAL);

            ret = string.Format("(fa (bfa, CustomSize, CustomData) = ({0}, {1}, {2})", s_ba, fa.CustomSize, fa.CustomData);
            return ret;
        }
    }
}
