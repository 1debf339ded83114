/*
 * Turns XML requests into controller operations and turns typed text values into the byte layouts
 * that controllers expect. NornetraRequest.SendRequest holds one static lock for the whole call.
 * Inside it, the request root is renamed to the response root and the document is deserialized
 * into an XMLResponse. Each entity marked AllProperties="false" is then routed by query type to
 * the ClsTableRequest helpers, and the Result text is set from the outcome.
 * ConvertStringToData.GetData encodes a Property's comma-separated value text into a byte array.
 * The controller type code picks the byte order: the listed older types get reversed (big-endian)
 * bytes, and all others keep BitConverter order.
 */
using System.Collections.Generic;
using ControllerRequestBL.RequestsSchema;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Linq;
using CommunicatorIICommon;
using CFControllerRequestBL.Class.TableClass;
using CFControllerRequestBL.Class.General;
using System.IO;
using System.Threading;
using System.Runtime.CompilerServices;
using log4net;
using System.Reflection;

namespace CFControllerRequestBL.NornetraClass
{
    #region Convert

    /// <summary>
    /// this class converts string to byte array.
    /// </summary>
    internal class ConvertStringToData
    {
        #region Consts
        #region Controllers
        /// <summary>
        /// Numeric controller type codes. GetData parses the controller type string as one of
        /// these, and GetBL_Type decides from it whether multi-byte values are written reversed.
        /// </summary>
        public const uint CCOM_TYPE_R600 = 1;
        public const uint CCOM_TYPE_AC2000_BROILER = 2;
        public const uint CCOM_TYPE_AC2000_BREEDER = 3;
        public const uint CCOM_TYPE_RSW2_BROILER = 4;
        public const uint CCOM_TYPE_RFS6 = 5;
        public const uint CCOM_TYPE_RSW2_BREEDER = 6;
        public const uint CCOM_TYPE_REC6 = 7;
        public const uint CCOM_TYPE_AC_2000HP = 8;
        public const uint CCOM_TYPE_REC8 = 9;
        public const uint CCOM_TYPE_RSC2 = 10;
        public const uint CCOM_TYPE_RIC25 = 11;
        public const uint CCOM_TYPE_RWMS1 = 12;
        public const uint CCOM_TYPE_RSC2sex = 13;
        public const uint CCOM_TYPE_REC12 = 14;
        public const uint CCOM_TYPE_REC16 = 15;
        public const uint CCOM_TYPE_AC600NEW = 16;
        public const uint CCOM_TYPE_REC16R = 17;
        public const uint CCOM_TYPE_RLC1 = 18;
        public const uint CCOM_TYPE_PP_BROILER = 20;
        public const uint CCOM_TYPE_PP_BREEDER = 21;
        public const uint CCOM_TYPE_PP_2_23_r12 = 23;
        public const uint CCOM_TYPE_RSW2B_BREEDER = 29;
        public const uint CCOM_TYPE_AC2000PLUS_BREEDER = 30;
        public const uint CCOM_TYPE_AC2000PLUS_BROILER = 31;
        public const uint CCOM_TYPE_MASTER = 35;
        public const uint CCOM_TYPE_Center = 36;
        public const uint CCOM_TYPE_PIG_GUARD_PLUS = 37;
        public const uint CCOM_TYPE_SUPER_GUARD_PLUS = 38;
        public const uint CCOM_TYPE_PIG_GUARD = 39;
        public const uint CCOM_TYPE_SUPER_GUARD = 40;
        public const uint CCOM_TYPE_NATURAL_CENTER = 41;
        public const uint CCOM_TYPE_NATURAL_MASTER = 42;
        public const uint CCOM_TYPE_SG80 = 43;
        public const uint CCOM_TYPE_PIG_GUARD_PLUS_PRECISION = 44;
        public const uint CCOM_TYPE_SUPER_GUARD_PLUS_PRECISION = 45;
        public const uint CCOM_TYPE_RSW_PIGS = 50;
        public const uint CCOM_TYPE_REC8R_BRAZIL = 51;
        public const uint CCOM_TYPE_SMART_3A = 52;
        public const uint CCOM_TYPE_SMART_4A = 53;
        public const uint CCOM_TYPE_AQUA_FEED = 60;
        public const uint CCOM_TYPE_8015 = 61;
        public const uint CCOM_TYPE_8020 = 62;
        public const uint CCOM_TYPE_NMC_CLIMATE = 81;
        public const uint CCOM_TYPE_NMC_CLIMATE_PRO = 82;
        public const uint CCOM_TYPE_NMC_15 = 90;
        public const uint CCOM_TYPE_NMC_Irrigation_64_Pro_DC = 91;
        public const uint CCOM_TYPE_NMC_JUNIOR_XA = 92;
        public const uint CCOM_TYPE_VELVONO_DEFAULT = 99;
        public const uint CCOM_TYPE_COMMUNICATOR = 127;
        #endregion
        #endregion

