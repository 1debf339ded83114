/*
 * Pairs a gateway name with the time it was last accessed.
 */
using System;

namespace RNBLNext.Interface.Models
{
    public class clsFarmConnection
    {
        public string GatewayName { get; set; }
        public DateTime LastAccessDT { get; set; }
    }
}
