/*
 * Immutable event data for an answer to a request: its id, an optional DataSet, the table type and
 * a success flag. The second constructor adds token, house, room and table name for a table read
 * and fixes the type to Data.
 */
using System;
using Base.DataStructures;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public class RnblResponseEventArgs : EventArgs
    {
        /// <summary>
        /// With only a request id this describes a failed Data answer with no DataSet. TokenId and
        /// TableName stay null, and the house and room stay 0.
        /// </summary>
        public RnblResponseEventArgs(string requestId, DataSet dataSet = null, TableType tableType = TableType.Data, bool succeeded = false)
        {
            RequestId = requestId;
            DataSet = dataSet;
            TableType = tableType;
            Succeeded = succeeded;
        }

        /// <summary>A table read for a house and room.</summary>
        public RnblResponseEventArgs(string requestId, string tokenId, int houseNumber, DataSet dataSet, int roomNumber, bool succeeded, string tableName)
            : this(requestId, dataSet, TableType.Data, succeeded)
        {
            TokenId = tokenId;
            HouseNumber = houseNumber;
            RoomNumber = roomNumber;
            TableName = tableName;
        }

        public string TokenId { get; }

        public int HouseNumber { get; }

        public int RoomNumber { get; }

        public string TableName { get; }

        public TableType TableType { get; }

        public bool Succeeded { get; }

        public string RequestId { get; }

        public DataSet DataSet { get; }
    }
}
