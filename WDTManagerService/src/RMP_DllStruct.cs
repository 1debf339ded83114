/*
 * Declares the records exchanged with native code. Each record opens with ID, Length and Client_ID
 * words, followed by sensor readings, a GPIO word or device details. As C# structs they use
 * sequential layout, so fields are marshalled in declaration order.
 */
using System;
using System.Runtime.InteropServices;

namespace WDTManagerService
{
    /// <summary>
    /// With default packing, the three UInt16s end at offset 6 and CPU_Temp starts at 8.
    /// HD_RuningHrs ends at 28, so DiskUsedSpace is padded to offset 32.
    /// </summary>
    public struct Sent_Client_Data
    {
        public UInt16 ID;
        public UInt16 Length;
        public UInt16 Client_ID;

        public int CPU_Temp;
        public int SYS_Temp;
        public int HD_Health;
        public int HD_TEMP;

        public UInt32 HD_RuningHrs;
        public UInt64 DiskUsedSpace;
        public UInt64 DiskFreeSpace;
        public UInt64 DiskCapacity;

        public UInt32 GPIO;
    }

    public struct Sent_Client_GPIO
    {
        public UInt16 ID;
        public UInt16 Length;
        public UInt16 Client_ID;
        public UInt32 Data;
    }

    public struct Sent_Client_Info
    {
        public UInt16 ID;
        public UInt16 Length;
        public UInt16 Client_ID;

        public UInt32 OnBoardDate;
        public UInt32 BIOSVersion;
        public UInt32 EAPIVersion;

        /// <summary>
        /// ByValTStr embeds a fixed array of SizeConst characters; longer strings are truncated to
        /// leave room for the terminator, so DeviceName holds at most 25 characters.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 26)]
        public string DeviceName;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 20)]
        public string ModelName;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 50)]
        public string OS_Type;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 20)]
        public string AdminName;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 20)]
        public string AdminPassword;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 20)]
        public string IPAddress;
    }
}
