/*
 * Declares contracts for database connectors: a general one with a timeout and refill, and a typed
 * one over rows of T that runs command text, lists updatable and auto-increment fields and returns
 * a DataTable.
 */
using System;
using System.Collections.Generic;
using System.Data;

namespace CommunicatorIICommon
{
    public interface IDbConnector
    {
        TimeSpan TimeOut { get; set; }
        void Refill();
    }

    public interface IDbLowLevelConnector<T> where T : RESTable<T>, new()
    {
        IEnumerator<T> GetEnumerator();
        void Refill();
        string TableName { get; }
        int ExecuteCommand(string command);
        bool ExecuteCommandReader(string command, object[] array);
        List<string> UpdatableFields { get; }
        List<string> AutoIncrementFields { get; }

        int ExecuteInsertCommand(string commandText);
        DataTable GetDataTable();
    }
}
