/*
 * Holds one farm connection's token, gateway name, web server URL, previous-version-server flag
 * and last access time, with no logic of its own.
 */
using System;

namespace DalraZo.Contract
{
    public class clsFarmConnection
    {
        public string ConnectionToken { get; set; }
        public string GatewayName { get; set; }
        public bool IsConnectedToPreviousVersionServer { get; set; }
        public string WebServerUrl { get; set; }
        public DateTime LastAccessDT { get; set; }
    }
}
