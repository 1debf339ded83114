/*
 * Turns raw controller data buffers into comma-separated text and reformats that text as times or
 * packed dates. A numeric controller type code is looked up in a fixed list to decide whether
 * multi-byte values are byte-swapped before decoding. Each public GetString call decodes one
 * property and advances a shared read cursor, so callers must call it in the same order as the
 * buffer layout. ConvertToTime then rewrites a comma-joined value list in place into clock or
 * day/month strings.
 */
using CFControllerRequestBL.Class.General;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

using NET_Wrapper.Embedded ;

namespace CFControllerRequestBL.NornetraClass
{
 

    /// <summary>
    /// Holds only static decoding helpers apart from ConvertToTime, which is an instance method and
    /// needs an object even though it keeps no fields.
    /// </summary>
    public class ConvertDataToString
    {

        #region CONTROLLERS SERIAL TYPES
        /// <summary>
        /// Numeric controller type codes. GetString parses its controller type string into a uint
        /// and compares it against these values through GetBL_Type, so the string must hold the
        /// decimal form of one of these numbers.
        /// </summary>
        public const uint CCOM_TYPE_R600 = 0x1;
        public const uint CCOM_TYPE_AC2000_BROILER = 0x2;
        public const uint CCOM_TYPE_AC2000_BREEDER = 0x3;
        public const uint CCOM_TYPE_RSW2_BROILER = 0x4;
        public const uint CCOM_TYPE_RFS6 = 0x5;
        public const uint CCOM_TYPE_RSW2_BREEDER = 0x6;
        public const uint CCOM_TYPE_REC6 = 0x7;
        public const uint CCOM_TYPE_AC_2000HP = 0x8;
        public const uint CCOM_TYPE_REC8 = 0x9;
        public const uint CCOM_TYPE_RSC2 = 0xa;
        public const uint CCOM_TYPE_RIC25 = 0xb;
        public const uint CCOM_TYPE_RWMS1 = 0xc;
        public const uint CCOM_TYPE_RSC2sex = 0xd;
        public const uint CCOM_TYPE_REC12 = 0xe;
        public const uint CCOM_TYPE_REC16 = 0xf;
        public const uint CCOM_TYPE_AC600NEW = 0x10;
        public const uint CCOM_TYPE_REC16R = 0x11;
        public const uint CCOM_TYPE_RLC1 = 0x12;

        public const uint CCOM_TYPE_PP_BROILER = 0x14;
        public const uint CCOM_TYPE_PP_BREEDER = 0x15;

        public const uint CCOM_TYPE_PP_2_23_r12 = 0x17;

        public const uint CCOM_TYPE_RSW2B_BREEDER = 0x1d;
        public const uint CCOM_TYPE_AC2000PLUS_BREEDER = 0x1e;
        public const uint CCOM_TYPE_AC2000PLUS_BROILER = 0x1f;
        public const uint CCOM_TYPE_MASTER = 0x23;
        public const uint CCOM_TYPE_Center = 0x24;
        public const uint CCOM_TYPE_PIG_GUARD_PLUS = 0x25;

        public const uint CCOM_TYPE_SUPER_GUARD_PLUS = 0x26;

        public const uint CCOM_TYPE_PIG_GUARD = 0x27;
        
        public const uint CCOM_TYPE_SUPER_GUARD = 0x28;

        public const uint CCOM_TYPE_NATURAL_CENTER = 0x29;
        public const uint CCOM_TYPE_NATURAL_MASTER = 0x2a;



        public const uint CCOM_TYPE_SG80 = 0x2B;
        public const uint CCOM_TYPE_PIG_GUARD_PLUS_PRECISION = 0x2c;
        public const uint CCOM_TYPE_SUPER_GUARD_PLUS_PRECISION = 0x2d;
        public const uint CCOM_TYPE_RSW_PIGS = 0x32;
        public const uint CCOM_TYPE_REC8R_BRAZIL = 0x33;
        public const uint CCOM_TYPE_SMART_3A = 0x34;

