/*
 * A list of grid field descriptions for one table, tagged with that table's name.
 */
namespace Element.Common.Models
{
    using System.Collections.Generic;

    public class TableGridsMetaData : List<TableGridsMetaDataField>
    {
        #region Properties

        public string TableName { get; set; }
        #endregion
    }
}
