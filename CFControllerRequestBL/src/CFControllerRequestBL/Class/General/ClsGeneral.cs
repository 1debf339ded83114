/*
 * Reads per-table settings (command ID, version, record size, array size) from the metadata XML
 * and derives controller-side values from them. Every table lookup goes through
 * GetTablePropertyAttribute, which picks the virtual or regular metadata root by entity name and
 * returns the attribute from the first matching table. FileId packs the ID and version into one
 * file identifier, and BuildControllerID packs a dotted address into one number.
 * GetAttributedNumberOfRecords combines these with a live file-attributes query to the controller
 * when the metadata gives no fixed row count.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.IO;
using System.Text;
using ControllerRequestBL.RequestsSchema;
using CFControllerRequestBL.NornetraClass;


namespace CFControllerRequestBL.Class.General
{
    public class ClsGeneral
    {
        const char splitCharacter = '.';
        /// <summary>
        /// Row count used for VirtualTable in place of any metadata or controller-reported size.
        /// </summary>
        public const int MAX_DEVICES = 40;


        /// <summary>
        /// Packs a dotted ID into one number, giving each part 8 bits with the first part highest.
        /// A single part returns the input unchanged, and a second part of 0 returns only the first
        /// part, so "7.0" gives "7". For "2.3", factor starts at 1: 2&lt;&lt;8 = 512, then
        /// 3&lt;&lt;0 = 3, giving "515". "1.2.3" gives 65536+512+3 = 66051. Parts above 255 overlap
        /// the bits of the next part, and non-numeric parts throw from uint.Parse.
        /// </summary>
        public static string BuildControllerID(string controllerId)
        {
            string[] splits = controllerId.Split(new char[] { splitCharacter }, StringSplitOptions.RemoveEmptyEntries);

            // An empty string, or one made only of dots, leaves no parts after RemoveEmptyEntries.
            if (splits.Length == 0)
                throw new Exception("ID can not be null");

            // The first part is parsed even when it is the only one, so a non-numeric single-part
            // ID throws here rather than being returned as is.
            uint controllerIndex = uint.Parse(splits[0]);
            string retVal = controllerIndex.ToString();
            int factor;
            uint tmpRetVal;
            switch (splits.Length)
            {
                case 1:
                    return controllerId;
                default:
                    if (splits.Length > 1)
                    {
                        uint roomIndex = uint.Parse(splits[1]);
                        if (roomIndex == 0)
                        {
                            return retVal;
                        }
                    }
                    factor = Math.Max(1, splits.Length - 1);
                    tmpRetVal = 0;
                    foreach (string split in splits)
                    {
                        tmpRetVal |= (uint.Parse(split) << (8 * factor));
                        factor--;
                    }
                    return tmpRetVal.ToString();
            }
        }

        public static bool IsVirtual(string pTableName)
        {
            return ClsGeneral.IsVirtualTable(pTableName) || ClsGeneral.IsVirtualRoom(pTableName);
        }

        public static bool IsVirtualTable(string pTableName)
        {
            return String.Compare(pTableName, "VirtualTable", true) == 0;
        }

        public static bool IsVirtualRoom(string pTableName)
        {
            return String.Compare(pTableName, "VirtualTableRooms", true) == 0;
        }

        private static XElement GetRoot(Entity RequestEntity)
        {
            // Names equal to VirtualTable or VirtualTableRooms, ignoring case, are looked up in
            // the virtual metadata; every other table uses the regular metadata.
            if (IsVirtual(RequestEntity.Name))
            {
                return MetaData.VirtualData.Root;
            }
            else
                return MetaData.Data.Root;
        }

        public static string GetTableID(Entity RequestEntity)
        {
            return GetTablePropertyAttribute(RequestEntity, "CommandID");
        }

        public static string GetTableVersion(Entity RequestEntity)
        {
            return GetTablePropertyAttribute(RequestEntity, "Version");
        }
        /* Concatenation of two fields into FileID 
        */
        public static uint FileId(Entity pEntity)
        {
            // Puts CommandID in the top byte and Version in the next byte, leaving the low 16 bits
            // zero. For example, CommandID 5 and Version 2 give 5<<24 + 2<<16 = 84017152. Values
            // above 255 spill into higher bits or are shifted out of the 32 bits.
            string tableID = ClsGeneral.GetTableID(pEntity);
            uint FileIdValue = uint.Parse(tableID);
            uint controllerVersion = uint.Parse(ClsGeneral.GetTableVersion(pEntity));
            return (FileIdValue << 24) + (controllerVersion << 16);
        }

        public static int GetRecordSize(Entity RequestEntity)
        {
            // Check input exception.
            if (RequestEntity == null)
                throw new ArgumentNullException("RequestEntity");
            if (RequestEntity.Name == null)
                throw new ArgumentNullException("RequestEntity", "RequestEntity.Name is null.");

            string size = GetTablePropertyAttribute(RequestEntity, "Size");
            NornetraRequest.Logger.Debug("GetRecordSize Size = " + size);
            // Parsed as ushort, so a Size that is non-numeric or outside 0..65535 throws instead
            // of returning.
            return ushort.Parse(size);
        }

        public static bool IsVariableArraySize(Entity RequestEntity)
        {
            string arraySize = GetTablePropertyAttribute(RequestEntity, "ArraySize");
            int num;
            // True whenever ArraySize is not an integer; CompleteSchemaRequest uses this to decide
            // that the row count must come from the controller.
            return int.TryParse(arraySize, out num) ? false : true;
        }

        public static int GetArraySize(Entity RequestEntity)
        {
            int retVal = 0;
            bool i = false;
            // An ArraySize that is not an integer yields 0, which GetAttributedNumberOfRecords
            // takes as the cue to query the controller.
            i = int.TryParse(GetTablePropertyAttribute(RequestEntity, "ArraySize"), out retVal);
            if (i)
            {
                return retVal;
            }
            else
            {
                return (0);
            }
        }

        public static int GetAttributedNumberOfRecords(Entity RequestEntity, string controllerID)
        {
            string logString;
            // The result is the metadata ArraySize when it is a nonzero integer. Otherwise it is
            // the controller's reported file size divided by the record size, and the controller
            // is queried only in that second case.
            int recSize = ClsGeneral.GetRecordSize(RequestEntity);
            int attributedSize = ClsGeneral.GetArraySize(RequestEntity);
            uint fileID = ClsGeneral.FileId(RequestEntity);
            int totSize = 0;
            uint fileAttrSize = 0;
            int buffer4Bytes = 0;
            uint typeOfController = 0;
            NET_Wrapper.Embedded.T_FILE_ATTRIBUTES fa;
            byte[] array4     = new byte[16];
            byte[] array4temp = new byte[16];

            //if attributedSize = array_size is 0 then size is what is specified in the attributes table. 
            //Otherwise it's the same as arraySize
            if (attributedSize == 0)
            {
                NMCCommon.GwResult ret = NET_Wrapper.Embedded.WrapperClass.FileAttributes(BuildControllerID(controllerID), fileID, out array4);
                if (NMCCommon.GwResultMethods.Ok(ret))
                {
                    typeOfController = Convert.ToUInt32(MetaData.GeteControllerTypebyID(controllerID));
                    // The first 4 reply bytes are read in the byte order chosen for this
                    // controller's type. They are then written back with BitConverter in host
                    // order, so the structure conversion sees a native-order value.
                    buffer4Bytes = EndianConvertor.Get_uint32_BL(array4, 0, EndianConvertor.GetBL_Type(typeOfController));
                    array4temp = BitConverter.GetBytes(buffer4Bytes);
                    fa = NET_Wrapper.Embedded.FileAttributesExtensions.ByteArrayToStructure(array4temp);
                    fileAttrSize = fa.bfa.size;
                }

                if (!NMCCommon.GwResultMethods.Ok(ret))
                {
                    logString = "GetAttributedNumberOfRecordsRequest FileAttributes failed! ";
                    NornetraRequest.Logger.Debug(logString);
                    throw new CFControllerRequestBLException(ret);
                }

                // A file size of 0 means no rows, and returning here keeps the divisibility check
                // and division below from running.
                if (fileAttrSize == 0)
                {
                    return (0);
                }

                // A reported size of 120 with a record size of 12 gives 10 rows. A size of 125
                // does not divide evenly and throws GW_BadResponse, because the controller's
                // layout then disagrees with the local metadata.
                if ((fileAttrSize % recSize) != 0)
                {
                    logString = "GetAttributedNumberOfRecords fa.bfa.size=" + fileAttrSize.ToString() + " % size=" + recSize + " != 0 Make sure there is compatability between the controller MetaData and PC Meta Data";
                    NornetraRequest.Logger.Debug(logString);
                    throw new CFControllerRequestBLException(NMCCommon.GwResult.GW_BadResponse);
                }
                totSize = (int)fileAttrSize / recSize;

            }

            // A nonzero fixed ArraySize always wins, and in that case the controller branch above
            // was skipped.
            if (attributedSize != 0) totSize = attributedSize;

            NornetraRequest.Logger.Debug("GetAttributedNumberOfRecords totSize= " + totSize);
            return totSize;
        }

        private static string GetTablePropertyAttribute(Entity RequestEntity, string attributeName)
        {
            // Matches the first Table whose Property Name equals the entity name exactly,
            // case-sensitive unlike IsVirtual, and returns the requested attribute of that
            // Property. A missing root throws GW_BadResponse; no tables, or no table with that
            // name, throws GW_TimeOut.
            XElement root = GetRoot(RequestEntity);
            /***********************/

            if (root == null)
                throw new CFControllerRequestBLException(NMCCommon.GwResult.GW_BadResponse);
            IEnumerable<XElement> allTables = root.Elements("Table");
            if (!allTables.Any())
                throw new CFControllerRequestBLException(NMCCommon.GwResult.GW_TimeOut);
            IEnumerable<String> allCommandIDs = allTables
                .Where(el => String.Equals(RequestEntity.Name, el.Element("Property").Attribute("Name").Value))
                .Select(el => el.Element("Property").Attribute(attributeName).Value);

            if (!allCommandIDs.Any())
                throw new CFControllerRequestBLException(NMCCommon.GwResult.GW_TimeOut);
            string retVal = allCommandIDs.First();
            return retVal.ToString();
        }
    }//class ClsGeneral

}//namespace CFControllerRequestBL.Class.General
