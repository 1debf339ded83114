using System;
using System.Data.SqlServerCe;
using System.IO;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// Where the service gets its objects: the one configuration (CommunicatorIIConfig.xml beside the program),
    /// the alarm names of its alarms list, and a new database or request object on each CreateType
    /// (the first brings the alarms database to the service's own tables, CommunicatorIISchema.sql).
    /// </summary>
    public static class ObjectFactory
    {
        private static ConfigContainer _container;
        private static RawAlarmsNames _alarmsNames;
        private static readonly object Sync = new object();

        public static ConfigContainer Container
        {
            get
            {
                lock (Sync)
                    return _container ?? (_container = new ConfigContainer());
            }
            set
            {
                lock (Sync)
                    _container = value;
            }
        }

        public static RawAlarmsNames AlarmsNames
        {
            get
            {
                lock (Sync)
                    return _alarmsNames ?? (_alarmsNames = new RawAlarmsNames());
            }
        }

        private static bool _schemaApplied;

        public static T CreateType<T>() where T : new()
        {
            ApplySchema();
            return new T();
        }

        /// <summary>Each statement once; a column already added is left as it is.</summary>
        private static void ApplySchema()
        {
            lock (Sync)
            {
                if (_schemaApplied)
                    return;
                _schemaApplied = true;
                string schema;
                using (var stream = typeof(ObjectFactory).Assembly.GetManifestResourceStream("CommunicatorIISchema.sql"))
                using (var reader = new StreamReader(stream))
                    schema = reader.ReadToEnd();
                SqlCeConnection connection = AlarmsSqlCompactConnection.Singleton;
                foreach (string statement in schema.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (statement.Trim().Length == 0)
                        continue;
                    try
                    {
                        lock (connection)
                            new SqlCeCommand(statement, connection).ExecuteNonQuery();
                    }
                    catch (Exception e)
                    {
                        ErrorHandler.DebugMessage("Schema: " + e.Message);
                    }
                }
            }
        }
    }
}
