/*
 * Extra per-cell metadata for a row item. The data classes here set only the row range, with both
 * rows equal to Id - 1, and the read-only column name.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;


namespace Element.Common.Models
{
    public class SecondaryMDTItem
    {

        public int? FromRow { get; set; }
        public int? ToRow { get; set; }

        public string GroupName { get; set; }
        public string GroupData { get; set; }
        public string ContainerID { get; set; }
        public string ReadonlyColumnName { get; set; }
        public string DisplayFormatColumnName { get; set; }
        public string DisplayFormat { get; set; }
    }
}
