/*
 * Carries the outcome of a login check: the matched farm user, a result code and message, and a
 * string-keyed dictionary of validations.
 */
using System.Collections.Generic;
using Velvono.Interfaces.Enums;

namespace RNBLNext.Interface.Models
{
    public class clsCheckLoginResult
    {
        public clsFarmUser FarmUser { get; set; }
        public eCheckLoginResultCode ResultCode { get; set; }
        public string ResultMessage { get; set; }
        public Dictionary<string, string> DicValidations { get; set; }        
    }
}
