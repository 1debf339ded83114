using System;
using Base.DataStructures;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    /// <summary>A table of a house and room that was read anew.</summary>
    public class DataSetReadyEventArgs : EventArgs
    {
        public DataSetReadyEventArgs(string tableName, int houseNumber, int roomNumber, DataSet dataSet, HalResponseTable halTable, bool isPredefinedTable, string tokenId)
        {
            TableName = tableName;
            HouseNumber = houseNumber;
            RoomNumber = roomNumber;
            DataSet = dataSet;
            HalTable = halTable;
            IsPredefinedTable = isPredefinedTable;
            TokenId = tokenId;
        }

        public string TableName { get; }

        public int HouseNumber { get; }

        public int RoomNumber { get; }

        public DataSet DataSet { get; }

        public HalResponseTable HalTable { get; }

        public bool IsPredefinedTable { get; }

        public string TokenId { get; }
    }
}
