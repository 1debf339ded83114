/*
 * Holds a controller date as byte day, month and year offset from 2000; IsEmpty is true when any
 * of the three is zero.
 */
using System;

namespace DalnoMex
{
    public struct structControllerDate
    {
        //object fields
        public byte Day;
        public byte Month;
        public byte Year;
        public byte Day_Of_Week;

        public structControllerDate(byte day, byte month, byte year) : this()
        {
            Day = day;
            Month = month;
            Year = year;
        }

        public bool IsEmpty()
        {
            if (Day > 0 && Month > 0 && Year > 0)
                return false;
            else
                return true;
        }

        /// <summary>
        /// Reads the local clock and leaves Day_Of_Week unchanged; the year 2024 is stored as 24.
        /// </summary>
        public void Init()
        {
            Day = (Byte)DateTime.Now.Day;
            Month = (Byte)DateTime.Now.Month;
            Year = (Byte)(DateTime.Now.Year - 2000);
        }
    }

}
