using System.Collections.Generic;
using DalraZo.Contract;
using DalraZo.Contract.Enums;

namespace DalraZo.Core
{
    public class clsCheckLoginResult
    {
        public clsFarmUser FarmUser { get; set; }
        public clsFarmConnection FarmConnectionInfo { get; set; }
        public eCheckLoginResultCode ResultCode { get; set; }
        public string ResultMessage { get; set; }
        public Dictionary<string, string> DicValidations { get; set; }
    }
}
