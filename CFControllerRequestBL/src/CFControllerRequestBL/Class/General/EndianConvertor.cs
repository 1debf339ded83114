/*
 * Converts 16-bit integers, 32-bit integers and 32-bit floats to and from a byte buffer at a given
 * offset, and sorts numeric controller type codes with GetBL_Type. Each getter copies two or four
 * bytes from pData into a small temporary array, reversing them when bBigEndian is true, then has
 * BitConverter interpret that array; each putter runs the same steps backwards. The unswapped
 * branches pass bytes through in BitConverter's machine order, so the swap gives true big-endian
 * only where that order is little-endian, as on common .NET platforms. Calls share no state, and
 * an offset that leaves too few bytes in pData throws.
 */
using System;
using System.Text;

namespace CFControllerRequestBL.Class.General
{
    public static class EndianConvertor
    {
        /// <summary>
        /// Controller type codes tested by GetBL_Type; only those named in its case labels produce
        /// true, so codes declared here but not listed there, such as 0x14 or 0x23, produce false
        /// like any unknown value.
        /// </summary>
        const uint CCOM_TYPE_R600 = 0x01;
        const uint CCOM_TYPE_AC2000_BROILER = 0x02;
        const uint CCOM_TYPE_AC2000_BREEDER = 0x03;
        const uint CCOM_TYPE_RSW2_BROILER = 0x04;
        const uint CCOM_TYPE_RFS6 = 0x05;
        const uint CCOM_TYPE_RSW2_BREEDER = 0x06;
        const uint CCOM_TYPE_REC6 = 0x07;
        const uint CCOM_TYPE_AC_2000HP = 0x08;
        const uint CCOM_TYPE_REC8 = 0x09;
        const uint CCOM_TYPE_RSC2 = 0x0A;
        const uint CCOM_TYPE_RIC25 = 0x0B;
        const uint CCOM_TYPE_RWMS1 = 0x0C;
        const uint CCOM_TYPE_RSC2sex = 0x0D;
        const uint CCOM_TYPE_REC12 = 0x0E;
        const uint CCOM_TYPE_REC16 = 0x0F;
        const uint CCOM_TYPE_AC600NEW = 0x10;
        const uint CCOM_TYPE_REC16R = 0x11;
        const uint CCOM_TYPE_RLC1 = 0x12;
        const uint CCOM_TYPE_PP_BROILER = 0x14;
        const uint CCOM_TYPE_PP_BREEDER = 0x15;
        const uint CCOM_TYPE_PP_2_23_r12 = 0x17;
        const uint CCOM_TYPE_RSW2B_BREEDER = 0x1D;
        const uint CCOM_TYPE_AC2000PLUS_BREEDER = 0x1E;
        const uint CCOM_TYPE_AC2000PLUS_BROILER = 0x1F;
        const uint CCOM_TYPE_MASTER = 0x23;
        const uint CCOM_TYPE_Center = 0x24;
        const uint CCOM_TYPE_PIG_GUARD_PLUS = 0x25;
        const uint CCOM_TYPE_SUPER_GUARD_PLUS = 0x26;
        const uint CCOM_TYPE_PIG_GUARD = 0x27;
        const uint CCOM_TYPE_SUPER_GUARD = 0x28;
        const uint CCOM_TYPE_NATURAL_CENTER = 0x29;
        const uint CCOM_TYPE_NATURAL_MASTER = 0x2A;
        const uint CCOM_TYPE_SG80 = 0x2B;
        const uint CCOM_TYPE_PIG_GUARD_PLUS_PRECISION = 0x2C;
        const uint CCOM_TYPE_SUPER_GUARD_PLUS_PRECISION = 0x2D;
        const uint CCOM_TYPE_RSW_PIGS = 0x32;
        const uint CCOM_TYPE_REC8R_BRAZIL = 0x33;
        const uint CCOM_TYPE_SMART_3A = 0x34;
        const uint CCOM_TYPE_SMART_4A = 0x35;
        const uint CCOM_TYPE_AQUA_FEED = 0x3C;
        const uint CCOM_TYPE_8015 = 0x3D;
        const uint CCOM_TYPE_8020 = 0x3E;
        const uint CCOM_TYPE_NMC_CLIMATE = 0x51;
        const uint CCOM_TYPE_NMC_CLIMATE_PRO = 0x52;
        const uint CCOM_TYPE_NMC_15 = 0x5A;
        const uint CCOM_TYPE_NMC_Irrigation_64_Pro_DC = 0x5B;
        const uint CCOM_TYPE_NMC_JUNIOR_XA = 0x5C;
        const uint CCOM_TYPE_VELVONO_GENERIC = 0x63;
        const uint CCOM_TYPE_COMMUNICATOR = 0x7F;

