/*
 * Analog output row item that uses the base constructor's mapping unchanged and adds nothing of
 * its own.
 */
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class AnalogOutDataItem : RnblDataItem
    {
        public AnalogOutDataItem(ElementMDTField mtdField, HalDataItem halItem, string format) : base(mtdField, halItem,
            format)
        {
        }
    }
}
