using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using Element.Common.Models;

namespace Element.Common.Extensions
{
    public static class Extensions
    {
        /// <summary>
        /// Null, non-numeric or out-of-range text gives null rather than 0, so callers can tell a
        /// missing value from a parsed zero.
        /// </summary>
        public static int? ToOptionalInt(this string text)
        {
            int number;

            if (int.TryParse(text, out number))
                return number;

            return null;
        }

        /// <summary>
        /// Returns the input only when it exactly and case-sensitively matches an MDT_UnitTypes
        /// member name; any other text, including null, yields an empty string.
        /// </summary>
        public static string ToMDT_UnitTypes(this string unitType)
        {
            foreach (var type in Enum.GetValues(typeof(MDT_UnitTypes)).Cast<MDT_UnitTypes>())
            {
                if (type.ToString() == unitType)
                    return unitType;
            }

            return string.Empty;
        }

        /// <summary>
        /// An unmatched name gives default(GwResult), numeric 0, so it cannot be told apart from a
        /// member with value 0.
        /// </summary>
        public static GwResult ToGwResult(this string gwResult) => Enum.GetValues(typeof(GwResult)).Cast<GwResult>().FirstOrDefault(item => item.ToString() == gwResult);

        public static int ToInt(this string text) => int.Parse(text);

        /// <summary>
        /// BitConverter uses machine byte order, so on little-endian hardware bytes[0] holds bits
        /// 0-7. Example: 0x12345678 with "8-15" returns 0x56 = 86. Unknown ranges give -1.
        /// </summary>
        public static int Mask(this string sourceStr, string byteIndexes)
            {
            int num;

            if (!int.TryParse(sourceStr, out num)) throw new ArgumentException("cannot convert string to int");

            var bytes = BitConverter.GetBytes(num);

            switch (byteIndexes)
            {
                case "0-7":
                    return Convert.ToInt32(bytes[0]);
                case "0-15":
                    // Read as a signed 16-bit value, so a low half of 0xFFFF comes back as -1.
                    var arr1 = bytes.Take(2).ToArray();
                    return BitConverter.ToInt16(arr1, 0);
                case "8-15":
                    return Convert.ToInt32(bytes[1]);
                case "16-23":
                    return Convert.ToInt32(bytes[2]);
                case "16-31":
                    var arr = bytes.Skip(2).Take(2).ToArray();
                    return BitConverter.ToInt16(arr, 0);
                case "8-23":
                    // Keeps bits 8-23, shifts them down one byte and adds 1, and a zero middle
                    // gives 1. Example: 0x00123400 becomes 0x1234 + 1 = 4661.
                    var newNum = BitConverter.ToInt32(bytes, 0);
                    newNum = newNum & 0x00FFFF00;
                    newNum = newNum == 0 ? newNum + 1 : (newNum / 0x100) + 1;
                    return newNum;
                case "24-31":
                    return Convert.ToInt32(bytes[3]);
                default:
                    return -1;
            }
        }

        /// <summary>
        /// bool.TryParse already ignores case. Null, unparseable text and "false" all give false.
        /// </summary>
        public static bool ToBool(this string text) => bool.TryParse(text?.ToLower(), out var b) && b;

        /// <summary>
        /// Text without the separator comes back as a one-element array holding the whole string.
        /// </summary>
        public static string[] TrySplit(this string val, char split) => val.Split(split) ?? new[] { val };

        public static ContentType ToContentType(this string data)
        {
            var values = Enum.GetValues(typeof(ContentType)).Cast<ContentType>();

            // Exact name match only. Otherwise default(ContentType) is returned.
            return values.FirstOrDefault(type => data == type.ToString());
        }

        /// <summary>
        /// A missing key yields default(TValue), null or 0, instead of KeyNotFoundException.
        /// </summary>
        public static TValue GetOrDefault<TKey, TValue>(this Dictionary<TKey, TValue> dict, TKey key) => dict.ContainsKey(key) ? dict[key] : default(TValue);

        public static string ToStringFormat(this string s, string format)
        {
            // A blank format, or text that TryFormat cannot parse or format, leaves s unchanged.
            if (string.IsNullOrEmpty(format) || string.IsNullOrWhiteSpace(format)) return s;
            string res;
            return TryFormat(s, format, out res) ? res : s;
        }

