/*
 * Holds the minimum, maximum, default, data type and unit type of a grid field, all as strings.
 */
namespace Element.Common.Models
{
    public class TableGridsMetaDataFieldFromMdt
    {
        #region Properties

        public string MinValue { get; set; }

        public string MaxValue { get; set; }

        public string DefaultValue { get; set; }

        public string DataType { get; set; }

        public string UnitType { get; set; }
        #endregion
    }
}
