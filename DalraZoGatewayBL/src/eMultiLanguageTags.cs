/*
 * Four tag categories with fixed, non-consecutive values; for example, Alert is 104.
 */
namespace DalraZo.GatewayBL
{
    public enum eMultiLanguageTags
    {
        Validation = 101,
        Exception = 102,
        Alert = 104,
        System = 111
    }
}
