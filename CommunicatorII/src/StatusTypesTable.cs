/*
 * Defines the StatusTypesTable row that names a status type and its connector, which maps names to
 * IDs and back. Looking up an unknown name adds a new type, so every name asked for ends up with a
 * row.
 */
using System;
using System.Linq;
using SQLite;
using System.Runtime.Serialization;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// A class that presents a row in StatusName-Types table of DB.
    /// It has DB attributes for direct reflection.
    /// </summary>
    [DataContract]
    public class StatusTypesTable : RESTable<StatusTypesTable>
    {
        [NotNull]
        [PrimaryKey]
        [AutoIncrement]
        [Unique]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        [NotNull]
        public String Name { get; set; }

        [DataMember(Order = 3)]
        public int Show { get; set; }

        public StatusTypesTable()
        {
            ID = int.MinValue;
            Name = string.Empty;
            Show = 0;
        }

        public StatusTypesTable(string name)
        {
            ID = int.MinValue;
            Name = name;
            Show = 0;
        }
    }

    /// <summary>
    /// used to querry db about db status types
    /// </summary>
    public class DbStatusTypes : DbConnector<StatusTypesTable>
    {
        /// <summary>
        /// Name matching ignores case under the current culture, so "Temp" and "TEMP" resolve to
        /// one ID; an unknown name is inserted and Insert's return value is passed back as the ID.
        /// </summary>
        public int TypeId(string name)
        {
            try
            {
                var type = this.FirstOrDefault(statusType => String.Equals(statusType.Name, name, StringComparison.CurrentCultureIgnoreCase));
                if (null != type)
                {
                    return type.ID;
                }
                var newStatusType = new StatusTypesTable(name);
                return Insert(newStatusType);

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the stored name, or "Unknown 7" for an ID of 7 that has no row; this lookup
        /// never inserts.
        /// </summary>
        public string TypeName(int id)
        {
            var type = this.FirstOrDefault(statusType => id == statusType.ID);
            if (null != type)
            {
                return type.Name;
            }
            return "Unknown " + id;
        }
    }
}
