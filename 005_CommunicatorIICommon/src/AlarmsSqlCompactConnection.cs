using System;
using System.IO;
using System.Data.SqlServerCe;

namespace CommunicatorIICommon
{
    /// <summary>
    /// The one connection to the alarms database (Alarms.sdf). A new file gets the schema shipped as AlarmsSchema.sql.
    /// </summary>
    public class AlarmsSqlCompactConnection
    {
        public const string DbFileName = "Alarms.sdf";
        private const string SchemaResource = "AlarmsSchema.sql";

        /// <summary>
        /// The database file; beside the program unless set before the first use.
        /// </summary>
        public static string DataSource { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DbFileName);

        private static readonly Lazy<SqlCeConnection> _singleton = new Lazy<SqlCeConnection>(Open);

        public static SqlCeConnection Singleton => _singleton.Value;

        private static SqlCeConnection Open()
        {
            var isNew = !File.Exists(DataSource);
            var connection = new SqlCeConnection("Data Source=" + DataSource);
            connection.Open();
            if (isNew)
                ApplySchema(connection);
            return connection;
        }

        private static void ApplySchema(SqlCeConnection connection)
        {
            string schema;
            using (var stream = typeof(AlarmsSqlCompactConnection).Assembly.GetManifestResourceStream(SchemaResource))
            using (var reader = new StreamReader(stream))
                schema = reader.ReadToEnd();

            lock (connection)
                new SqlCeCommand(schema, connection).ExecuteNonQuery();
        }

        /// <summary>
        /// Brings the database to the schema of this version: the tables it lacks are created.
        /// </summary>
        public void CheckDBVersion(int version)
        {
            ErrorHandler.DebugMessage("CheckDBVersion for version " + version + " on " + DataSource);
            ApplySchema(Singleton);
        }
    }
}