        public const uint CCOM_TYPE_SMART_4A = 0x35;
        public const uint CCOM_TYPE_AQUA_FEED = 0x3c;
        public const uint CCOM_TYPE_8015 = 0x3d;
        public const uint CCOM_TYPE_8020 = 0x3e;
        public const uint CCOM_TYPE_NMC_CLIMATE = 0x51;
        public const uint CCOM_TYPE_NMC_CLIMATE_PRO = 0x52;
        public const uint CCOM_TYPE_NMC_15 = 0x5a;
        public const uint CCOM_TYPE_NMC_Irrigation_64_Pro_DC = 0x5b;


        public const uint CCOM_TYPE_NMC_JUNIOR_XA = 0x5c;
        public const uint CCOM_TYPE_VELVONO_GENERIC = 0x63;
        public const uint CCOM_TYPE_COMMUNICATOR = 0x7f;

        #endregion

        #region HEADERS

        //Desc: Gets the boolean value which determines whether the controller is BIG ENDIAN or not 
        //Parameter: nControllerType - type of controller
        //Return: boolean - Returns whether the controller is Big Endian or not


        /// <summary>
        /// Returns whether the controller is of BL type or not
        /// </summary>
        /// <param name="nControllerType">Controller Type</param>
        /// <returns>BL Type or not</returns>
        private static bool GetBL_Type(uint nControllerType)
        {
            // Any code not listed below, including unknown or future codes, falls to the default
            // branch and is decoded little-endian.
            bool bIsBLType = false;

            switch (nControllerType)
            {
                // Fall-through cases share one result. Adding a type to this list switches all of
                // its multi-byte reads to the reversed byte order in the helpers below.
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
                case CCOM_TYPE_SUPER_GUARD_PLUS_PRECISION:
                    // True here makes Get_uint16_BL, Get_uint32_BL and Get_float32_BL reverse the
                    // bytes read from the buffer.
                    bIsBLType = true;
                    break;
                default:
                    bIsBLType = false;
                    break;
            }

            return bIsBLType;
        }

        #endregion

        #region DATA CONVERSION

        /// <summary>
        /// Return the floating point value from the buffer
        /// </summary>
        /// <param name="pData">Pointer to the data object</param>
        /// <param name="offset">Start Index</param>
        /// <param name="bBigEndian">Determine whether the controller is big endian or small endian</param>
        /// <returns>Floating point value</returns>
        private static float Get_float32_BL(byte[] pData, int offset, bool bBigEndian)
        {
            // A scratch copy lets the bytes be reordered without touching the caller's buffer. The
            // caller must leave at least four bytes from offset, or the indexing throws
            // IndexOutOfRangeException.
            byte[] buffer4 = new byte[4];
            // Big-endian input is reversed into the scratch buffer. For bytes 3F 80 00 00 the
            // buffer becomes 00 00 80 3F, which BitConverter reads as 1.0 on a little-endian host.
            if (bBigEndian)
            {
                buffer4[0] = pData[offset + 3];
                buffer4[1] = pData[offset + 2];
                buffer4[2] = pData[offset + 1];
                buffer4[3] = pData[offset];
            }
            else
            {

                buffer4[0] = pData[offset];
                buffer4[1] = pData[offset + 1];
                buffer4[2] = pData[offset + 2];
                buffer4[3] = pData[offset + 3];
            }

            // BitConverter follows the host byte order, so the swap above gives the correct value
            // only on a little-endian machine.
            return BitConverter.ToSingle(buffer4, 0);
        }

        /// <summary>
        /// Return the Integer value from the buffer
        /// </summary>
        /// <param name="pData">Pointer to the data object</param>
        /// <param name="offset">Start Index</param>
        /// <param name="bBigEndian">Determine whether the controller is big endian or small endian</param>
        /// <returns>Integer Value</returns>
        private static int Get_uint32_BL(byte[] pData, int offset, bool bBigEndian)
        {
            // Same byte handling as Get_float32_BL, but the four bytes are read as a signed 32-bit
            // integer. Callers needing unsigned output cast the result to uint.
            byte[] buffer4 = new byte[4];
            if (bBigEndian)
            {
                buffer4[0] = pData[offset + 3];
                buffer4[1] = pData[offset + 2];
                buffer4[2] = pData[offset + 1];
                buffer4[3] = pData[offset];
            }
            else
            {
                buffer4[0] = pData[offset];
                buffer4[1] = pData[offset + 1];
                buffer4[2] = pData[offset + 2];
                buffer4[3] = pData[offset + 3];
            }

            // For big-endian bytes 00 00 01 02 the reversed buffer 02 01 00 00 gives 258 on a
            // little-endian host.
            return BitConverter.ToInt32(buffer4, 0);
        }

