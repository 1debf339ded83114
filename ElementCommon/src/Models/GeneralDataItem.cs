/*
 * General-purpose row item that relies entirely on the base constructor's key, value and metadata
 * mapping.
 */
using Base.DataStructures;
using Element.Common.Extensions;
using Element.Common.Std.Services;
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class GeneralDataItem : RnblDataItem
    {
        public GeneralDataItem(ElementMDTField mtdField, HalDataItem halItem, string format) : base(mtdField, halItem, format) { }
    }
}
