/*
 * Row-item table that also carries a house connection status, settable by callers.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;


namespace Element.Common.Models
{
    public class GeneralDataTable : RnblDataTable
    {
        public HouseConnectionStatus HouseConnectionStatus { get; set; }
    }

}
