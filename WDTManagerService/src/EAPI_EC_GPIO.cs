/*
 * Exposes the native GPIO functions of EAPI_1.dll to managed code as static P/Invoke methods, with
 * the numeric identifiers passed as their Id argument. Pins are numbered 0 through 35 and bank
 * identifiers start at 0x00010000, so no bank value can collide with a pin value. Most calls
 * return a UInt32 status and hand data back through ref parameters, which the runtime passes as
 * pointers that the native side writes into. The class holds no state of its own.
 */
namespace WDTManagerService
{
    using global::System;
    using global::System.Runtime.InteropServices;

    public static class EAPI_EC_GPIO
    {
        // 全域常數定義
        public const uint EAPI_GPIO_ID0 = 0x00000000;
        public const uint EAPI_GPIO_ID1 = 0x00000001;
        public const uint EAPI_GPIO_ID2 = 0x00000002;
        public const uint EAPI_GPIO_ID3 = 0x00000003;
        public const uint EAPI_GPIO_ID4 = 0x00000004;
        public const uint EAPI_GPIO_ID5 = 0x00000005;
        public const uint EAPI_GPIO_ID6 = 0x00000006;
        public const uint EAPI_GPIO_ID7 = 0x00000007;
        public const uint EAPI_GPIO_ID8 = 0x00000008;
        public const uint EAPI_GPIO_ID9 = 0x00000009;
        public const uint EAPI_GPIO_ID10 = 0x0000000A;
        public const uint EAPI_GPIO_ID11 = 0x0000000B;
        public const uint EAPI_GPIO_ID12 = 0x0000000C;
        public const uint EAPI_GPIO_ID13 = 0x0000000D;
        public const uint EAPI_GPIO_ID14 = 0x0000000E;
        public const uint EAPI_GPIO_ID15 = 0x0000000F;
        public const uint EAPI_GPIO_ID16 = 0x00000010;
        public const uint EAPI_GPIO_ID17 = 0x00000011;
        public const uint EAPI_GPIO_ID18 = 0x00000012;
        public const uint EAPI_GPIO_ID19 = 0x00000013;
        public const uint EAPI_GPIO_ID20 = 0x00000014;
        public const uint EAPI_GPIO_ID21 = 0x00000015;
        public const uint EAPI_GPIO_ID22 = 0x00000016;
        public const uint EAPI_GPIO_ID23 = 0x00000017;
        public const uint EAPI_GPIO_ID24 = 0x00000018;
        public const uint EAPI_GPIO_ID25 = 0x00000019;
        public const uint EAPI_GPIO_ID26 = 0x0000001A;
        public const uint EAPI_GPIO_ID27 = 0x0000001B;
        public const uint EAPI_GPIO_ID28 = 0x0000001C;
        public const uint EAPI_GPIO_ID29 = 0x0000001D;
        public const uint EAPI_GPIO_ID30 = 0x0000001E;
        public const uint EAPI_GPIO_ID31 = 0x0000001F;
        public const uint EAPI_GPIO_ID32 = 0x00000020;
        public const uint EAPI_GPIO_ID33 = 0x00000021;
        public const uint EAPI_GPIO_ID34 = 0x00000022;
        public const uint EAPI_GPIO_ID35 = 0x00000023;
        /// <summary>
        /// Bank identifiers set bit 16 and add the bank number in the low bits, so BANK02 is
        /// 0x00010000 + 2 = 0x00010002.
        /// </summary>
        public const uint EAPI_ID_GPIO_BANK00 = 0x00010000;
        public const uint EAPI_ID_GPIO_BANK01 = 0x00010001;
        public const uint EAPI_ID_GPIO_BANK02 = 0x00010002;

        // DLL 函式引入
        [DllImport("EAPI_1.dll", EntryPoint = "EApiGPIOGetCount")]
        public static extern UInt32 EApiGPIOGetCount(ref uint pIOcount);

        /// <summary>
        /// Writes the input and output capabilities of Id into the two ref words; read them only
        /// after checking the returned status.
        /// </summary>
        [DllImport("EAPI_1.dll", EntryPoint = "EApiGPIOGetDirectionCaps")]
        public static extern UInt32 EApiGPIOGetDirectionCaps(uint Id, ref uint pInputs, ref uint pOutputs);

        /// <summary>
        /// The Bitmask chooses which bits of the addressed pin or bank the call covers, and the
        /// result comes back in pDirection.
        /// </summary>
        [DllImport("EAPI_1.dll", EntryPoint = "EApiGPIOGetDirection")]
        public static extern UInt32 EApiGPIOGetDirection(uint Id, uint Bitmask, ref uint pDirection);

        [DllImport("EAPI_1.dll", EntryPoint = "EApiGPIOSetDirection")]
        public static extern UInt32 EApiGPIOSetDirection(uint Id, uint Bitmask, uint Direction);

        /// <summary>
        /// Like the direction calls, level reads and writes take an Id plus a Bitmask, so one call
        /// can cover several bits of a bank.
        /// </summary>
        [DllImport("EAPI_1.dll", EntryPoint = "EApiGPIOGetLevel")]
        public static extern UInt32 EApiGPIOGetLevel(uint Id, uint Bitmask, ref uint pLevel);

        [DllImport("EAPI_1.dll", EntryPoint = "EApiGPIOSetLevel")]
        public static extern UInt32 EApiGPIOSetLevel(uint Id, uint Bitmask, uint Level);

        /// <summary>
        /// These board-specific calls take only an Id, with no Bitmask.
        /// </summary>
        [DllImport("EAPI_1.dll", EntryPoint = "GetNISE1220CGPI")]
        public static extern UInt32 GetNISE1220CGPI(uint Id, ref uint pLevel);

        [DllImport("EAPI_1.dll", EntryPoint = "GetNISE1220CGPO")]
        public static extern UInt32 GetNISE1220CGPO(uint Id, ref uint pLevel);

        [DllImport("EAPI_1.dll", EntryPoint = "SetNISE1220CGPO")]
        public static extern UInt32 SetNISE1220CGPO(uint Id, uint Level);

        /// <summary>
        /// Returns a bool, which P/Invoke marshals by default as a 4-byte Win32 BOOL, unlike the
        /// UInt32 status of the other calls.
        /// </summary>
        [DllImport("EAPI_1.dll", EntryPoint = "SetNISE50PG0")]
        public static extern bool SetNISE50PG0(bool PG0);

        [DllImport("EAPI_1.dll", EntryPoint = "SetNISE50PG1")]
        public static extern bool SetNISE50PG1(bool PG1);

        /// <summary>
        /// pLevel is passed by value, not by ref, so only the UInt32 return value comes back to the
        /// caller.
        /// </summary>
        [DllImport("EAPI_1.dll", EntryPoint = "GetNISE50LEDStatus")]
        public static extern UInt32 GetNISE50LEDStatus(uint pLevel);
    }
}
