/*
 * Base row item that maps one position of a multi-value data item, together with its metadata
 * field, onto the display properties that row tables carry. The protected constructor builds the
 * key and the shown value, then copies title, unit, category, icon and unit type from the
 * metadata. The parameterless constructor lets subclasses set every property themselves.
 */
using Base.DataStructures;
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.RNBLNext.Models;


namespace Element.Common.Models
{
    public class RnblDataItem : IRnblDataItem
    {
        /// <summary>
        /// The "°" default survives only through the parameterless constructor, because the mapping
        /// constructor overwrites it.
        /// </summary>
        public string UnitOfMeasurement { get; set; } = "°";

        protected RnblDataItem(ElementMDTField mtdField, HalDataItem halItem, string format)
        {
            ParameterRoomNumber = "0";
            // '#' in the output name becomes the position, zero-based for names containing "Fan"
            // and one-based otherwise: at position 0, "Fan#" gives "Fan0" but "Sensor#" gives
            // "Sensor1".
            if (mtdField.OutputName.Contains("Fan"))
            {
                ParameterKeyName = mtdField.OutputName.Contains("#") ? mtdField.OutputName.Replace("#", halItem.Position.ToString()) : mtdField.OutputName;
            }
            else
            {
                ParameterKeyName = mtdField.OutputName.Contains("#") ? mtdField.OutputName.Replace("#", (halItem.Position + 1).ToString()) : mtdField.OutputName;

            }

            ParameterDisplayName = ParameterKeyName;


            ParameterRawData = halItem.RawValue;
            // Values must have an entry at Position; a literal "N/A" there is replaced by the
            // language key "LangKey_NA".
            ParameterValue = halItem.Values[halItem.Position] != "N/A" ? halItem.Values[halItem.Position] : "LangKey_NA";
            ParameterData = null;
            ParameterTitle = mtdField.ParameterDisplayName;

            UnitOfMeasurement = mtdField.UnitOfMeasurement;
            ParameterCategory = mtdField.ParameterCategory;
            Icon = mtdField.Icon;
            ParameterUnitType = mtdField.UnitType.ToMDT_UnitTypes();

        }
        protected RnblDataItem() { }

        public int Id { get; set; }
        public string ParameterRoomNumber { get; set; }
        public string ParameterKeyName { get; set; }
        public string ParameterDisplayName { get; set; }
        public string ParameterValue { get; set; }
        public SecondaryMDTItem SecondaryMDT { get; set; }

        public string ParameterData { get; set; }
        public string ParameterRawData { get; set; }
        public string ParameterTitle { get; set; }
        public string ParameterUnitType { get; set; }
        public string Icon { get; set; }

        public string IsDeviceActive { get; set; }
        public string ParameterCategory { get; set; }

        public override string ToString()
        {
            return ParameterDisplayName;
        }
    }
}
