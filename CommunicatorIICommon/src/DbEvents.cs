/*
 * Records program events as rows. The connector builds each message, wraps it in a new EventsTable
 * row stamped with the local time and the Normal type, and inserts it. The request helpers format
 * their text and all funnel into AddToTable, which hands insert failures to ErrorHandler instead
 * of throwing.
 */
using SQLite;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

namespace CommunicatorIICommon
{
    [DataContract]
    public class EventsTable : RESTable<EventsTable>
    {
        /// <summary>
        /// Stored in Type as its int value: Normal is 0 and Error is 1.
        /// </summary>
        public enum EventType
        {
            Normal,
            Error
        }

        [DataMemberAttribute(Order = 0)]
        [NotNull, PrimaryKey, AutoIncrement, Unique]
        public int ID { get; set; }
        [NotNull, DataMemberAttribute(Order = 1)]
        public int Type { get; set; }
        [NotNull, DataMemberAttribute(Order = 2)]
        public string Text { get; set; }
        [NotNull, DataMemberAttribute(Order = 3)]
        public DateTime Time { get; set; }

        public EventsTable()
        {
        }

        public EventsTable(string message, EventType type)
        {
            ID = DummyId;
            Text = message;
            // Local time, not UTC.
            Time = DateTime.Now;
            Type = (int)type;
        }

        public override string ToString()
        {
            return "Text: " + Text + "Time: " + Time + "Type: " + Type;
        }
    }

    public class DbEvents : DbConnector<EventsTable>
    {
        public void AddToTable(string message)
        {
            try
            {
                var newLogRecord = new EventsTable(message, EventsTable.EventType.Normal);
                Insert(newLogRecord);
            }
            catch (Exception e)
            {
                // Exceptions go to ErrorHandler and are not rethrown, so callers never learn that
                // the insert failed.
                ErrorHandler.ProcessException(e);
            }
        }

        public void AddSmsStatusRequest(string phone, IEnumerable<string> controllers)
        {
            var message = $"Received sms status request from phone {phone} for ids = ";
            // Appends each id followed by a space, so phone 555 with ids 4 and 7 gives "...phone
            // 555 for ids = 4 7 " before trimming; a null controllers throws here, outside
            // AddToTable's try.
            message = controllers.Aggregate(message, (current, controller) => current + controller + " ");
            // Drops the trailing space; with no ids the message ends in "ids =".
            message = message.TrimEnd();
            AddToTable(message);
        }

        public void AddResetRequest(string phone, IEnumerable<string> controllers)
        {
            var message = $"Received reset request from phone {phone} for ids = ";
            message = controllers.Aggregate(message, (current, controller) => current + controller +" ");
            message = message.TrimEnd();
            AddToTable(message);
        }

        public void AddUnAuthorizedResetRequest(string phone)
        {
            var message = $"Received reset request from UnAuthorized user phone number {phone} ";
            message = message.TrimEnd();
            AddToTable(message);
        }



        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(5);

        public void DeleteEvents()
        {
            CleanTable();
        }
    }
}
