/*
 * Data contracts for a houses payload: a list of houses, each with a list of bins whose ID, feed
 * level, capacity, error code, temperature and read time map to the named keys. Only members
 * marked DataMember take part in contract serialization, so ReadDT and DicBins are never read from
 * the payload.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace DalraZo.Core.LittleBird
{
    [DataContract()]
    public class clsBinItem
    {
        [DataMember(Name = "binID")]
        public int BinNumber { get; set; }

        [DataMember(Name = "feed_level")]
        public int FeedLevel { get; set; }
        
        [DataMember(Name = "bin_max_capacity")]
        public int MaxCapacity { get; set; }
        
        [DataMember(Name = "error_code")]
        public int ErrorCode { get; set; }

        [DataMember(Name = "read_date")]
        public string ReadDateStr { get; set; }

        [DataMember(Name = "bin_temperature")]
        public decimal BinTemperature { get; set; }

        public DateTime ReadDT
        {
            get
            {
                DateTime dt;
                // The text must match exactly, with a 24-hour clock and seconds, and is parsed
                // with the current culture. Null, empty or any other shape, such as text with no
                // seconds part, yields DateTime.MinValue instead of throwing.
                if (!DateTime.TryParseExact(ReadDateStr, "yyyy-MM-dd HH:mm:ss", null, System.Globalization.DateTimeStyles.None, out dt))
                {
                    dt = DateTime.MinValue;
                }
                return dt;
            }
        }
    }

    [DataContract()]
    public class clsHouseItem
    {
        [DataMember(Name = "houseID")]
        public int HouseNaumber { get; set; }

        [DataMember(Name = "bins")]
        public List<clsBinItem> LstBins { get; set; }

        /// <summary>
        /// Not a data member, so it stays null after deserialization until code assigns it.
        /// </summary>
        public Dictionary<int, clsBinItem> DicBins { get; set; }
    }

    [DataContract()]
    public class clsLittleBirdHousesData
    {
        [DataMember(Name = "Houses")]
        public List<clsHouseItem> LstHouses { get; set; }
    }
}
