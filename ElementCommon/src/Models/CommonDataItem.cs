/*
 * Row item built from a table-grid metadata field rather than an ElementMDTField. It fills the
 * shared properties directly instead of using the base mapping, and it keeps the field in MDT.
 */
using Base.DataStructures;
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class CommonDataItem : RnblDataItem
    {
        public TableGridsMetaDataField MDT { get; }

        public CommonDataItem(TableGridsMetaDataField mtdField, HalDataItem halItem, string format)
        {
            Id = halItem.Id;
            MDT = mtdField;
            ParameterRoomNumber = "0";
            // A null metadata field leaves key, display name, title and unit type null, because
            // the ?. also skips the unit conversion.
            ParameterKeyName = mtdField?.FieldName;
            ParameterDisplayName = mtdField?.CaptionText;
            ParameterRawData = halItem.RawValue;
            ParameterValue =  halItem.Value;
            ParameterData = null;
            ParameterTitle = mtdField?.HeaderText;
            ParameterUnitType = mtdField?.UnitType.ToMDT_UnitTypes();
        }

        /// <summary>
        /// Placeholder for a field with no data: id 0, and "0" for both the raw and the shown
        /// value.
        /// </summary>
        public CommonDataItem(TableGridsMetaDataField mtdField)
        {
            Id = 0;
            MDT = mtdField;
            ParameterRoomNumber = "0";
            ParameterKeyName = mtdField?.FieldName;
            ParameterDisplayName = mtdField?.CaptionText;
            ParameterRawData = "0";
            ParameterValue = "0";
            ParameterData = null;
            ParameterTitle = mtdField?.HeaderText;
            ParameterUnitType = mtdField?.UnitType.ToMDT_UnitTypes();
        }
    }
}
