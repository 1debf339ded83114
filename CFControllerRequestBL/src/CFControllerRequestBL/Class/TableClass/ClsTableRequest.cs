/*
 * Moves table data between Entity objects and the controller, using the metadata XML for each
 * table's layout. CompleteSchemaRequest runs first. For SET it stamps types, sizes and the total
 * byte size onto the entity. For GET it replaces the flat property list with one child entity per
 * row, each carrying copies of the row's properties plus TableSize and NumTables. FillDataRequest
 * relies on that GET shape: it reads the table bytes, decodes them into the children and keeps the
 * shared MetaData device-type and version dictionaries current. UpdateControllerRequest encodes
 * child rows and writes them back, and ClearObjectForDeSerialize resets entities afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;
using System.IO;
using CFControllerRequestBL.Class.General;
using CFControllerRequestBL.NornetraClass;
using ControllerRequestBL.RequestsSchema;
using NMCCommon;
using NET_Wrapper.Embedded;
using CommunicatorIICommon;

namespace CFControllerRequestBL.Class.TableClass
{
    public static class ClsTableRequest
    {
        /// <summary>
        /// Lock object that serialises the controller Get calls in FillDataRequest across threads.
        /// </summary>
        static object _syncObject = new object();
        /// <summary></summary>
        public static void CompleteSchemaRequest(Entity RequestEntity, string commandType, string controllerID)
        {
            // Rows come from the virtual metadata only for COMMAND_ACTION, while the size lookups
            // below choose their root from the entity name instead.
            XElement root = commandType.Equals("COMMAND_ACTION") ? MetaData.VirtualData.Root : MetaData.Data.Root;

            // size of row in bytes
            int struct_size = ClsGeneral.GetRecordSize(RequestEntity);

            // size of row's array.
            int array_size;
            // Row count depends on the table kind. VirtualTable is fixed at MAX_DEVICES, and
            // VirtualTableRooms asks the controller. A table with a non-numeric ArraySize asks the
            // controller only for GET and otherwise assumes one row. Any other table uses its
            // ArraySize, or 0 if that is not an integer.
            if (ClsGeneral.IsVirtualTable(RequestEntity.Name))
            {
                array_size = ClsGeneral.MAX_DEVICES;
            }
            else if (ClsGeneral.IsVirtualRoom(RequestEntity.Name))
            {
                array_size = ClsGeneral.GetAttributedNumberOfRecords(RequestEntity, controllerID);
            }
            else if (ClsGeneral.IsVariableArraySize(RequestEntity))
            {
                if(commandType == "GET")
                {
                    array_size = ClsGeneral.GetAttributedNumberOfRecords(RequestEntity, controllerID);
                }
                else
                {
                    array_size = 1;
                }
            }
            else
            {
                array_size = ClsGeneral.GetArraySize(RequestEntity);
            }

            // Total bytes for the whole table; for example, 10 rows of 12 bytes give 120.
            // FillDataRequest later reads exactly this many bytes in one request.
            int table_size = array_size * struct_size;

            /***********************/
            IEnumerable<XElement> els = root.Elements("Table");
            try
            {
                // Deferred query yielding the Rows element of every table with this exact name.
                // res.Elements("row") below flattens the rows of all such tables in document
                // order.
                IEnumerable<XElement> res = from el in els
                                            where String.Equals(RequestEntity.Name, el.Element("Property").Attribute("Name").Value)
                                            select el.Element("Rows");

                string dataType;
                string arraySize;
                // SET keeps the caller's properties and values, and only copies DataType and
                // ArraySize onto properties whose Name matches a schema row. Properties with no
                // matching row keep their own Type and Size, and schema rows with no matching
                // property are ignored.
                if (commandType.Equals("SET", StringComparison.InvariantCulture)) //pEntity is updated by user
                {
                    // we have to tell the controller which request is for:
                    RequestEntity.TableSize = table_size.ToString();

                    foreach (XElement row in res.Elements("row"))
                    {
                        dataType = row.Attribute("DataType").Value;
                        arraySize = row.Attribute("ArraySize").Value;
                        foreach (var property in RequestEntity.Properties.Where(property => property.Name.Equals(row.Attribute("Name").Value)))
                        {
                            property.Type = dataType;
                            property.Size = arraySize;
                        }
                    }
                }
                else  //request from user for GET action
                {
                    List<Property> properties_from_xml = new List<Property>();

                    // Returns the Value at the given position, or null when the list is null or
                    // too short. Caller values are matched to schema rows by position, not by
                    // name.
                    Func<List<Property>, int, string> GetValueFromList = (list, index) => (list == null) ? null : (list.Count <= index ? null : list[index].Value);

                    int index = 0;
                    // Builds one template property per schema row. If the caller sent two
                    // properties and the schema has three rows, the third template gets a null
                    // Value.
                    foreach (XElement row in res.Elements("row"))
                    {
                        properties_from_xml.Add(new Property()
                        {
                            Name = row.Attribute("Name").Value,
                            Type = row.Attribute("DataType").Value,
                            Size = row.Attribute("ArraySize").Value,
                            UnitType = row.Attribute("UnitType") == null ? null : row.Attribute("UnitType").Value,
                            TranslatedBy = row.Attribute("TranslatedBy") == null ? null : row.Attribute("TranslatedBy").Value,
                            Value = GetValueFromList(RequestEntity.Properties, index)
                        });
                        index++;
                    }

                    RequestEntity.Entities = new List<Entity>();
                    // Child IDs and InstanceIDs run from 1 to array_size, and each child gets its
                    // own copies of the templates so decoding can fill them independently. An
                    // array_size of 0 leaves Entities as an empty list.
                    for (int iter = 1/*1-Based index*/; iter < (array_size + 1); iter++)
                    {
                        // Only the children carry TableSize and NumTables, and FillDataRequest
                        // reads both from the first child.
                        Entity newEntity = new Entity()
                        {
                            Properties = new List<Property>(),
                            Entities = null,
                            Name = RequestEntity.Name,
                            ID = iter.ToString(),
                            TableSize = table_size.ToString(),
                            NumTables = array_size.ToString() 
                        };

                        RequestEntity.Entities.Add(newEntity);
                        newEntity.Properties.AddRange(properties_from_xml.Select(pProperty => new Property()
                        {
                            Name = pProperty.Name,
                            Type = pProperty.Type,
                            Size = pProperty.Size,
                            Value = pProperty.Value,
                            UnitType = pProperty.UnitType,
                            TranslatedBy = pProperty.TranslatedBy,
                            InstanceID = iter.ToString() //1-Based index
                        }));
                    }

                    // we no longer need the property list parsed from the XML.
                    RequestEntity.Properties = null;
                }
            }
            catch (Exception)
            {
                // A bare throw keeps the original exception type and stack trace.
                throw;
            }
        }

        /// <summary></summary>
        public static void FillDataRequest(Entity pEntity, string commandType, string pControllerID)
        {
            XElement Root;
            if (commandType.Equals("COMMAND_ACTION"))
                Root = MetaData.VirtualData.Root;
            else
            {
                Root = MetaData.Data.Root;
            }
            NornetraRequest.Logger.Debug("FillDataRequest");
            string tableID = ClsGeneral.GetTableID(pEntity);
            NornetraRequest.Logger.Debug("TableID = " + tableID);
            uint fileID = ClsGeneral.FileId(pEntity);
            // The table's byte size comes from the first child's TableSize, and it stays 0 when
            // there are no children.
            ushort sizeToRead = 0;
            if (pEntity.Entities.Count > 0)
            {
                // Convert.ToUInt16 throws for a TableSize above 65535.
                sizeToRead = Convert.ToUInt16(pEntity.Entities[0].TableSize);
            }
            byte[] data = new byte[] { };
            string controllerID = string.Empty;
            GwResult ret = GwResult.GW_Ok;

            // VirtualTable is read with Mdt from controller "0" whatever ID is passed in, and
            // controllerID stays empty on this path. Every other table is read with Get from the
            // packed controller ID.
            if (ClsGeneral.IsVirtualTable(pEntity.Name))
            {
                pControllerID = "0";// media always get 0
                ret = WrapperClass.Mdt(pControllerID, fileID, 0, sizeToRead, out data);
            }
            else
            {
                controllerID = ClsGeneral.BuildControllerID(pControllerID);
                // Data size can't be 0 or it will go into endless loop.
                if (sizeToRead > 0)
                {
                    // The lock covers only the Get call. A timeout is logged but not retried, so
                    // it reaches the result check below and throws.
                    lock(_syncObject)
                    {
                        ret = WrapperClass.Get(controllerID, fileID, 0, sizeToRead, out data);
                        if (ret == GwResult.GW_TimeOut)
                        {
                            NornetraRequest.Logger.Debug("Received GW_TimeOut, Send request again .");
                        }
                    }
                    NornetraRequest.Logger.Debug("Required GET ControllerID = " + controllerID + " Field = " + fileID + " Field = " + sizeToRead + " ret = " + ret);//Field refer to file type
                }
                else
                {
                    // With nothing to read, the method returns without touching the children, so
                    // their TableSize and NumTables remain set.
                    return;
                }
            }

            if (!GwResultMethods.Ok(ret))
            {
                // On failure, the children's properties are emptied before throwing, so the caller
                // does not keep stale template values.
                ClearObjectForDeSerialize(pEntity);
                throw new CFControllerRequestBLException(ret);
            }

            // Read position in data, shared across all rows and advanced by
            // ConvertDataToString.GetString as each property is decoded. Property order must
            // therefore match the byte layout exactly.
            int currentDataIndex = 0;
            string virtualRoomControllerID = string.Empty; //If ever controller can have more than one room, the code needs to be modified! Only devices supports more than 1 room!
            string virtualRoomControllerType = string.Empty; //If ever controller can have more than one room, the code needs to be modified! Only devices supports more than 1 room!
            // NumTables must be read before the loop, because each child's NumTables and TableSize
            // are cleared inside it. It is decremented as rows are removed, so the bound follows
            // the shrinking list.
            ushort numTables = Convert.ToUInt16(pEntity.Entities[0].NumTables);
            for (int indexEntity = 0;
                indexEntity < numTables;
                indexEntity++)
            {
                Entity loopEntity = pEntity.Entities[indexEntity];
                loopEntity.NumTables = null;
                loopEntity.TableSize = null;

                bool dataIsValid = false;
                string deviceModelType = string.Empty;
                string deviceType = string.Empty;//it is the Device Address 
                string InsertedDeviceAddress = string.Empty;
                // Set when DeviceModelType is 45 in a VirtualTable row. It makes a later zero or
                // unparseable NumberOfRooms in that same row become "1".
                bool foundZeroNumberOfRooms = false;
                string roomAddress = string.Empty;
                string controllerType = MetaData.GeteControllerTypebyID(controllerID);// to know the type of Ddata from string. MP only support U16
                for (int indexProperty = 0;
                    indexProperty < loopEntity.Properties.Count();
                    indexProperty++)
                {
                    Property loopProperty = loopEntity.Properties[indexProperty];
                    loopProperty.Value = string.Empty;
                    // Once data runs out, the remaining properties keep an empty Value instead of
                    // being decoded.
                    if (currentDataIndex < data.Length)
                    {
                        // When this row's controller type is unknown, decoding falls back to the
                        // type of the room controller found earlier in VirtualTableRooms, a value
                        // that persists across rows.
                        if (string.IsNullOrEmpty(controllerType) && !string.IsNullOrEmpty(virtualRoomControllerType))
                        {
                            controllerType = virtualRoomControllerType;
                        }
                        loopProperty.Value = ConvertDataToString.GetString(data, loopProperty, ref currentDataIndex, controllerType);
                    }

                    // The first ComVersion seen for a controller is stored, and later reads do not
                    // overwrite it.
                    if (loopEntity.Name == "NetVersion" && loopProperty.Name == "ComVersion")
                    {
                        try
                        {
                            if (!MetaData.ControllerIDToControllerVersion.ContainsKey(controllerID))
                            {
                                NornetraRequest.Logger.Debug("Insert into controller version data for controller " + controllerID);
                                MetaData.ControllerIDToControllerVersion[controllerID] = loopProperty.Value;
                            }

                        }
                        catch (Exception)
                        {
                            NornetraRequest.Logger.Debug("Error update controller version in parser");

                        }
                    }
                    // Schema details are dropped after decoding, so each returned property holds
                    // only its name and value.
                    loopProperty.Type = null;
                    loopProperty.Size = null;
                    loopProperty.InstanceID = null;
                    loopProperty.TranslatedBy = null;//needed for model type   
                    // In VirtualTable rows, DeviceModelType decides validity: it must contain a
                    // digit other than '0', so "0" and "" are invalid and "12" is valid.
                    // DeviceAddress and DeviceStatus act only when it was valid, which relies on
                    // DeviceModelType coming earlier in the row.
                    if (ClsGeneral.IsVirtual(pEntity.Name) && pEntity.Name != "VirtualTableRooms")
                    {
                        if (loopProperty.Name == "DeviceModelType")
                        {
                            dataIsValid = loopProperty.Value.Any(c => char.IsDigit(c) && (c != '0'));
                            if (dataIsValid)
                            {
                                deviceModelType = loopProperty.Value;
                            }
                        }

                        if (loopProperty.Name == "DeviceAddress" & dataIsValid)
                        {
                            // A model type of "1" is logged and not recorded. Otherwise a new
                            // address is added to ControllerIDToControllerType, while an existing
                            // entry is left unchanged.
                            if (deviceModelType.Equals("1"))
                            {
                                ErrorHandler.DebugMessage("ERROR ERROR received Device model type 1 do not insert it wait for next virtualTable", "FillDataRequest");
                            }
                            else
                            {
                                if (!MetaData.ControllerIDToControllerType.ContainsKey(loopProperty.Value))
                                {
                                    NornetraRequest.Logger.Debug("Reply from virtual table Insert Device type " + deviceModelType + " Device address " + loopProperty.Value + "In Parser dictionary ");
                                    MetaData.ControllerIDToControllerType[loopProperty.Value] = deviceModelType;
                                }
                            }

                            // Kept so the DeviceStatus check later in the same row knows which
                            // address to remove.
                            deviceType = loopProperty.Value;
                        }
                        if (loopProperty.Name == "DeviceStatus" & dataIsValid)
                        {
                            // Any status other than "3" removes this row's address from the type
                            // dictionary.
                            if (loopProperty.Value != "3")
                            {
                                if (MetaData.ControllerIDToControllerType.ContainsKey(deviceType))
                                {
                                    NornetraRequest.Logger.Debug("Remove Device " + deviceType + " it is not connected ");
                                    try
                                    {
                                        MetaData.ControllerIDToControllerType.Remove(deviceType);
                                    }
                                    catch (Exception ex)
                                    {
                                        NornetraRequest.Logger.Debug("Failed to remove device " + deviceType + " Exception " + ex.ToString() + "");
                                    }
                                }
                            }
                        }
                    }
                    else if (ClsGeneral.IsVirtualRoom(pEntity.Name) == true)
                    {
                        // In VirtualTableRooms rows, the first valid DeviceAddress of the whole
                        // call becomes the room controller. Each later valid address is a room
                        // number, combined as "controller.room" and packed by BuildControllerID;
                        // for example, "2" and "3" give "2.3" and then "515".
                        if (loopProperty.Name == "DeviceAddress")
                        {
                            dataIsValid = loopProperty.Value.Any(c => char.IsDigit(c) && (c != '0'));
                            if (dataIsValid && string.IsNullOrEmpty(virtualRoomControllerID))
                            {
                                virtualRoomControllerID = loopProperty.Value; // In general it is better to have virtualRoomControllerID as it is passed parameter to FillData
                                virtualRoomControllerType = MetaData.GeteControllerTypebyID(loopProperty.Value);
                            }
                            else if (dataIsValid)
                            {
                                roomAddress = virtualRoomControllerID + "." + loopProperty.Value;
                                string fullRoomAddress = ClsGeneral.BuildControllerID(roomAddress);
                                if (!MetaData.ControllerIDToControllerType.ContainsKey(fullRoomAddress))
                                {
                                    NornetraRequest.Logger.Debug("Reply from virtual table rooms Insert ROOM DEVICE type " + deviceModelType + " Device address " + fullRoomAddress + "In Parser dictionary ");
                                    // Stored with the DeviceModelType read so far in this row,
                                    // which is empty if that property comes after DeviceAddress.
                                    MetaData.ControllerIDToControllerType[fullRoomAddress] = deviceModelType;
                                }

                                InsertedDeviceAddress = fullRoomAddress;
                            }
                        }

                        //Find number of rooms
                        if (loopProperty.Name == "DeviceModelType")
                        {
                            dataIsValid = loopProperty.Value.Any(c => char.IsDigit(c) && (c != '0'));
                            if (dataIsValid)
                            {
                                deviceModelType = loopProperty.Value;
                            }
                        }
                        // dataIsValid is overwritten here by each of DeviceAddress,
                        // DeviceModelType and DeviceStatus, so the last of them in the row decides
                        // whether the row is removed below.
                        if (loopProperty.Name == "DeviceStatus")
                        {
                            dataIsValid = loopProperty.Value.Any(c => char.IsDigit(c) && (c != '0'));
                            if (dataIsValid)
                            {
                                // A valid status other than "3" removes the room address inserted
                                // earlier in this row; an empty InsertedDeviceAddress is simply
                                // not found.
                                if (loopProperty.Value != "3")
                                {
                                    NornetraRequest.Logger.Debug("Remove room address " + InsertedDeviceAddress+ " from ControllerIDToControllerType");
                                    //if controller is not found then no edvice installed and we need to remove it.
                                    if (MetaData.ControllerIDToControllerType.ContainsKey(InsertedDeviceAddress))
                                    {
                                        try
                                        {
                                            MetaData.ControllerIDToControllerType.Remove(InsertedDeviceAddress);
                                        }
                                        catch (Exception ex)
                                        {
                                            NornetraRequest.Logger.Debug("Failed to remove device " + InsertedDeviceAddress + " Exception " + ex.ToString());
                                        }
                                    }

                                }
                            }
                        }

                    }

                    // The rest of the loop applies only to VirtualTable rows.
                    if (!ClsGeneral.IsVirtualTable(pEntity.Name))
                    {
                        continue;
                    }
                    int tmpIntValue;
                    // Applies only after DeviceModelType 45 in this row, so the substitution needs
                    // DeviceModelType to come before NumberOfRooms.
                    if (foundZeroNumberOfRooms && loopProperty.Name == "NumberOfRooms")
                    {
                        tmpIntValue = int.TryParse(loopProperty.Value, out tmpIntValue) ? tmpIntValue : 0;
                        if (tmpIntValue == 0)
                        {
                            NornetraRequest.Logger.Error(String.Concat("NumberOfRooms=", loopProperty.Value));
                            loopProperty.Value = "1";
                        }
                    }
                
                    if (int.TryParse(loopProperty.Value, out tmpIntValue) && tmpIntValue != 0 && loopProperty.Name == "DeviceModelType")
                    {
                        switch (tmpIntValue)//number of Rooms
                        {
                            case 45:
                                foundZeroNumberOfRooms = true;
                                break;
                        }
                     

                    }
                }
                // Virtual rows that end up invalid are removed. Stepping the index back and
                // lowering numTables keeps the loop on the next row without running past the list.
                // For VirtualTable this drops every row without a valid DeviceModelType.
                if (!dataIsValid && ClsGeneral.IsVirtual(pEntity.Name))//Remove not exist Device model
                {
                    pEntity.Entities.RemoveAt(indexEntity);
                    indexEntity -= 1;
                    numTables--;
                }
            }
        }


        /// <summary></summary>
        public static void UpdateControllerRequest(Entity pEntity, string pControllerID, Entity pEntities)
        {
            // pEntity supplies the table metadata and file ID. pEntities supplies the rows, whose
            // properties are encoded in order and written with one Set at offset 0.
            string tableID = ClsGeneral.GetTableID(pEntity);
            NornetraRequest.Logger.Debug("UpdateControllerRequest tableID = " + tableID);
            GwResult ret;
            
            string controllerType = MetaData.GeteControllerTypebyID(pControllerID);//Type obviously - so in general based on type we will decide the size
            // Any exception while encoding, packing the ID or calling Set is logged and pEntity is
            // cleared. It is then rethrown as ArgumentOutOfRangeException named after the entity,
            // with the original as inner exception.
            try
            {
                uint fileID = ClsGeneral.FileId(pEntity);
                MemoryStream ms = new MemoryStream();
                foreach (Entity loopEntity in pEntities.Entities)
                {
                    foreach (Property loopProperty in loopEntity.Properties)
                    {
                        loopProperty.TranslatedBy = null;//needed for NetVersion and ComVersion other can't convert to Data and we need null
                        byte[] loopData = ConvertStringToData.GetData(loopProperty, controllerType);
                        ms.Write(loopData, 0, loopData.Length);
                    }
                }
      
                byte[] obj_toSend = ms.ToArray();
                string controllerID = ClsGeneral.BuildControllerID(pControllerID);
                ret = WrapperClass.Set(controllerID, fileID, 0, obj_toSend);//write wo split 
            }
            catch (Exception ex)
            {
                NornetraRequest.Logger.Error("UpdateControllerRequest", ex);
                ClearObjectForDeSerialize(pEntity);
                throw new ArgumentOutOfRangeException(pEntity.Name, ex);
            }

            // pEntities is cleared on both success and gateway failure, before the result is
            // checked.
            ClearObjectForDeSerialize(pEntities);
            if (!GwResultMethods.Ok(ret))
                throw new CFControllerRequestBLException(ret);
        }

        /// <summary>
        /// With no children the entity itself is reset; otherwise only its children are reset, and
        /// the parent's own fields stay as they are. Properties become an empty list rather than
        /// null.
        /// </summary>
        public static void ClearObjectForDeSerialize(Entity pObjectEntity)
        {
            List<Entity> entities = pObjectEntity.Entities;
            if (entities == null) // always use list
            {
                entities = new List<Entity>();
                entities.Add(pObjectEntity);
            }

            foreach (Entity entity in entities)
            {
                entity.TableSize = null;
                entity.NumTables = null;
                entity.Properties = new List<Property>();
            }
        }
    }
}