        /// <summary>
        /// Returns true when nControllerType matches one of the grouped case labels and false
        /// otherwise, with no error for unknown codes; for example 0x0B passes, while 0x15 falls to
        /// default.
        /// </summary>
        public static bool GetBL_Type(uint nControllerType)
        {
            bool bType = false;
            switch (nControllerType)
            {
                case CCOM_TYPE_R600:
                case CCOM_TYPE_AC2000_BROILER:
                case CCOM_TYPE_AC2000_BREEDER:
                case CCOM_TYPE_RSW2_BROILER:
                case CCOM_TYPE_RFS6:
                case CCOM_TYPE_RSW2_BREEDER:
                case CCOM_TYPE_REC6:
                case CCOM_TYPE_AC_2000HP:
                case CCOM_TYPE_REC8:
                case CCOM_TYPE_RSC2:
                case CCOM_TYPE_RIC25:
                case CCOM_TYPE_RWMS1:
                case CCOM_TYPE_RSC2sex:
                case CCOM_TYPE_REC12:
                case CCOM_TYPE_REC16:
                case CCOM_TYPE_AC600NEW:
                case CCOM_TYPE_REC16R:
                case CCOM_TYPE_RLC1:
                case CCOM_TYPE_PP_2_23_r12:
                case CCOM_TYPE_RSW2B_BREEDER:
                case CCOM_TYPE_AC2000PLUS_BREEDER:
                case CCOM_TYPE_AC2000PLUS_BROILER:
                case CCOM_TYPE_PIG_GUARD_PLUS_PRECISION:
                case CCOM_TYPE_SUPER_GUARD_PLUS_PRECISION: bType = true;break;
                default: bType = false;break;
            }
            return bType;
        }

        /// <summary>
        /// Reads pData[offset] through pData[offset + 3] as an IEEE 754 single; with bBigEndian the
        /// bytes are reversed first, so 3F 80 00 00 yields 1.0f.
        /// </summary>
        public static float Get_float32_BL(byte[] pData, int offset, bool bBigEndian)
        {
            byte[] p;
            p = new byte[4];
            if (bBigEndian == true)
            {
                p[0] = pData[offset + 3]; p[1] = pData[offset + 2]; p[2] = pData[offset + 1]; p[3] = pData[offset];
            }
            else
            {
                p[0] = pData[offset]; p[1] = pData[offset + 1]; p[2] = pData[offset + 2]; p[3] = pData[offset + 3];
            }
            return BitConverter.ToSingle(p,0);
        }

        /// <summary>
        /// Same four-byte read but returns a signed Int32, so big-endian FF FF FF FE gives -2 and
        /// 00 00 01 00 gives 256.
        /// </summary>
        public static Int32 Get_uint32_BL(byte[] pData, int offset, bool bBigEndian)
        {
            byte[] p;
            p = new byte[4];
            if (bBigEndian == true)
            {
                p[0] = pData[offset + 3]; p[1] = pData[offset + 2]; p[2] = pData[offset + 1]; p[3] = pData[offset];
            }
            else
            {
                p[0] = pData[offset]; p[1] = pData[offset + 1]; p[2] = pData[offset + 2]; p[3] = pData[offset + 3];
            }
            return BitConverter.ToInt32(p, 0);
        }

        /// <summary>
        /// Two-byte read returning a signed Int16: big-endian 01 02 gives 258 and 80 00 gives
        /// -32768; offset + 1 must lie inside pData.
        /// </summary>
        public static Int16 Get_uint16_BL(byte[] pData, int offset, bool bBigEndian)
        {//short
            byte[] p;
            p = new byte[2];
            
            if (bBigEndian == true)
            {
                p[0] = pData[offset + 1]; p[1] = pData[offset];
            }
            else
            {
                p[0] = pData[offset]; p[1] = pData[offset + 1];
            }
            return BitConverter.ToInt16(p, 0);
        }
        
        /// <summary>
        /// Writes val into pData[offset] and pData[offset + 1] and leaves all other bytes alone:
        /// 0x1234 becomes 12 34 when bBigEndian is true and 34 12 otherwise.
        /// </summary>
        public static void Put_uint16_LB(UInt16 val, int offset, byte[] pData, bool bBigEndian)
        {
            byte[] p;
            
            p = new byte[2];

            // GetBytes returns val in machine order; copying it into p lets both branches index a
            // fixed two-byte array.
            Buffer.BlockCopy(BitConverter.GetBytes(val), 0, p, 0, 2);
            if (bBigEndian == true)
            {
                pData[offset] = p[1];
                pData[offset + 1] = p[0];
            }
            else
            {
                // BlockCopy throws an ArgumentException if fewer than two bytes remain at offset,
                // whereas the big-endian branch throws IndexOutOfRangeException.
                Buffer.BlockCopy(p, 0, pData, offset, 2);
            }   
        }

        /// <summary>
        /// Four-byte write of an unsigned value: 0x01020304 lands as 01 02 03 04 when bBigEndian is
        /// true and 04 03 02 01 otherwise.
        /// </summary>
        public static void Put_uint32_LB(uint val, int offset, byte[] pData, bool bBigEndian)
        {
            byte[] p;
            p = new byte[4];
            Buffer.BlockCopy(BitConverter.GetBytes(val), 0, p, 0, 4);
            if (bBigEndian == true)
            {
                pData[offset] = p[3];
                pData[offset + 1] = p[2];
                pData[offset + 2] = p[1];
                pData[offset + 3] = p[0];
            }
            else
            {
                Buffer.BlockCopy(p, 0, pData, offset, 4);
            }         
        }

        /// <summary>
        /// Stores the bit pattern of val and undoes Get_float32_BL called with the same flag: 1.0f
        /// written big-endian gives 3F 80 00 00, which reads back as 1.0f.
        /// </summary>
        public static void Put_float_LB(float val, int offset, byte[] pData, bool bBigEndian)
        {
            byte[] p;


            // Get the val into temp
            p = new byte[4];


            Buffer.BlockCopy(BitConverter.GetBytes(val), 0, p, 0, 4);
            if (bBigEndian == true)
            {
                pData[offset] = p[3];
                pData[offset + 1] = p[2];
                pData[offset + 2] = p[1];
                pData[offset + 3] = p[0];
            }
            else
            {
                Buffer.BlockCopy(p, 0, pData, offset, 4);
            }         
        }

    }
}
