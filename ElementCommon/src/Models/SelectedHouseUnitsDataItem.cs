/*
 * Row item classes for the flat table layout, plus fixed house-unit items. Most Flat classes only
 * forward to the base mapping, with the format argument defaulting to an empty string.
 * AnalogOutDataItemFlat fills its properties itself. The units and errors items implement the item
 * interface directly and carry their own fields instead of inheriting those of RnblDataItem.
 */
using System;
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Std.Services;
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class SelectedHouseUnitsDataItem : IRnblDataItem

    {
        public string LengthUnit { get; set; }
        public string PressureUnit { get; set; }
        public string TemperatureUnit { get; set; }
        public string WeightUnit { get; set; }
        public string CapacityUnit { get; set; }
        public string VolumeUnit { get; set; }
        public string ParameterKeyName { get; set; }
        public string ParameterValue { get; set; }
        public SecondaryMDTItem SecondaryMDT { get; set; }
        public int Id { get; set; }


        /// <summary>
        /// The arguments are not read: every instance gets the same non-metric unit labels, and
        /// key, value, id and SecondaryMDT stay at their defaults.
        /// </summary>
        public SelectedHouseUnitsDataItem(ElementMDTField mtdField, HalDataItem halItem, string format)
        {
            LengthUnit = "Non Metric";
            PressureUnit = "Inch WC";
            TemperatureUnit = "F º";
            WeightUnit = "Lb";
            CapacityUnit = "CFM";
            VolumeUnit = "Gl";
        }
    }

    #region Flat

    public class GeneralDataItemFlat : RnblDataItem
    {
        public GeneralDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "") : base(mtdField, halItem, format) { }
    }

    public class TempSensorsDataItemFlat : RnblDataItem
    {
        public TempSensorsDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "") : base(mtdField, halItem,
            format)
        {
        }
    }

    public class AnalogOutDataItemFlat : RnblDataItem
    {
        /// <summary>
        /// Uses the parameterless base constructor and maps the fields here. The key is the output
        /// name unchanged, with no '#' substitution, and "N/A" is not turned into a language key.
        /// </summary>
        public AnalogOutDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "")
        {
            ParameterRoomNumber = "0";
            ParameterKeyName = mtdField.OutputName;
            // Underscores become spaces and a percent suffix is appended, so "Fan_Speed" displays
            // as "Fan Speed (%) " with a trailing space.
            ParameterDisplayName = ParameterKeyName.Replace("_", " ") + " (%) ";
            // A null or empty Value gives "N/A"; otherwise the Values entry at Position is shown,
            // and that entry must exist.
            ParameterValue = string.IsNullOrEmpty(halItem.Value) ? "N/A" : halItem.Values[halItem.Position];
            ParameterData = null;
            ParameterTitle = null;
            ParameterUnitType = mtdField.UnitType.ToMDT_UnitTypes();
            // Title, active flag, unit of measurement and icon are cleared, which overrides the
            // "°" default.
            IsDeviceActive = null;
            UnitOfMeasurement = null;
            Icon = null;
            // The category comes from the data item's name, not from the metadata field as in the
            // base.
            ParameterCategory = halItem.Name;
        }
    }

    public class DigitalOutDataItemFlat : RnblDataItem
    {
        public DigitalOutDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "") : base(mtdField, halItem,
            format)
        {
        }
    }

    public class HistoryTempDataItemFlat : RnblDataItem
    {
        public HistoryTempDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "") : base(mtdField, halItem, format)
        { }
    }

    public class HistoryWeightDataItemFlat : RnblDataItem
    {
        public HistoryWeightDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "") : base(mtdField, halItem, format)
        { }
    }

    public class AlarmDataItemFlat : RnblDataItem
    {
        public AlarmDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "") : base(mtdField, halItem, format)
        { }
    }

    public class SelectedHouseUnitsDataItemFlat : IRnblDataItem

    {
        public string LengthUnit { get; set; }
        public string PressureUnit { get; set; }
        public string TemperatureUnit { get; set; }
        public string WeightUnit { get; set; }
        public string CapacityUnit { get; set; }
        public string VolumeUnit { get; set; }
        public string ParameterKeyName { get; set; }
        public string ParameterValue { get; set; }
        public SecondaryMDTItem SecondaryMDT { get; set; }
        public int Id { get; set; }


        /// <summary>
        /// Same fixed labels as SelectedHouseUnitsDataItem, again without reading its arguments.
        /// </summary>
        public SelectedHouseUnitsDataItemFlat(ElementMDTField mtdField, HalDataItem halItem, string format = "")
        {
            LengthUnit = "Non Metric";
            PressureUnit = "Inch WC";
            TemperatureUnit = "F º";
            WeightUnit = "Lb";
            CapacityUnit = "CFM";
            VolumeUnit = "Gl";
        }
    }

    public class ErrorsDataItem : IRnblDataItem
    {

        public int Id { get; set; }
        public string ParameterKeyName { get; set; }
        public string ParameterValue { get; set; }
        public SecondaryMDTItem SecondaryMDT { get; set; }

        public int? ErrorCode { get; set; }
        public string DateTime { get; set; }
        public string ErrorDescription { get; set; }
        public string ErrorDescriptionLang { get; set; }
        public string ErrorMessage { get; set; }
        public string ErrorMessageLang { get; set; }


        /// <summary>
        /// Leaves every property at its default, so the error code starts null.
        /// </summary>
        public ErrorsDataItem(ElementMDTField mtdField, HalDataItem halItem, string format = "")
        {
        }
    }

    #endregion
}
