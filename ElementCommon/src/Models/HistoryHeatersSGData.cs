/*
 * Leaves these heater history rows unchanged, because the BuildCustom override adds no custom
 * formatting.
 */
using Element.Common.Extensions;
using Base.Std.Logging;
using Element.Common.Interfaces;
using Element.Common.Std.Services;

namespace Element.Common.Models
{
    public class HistoryHeatersSGData : RnblData
    {

        protected override void BuildCustom(RnblDataTable table)
        {
        }

    }
}
