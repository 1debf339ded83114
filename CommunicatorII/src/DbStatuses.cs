/*
 * Keeps one active status row per house and status type, and moves rows into a history table when
 * they end. Incoming processed records, both regular and power ones, are turned into rows. A
 * record whose house and type match no existing row is inserted and registered with the events
 * layer. Otherwise it updates the matching row. Disabling a status first removes it from the
 * events layer, then writes a history copy, then deletes the active row.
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
    public class ActiveStatusesTable : RESTable<ActiveStatusesTable>
    {
        [NotNull, PrimaryKey, AutoIncrement, Unique, DataMember(Order = 0)]
        public int ID { get; set; }                   //Auto incremented row id

        [NotNull, DataMember(Order = 1)]
        public int HouseId { get; set; }                //Id of the house

        [NotNull, DataMember(Order = 3)]
        public int Type { get; set; }          //ID ErrorType 

        [NotNull,  DataMember(Order = 4)]
        public string Time { get; set; }         //Occurrence Time

        [DataMember(Order = 5)]
        public string Value { get; set; }    //Description of error

        public ActiveStatusesTable(ProcessedStatusRecord record)
        {
            HouseId = record.HouseId;
            // The ID is not taken from the record but set to Int32.MinValue, while the column
            // itself is auto-incremented.
            ID = Int32.MinValue;
            Type = record.TypeId;
            Time = record.Time;
            Value = record.Value;
        }

        //Power Sensors
        public ActiveStatusesTable(ProcessedPowerStatusRecord record)
        {
            // Power records always get house 0 and ID 0 here, whatever house the record carries.
            HouseId = 0;
            ID = 0;
            Type = record.TypeId;
            Time = record.Time;
            Value = record.Value;
        }

        public ActiveStatusesTable()
        {
            ID = Int32.MinValue;
        }
    }

    public class DbActiveStatuses : DbConnector<ActiveStatusesTable>
    {
        public override TimeSpan TimeOut { get; set; } = new TimeSpan(0, 0, 2);
    }

    /// <summary>
    /// This class is meant to work with active statuses table exclusively.
    /// </summary>
    public class DbActiveStatusesExtended : DbActiveStatuses
    {
        private readonly DbStatusHistory _history;
        private readonly DbEventsExtended _dbEvents;
        public DbActiveStatusesExtended()
        {
            _dbEvents = ObjectFactory.CreateType<DbEventsExtended>();
            _history = ObjectFactory.CreateType<DbStatusHistory>();
        }

        public void InsertOrUpdateRawStatus(ProcessedStatusRecord record)
        {
            ActiveStatusesTable status = new ActiveStatusesTable(record);

            // Rows are matched by house and type only; if several rows match, the first one found
            // is updated.
            ActiveStatusesTable myStatus = this.FirstOrDefault(one => ((one.HouseId == record.HouseId)
                                                                       && (one.Type == record.TypeId)));
            if (myStatus == null)
            {
                Insert(status);
                // Only newly inserted rows are passed to the events layer; updating an existing
                // row does not call it.
                _dbEvents.AddActiveStatus(status);
            }
            else
            {
                Update(status, myStatus);
            }

        }

        //Power Sensors
        public void InsertOrUpdateRawStatus(ProcessedPowerStatusRecord record)
        {
            ActiveStatusesTable status = new ActiveStatusesTable(record);

            ActiveStatusesTable myStatus = this.FirstOrDefault(one => ((one.HouseId == record.HouseId)
                                                                       && (one.Type == record.TypeId)));
            if (myStatus == null)
            {
                Insert(status);
                _dbEvents.AddActiveStatus(status);
            }
            else
            {
                Update(status, myStatus);
            }

        }
        public IEnumerable<ActiveStatusesTable> GetStatusesForHouse(HousesTable house)
        {
            // A null house gives an empty list instead of an exception.
            if (house == null)
                return new List<ActiveStatusesTable>(); ;
            return this.Where(one => (one.HouseId == house.ID));
        }

        public void DisableRawStatus(ActiveStatusesTable record)
        {
            _dbEvents.RemoveActiveStatus(record);

            // The history row is built before Remove, so it holds the values of the row being
            // deleted.
            StatusHistoryTable history = new StatusHistoryTable(record);
            _history.Insert(history);
            Remove(record);
        }
    }
}
