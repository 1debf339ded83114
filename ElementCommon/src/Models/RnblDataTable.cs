/*
 * Row-item list with a name, an id, an optional table type and attributes, plus a shallow Clone.
 */
using System.Collections.Generic;
using Element.Common.Interfaces;


namespace Element.Common.Models
{
    public class Attributes
    {
        public string AttributeName { get; set; }
        public string AttributeValue { get; set; }
    }


    public class RnblDataTable : List<IRnblDataItem>
    {
        public Attributes Attributes { get; set; }
        public string RnblTableName { get; set; }
        public int RnblTableId { get; set; }
        public CommonTableType? TableType { get; set; }

        /// <summary>
        /// The copy holds the same item references and the same Attributes instance, so editing an
        /// item shows in both tables; only adding or removing items stays separate.
        /// </summary>
        public RnblDataTable Clone()
        {
            var cloneTable = new RnblDataTable
            {
                Attributes = Attributes,
                RnblTableName = RnblTableName,
                RnblTableId = RnblTableId,
                TableType = TableType
            };
            cloneTable.AddRange(this);
            return cloneTable;
        }
    }

}
