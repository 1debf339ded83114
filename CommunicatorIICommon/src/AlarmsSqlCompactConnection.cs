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

        private static string _dataSource;

        /// <summary>
        /// The database file, unless set before the first use: in the configuration's communicator folder, where the
        /// services that share it (Communicator II, the SMS sender) find it, as they found it in their one install folder.
        /// </summary>
        public static string DataSource
        {
            get { return _dataSource ?? (_dataSource = Path.Combine(Path.GetDirectoryName(new ConfigContainer().MyFolder.InBox.Name), DbFileName)); }
            set { _dataSource = value; }
        }

        private static readonly Lazy<SqlCeConnection> _singleton = new Lazy<SqlCeConnection>(Open);

        public static SqlCeConnection Singleton => _singleton.Value;

        private static SqlCeConnection Open()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(DataSource));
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
