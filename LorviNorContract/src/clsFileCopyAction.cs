/*
 * Names one file to carry into an old-version folder and the condition for copying it. Both JSON
 * properties must be present and non-null.
 */
using Newtonsoft.Json;
using System.Security.Policy;

namespace LorviNor.Contract
{
    public class clsFileCopyAction
    {
        [JsonProperty(Required = Required.Always)]
        public string FileName { get; set; }
        [JsonProperty(Required = Required.Always)]
        public LorviNor.Contract.Enums.eFileCopyConditions CopyCondition { get; set; }
    }
}
