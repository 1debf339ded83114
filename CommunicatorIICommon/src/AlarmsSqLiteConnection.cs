using System;
using System.IO;
using SQLite;

namespace CommunicatorIICommon
{
    /// <summary>
    /// The one sqlite-net connection to the alarms database used by DbSqliteConnector.
    /// </summary>
    public class AlarmsSqLiteConnection : SQLiteConnection
    {
        public const string DbFileName = "Alarms.db";

        public static string DataSource { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DbFileName);

        private static readonly Lazy<AlarmsSqLiteConnection> _singleton = new Lazy<AlarmsSqLiteConnection>(() => new AlarmsSqLiteConnection(DataSource));

        public static AlarmsSqLiteConnection Singleton => _singleton.Value;

        private AlarmsSqLiteConnection(string path) : base(path)
        {
        }
    }
}
