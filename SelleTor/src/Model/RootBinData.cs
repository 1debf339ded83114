using System.Collections.Generic;

namespace SelleTor.Model
{
    public class Bin
    {
        public double bin_temperature { get; set; }
        public int bin_max_capacity { get; set; }
        public int binID { get; set; }
        public string read_date { get; set; }
        public int feed_level { get; set; }
    }

    public class House
    {
        public int houseID { get; set; }
        public List<Bin> bins { get; set; }
    }

    public class RootBinData
    {
        public List<House> Houses { get; set; }
        public string FeedCast_Status { get; set; }
    }
}
