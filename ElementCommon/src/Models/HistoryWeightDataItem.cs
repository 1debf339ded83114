/*
 * Weight history row item that adds nothing to the base constructor's mapping.
 */
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class HistoryWeightDataItem : RnblDataItem
    {
        public HistoryWeightDataItem(ElementMDTField mtdField, HalDataItem halItem, string format) : base(mtdField, halItem, format) { }
    }
}
