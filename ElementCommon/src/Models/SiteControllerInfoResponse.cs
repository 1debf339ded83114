/*
 * Holds per-house status keyed by integer, plus a data set; both start as empty instances, not
 * null.
 */
using System.Collections.Generic;
using Base.DataStructures;


namespace Element.Common.Models
{
    public class SiteControllerInfoResponse
    {
        public Dictionary<int, HouseStatus> HouseStatusDictionary { get; set; } = new Dictionary<int, HouseStatus>();
        public DataSet DataSet { get; set; } = new DataSet();
    }
}
