/*
 * Defines the serializable user-account row, which holds a name, credentials, a login stamp, an
 * active flag and language, permission and operator ids, plus a connector whose delete calls the
 * inherited CleanTable.
 */
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorIICommon
{
    [DataContract]
    public class Users : RESTable<Users>
    {

        /// <summary>
        /// AutoIncrement lets SQLite assign the key on insert.
        /// </summary>
        [DataMemberAttribute(Order = 0)]
        [NotNull, PrimaryKey,  Unique,  AutoIncrement]
        public int ID{ get; set; }
        [DataMemberAttribute(Order = 1)]
        public string FirstName { get; set; }
        [DataMemberAttribute(Order = 2)]
        public string LastName { get; set; }
        [DataMemberAttribute(Order = 3)]
        public string UserName { get; set; }
        [DataMemberAttribute(Order = 4)]
        public string Password { get; set; }
        /// <summary>
        /// Password and SHA256 are independent string columns, and nothing here derives one from
        /// the other.
        /// </summary>
        [DataMemberAttribute(Order = 5)]
        public string SHA256 { get; set; }
        [DataMemberAttribute(Order = 6)]
        public string LoginTimeStamp { get; set; }
        [DataMemberAttribute(Order = 7)]
        public bool isActive { get; set; }
        /// <summary>
        /// The three _ID fields are plain ints with no declared constraint.
        /// </summary>
        [DataMemberAttribute(Order = 8)]
        public int Language_ID { get; set; }
        [DataMemberAttribute(Order = 9)]
        public int PermissionLevel_ID { get; set; }
        [DataMemberAttribute(Order = 10)]
        public int Operator_ID { get; set; }
    }

    public class DbUsers : DbConnector<Users>
    {
        public void DeleteUsers()
        {
            CleanTable();
        }
    }
}
