/*
 * Pairs an archive path fragment with the folder that matching files are written under.
 */
using Newtonsoft.Json;
using System.Security.Policy;

namespace LorviNor.Contract
{
    public class clsTargetPathInfo
    {
        public string PartialTargetPath { get; set; }
        public string FullTargetPath { get; set; }
    }
}