        /// <summary>
        /// Returns true only for the controller codes listed in the case labels, and that result
        /// becomes the bBigEndian flag in every Put_* call. For example, 8 (AC_2000HP) gives true,
        /// while 99 (the default used for an empty type string) and 52 (SMART_3A) give false.
        /// </summary>
        private static bool GetBL_Type(uint ControllerType)
        {
            bool bool_ = false;
            switch (ControllerType)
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
                case CCOM_TYPE_SUPER_GUARD_PLUS_PRECISION:
                    bool_ = true;
                    break;
                // Any code not listed, including values with no constant defined, falls here and
                // keeps BitConverter byte order.
                default:
                    bool_ = false;
                    break;
            }

            return bool_;
        }

        /// <summary>
        /// Writes the two bytes of val at pData[offset] and pData[offset + 1]. On a little-endian
        /// host, 0x1234 gives {0x34, 0x12} from BitConverter, and the flag turns that into {0x12,
        /// 0x34}. The caller must leave two bytes of room; otherwise the direct indexing or
        /// BlockCopy throws.
        /// </summary>
        private static void Put_uint16_LB(UInt16 val, int offset, byte[] pData, bool bBigEndian)// in case need to Copy to pointer 
        {
            byte[] byte_ = new byte[2];
            // The copy into byte_ isolates the BitConverter output so the two branches below can
            // place the bytes in either order.
            System.Buffer.BlockCopy(BitConverter.GetBytes(val), 0, byte_, 0, 2);
            if (bBigEndian)// in this condition we revers the byte array 
            {
                pData[offset] = byte_[1];
                pData[offset + 1] = byte_[0];
            }
            else
                System.Buffer.BlockCopy(byte_, 0, pData, offset, 2);
        }

        /// <summary>
        /// Same pattern as Put_uint16_LB for four bytes: with the flag set, the bytes go in the
        /// reverse of BitConverter order, so 0x01020304 on a little-endian host lands as 01 02 03
        /// 04.
        /// </summary>
        private static void Put_uint32_LB(uint val, int offset, byte[] pData, bool bBigEndian)
        {
            byte[] byte_ = new byte[4];
            System.Buffer.BlockCopy(BitConverter.GetBytes(val), 0, byte_, 0, 4);
            if (bBigEndian)
            {
                pData[offset] = byte_[3];
                pData[offset + 1] = byte_[2];
                pData[offset + 2] = byte_[1];
                pData[offset + 3] = byte_[0];
            }
            else
                System.Buffer.BlockCopy(byte_, 0, pData, offset, 4);
        }