        public static string FromDosTimeFormatToTime(this string timeStr)
        {
            int time;
            if (!int.TryParse(timeStr, out time)) return timeStr;
            // Minutes sit in bits 5-10 and hours in bits 11-15, and the seconds bits 0-4 are
            // ignored. Example: 23072 (0x5A20) gives hour 11 and minute 17, so "11:17".
            short min = (short)((short)(time >> 5) & 63);
            short hour = (short)((short)(time >> 11) & 31);
            string minStr = null;
            string hourStr = null;

            // Single digits get a leading "0" so the result is always two digits per field.
            if (min.ToString().Length == 1)
                minStr = "0";
            if (hour.ToString().Length == 1)
                hourStr = "0";

            return hourStr + hour + ":" + minStr + min ;
        }

        public static string TryRemove(this string str, char charc)
        {
            var timeArr = str.TrySplit(charc);
            // Splitting and concatenating drops every occurrence of the character, for example
            // "12:30" becomes "1230".
            return timeArr != null && timeArr.Length != 0 ? timeArr.Aggregate("", (current, s) => current + s) : string.Empty;
        }

        public static string FromTimeToNum(this string time)
        {
            // After the colons are stripped, the first two digits times 60 plus the next two form
            // the result. Example: "01:30" gives "0130", then 60 + 30 = "90". Input shorter than
            // four characters here can make Substring throw rather than return the input.
            time = time.TryRemove(':');
            long min;
            if (!long.TryParse(time.Substring(0, 2), out min)) return time;
            min = min * 60;
            long sec;
            return long.TryParse(time.Substring(2, 2), out sec) ? (min + sec).ToString() : time;
        }

        public static string FromNumberToDate2000(this string numStr)
        {
            short num;
            if (!short.TryParse(numStr, out num)) return numStr;
            // Day is in bits 0-4, month in 5-8 and year in 9-15 counted from 2000, and the output
            // order is month-day-year. Example: 12385 = (24<<9) + (3<<5) + 1 gives "3-1-2024".
            short day = (short)(num & 31);
            short month = (short)((num >> 5) & 15);
            short year = (short)((num >> 9) & 127);
            year += 2000;

            return $"{month}-{day}-{year}";
        }

        public static string FromNumberToDate1980(this string numStr)
        {
            short num;
            if (!short.TryParse(numStr, out num)) return numStr;
            // Same bit layout as FromNumberToDate2000, but years count from 1980 and the output
            // order is day-month-year.
            short day = (short)(num & 31);
            short month = (short)((num >> 5) & 15);
            short year = (short)((num >> 9) & 127);
            year += 1980;

            return $"{day}-{month}-{year}";
        }

        public static int DateToDos2000(this DateTime date)
        {
            // Years since 2000 plus 20 (that is, since 1980) go in bits 9 and up, month in 5-8 and
            // day in 0-4. Example: 15 Mar 2024 gives (44<<9) + (3<<5) + 15 = 22639.
            var year = (date.Year - 2000) + 20;
            year = year << 9;
            var month = date.Month;
            month = month << 5;
            var day = date.Day;

            return year + month + day;
        }

        public static string FromNumToTime(this string timeStr)
        {
            short num;
            if (!short.TryParse(timeStr, out num)) return timeStr;
            // Inverse of FromTimeToNum, turning a minute count into "HH:mm". Example: 605 gives
            // "10:05".
            var hour = num / 60;
            var min = num % 60;
            var hourStr = hour >= 10 ? hour.ToString() : "0" + hour.ToString().Trim();
            var minStr = min >= 10 ? min.ToString() : "0" + min.ToString().Trim();
            return hourStr.Trim() + ":" + minStr.Trim();
        }

