/*
 * Holds a date and time to the minute as five integer fields, and counts two values as equal when
 * all five fields match.
 */
using System;

namespace Element.Common.Models
{
    public struct StructDT
    {
        public int  Year;
        public int  Month;
        public int  Day;
        public int  Hour;
        public int  Minute;

        public override bool Equals(Object obj)
        {
            bool those_are_equal = (false);
            // Null or any object that is not a StructDT returns false here, before the unboxing
            // cast below.
            if (!(obj is StructDT))
            {
                return false;
            }
            StructDT ss = ((StructDT)obj);
            if (Year == ss.Year && Month == ss.Month && Day == ss.Day &&
                    Hour == ss.Hour && Minute == ss.Minute)
            {
                those_are_equal = (true);
            }
            else
            {
                those_are_equal = (false);
            }
            return those_are_equal;
        }
    }
}