        /// <summary>
        /// Writes the four IEEE-754 bytes of val, reversed when bBigEndian is true. For example,
        /// 1.0f is 00 00 80 3F in little-endian order and 3F 80 00 00 when reversed.
        /// </summary>
        private static void Put_float_LB(float val, int offset, byte[] pData, bool bBigEndian)
        {
            byte[] byte_ = new byte[4];
            Buffer.BlockCopy(BitConverter.GetBytes(val), 0, byte_, 0, 4);
            if (bBigEndian)
            {
                pData[offset] = byte_[3];
                pData[offset + 1] = byte_[2];
                pData[offset + 2] = byte_[1];
                pData[offset + 3] = byte_[0];
            }
            else
                System.Buffer.BlockCopy(byte_, 0, pData, offset, 4);
        }
        /// <summary>
        /// the function get property and return property that tnaslate to byte array
        /// </summary>
        /// <param name="property"> string and properties about property</param>
        /// <param name="strControllerType"> string that contain the controller type </param>
        /// <returns>
        /// the function retun the converted data to the controller that need to implament. in value
        /// </returns>
        public static byte[] GetData(Property property, string strControllerType)
        {

            // Property.Size is converted with Convert.ToInt32, so non-numeric size text throws
            // before any value is parsed. Size counts elements, not bytes: each type case below
            // multiplies it by its element width.
            return GetData(property.Value, property.Type, Convert.ToInt32(property.Size), property.TranslatedBy, strControllerType);
        }
        /// <summary>
        /// Trasform data according to data type
        /// </summary>
        /// <param name="pValue">The value</param>
        /// <param name="pType">The type to trasform to</param>
        /// <param name="CtrType">The controller type</param>
        /// <returns>value bytes</returns>
        private static byte[] GetData(string pValue, string pType, int pSize, string pTranslatedBy, string strControllerType)
        {
            // This first buffer is the result only when pType is null: pSize zero bytes with no
            // value parsed. Every type case allocates its own buffer.
            byte[] arrByteData = new byte[pSize];
            // An empty type string is replaced by the default code 99, which GetBL_Type maps to
            // BitConverter order. Non-numeric text makes uint.Parse throw.
            if (strControllerType == string.Empty) 
                strControllerType = Convert.ToString(ConvertStringToData.CCOM_TYPE_VELVONO_DEFAULT);
            float fValue;
            ushort usValue;
            uint uiVaue;
            // The endianness is decided once per call and applies to every element of an array
            // value.
            bool bIsYardstickType = GetBL_Type(uint.Parse(strControllerType));

            if (pType != null)
            {
                switch (pType)
                {
                    case "float":
                        // A comma in the value marks an array. Items are written back-to-back
                        // every 4 bytes. Fewer items than pSize leave trailing zeros. More items
                        // write past the buffer and throw.
                        arrByteData = new byte[pSize * 4];//float 4 bytes 
                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // Float text is parsed with the invariant culture, so the decimal
                                // separator is always '.', which keeps it distinct from the ','
                                // array separator.
                                fValue = float.Parse(item, CultureInfo.InvariantCulture);
                                Put_float_LB(fValue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                        {
                            fValue = float.Parse(pValue, CultureInfo.InvariantCulture);
                            Put_float_LB(fValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // Divides each input by 1000 before encoding. For example, "2500" is sent as
                    // 2.5f.
                    case "float_m1000_float":
                        arrByteData = new byte[pSize * 4];
                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // The other float_mN_float cases follow the same pattern with
                                // divisors of 100 and 60. For example, "90" under float_m60_float
                                // becomes 1.5f.
                                fValue = float.Parse(item, CultureInfo.InvariantCulture) / 1000.0f;
                                Put_float_LB(fValue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                        {
                            fValue = float.Parse(pValue, CultureInfo.InvariantCulture) / 1000.0f;
                            Put_float_LB(fValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    case "float_m100_float":
                        arrByteData = new byte[pSize * 4];
                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                fValue = float.Parse(item, CultureInfo.InvariantCulture) / 100.0f;
                                Put_float_LB(fValue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                        {
                            fValue = float.Parse(pValue, CultureInfo.InvariantCulture) / 100.0f;
                            Put_float_LB(fValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    case "float_m60_float":
                        arrByteData = new byte[pSize * 4];
                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                fValue = float.Parse(item, CultureInfo.InvariantCulture) / 60.0f;
                                Put_float_LB(fValue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                        {
                            fValue = float.Parse(pValue, CultureInfo.InvariantCulture) / 60.0f;
                            Put_float_LB(fValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // Unlike the cases above, this one multiplies by 100. For example, "0.25" is
                    // encoded as 25.0f.
                    case "float_div100_float"://CFMaster -> Controller.
                        arrByteData = new byte[pSize * 4];
                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                fValue = float.Parse(item, CultureInfo.InvariantCulture) * 100.0f;
                                Put_float_LB(fValue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                        {
                            fValue = float.Parse(pValue, CultureInfo.InvariantCulture) * 100.0f;
                            Put_float_LB(fValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // All three spellings become signed 16-bit values in 2-byte slots.
                    case "short int":
                    case "short":
                    case "signed short int":
                        arrByteData = new byte[pSize * 2];//short 2 bytes 
                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // The value is parsed as Int16 and its bits are kept when cast to
                                // ushort, so "-1" becomes 0xFFFF. Text outside -32768..32767 makes
                                // Int16.Parse throw.
                                usValue = unchecked((ushort)Int16.Parse(item));
                                Put_uint16_LB(usValue, start, arrByteData, bIsYardstickType);
                                start += 2;
                            }
                        }
                        else
                        {
                            usValue = unchecked((ushort)Int16.Parse(pValue));
                            Put_uint16_LB(usValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // Scales by 10 and rounds to a whole number in a 2-byte slot. For example,
                    // "12.3" gives 123 (0x007B).
                    case "short_m10_float":
                        arrByteData = new byte[pSize * 2];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // Math.Round here resolves exact .5 midpoints to the even
                                // neighbour.
                                usValue = (ushort)Math.Round(float.Parse(item, CultureInfo.InvariantCulture) * 10);
                                Put_uint16_LB(usValue, start, arrByteData, bIsYardstickType);
                                start += 2;
                            }
                        }
                        else
                        {
                            usValue = (ushort)Math.Round(float.Parse(pValue, CultureInfo.InvariantCulture) * 10);
                            Put_uint16_LB(usValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // UInt16.Parse accepts only 0..65535, so negative text throws instead of
                    // wrapping as in the signed short case.
                    case "unsigned short":
                    case "unsigned short int":
                        arrByteData = new byte[pSize * 2];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // Integer parsing in this method uses the current culture, unlike
                                // the float cases, which use the invariant culture.
                                usValue = UInt16.Parse(item);
                                Put_uint16_LB(usValue, start, arrByteData, bIsYardstickType);
                                start += 2; //short int size == 2 bytes
                            }
                        }
                        else
                        {
                            usValue = UInt16.Parse(pValue);
                            Put_uint16_LB(usValue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // These names are 32-bit signed values in 4-byte slots. "-2" is stored as
                    // 0xFFFFFFFE.
                    case "Int32":
                    case "signed int":
                    case "int":
                        arrByteData = new byte[pSize * 4];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // The unchecked cast keeps the two's-complement bits of negative
                                // values.
                                uiVaue = unchecked((uint)Int32.Parse(item));
                                Put_uint32_LB(uiVaue, start, arrByteData, bIsYardstickType);
                                start += 4; 
                            }
                        }
                        else
                        {
                            uiVaue = unchecked((uint)Int32.Parse(pValue));
                            Put_uint32_LB(uiVaue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // UInt32.Parse limits the input to 0..4294967295, and negative text throws.
                    case "unsigned int":
                        arrByteData = new byte[pSize * 4];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                uiVaue = UInt32.Parse(item);
                                Put_uint32_LB(uiVaue, start, arrByteData, bIsYardstickType);
                                start += 4;//int size == 4 bytes
                            }
                        }
                        else
                        {
                            uiVaue = UInt32.Parse(pValue);
                            Put_uint32_LB(uiVaue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // Both "long" spellings are encoded exactly like "int": parsed as Int32 and
                    // written in 4 bytes.
                    case "signed long":
                    case "long":
                        arrByteData = new byte[pSize * 4];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                uiVaue = unchecked((uint)Int32.Parse(item));
                                Put_uint32_LB(uiVaue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                        {
                            uiVaue = unchecked((uint)Int32.Parse(pValue));
                            Put_uint32_LB(uiVaue, 0, arrByteData, bIsYardstickType);
                        }
                        break;
                    // Unsigned long is also 4 bytes and goes through UInt32.Parse, like "unsigned
                    // int".
                    case "unsigned long":
                        arrByteData = new byte[pSize * 4];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                uiVaue = UInt32.Parse(item);
                                Put_uint32_LB(uiVaue, start, arrByteData, bIsYardstickType);
                                start += 4;
                            }
                        }
                        else
                            Put_uint32_LB(UInt32.Parse(pValue), 0, arrByteData, bIsYardstickType);
                        break;
                    // Each boolean takes one byte. BitConverter gives 1 for true and 0 for false,
                    // and bool.Parse accepts "true" or "false" in any letter case.
                    case "bool":
                        arrByteData = new byte[pSize];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                // An empty array item, as in "true,,false", is rejected here with
                                // ArgumentOutOfRangeException. A single empty value instead
                                // reaches bool.Parse, which throws FormatException.
                                if (item == "") throw new ArgumentOutOfRangeException("pValue", "Invalid type");
                                System.Buffer.BlockCopy(BitConverter.GetBytes(bool.Parse(item)), 0, arrByteData, start, 1);
                                start++;
                            }
                        }
                        else
                            System.Buffer.BlockCopy(BitConverter.GetBytes(bool.Parse(pValue)), 0, arrByteData, 0, 1);
                        break;
                    // Each char is sent as one byte parsed from decimal text (0..255), not as a
                    // character.
                    case "char":
                        arrByteData = new byte[pSize];

                        if (pValue.Contains(',')) //array
                        {
                            int start = 0;
                            string[] array = pValue.Split(',');
                            List<string> list = new List<string>(array);
                            foreach (string item in list)
                            {
                                if (item == "") throw new ArgumentOutOfRangeException("pValue", "Invalid type");
                                // The byte goes through a short, and only the first byte of its
                                // two BitConverter bytes is copied, which is the low byte on a
                                // little-endian host. For example, "65" gives 0x41. The endian
                                // flag is not used for single bytes.
                                System.Buffer.BlockCopy(BitConverter.GetBytes((short)Byte.Parse(item)), 0, arrByteData, start, 1);
                                start++;
                            }
                        }
                        else
                        {
                            System.Buffer.BlockCopy(BitConverter.GetBytes((short)Byte.Parse(pValue)), 0, arrByteData, 0, 1);
                        }
                        break;
                    // A type name not listed above stops the conversion with
                    // ArgumentOutOfRangeException.
                    default:
                        throw new ArgumentOutOfRangeException("pValue", "Invalid type");
                }
            }
            // The array length is pSize times the element width: 4 for float, int and long types,
            // 2 for short types, 1 for bool and char.
            return arrByteData;
        }
    }
    #endregion

    /// <summary>
    /// Runs one XML request through deserialization, routing and result reporting. Instance fields
    /// carry the request, the response object and the outcome between the steps of SendRequest.
    /// </summary>
    public class NornetraRequest
    {
        #region  vars
        /// <summary>
        /// Static, so each constructor call replaces the logger for every instance, including the
        /// background version requests.
        /// </summary>
        public static ILog Logger;
        protected XDocument m_xDocRequest;
        protected XDocument m_xDocResponse;
        /// <summary>
        /// This object is both the parsed request and the returned response: deserialization fills
        /// it from the request XML, and only Entities and Result are rewritten before it is
        /// returned.
        /// </summary>
        protected XMLResponse m_responseObj;
        /// <summary>
        /// Set by SendRequest before PrepareObjectToResponse reads it, to pick between the success
        /// text and the exception text.
        /// </summary>
        protected EnumRequestResult m_requestResult;
        /// <summary>
        /// Holds the caught exception for PrepareObjectToResponse. It is not cleared at the start
        /// of a later SendRequest on the same instance.
        /// </summary>
        protected Exception m_requestException;

        /// <summary>
        /// to use teh logger within the project
        /// </summary>
        /// <param name="logger">the logger od log4net</param>
        public NornetraRequest(ILog logger)
        {
            Logger = logger;
            Init();
        }

        /// <summary>
        /// Resets the outcome state. A request that fails before DeserializeToObject returns the
        /// XMLResponse created here, with only Entities and Result filled in.
        /// </summary>
        private void Init()
        {
            m_responseObj =  new XMLResponse() { Result = null };
            m_requestResult = EnumRequestResult.Null;
            m_requestException = null;
            m_responseObj = new XMLResponse();
        }
        #endregion

        #region  funs
        /// <summary>
        /// The main request function.
        /// takes request as XML analyze it, create object from that and 
        /// process it.
        /// </summary>
        /// <param name="pXDocRequest">XML request</param>
        /// 
        /// Locked methed - locked by a static locker in our project
        /// preventing multiple calls at the time or multi thread access to that method
        /// Lock.program.

        public XMLResponse SendRequest(XDocument pXDocRequest)
        {
            // Logged before waiting on the lock, so a gap between this line and the next log entry
            // shows time spent blocked by another request.
            Logger.Debug("SendRequest- (START   Lock This)");
            // myLock is static, so all instances run SendRequest one at a time. The background
            // version task calls SendRequest from another thread, so its requests wait until the
            // current call leaves this block.
            lock (myLock)
            {
                try
                {
                    // The order matters: the root must be renamed before deserialization, because
                    // XmlSerializer for XMLResponse rejects a document whose root does not match
                    // its XmlRoot name.
                    m_xDocRequest = pXDocRequest;

                    //changes the root element name from request to response
                    ChangeFromRequestToResponse();
                    //request including the root data (request) to C# object (nornetrarequest)
                        DeserializeToObject();
                    //nornetra, namely, the gateway (yardstick) will do the following if/for each query.
                        AnalyzeRequest();

                    // Reached only if renaming, deserializing and every routed entity finished
                    // without throwing.
                    m_requestResult = EnumRequestResult.Success;

                }
                catch (CFControllerRequestBLException ex)
                {
                    // CFControllerRequestBLException is reported as NotCompleated. Any other
                    // exception, including parse errors from GetData or a null Queries list, is
                    // reported as Failure.
                    m_requestResult = EnumRequestResult.NotCompleated;
                    m_requestException = ex;
                }
                catch (Exception ex)
                {
                    m_requestResult = EnumRequestResult.Failure;
                    m_requestException = ex;
                }

                // Runs after both success and failure, so the caller always gets a Result string
                // and an empty Entities list.
                PrepareObjectToResponse(m_requestException);


            }//END Lock.program 
            Logger.Debug("SendRequest- THE END    UnLock");
            // Returns the instance field after the lock is released, so a second call on the same
            // instance from another thread can replace it before the caller reads it.
            return (m_responseObj);

        }

        /// <summary>
        /// Analyze request data.
        /// Add entity in request object to response object(the same type like on request).
        /// If is action so try to send to controller the action request and ,
        /// get response from controller and build entity and add to response.
        /// </summary>
        protected void AnalyzeRequest()
        {
            // FullName is called on the MethodBase returned here, and its text is written to the
            // debug log.
            string methodFullName = System.Reflection.MethodBase.GetCurrentMethod().FullName();

            Logger.Debug(methodFullName);

            // Only logs the missing list. The foreach below then throws NullReferenceException,
            // and SendRequest reports that as Failure.
            if (m_responseObj.Queries == null)
            {
                Logger.Error("m_responseObj = " + m_responseObj.ToString());
            }

            // Walks every query and its top-level entities. Each top-level entity's ID is used as
            // the controller ID.
            foreach (Query query in m_responseObj.Queries)
            {
                foreach (Entity pEntity in query.Entities)
                {
                    // Only entities whose AllProperties is "false", in any letter case, are
                    // routed. Entities with any other value stay in the response untouched.
                    if (string.Equals(pEntity.AllProperties, "false", StringComparison.CurrentCultureIgnoreCase))
                    {
                        // Passes the first child entity as the item to fill, together with the
                        // parent for the SET branch. An entity with no children fails here.
                        FillEntityOrUpdateController(pEntity.Entities[0], query.Type, pEntity.ID, pEntity);
                    }
                }
            }

        }


        /// <summary>
        /// Asks for versions of controllers without one by sending a templated request per
        /// controller on a background task. The task is not awaited, so the caller returns before
        /// any of these requests finish.
        /// </summary>
        private static void GetControllersTypeInNewTask()
        {
            //Open RequestVersion xml.
            string startupPath = AppDomain.CurrentDomain.BaseDirectory;
            // The template file is read from the application base directory. A missing or
            // malformed file throws here, on the caller's thread, before the task starts.
            string pathxml = Path.Combine(startupPath, "XMLFileGetVersion.xml");

            XmlDocument _scriptXml = new XmlDocument();
            _scriptXml.Load(pathxml);

            // Fire-and-forget: errors are caught inside the loop for each controller, and the
            // returned task is not kept.
            Task.Factory
                .StartNew(() =>
                {
                    // Copies the IDs to a list so the loop runs over a snapshot and is not
                    // affected by later changes to the dictionary.
                    var controllersID = new List<string>(MetaData.ControllerIDToControllerType.Keys);

                    //Update controller types
                    foreach (var controllerID in controllersID)
                    {
                        try
                        {
                            // Controllers that already have a version entry are skipped, so
                            // repeated calls only query new IDs.
                            if (MetaData.ControllerIDToControllerVersion.ContainsKey(controllerID))
                            {
                                Logger.Debug("Found controller ID details " + controllerID);
                                continue;
                            }

                            var controllerVersionRequest = new NornetraRequest(Logger);
                            //Get and change controller ID.
                            string xmlVersion = _scriptXml.InnerXml;
                            // Every occurrence of the literal text ControllerID in the template is
                            // replaced, wherever it appears in the XML.
                            xmlVersion = xmlVersion.Replace("ControllerID", controllerID);


                            Logger.Debug("InternalParser -> SendRequest: " + xmlVersion);
                            // The reply is not used. The request is sent for its side effects, and
                            // it waits on myLock like any other SendRequest.
                            XMLResponse result = controllerVersionRequest.SendRequest(XDocument.Parse(xmlVersion));

                        }
                        catch (Exception)
                        {
                            // The exception itself is not logged. The loop continues with the next
                            // controller ID.
                            Logger.Error("Error load Com version file and ask for communicator version");
                        }
                    }
                });
        }

        /// <summary>
        /// Fill entity and add to response object.
        /// if request is action than take to controller request to action.
        /// </summary>
        /// <param name="pEntity"> nornetraa request entity </param>
        private void FillEntityOrUpdateController(Entity pEntity, string pQueryType, string pControllerID, Entity pEntities)
        {
            // Selects the meta file for the controller, then acts by query type. SET updates the
            // controller. GET and COMMAND_ACTION complete and fill the child entity from the
            // controller.
            Logger.Debug("FillEntityOrUpdateController");
            // The controller type is looked up from the controller ID alone. That type and ID then
            // choose the meta file the ClsTableRequest calls work against.
            string controllerType = MetaData.GeteControllerTypebyID(pControllerID);
            Logger.Debug("*********  Try to Choose meta file using the string " + controllerType + " And device number " + pControllerID);
            MetaData.ChooseMetaFile(controllerType, pControllerID);

            // A null query type throws NullReferenceException here, which SendRequest reports as
            // Failure.
            switch (pQueryType.ToUpper())
            {
                // GET and COMMAND_ACTION leave the switch and share the schema completion and data
                // fill steps below.
                case "COMMAND_ACTION":
                    break;
                case "GET":
                    break;
                case "SET":
                    // SET completes the schema for every child entity first, then sends one update
                    // for the whole parent. The method returns without the VirtualTable check.
                    foreach (Entity item in pEntities.Entities)
                    {
                        ClsTableRequest.CompleteSchemaRequest(item, pQueryType.ToUpper(), pControllerID);
                    }
                    ClsTableRequest.UpdateControllerRequest(pEntity, pControllerID, pEntities);
                    return;
                // Unrecognised query types do nothing beyond selecting the meta file.
                default:
                    return;
            }

            // The schema is completed before the data fill, and both receive the upper-cased query
            // type.
            ClsTableRequest.CompleteSchemaRequest(pEntity, pQueryType.ToUpper(), pControllerID);
            ClsTableRequest.FillDataRequest(pEntity, pQueryType.ToUpper(), pControllerID);

            // Filling the entity named VirtualTable starts the background version lookup for all
            // known controllers.
            if (pEntity.Name == "VirtualTable")
            {
                //Get controllers types
                GetControllersTypeInNewTask();
            }
        }
        /// <summary>
        /// Renames the root from the XMLRequest element name to the XMLResponse element name. A
        /// root with any other name is left as it is, and the later deserialization then throws.
        /// </summary>
        protected void ChangeFromRequestToResponse()
        {
            string methodFullName = System.Reflection.MethodBase.GetCurrentMethod().FullName();

            Logger.Debug(methodFullName);

            // Root.Name.ToString() includes a {namespace} prefix when the root has a namespace, so
            // only a root without a namespace can match the plain element name.
            if ((m_xDocRequest.Root != null) && (xmlRequestRootAttr.Equals(m_xDocRequest.Root.Name.ToString())))
            {
                m_xDocRequest.Root.Name = xmlResponseRootAttr;

                // for backward compatibility with other simulators that created this XML.
                if (m_xDocRequest.Root.Attribute("GatewayID") == null)
                {
                    // Documents without GatewayID get the value 1, so the deserialized response
                    // always carries one.
                    m_xDocRequest.Root.Add(new XAttribute("GatewayID", 1));
                }
            }
        }

        /// <summary>
        /// Replaces m_responseObj with an object built from the renamed request document, so the
        /// queries and entities of the request become the response.
        /// </summary>
        protected void DeserializeToObject()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(XMLResponse));
            XmlReader reader = m_xDocRequest.CreateReader();
            // Throws InvalidOperationException if the XML does not fit the XMLResponse shape.
            // SendRequest catches that as a Failure.
            m_responseObj = (XMLResponse)serializer.Deserialize(reader);
        }


        /// <summary>
        /// The function prepare the response object .
        /// </summary>
        protected void PrepareObjectToResponse(Exception Exceptionmassage)
        {
            // Entities is always reset to an empty list, whatever the deserialized request
            // contained.
            m_responseObj.Entities = new List<Entity>();
            // Success gives the enum's name. Any other outcome reports the stored exception.
            if (m_requestResult == EnumRequestResult.Success)
            {
                m_responseObj.Result = EnumRequestResult.Success.ToString();
            }
            else if (Log4NetHelper.LogLevel == log4net.Core.Level.Debug)
            {
                // At Debug log level the full exception text, including type and stack trace, is
                // returned to the caller.
                m_responseObj.Result = Exceptionmassage.ToString();
            }
            else
            {
                // At other log levels only the exception message is returned.
                m_responseObj.Result = Exceptionmassage.Message;
            }
        }

        #endregion


        #region props

        /// <summary>
        /// Public and static, so all instances and any outside code that locks on it share one
        /// gate.
        /// </summary>
        public static readonly object myLock = new object();
        #region vars

        /// <summary>
        /// Both root names are read once by reflection from the XmlRoot attributes on XMLRequest
        /// and XMLResponse, and ChangeFromRequestToResponse compares and renames with them.
        /// </summary>
        static readonly string xmlRequestRootAttr = (Attribute.GetCustomAttribute(typeof(XMLRequest), typeof(XmlRootAttribute)) as XmlRootAttribute)
            .ElementName;
        /// <summary>
        /// Target root name that DeserializeToObject's XmlSerializer expects.
        /// </summary>
        static readonly string xmlResponseRootAttr = (Attribute.GetCustomAttribute(typeof(XMLResponse), typeof(XmlRootAttribute)) as XmlRootAttribute)
            .ElementName;
        #endregion

        #endregion
    }
}
