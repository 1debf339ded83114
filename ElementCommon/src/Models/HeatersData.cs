/*
 * Rewrites heater rows of a parameter table before display. Device rows get a heater label. The
 * three output limit rows of heaters whose device value gives 1 for "24-31" are blanked and made
 * read-only, and if no device gives 4, those blanked rows are removed.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Std.Services;
using System;
using System.Collections.Generic;


namespace Element.Common.Models
{

    public class HeatersData : RnblData
    {
        protected override void BuildCustom(RnblDataTable table)
        {
            // Raw device values by row Id, saved before the first pass overwrites them; a
            // duplicate Id makes Add throw.
            var heaterDevice = new Dictionary<int, string>();

            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "Heaters_Device") return;
                heaterDevice.Add(item.Id, item.ParameterValue);
                int heaterId = item.ParameterValue.Mask("8-23");
                item.ParameterValue = "LangKey_ParametersOnly_2||$Heater||" + heaterId;
            });

            bool msbFlag = true;
            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "Heaters_MaxHeatTempDiff" && item.ParameterKeyName != "Heaters_MinOutput" && item.ParameterKeyName != "Heaters_MaxOutput") return;
                // Each limit row needs a device row with the same Id, or the lookup throws. Only 1
                // and 4 are accepted.
                int heaterId = heaterDevice[item.Id].Mask("24-31");
                if (heaterId != 1 && heaterId != 4) throw new Exception("DeviceSerial # not Valid.");
                if (heaterId == 4 && msbFlag) msbFlag = false;
                if (heaterId != 1) return;
                item.ParameterValue = "------";

                //Secondary MetaDataTable 
                var smdt = new SecondaryMDTItem { FromRow = item.Id - 1, ToRow = item.Id - 1, ReadonlyColumnName = item.ParameterKeyName };
                // The secondary table marks row Id - 1 read-only for this column.
                item.SecondaryMDT = smdt;
            });

            // MSB is not exist -> Remove invalid rows
            if (msbFlag)
            {
                // Removal walks a clone so the table is not changed while it is being enumerated.
                var clone = table.Clone();
                foreach (var cloneItem in clone)
                {
                    if (cloneItem.ParameterValue != "------") continue;
                    table.Remove(cloneItem);
                }
            }
        }

    }
}
