/*
 * Temperature sensor item that, for the dashboard sensor list only, takes its icon from the icons
 * array at its own position.
 */
using System;
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class TempSensorsDataItem : RnblDataItem
    {
        public TempSensorsDataItem(ElementMDTField mtdField, HalDataItem halItem, string format, string[] icons) : base(mtdField, halItem,
            format)
        {
            if (halItem.Name != "DashBoard_TemperatureSensors" || icons == null) return;

            try
            {
                // An out-of-range position throws here, the exception is swallowed, and the icon
                // copied from the metadata stays.
                Icon = icons[halItem.Position];

            }
            catch (Exception)
            { }
        }
    }
}
