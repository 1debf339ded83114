using System;
using Base.DataStructures;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public class RnblResponseEventArgs : EventArgs
    {
        public RnblResponseEventArgs(string requestId, DataSet dataSet, TableType tableType, bool succeeded)
        {
            RequestId = requestId;
            DataSet = dataSet;
            TableType = tableType;
            Succeeded = succeeded;
        }

        public TableType TableType { get; }

        public bool Succeeded { get; }

        public string RequestId { get; }

        public DataSet DataSet { get; }
    }
}