        /// <summary>
        /// Return the short value from the buffer
        /// </summary>
        /// <param name="pData">Pointer to the data object</param>
        /// <param name="offset">Start Index</param>
        /// <param name="bBigEndian">Determine whether the controller is big endian or small endian</param>
        /// <returns>Short Value</returns>
        private static short Get_uint16_BL(byte[] pData, int offset, bool bBigEndian)
        {
            // Two-byte variant of the same pattern. The result is signed, so 0xFFFF comes back as
            // -1 unless the caller casts it to ushort.
            byte[] buffer2 = new byte[2];
            if (bBigEndian)
            {
                buffer2[0] = pData[offset + 1];
                buffer2[1] = pData[offset];
            }
            else
            {
                buffer2[0] = pData[offset];
                buffer2[1] = pData[offset + 1];
            }

            // For big-endian bytes 01 02 the scratch buffer holds 02 01, and ToInt16 returns 258
            // on a little-endian host.
            return BitConverter.ToInt16(buffer2, 0);
        }

        #endregion

        #region STRING CONVERSION

        /// <summary>
        /// Returns the string equivalent of known format from object
        /// </summary> 
        /// <param name="pDataObj">Pointer to the data object</param>
        /// <param name="property">Property object which holds the name , index , datatype and size of a property</param>
        /// <param name="pStartIndex">start index from where the string will be extracted</param>
        /// <param name="strControllerType">Controller Type</param>
        /// <returns></returns>
        public static string GetString(byte[] pDataObj, ControllerRequestBL.RequestsSchema.Property property, ref int pStartIndex, string strControllerType)
        {
            // Uses a comma separator and passes no translation name, so values from this path are
            // never mapped through the enum switch below. pStartIndex is passed on by reference,
            // so the caller's cursor moves past the bytes consumed.
            return GetString(pDataObj, property.Type, property.Size, null,
                 ref pStartIndex, ",", property.Name, strControllerType);
        }

