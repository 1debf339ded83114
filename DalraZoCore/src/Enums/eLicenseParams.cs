/*
 * Numbers the license fields from GatewayCode at 0 to ExpirationDT at 4.
 */
using Velvono.Interfaces.Models;
using Newtonsoft.Json;
using DalnoMex;

namespace DalraZo.Core.Enums
{
    public enum eLicenseParams
    {
        GatewayCode = 0,
        MacAddress = 1,
        LicenseKey = 2,
        EffectiveDT = 3,
        ExpirationDT = 4
    }
}
