/*
 * Defines the alarm settings row and a DataRow constructor that fills each field from a column of
 * the same name, or from a fixed default when that column is absent. Building an instance has side
 * effects: when the row has an IsPhoneLineAlarm column, the constructor also adds or removes the
 * phone-line fault entry in the disabled alarms table. The connector only sets a two-second
 * timeout.
 */
using CommunicatorIICommon;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;
using SQLite;

namespace CommunicatorII
{
    [DataContract]
    public class AlarmSettings : RESTable<AlarmSettings>
    {
        [PrimaryKey]
        [NotNull]
        [DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public int Callout { get; set; }

        [DataMember(Order = 2)]
        public int DelayUser { get; set; }

        [DataMember(Order = 3)]
        public int MessageRepeat { get; set; }

        [DataMember(Order = 4)]
        public String Time { get; set; }

        [DataMember(Order = 5)]
        public int LineOutVolume { get; set; }

        [DataMember(Order = 6)]
        public int IsPhoneLineAlarm { get; set; }

        [DataMember(Order = 7)]
        public int CountryOfInstallation { get; set; }

        [DataMember(Order = 8)]
        public String GeneratorIpAddress { get; set; }

        [DataMember(Order = 9)]
        public int VoiceSpeachSpeed { get; set; }

        /// <summary>
        /// this is a default constructor. do not remove it!!!!
        /// </summary>
        public AlarmSettings()
        {
        }

        /// <summary>
        /// Constructs an instance matching the specified row from an AlarmSettings DataTable
        /// </summary>
        /// <param name="dataRow">An AlarmSettings row</param>
        public AlarmSettings(DataRow dataRow)
        {
            // Cells go through ToString and Convert.ToInt32, so a DBNull cell becomes "" and
            // throws FormatException; absent columns give Callout 3, DelayUser 3, MessageRepeat 5
            // and CountryOfInstallation 255.
            if (dataRow.Table.Columns.Contains("Callout"))
                Callout = Convert.ToInt32(dataRow["Callout"].ToString());
            else
                Callout = 3;
            if (dataRow.Table.Columns.Contains("DelayUser"))
                DelayUser = Convert.ToInt32(dataRow["DelayUser"].ToString());
            else
                DelayUser = 3;
            if (dataRow.Table.Columns.Contains("MessageRepeat"))
                MessageRepeat = Convert.ToInt32(dataRow["MessageRepeat"].ToString());
            else
                MessageRepeat = 5;
            if (dataRow.Table.Columns.Contains("CountryOfInstallation"))
                CountryOfInstallation= Convert.ToInt32(dataRow["CountryOfInstallation"].ToString());
            else
                CountryOfInstallation = 255;

            // Time is kept as text; a missing column gives "10:00", and if reading the cell
            // throws, Time becomes "disabled".
            if (dataRow.Table.Columns.Contains("Time"))
            {
                try
                {
                    Time = dataRow["Time"].ToString();
                }
                catch(Exception)
                {
                    ErrorHandler.ErrorMessage("ERROR Try to set AlarmSettings error parsing Time, Set Time string to be disabled");
                    Time = "disabled";
                }
            }
            else
                Time = "10:00";
            if (dataRow.Table.Columns.Contains("LineOutVolume"))
            {
                LineOutVolume = Convert.ToInt32(dataRow["LineOutVolume"].ToString());
                // The volume is raised to at least 4: a stored 2 becomes 4, and a stored 7 stays
                // 7.
                if (LineOutVolume < 4)
                    LineOutVolume = 4;
            }
            else
                LineOutVolume = 4;

            // Without this column, IsPhoneLineAlarm stays 0 and the disabled alarms table is left
            // untouched.
            if (dataRow.Table.Columns.Contains("IsPhoneLineAlarm"))
            {
                // The extended disabled-alarms connector is obtained from the object factory
                // rather than constructed directly.
                DbDisabledAlarmsExtended dbExtended = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
                // if line 1 is switched on, no need alarm about Phone line fault,
                //and alse remove alarm 174 from all disabled list
                if (Convert.ToBoolean(dataRow["IsPhoneLineAlarm"].ToString()))
                {
                    // This is reached when the cell parses as true; Convert.ToBoolean on a string
                    // accepts only "true" or "false" in any letter case, so a cell such as "1"
                    // throws FormatException before either branch runs.
                    IsPhoneLineAlarm = 1;
                    DisabledTypesTable findphoneAlarm = dbExtended.GetByType((int)EnumTypes.DF_P_FAILED);

                    // A null result means the table has no entry of that type, so nothing is
                    // removed.
                    if (findphoneAlarm != null)
                        dbExtended.Remove(findphoneAlarm);
                }
                else
                {
                    //if line 1 switched off, need alarm about Phone line fault
                    IsPhoneLineAlarm = 0;

                    //create alarm about phone line fault
                    if (!dbExtended.ContainsSuitable((int)EnumTypes.DF_P_FAILED))
                    {
                        // Because of the ContainsSuitable check above, building again from a row
                        // with a false value does not insert the entry a second time.
                        DisabledTypesTable phoneLineFault = new DisabledTypesTable((int)EnumTypes.DF_P_FAILED);
                        dbExtended.Insert(phoneLineFault);
                    }
                }
            }
            // When these columns are absent, GeneratorIpAddress is empty and VoiceSpeachSpeed is
            // 4.
            if (dataRow.Table.Columns.Contains("GeneratorIpAddress"))
                GeneratorIpAddress = dataRow["GeneratorIpAddress"].ToString();
            else
                GeneratorIpAddress = String.Empty;

            if (dataRow.Table.Columns.Contains("VoiceSpeachSpeed"))
                VoiceSpeachSpeed = Convert.ToInt32(dataRow["VoiceSpeachSpeed"].ToString());
            else
                VoiceSpeachSpeed = 4;
        }
    }

    public class DbAlarmSettings : DbConnector<AlarmSettings>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromSeconds(2);
    }
}
