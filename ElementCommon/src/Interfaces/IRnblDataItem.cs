/*
 * One data item: an id, a parameter key and value, and secondary MDT data.
 */
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IRnblDataItem
    {
        int Id { get; set; }

        string ParameterKeyName { get; set; }

        string ParameterValue { get; set; }

        SecondaryMDTItem SecondaryMDT { get; set; }
    }
}
