/*
 * String-keyed dictionary of row-item tables with no added behavior.
 */
using System.Collections.Generic;


namespace Element.Common.Models
{
    public class RnblDataTableDictionary : Dictionary<string, RnblDataTable>
    {
    }
}