        /// <summary>
        /// Returns the string equivalent of known format from object
        /// </summary> 
        /// <param name="pDataObj">Pointer to the data object</param>
        /// <param name="pType">data Type of object</param>
        /// <param name="pSize">Size of object</param>
        /// <param name="pTranslatedBy">TranlatedBy</param>
        /// <param name="pStartIndex">start index from where the string will be extracted</param>
        /// <param name="pFSeperatorVal">Seperator</param>
        /// <param name="tagName">Property Name</param>
        /// <param name="strControllerType">Controller Type</param>
        /// <returns></returns>
        private static string GetString(byte[] pDataObj, string pType, string pSize, string pTranslatedBy,
            ref int pStartIndex, string pFSeperatorVal, string tagName, string strControllerType)
        {
            // The cursor is shared across calls. Each case below advances pStartIndex by the
            // element width times count: 2 for shorts, 4 for ints and floats, 1 for bool and char.
            try
            {
                int count = 0;
                short shrData;
                int intData;
                float fVal;
                StringBuilder sb = new StringBuilder();
                bool bIsBigEndian = false;

                // An empty type string falls back to the generic code. That code is not in
                // GetBL_Type's list, so the data is read little-endian.
                if (strControllerType == string.Empty)
                    strControllerType = Convert.ToString(CCOM_TYPE_VELVONO_GENERIC);

                // The type string must be a decimal number. A null or non-numeric value makes
                // UInt32.Parse throw, and the catch block below rethrows that exception.
                bIsBigEndian = GetBL_Type(UInt32.Parse(strControllerType));

                // pSize gives the number of elements, not a byte count. "3" with type "short"
                // reads six bytes.
                if (pSize != null)
                    count = Int32.Parse(pSize);

                //Validate input
                if (pType == null || pSize == null)
                    return "";
                // A count of zero skips every loop, so the method returns an empty string and
                // leaves pStartIndex unchanged.
                switch (pType)
                {
                    #region FLOAT LIKE VALUES
                    // Fixed-point shorts are divided by the scale in the type name. A raw 2500
                    // gives 2.5 here, and 90 under short_m30_float gives 3. Output uses the
                    // invariant culture, so the decimal mark is always a period.
                    case "short_m1000_float":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            // Division happens after the signed read, so negative raw values give
                            // negative results. For example, -1500 gives -1.5.
                            fVal = (float)shrData / (float)1000.0;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            // The cursor moves even for the last element, so the next call starts
                            // right after this property.
                            pStartIndex += 2;
                        }
                        break;
                    case "short_m100_float":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)shrData / 100.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 2;
                        }
                        break;
                    case "short_m30_float":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)shrData / 30.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 2;
                        }
                        break;
                    case "short_m10_float":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)shrData / 10.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 2;
                        }
                        break;
                    // The int_* cases work like the short_* cases but read four bytes per element.
                    // A raw 12345 under int_m100_float gives 123.45, within float precision.
                    case "int_m1000_float":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)intData / 1000.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            // Four bytes per element. A count of 2 moves the cursor by 8.
                            pStartIndex += 4;
                        }
                        break;
                    case "int_m100_float":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)intData / 100.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "int_m30_float":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)intData / 30.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "int_m10_float":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            fVal = (float)intData / 10.0F;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // Plain IEEE single read with the controller's byte order. The float_f1,
                    // float_f2 and float_f3 cases below produce the same text as this one, because
                    // all of them use the default invariant float formatting.
                    case "float":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // Both letter cases of the type name are accepted by stacking the case labels.
                    case "float_f1":
                    case "float_F1":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "float_f2":
                    case "float_F2":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "float_f3":
                    case "float_F3":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // These float_m* cases multiply instead of divide. A stored 0.25 gives 250
                    // under m1000 and 15 under m60.
                    case "float_m1000_float":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian) * 1000;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "float_m100_float":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian) * (float)100.0;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "float_m60_float":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian) * 60;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // This case divides by 100. A stored 1234.0 gives 12.34.
                    case "float_div100_float":
                        for (int i = 0; i < count; i++)
                        {
                            fVal = Get_float32_BL(pDataObj, pStartIndex, bIsBigEndian) / (float)100.0;
                            sb.Append(fVal.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    #endregion
                    // The short, short int and signed short int cases read the same signed 16-bit
                    // value and print it unchanged.
                    case "short":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(shrData.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 2;
                        }

                        break;
                    case "short int":
                    case "signed short int":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(shrData.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 2;
                        }

                        break;
                    // The value is read as signed and then reinterpreted, so bytes FF FF print
                    // 65535 rather than -1.
                    case "unsigned short":
                    case "unsigned short int":
                        for (int i = 0; i < count; i++)
                        {
                            shrData = Get_uint16_BL(pDataObj, pStartIndex, bIsBigEndian);
                            // The cast to ushort keeps the bit pattern, which is what makes values
                            // above 32767 print as positive numbers.
                            sb.Append(((ushort)shrData).ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 2;
                        }
                        break;
                    // Decimal text of the signed 32-bit value. The long and signed long cases
                    // further down give identical output, since they also read four bytes.
                    case "int":
                    case "signed int":
                    case "Int32":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(intData.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // The cast to uint reinterprets the bits, so bytes FF FF FF FF print
                    // 4294967295.
                    case "unsigned int":
                    case "unsigned Int32":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(((uint)intData).ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // long is treated as a 4-byte value, matching a 32-bit controller type rather
                    // than a C# long.
                    case "long":
                    case "signed long":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(intData.ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    case "unsigned long":
                        for (int i = 0; i < count; i++)
                        {
                            intData = Get_uint32_BL(pDataObj, pStartIndex, bIsBigEndian);
                            sb.Append(((uint)intData).ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 4;
                        }
                        break;
                    // A bool is one byte and needs no byte-order handling.
                    case "bool":
                        for (int i = 0; i < count; i++)
                        {
                            // BitConverter.ToBoolean is true for any nonzero byte, and the text is
                            // "True" or "False".
                            sb.Append(BitConverter.ToBoolean(pDataObj, pStartIndex).ToString(CultureInfo.InvariantCulture));
                            if (i != (count - 1))
                                sb.Append(pFSeperatorVal);

                            pStartIndex += 1;
                        }
                        break;
                    // This loop uses absolute buffer positions instead of a counter, so the
                    // separator goes before every element except the first.
                    case "char":
                        for (int i = pStartIndex; i < (count + pStartIndex); i++)
                        {
                            byte c = pDataObj[i];
                            if (i != pStartIndex)
                                sb.Append(pFSeperatorVal);
                            // Appending a byte writes its decimal number, not a character. Bytes
                            // 41 42 give "65,66", not "AB".
                            sb.Append(c);
                        }

                        // The cursor moves by count bytes after the loop, because the loop index
                        // here is not pStartIndex itself.
                        pStartIndex += count;
                        break;
                    // An unknown type name throws. Because pStartIndex is advanced only inside the
                    // cases, it is left unchanged for this property.
                    default:
                        throw new ArgumentOutOfRangeException(tagName + "Invalid type");
                }

                string str = sb.ToString();

                // Translation runs on the whole joined string, so it parses correctly only when
                // that string is a single value or a name that Enum.Parse accepts.
                if (pTranslatedBy != null)
                {
                    switch (pTranslatedBy)
                    {
                        //========================== ENUM STATUSES ================================

                        case "Enum_DEVICE_STATUS":
                            {
                                // Enum.Parse ignores case here and accepts either a member name or
                                // its numeric text. For example, "2" becomes the name of the
                                // member with value 2.
                                str = ((DEVICE_STATUS)Enum.Parse(typeof(DEVICE_STATUS), str, true)).ToString();
                                break;
                            }

                    }
                }

                return str;
            }

            catch (Exception ex)
            {
                throw ex;
            }
        }

        #endregion

        /// <summary>
        /// Convert to time format
        /// </summary> 
        /// <param name="pStrBuilder">Passed string</param>
        /// <param name="pTimeFormat">Time formate</param> 
        public void ConvertToTime(ref StringBuilder pStrBuilder, EnumTimeFormat pTimeFormat)
        {
            // The input is expected to be the comma-joined text from GetString, parsed with the
            // invariant culture to match. An empty builder splits into one empty string, and
            // Convert.ToSingle then throws FormatException.
            List<string> strArrayValues = new List<string>(pStrBuilder.ToString().Split(','));
            // The builder is cleared and refilled in place. The caller's reference then holds the
            // formatted result, or partial text if a later value throws.
            pStrBuilder.Remove(0, pStrBuilder.Length);

            foreach (string str in strArrayValues)
            {
                switch (pTimeFormat)
                {
                    // The value is a count split by 60 into two fields. 125 gives 2 and 5, each
                    // passed through AppendLeadingZero, around a colon.
                    case EnumTimeFormat.HH_MM:
                        {
                            float inNumCount = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            // Float division is truncated by the int cast, and float % keeps the
                            // fraction before its own cast. So 125.5 gives 2 and 5.
                            int intMinutes = (int)(inNumCount / 60);
                            int intSeconds = (int)(inNumCount % 60);

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMinutes);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intSeconds);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Like HH_MM, but with a third field made from the fractional part times 60.
                    // 125.5 gives 2, 5 and 30.
                    case EnumTimeFormat.HH_MM_SS:
                        {
                            float inNumCount = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            int intMinutes = (int)(inNumCount / 60);
                            int intSeconds = (int)(inNumCount % 60);
                            // Math.Round uses banker's rounding on exact halves, so a fraction
                            // giving 30.5 rounds to 30.
                            int intFraction = (int)Math.Round((inNumCount - Math.Floor(inNumCount)) * 60);

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMinutes);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intSeconds);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intFraction);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Here the whole part is the first field and the fraction becomes the second,
                    // so the value is read as minutes. 3.25 gives 3 and 15.
                    case EnumTimeFormat.MM_SS:
                        {
                            float inNumCount = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            int intMinutes = (int)(inNumCount);
                            int intSeconds = (int)Math.Round((inNumCount - Math.Floor(inNumCount)) * 60);

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMinutes);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intSeconds);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // The integer holds bit fields: day in bits 0 to 4 and month in bits 5 to 8.
                    // 110 is 3 shifted left by 5 plus 14, giving day 14 and month 3.
                    case EnumTimeFormat.DD_Mmm:
                        {
                            int date = (int)Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            int intDay = date & 0x1f;
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intDay);
                            pStrBuilder.Append("/");
                            // The month is appended without AppendLeadingZero, so it is written as
                            // a bare number, unlike the day.
                            int month = (int)(date & 0x1E0) >> 5;
                            pStrBuilder.Append(month);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Same packing as DD_Mmm, with a year in bits 9 to 15. 3694 is 7 shifted left
                    // by 9, plus 3 shifted left by 5, plus 14, giving 14/3/7 before padding.
                    case EnumTimeFormat.DD_MM_YY:
                        {
                            int date = (int)Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            // The mask keeps seven bits, so the year field ranges from 0 to 127.
                            // Bits above 15 in the input are dropped.
                            int intYear = (date & 0xfe00) >> 9;
                            int intMonth = (date & 0x1E0) >> 5;
                            int intDay = date & 0x1f;
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intDay);
                            pStrBuilder.Append("/");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMonth);
                            pStrBuilder.Append("/");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intYear);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Produces exactly the same fields and separators as HH_MM_SS.
                    case EnumTimeFormat.HHD_MM_SS:
                        {
                            float inNumCount = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            int intMinutes = (int)(inNumCount / 60);
                            int intSeconds = (int)(inNumCount % 60);
                            int intFraction = (int)Math.Round((inNumCount - Math.Floor(inNumCount)) * 60);

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMinutes);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intSeconds);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intFraction);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Produces exactly the same output as HH_MM.
                    case EnumTimeFormat.HHD_MM:
                        {
                            float inNumCount = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            int intMinutes = (int)(inNumCount / 60);
                            int intSeconds = (int)(inNumCount % 60);

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMinutes);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intSeconds);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Same split as MM_SS, but the fraction is taken by subtracting the truncated
                    // integer instead of Math.Floor. 2.5 gives 2 and 30.
                    case EnumTimeFormat.MMD_SS_FLOAT:
                        {
                            float inNumCount = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            int intMinutes = (int)inNumCount;
                            float intFraction = inNumCount - intMinutes;
                            int intSeconds = (int)Math.Round(intFraction * 60);

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intMinutes);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, intSeconds);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // The input is treated as a total count of seconds. 125.6 gives 2 for the
                    // minutes and a remainder of 5.6, which rounds to 6.
                    case EnumTimeFormat.MMD_SS_SHORT:
                        {
                            float timerInMin = Convert.ToSingle(str, CultureInfo.InvariantCulture);
                            // The int cast happens before the division, so integer division drops
                            // the fraction. minPart is therefore whole minutes only.
                            int minPart = ((int)timerInMin / 60);
                            float secFraction = (timerInMin - minPart * 60);
                            int secPart = ((int)Math.Round(secFraction));

                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, minPart);
                            pStrBuilder.Append(":");
                            ClsRelatedTypes.AppendLeadingZero(ref pStrBuilder, secPart);
                            pStrBuilder.Append(",");
                            break;
                        }
                    // Any enum value not handled above throws. Because the builder was already
                    // cleared, it keeps whatever earlier values were written.
                    default:
                        throw new ArgumentOutOfRangeException("pTimeFormat", "Invalid type");
                }
            }

            // Each handled value adds a trailing comma, and at least one value is always
            // processed. Reaching this line therefore means the last character is a comma, and it
            // is stripped to match GetString's separator layout.
            if (pStrBuilder.ToString(pStrBuilder.Length - 1, 1) == ",")
                pStrBuilder.Remove(pStrBuilder.Length - 1, 1);
        }
    }

}
