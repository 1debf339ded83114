/*
 * Stores house and room rows, marked up with SQLite attributes, and looks them up by a composite
 * key built from the parent and controller IDs. DbHouses inserts or updates rows matched on that
 * key, caches a query of active rooms, and counts rows by enumerating itself. The extension
 * methods find a row by key, or a row's key by its ID. A row is a room when it has no rooms of its
 * own, and active when Status is positive.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class HousesTable : RESTable<HousesTable>
    {
        private const string ControllerKeyword = "Controller";

        [DataMemberAttribute(Order = 0)]
        [NotNull, PrimaryKey, Unique, AutoIncrement]
        public int ID { get; set; }
        [DataMemberAttribute(Order = 1)]
        public int ControllerID { get; set; }
        [DataMemberAttribute(Order = 2)]
        public int ControllerType { get; set; }
        [DataMemberAttribute(Order = 3)]
        public int NumberOfRooms { get; set; }
        [DataMemberAttribute(Order = 4)]
        public int ParentID { get; set; }
        [DataMemberAttribute(Order = 5)]
        public string Name { get; set; }
        [DataMemberAttribute(Order = 6)]
        public int Status { get; set; }
        [DataMemberAttribute(Order = 7)]
        public string LastChangeTime { get; set; }

        public bool IsActive()
        {
            return (Status > 0);
        }

        public bool IsRoom()
        {
           // A negative NumberOfRooms makes a row neither a room nor a parent.
           return (NumberOfRooms == 0);
        }

        public bool IsParent()
        {
            return (NumberOfRooms > 0);
        }


        public string UniversalId()
        {
            // ParentID 3 with ControllerID 5 gives "3.5", while ParentID 0 gives just "5".
            return (ParentID == 0) ? ControllerID.ToString() : ParentID + "." + ControllerID;
        }
    }

    public class DbHouses : DbConnector<HousesTable>
    {
        IEnumerable<HousesTable> _activeRooms;
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(0);

        public void InsertOrUpdate(HousesTable record)
        {
            // Rows are matched on the composite key, not on ID. On a match, the first existing row
            // is passed to Update together with the new record.
            if (!this.Any(one => one.UniversalId() == record.UniversalId()))
            {
                base.Insert(record);
            }
            else
            {
                var h = this.First(one => one.UniversalId() == record.UniversalId());
                base.Update(record, h);

            }

        }

        public void DeleteHouses()
        {
            CleanTable();
        }

        public IEnumerable<HousesTable> GetActiveRooms()
        {
            // The field is only assigned below, so the first call fixes the query. Because Where
            // is deferred, each enumeration re-filters the records present at that moment.
            if (_activeRooms!=null) return _activeRooms;

            ErrorHandler.DebugRareMessage("Houses.Count = " + this.Count());
            _activeRooms = this.Where(one => one.IsActive() && one.IsRoom());
            ErrorHandler.DebugMessage("Active.Count = " + _activeRooms.Count());
            return _activeRooms ;
        }

        public int GetNumberOfItems()
        {
            var counter = 0;
            foreach (var h in this)
            {
                counter++;
            }
            return counter;
        }
    }

    public static class DbHouseStaticMethods
    {
        public static HousesTable GetHouse(this IEnumerable<HousesTable> collection, string universalId)
        {
            return collection.FirstOrDefault(one => one.UniversalId() == universalId);
        }
        public static string GetUniversalId(this IEnumerable<HousesTable> collection, int houseId)
        {
            var temp = collection.FirstOrDefault(one => one.ID == houseId);
            // Returns null when no row has that ID.
            return temp?.UniversalId();
        }
    }
}
