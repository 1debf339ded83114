/*
 * Carries one command response for a house and menu: its data as a JSON object, the request ID and
 * two flags.
 */
using Newtonsoft.Json.Linq;

namespace RNBLNext.Interface.Models
{
    public class clsResponseCommandData
    {
        public int HouseNumber { get; set; }
        public int MenuID { get; set; }
        public JObject dsData { get; set; }
        public string RequestID { get; set; }
        public bool IsForceReload { get; set; }
        public bool IsSetPointCommand { get; set; }
    }
}
