using System.Collections.Generic;

namespace DalnoMex
{
    /* GroupDataForDisplay object contain all the data to init the group combo boxes */
    public class GroupDataForDisplay
    {
        public string GroupKeyName;
        public List<string> GroupLangaugeNames;
        public byte GroupID;
        public short GroupMaxDevices;
        public List<short> GroupAvialableNumbersForConnect;


        // Constructors

        /// <summary>
        /// Create new empty GroupDataForDisplay object
        /// </summary>
        /// <remarks>
        /// using this object to define building group's drop down's
        /// </remarks>
        public GroupDataForDisplay()
        {
            GroupLangaugeNames = new List<string>();
            GroupAvialableNumbersForConnect = new List<short>();
        }



    }
}