        public static DateTime DosToDate(this string value)
        {
            // Zero, negative and unparseable values give DateTime.MinValue.
            if (!int.TryParse(value, out var intVal)) return DateTime.MinValue;
            if (!(intVal > 0)) return DateTime.MinValue;
            // Year is every bit above 8 plus 1980, month is bits 5-8 and day is bits 0-4. Example:
            // 22639 gives 15 Mar 2024.
            var year = intVal>>9;
            year += 1980;
            var month = (intVal & (15 << 5))>>5;
              
            try
            {
                var day = intVal & 31;

                // Month or day 0, or a day past the month's end, throws here and is turned into
                // MinValue.
                var date = new DateTime(year, month, day);

                return date;
            }
            catch (Exception ex)
            {
                Debug.WriteLine(ex.ToString());
                return DateTime.MinValue;
            }
        }

        public static DateTime DosToTime(this string value)
        {
            if (!int.TryParse(value, out var intVal)) return DateTime.MinValue;
            if (!(intVal > 0)) return DateTime.MinValue;
            // Keeps the low 16 bits. Hours are bits 11-15, minutes bits 5-10 and two-second units
            // bits 0-4, all placed on today's date. Example: 23072 gives 11:17:00. Hours above 23
            // or minutes above 59 end in MinValue.
            var mask = intVal & ((2 << 15) - 1);

            var first = mask >> 11;

            var second = (mask & ((2 << 10) - 1)) >> 5;

            var third = (mask & ((2 << 4) - 1)) * 2;

            try
            {
                return new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, first, second, third);
            }
            catch (Exception ex)
            {
                Debug.WriteLine(ex.ToString());
                return DateTime.MinValue;
            }
        }

        public static string UtTimeToDos(this string time)
        {
            try
            {
                // With only a time parsed, the date part is today, so the packed result holds
                // today's date in the high word.
                var parsDate = DateTime.ParseExact(time, "HH:mm", CultureInfo.InvariantCulture);
                var dosTime = parsDate.ToDosDate();
                return dosTime.ToString();
            }
            catch (Exception)
            {
                return time;
            }
        }

        /// <summary>
        /// Current-culture parse. Unparseable text is returned as it was.
        /// </summary>
        public static string UtDateToDos(this string time) => DateTime.TryParse(time, out var date) ? DateToDos2000(date).ToString() : time;

        private static int ToDosDate(this DateTime dateTime)
        {
            //0-4 Day of month
            //1-12 Month of year
            //Assumption:UnitTimeFormat=”HH:mm”
            var year = dateTime.Year - 1980;
            var moonth = dateTime.Month;
            var day = dateTime.Day;
            var hour = dateTime.Hour;
            var min = dateTime.Minute;
            var sec = dateTime.Second;
            // Example: 15 Mar 2024 11:17:00 gives date word 22639 and time word (11<<11)|(17<<5) =
            // 23072, combined as (22639<<16)|23072.
            var numToday    = (year << 9) | (moonth << 5) | day;

            //6 middle bits represent minutes
            var numTime = (hour << 11) | (min << 5) | (sec >> 1);
            return (numToday << 16) | numTime;
        }

        private static bool TryFormat(string value, string format, out string result)
        {
            try
            {
                // Types are tried in a fixed order and the first that parses decides, so "42" is
                // formatted as int and "4.5" as float. Parsing uses the current culture.
                if (int.TryParse(value, out int val))
                {
                    result = val.ToString(format);
                    return true;
                }

                if (uint.TryParse(value, out uint uVal))
                {
                    result = uVal.ToString(format);
                    return true;
                }

                if (short.TryParse(value, out short sVal))
                {
                    result = sVal.ToString(format);
                    return true;
                }

                if (ushort.TryParse(value, out ushort usVal))
                {
                    result = usVal.ToString(format);
                    return true;
                }

                if (long.TryParse(value, out long lVal))
                {
                    result = lVal.ToString(format);
                    return true;
                }

                if (ulong.TryParse(value, out ulong ulVal))
                {
                    result = ulVal.ToString(format);
                    return true;
                }

                if (float.TryParse(value, out float fVal))
                {
                    result = fVal.ToString(format);
                    return true;
                }

                if (double.TryParse(value, out double dVal))
                {
                    result = dVal.ToString(format);
                    return true;
                }

                if (DateTime.TryParse(value, out DateTime dtVal))
                {
                    result = dtVal.ToString(format);
                    return true;
                }
                // Text no listed type accepts reports failure with a null result.
                result = null;
                return false;
            }
            catch (FormatException)
            {
                result = null;
                return false;
            }
        }
    }
}
