/*
 * Temperature history row item that adds nothing to the base constructor's mapping.
 */
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class HistoryTempDataItem : RnblDataItem
    {
        public HistoryTempDataItem(ElementMDTField mtdField, HalDataItem halItem, string format) : base(mtdField, halItem, format)
        { }
    }
}
