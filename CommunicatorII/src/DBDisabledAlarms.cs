/*
 * Manages the DisabledTypesTable rows that silence alarm types. The base class deletes a type by
 * its ID and reports when nothing was removed. The extended class answers whether a type is
 * disabled right now, using each row's start and end times, and fetches a type's row.
 */
using System;
using System.Linq;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// used to manage disabled types in db.
    /// </summary>
    public class DbDisabledAlarms : DbConnector<DisabledTypesTable>
    {
        public override TimeSpan TimeOut { get; set; } = TimeSpan.FromMinutes(1);

        public void DeleteFromDisabledAlarms(int nTypeID)
        {
            string strQueryFormat = "delete from DisabledTypesTable where TypeID = '{0}' ";
            string strQueryFinal = string.Format(strQueryFormat, nTypeID);
            // Zero affected rows means the type was not in the table, and that is logged as an
            // error.
            if (ExecuteCommand(strQueryFinal) == 0)
            {
                ErrorHandler.ErrorMessage(" Error delete IsPhoneAlarm from DisabledType table");
            }

        }
    }

    public class DbDisabledAlarmsExtended : DbDisabledAlarms
    {
        public void RemoveRedundant()
        {

        }

        public bool ContainsSuitable(int typeId)
        {
            // True only when a row for the type exists and its StartTime to EndTime window passes
            // TimeSuitable at the moment of the call.
            return this.Any(disabled => disabled.TypeId == typeId && disabled.TimeSuitable());
        }

        public DisabledTypesTable GetByType(int nType)
        {
            // First row for the type, or null; a row is returned even if its time window has
            // passed.
            return this.FirstOrDefault(one => one.TypeId == nType);
        }
    }
}
