/*
 * Alarm item mapped by the base constructor, then re-keyed as OutputName plus "_" and the
 * zero-based position, e.g. "Alarm_2".
 */
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class AlarmDataItem : RnblDataItem
    {
        public AlarmDataItem(ElementMDTField mtdField, HalDataItem halItem, string format) : base(mtdField, halItem, format)
        {
            ParameterKeyName = mtdField.OutputName + $"_{halItem.Position}";
        }
    }
}
