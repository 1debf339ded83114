/*
 * Keeps controller records in a SQLite-mapped, serializable table. Each record has a dotted
 * universal ID: the controller ID alone for a top-level record, or "parent.child" for a nested
 * one. The dotted form can be packed into one integer, with each part shifted 8 bits further left
 * per level. DbHouses inserts a record only when no stored record shares its universal ID and the
 * record is not disconnected; otherwise it updates the match. The static extensions look records
 * up by ID, ControllerID or universal ID and return null or -1 when nothing matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;

namespace CommunicatorII
{
    [DataContract]
    public class HousesTable : RESTable<HousesTable>, ICloneable
    {
        private const string ControllerKeyword = "House";
        
        [NotNull, PrimaryKey, Unique, AutoIncrement, DataMember(Order = 0)]
        public int ID { get; set; }          //MainIndexFieldDescriptor

        [DataMember(Order = 1)]
        public int ControllerID { get; set; } //(см. Таблицу соответствия Кодов Контроллеров)
        
        [DataMember(Order = 2)]
        public int ControllerType { get; set; } //(см. Таблицу соответствия Кодов Контроллеров)

        [DataMember(Order = 3)]
        public int NumberOfRooms { get; set; } //1- контроллер (0-прямое соединение с котрлером,1- 4-х комнатный);4 - 4-х комнатный контроллер
        
        [DataMember(Order = 4)]
        public int ParentID { get; set; }     //ID квартирного контроллера ( ID  из таблицы квартирных контроллеров)

        [DataMember(Order = 5)]
        public string Name { get; set; }   //Название дома

        [DataMember(Order = 6)]
        public int Status { get; set; }    //Состояние контроллера (см. Таблицу расшифровки информации о зафиксированных ошибках)

        [DataMember(Order = 7)]
        public string LastChangeTime { get; set; } //DescriptionStr. Дата Время регистрации последней ошибки

        public HousesTable()
        {
        }

        public bool IsActive()
        {
            return (Status > 0);
        }

        /// <summary>
        /// NumberOfRooms of 0 marks a room and a positive count marks a parent, so a negative count
        /// is neither a room nor a parent.
        /// </summary>
        public bool IsRoom()
        {
            return NumberOfRooms == 0;
        }

        public bool IsParent()
        {
            return NumberOfRooms > 0;
        }

        /// <summary>
        /// Builds a nested record under parent. Its ControllerID is the packed form of
        /// "parentControllerID.recordID". For example, parent 3 and record 2 give "3.2", then
        /// 3&lt;&lt;8 | 2 = 770, and Name is "House_3.2". A record ID of 0 gives "3.0", which packs
        /// to just 3.
        /// </summary>
        public HousesTable(HousesTable parent, RawController record, DateTime time)
        {
            LastChangeTime = time.ToString();
            Status = record.Status?1:0;
            ControllerType = record.Type;
            NumberOfRooms = record.NumberOfRooms;
            string buildedId = parent.ControllerID + "." + record.ID;
            try
            {
                
                // BuiledRoomID returns an empty string when parsing fails, for example on a
                // negative parent ID. Convert.ToInt32 then throws, the error is logged, and
                // ControllerID keeps its default of 0.
                ControllerID = Convert.ToInt32(BuiledRoomID(buildedId));
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Error converting room ID to int");
            }
            ParentID = parent.ControllerID;
            Name = "House_" + buildedId;
            ID = Int32.MinValue;
        }

        //for parent (1 level) houses
        public HousesTable(RawController record, DateTime time)
        {
            LastChangeTime = time.ToString();
            Status = record.Status?1:0;
            ControllerType = record.Type;
            NumberOfRooms = record.NumberOfRooms;
            ControllerID = record.ID;
            ParentID = 0;
            Name = "House_" + UniversalId();                
            ID = Int32.MinValue;
        }

        /// <summary>
        /// Prefers the name with its "House_" prefix stripped. Only when Name is null or empty is
        /// the ID rebuilt from ParentID and ControllerID. For a nested record that fallback holds
        /// the packed ControllerID (for example "3.770"), not the dotted name form.
        /// </summary>
        public string UniversalId()
        {
            if (string.IsNullOrEmpty(Name))
            {
                if(ParentID == 0)
                    return ControllerID.ToString();
                return ParentID + "." + ControllerID;
            }
            return Name.Replace("House_", "");
        }
        /// <summary>
        /// Packs this record's universal ID with the same steps as BuiledRoomID. Unlike
        /// BuiledRoomID, it lets parse exceptions propagate instead of returning an empty string.
        /// </summary>
        public string UniversalIDOfRoom()
        {
         

            string universalId = UniversalId();
            char[] delims = { '.' };
            string[] splitedId = universalId.Split(delims, StringSplitOptions.RemoveEmptyEntries);
            if (splitedId.Length == 0) throw new Exception("ID can not be null");
            
        
            UInt32 controller = UInt32.Parse(splitedId[0]);
            String res = controller.ToString();
            if (splitedId.Length == 1)
            {
                return universalId;
            }
            // A zero second part returns only the first part, and any later parts are ignored.
            if (splitedId.Length > 1 && UInt32.Parse(splitedId[1]) == 0) return res;

            // Length is at least 2 at this point, so levels is the count of parts after the first.
            // The first part gets the largest shift, which is 8 times that count.
            int levels = Math.Max(1, splitedId.Length - 1);

            UInt32 newId = 0;
            foreach (var item in splitedId)
            {
                // Multiplication binds tighter than <<, so the shift is by 8*levels bits. For
                // "1.2.3": 1<<16 | 2<<8 | 3 = 66051. Parts above 255 overlap the neighbouring byte
                // because the parts are combined with OR.
                newId |= UInt32.Parse(item) << 8 * levels;
                levels--;

            }

            return newId.ToString();
                           
        }

        /// <summary>
        /// Packs a dotted ID string. A single part is returned unchanged, and any parse or format
        /// failure is logged and yields an empty string.
        /// </summary>
        public string BuiledRoomID(string RoomID)
        {
            try
            {

                string universalId = RoomID;
                char[] delims = { '.' };
                string[] splitedId = universalId.Split(delims, StringSplitOptions.RemoveEmptyEntries);
                if (splitedId.Length == 0) throw new Exception("ID can not be null");


                UInt32 controller = UInt32.Parse(splitedId[0]);
                String res = controller.ToString();
                if (splitedId.Length == 1)
                {
                    return RoomID;
                }
                if (splitedId.Length > 1 && UInt32.Parse(splitedId[1]) == 0) return res;

                int levels = Math.Max(1, splitedId.Length - 1);

                UInt32 newId = 0;
                foreach (var item in splitedId)
                {
                    newId |= UInt32.Parse(item) << 8 * levels;
                    levels--;

                }

                return newId.ToString();
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Failed to builed room ID");
                return string.Empty;
            }
        }
        
        /// <summary>
        /// Copies every column except ID, which gets the same Int32.MinValue both constructors
        /// assign.
        /// </summary>
        public object Clone()
        {
            return new HousesTable()
            {
                LastChangeTime = this.LastChangeTime,
                Status = this.Status,
                ControllerType = this.ControllerType,
                NumberOfRooms = this.NumberOfRooms,
                ParentID = this.ParentID,
                ControllerID = this.ControllerID,
                Name = this.Name,
                ID = Int32.MinValue,
            };
        }

        public override string ToString()
        {
            return string.Format("ID = {0}, ControllerID = {1}, ControllerType = {2} NumberOfRooms = {3}, " +
                                 "ParentID = {4}, Name = {5}, Status = {6}, LastChangeTime = {7}", ID,
                ControllerID, ControllerType, NumberOfRooms, ParentID, Name, Status, LastChangeTime);
        }
    }

    public class DbHouses : DbConnector<HousesTable>
    {
        private IEnumerable<HousesTable> _activeRooms = null;
        /// <summary>
        /// Records are matched by UniversalId, not by the ID key. A new record whose status is
        /// disconnected is dropped, but an existing match is updated whatever the incoming status.
        /// </summary>
        public void InsertOrUpdate(HousesTable record)
        {
           

            // Any and then First each enumerate the table, so matching costs two passes.
            if (this.Any(one => (one.UniversalId() == record.UniversalId())) == false)
            {
                if (record.Status == (int)HouseStatuses.isDisconnected)
                {
                    ErrorHandler.DebugMessage("Received record " + record.Name +
                                              " status disconnected do not insert it to house table");
                    return;
                }
                
                base.Insert(record);
                return;
            }

            HousesTable myHouse = this.First(one => one.UniversalId() == record.UniversalId());

            base.Update(record, myHouse);
        }

        /// <summary>
        /// First throws when no row has this ID, and that case is caught and only logged.
        /// </summary>
        public void Remove(int HouseId)
        {
            try
            { 
                HousesTable myHouse = this.First(oper => oper.ID == HouseId);
                base.Remove(myHouse);
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Error finding house with ID"+HouseId+ex);
            }
        }

        /// <summary>
        /// The first call stores a deferred Where query, and later calls return that same query.
        /// Each enumeration re-filters the table's current contents for Status &gt; 0 and
        /// NumberOfRooms == 0.
        /// </summary>
        public IEnumerable<HousesTable> GetActiveRooms()
        {
            if (_activeRooms != null)
            {
                return _activeRooms;
            }


            ErrorHandler.DebugRareMessage("Houses.Count = " + this.Count());
            _activeRooms = this.Where(one => one.IsActive() && one.IsRoom());
            ErrorHandler.DebugMessage("Active.Count = " + _activeRooms.Count());
            return _activeRooms;
        }
        
        /// <summary>
        /// Counts by walking the table's enumerator. The item value itself is never used.
        /// </summary>
        public int GetNumberOfItems()
        {
            int count = 0;
            using (var item = this.GetEnumerator())
            {
                while (item.MoveNext())
                {
                    var temp = item.Current;
                    count++;
                }
            }
            return count;
        }

        /// <summary>
        /// Two-second timeout override for this table's connector.
        /// </summary>
        public override TimeSpan TimeOut { get; set; } = new TimeSpan(0, 0, 2);
    }

    public static class DbHouseStaticMethods
    {
        /// <summary>
        /// Checks ControllerID, not the ID key, against nID.
        /// </summary>
        public static bool IsHouseIDExist(this IEnumerable<HousesTable> collection, int nID)
        {
            return collection.FirstOrDefault(one => one.ControllerID == nID) != null;
        }

        public static HousesTable GetHouse(this IEnumerable<HousesTable> collection, string universalId)
        {
            return collection.FirstOrDefault(one => one.UniversalId() == universalId);
        }

        /// <summary>
        /// True only for the isConnected status value; any other Status is false.
        /// </summary>
        public static bool GetIsHouseConnected(HousesTable _house)
        {
            if (_house.Status == (int)HouseStatuses.isConnected)
            {
                return true;
            }
            else
                return false;

        }

        public static HousesTable GetHouseByControllerID(this IEnumerable<HousesTable> collection, int ControllerID)
        {
            return collection.FirstOrDefault(one => one.ControllerID == ControllerID);
        }

        public static string GetUniversalId(this IEnumerable<HousesTable> collection, int houseId)
        {
            HousesTable rec = collection.FirstOrDefault(one => one.ID == houseId);
            if (rec == null)
                return null;
            return rec.UniversalId();
        }
        /// <summary>
        /// Returns -1 when no record has this ID.
        /// </summary>
        public static int GetControllerID(this IEnumerable<HousesTable> collection, int houseId)
        {
            HousesTable rec = collection.FirstOrDefault(one => one.ID == houseId);
            if (rec == null)
                return -1;
            return rec.ControllerID;
        }
        /// <summary>
        /// Strips the prefix from Name directly, with no fallback to the ID fields as in
        /// UniversalId.
        /// </summary>
        public static string GetUniversalIdForRoom(this IEnumerable<HousesTable> collection, int houseId)
        {
            HousesTable rec = collection.FirstOrDefault(one => one.ID == houseId);
            if (rec == null)
                return null;
            return rec.Name.Replace("House_","");
        }

        public static string GetRoomName(this IEnumerable<HousesTable> collection, int houseId)
        {
            HousesTable rec = collection.FirstOrDefault(one => one.ID == houseId);
            if (rec == null)
                return null;
            return rec.Name;
        }
    }
}
