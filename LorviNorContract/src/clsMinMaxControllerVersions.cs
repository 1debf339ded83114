/*
 * A controller version range. Required.AllowNull means each bound must appear in the JSON but may
 * be null.
 */
using Newtonsoft.Json;
using System;
using System.Security.Policy;

namespace LorviNor.Contract
{
    public class clsMinMaxControllerVersions
    {
        [JsonProperty(Required = Required.AllowNull)]
        public System.Version MinVersion { get; set; }
        [JsonProperty(Required = Required.AllowNull)]
        public System.Version MaxVersion { get; set; }
    }
}
