/*
 * Applies the same heater rewrite as the non-SG version, except that device rows are labelled in
 * order of appearance from a fixed list of six language keys instead of with a heater number.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Std.Services;
using System;
using System.Collections.Generic;

namespace Element.Common.Models
{
    public class HeatersSGData : RnblData
    {
        protected override void BuildCustom(RnblDataTable table)
        {
            // The first device row gets "LangKey_HeatFirst" and the third gets
            // "LangKey_HeatLampFirst". A seventh device row would index past the list and throw.
            List<string> deviceName = new List<string> { "LangKey_HeatFirst", "LangKey_HeatSecond", "LangKey_HeatLampFirst", "LangKey_HeatLampSecond", "LangKey_VarHeatFirst", "LangKey_VarHeatSecond" };
            var heaterDevice = new Dictionary<int, string>();
            int idx = 0;
            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "Heaters_Device") return;
                heaterDevice.Add(item.Id, item.ParameterValue);
                item.ParameterValue = deviceName[idx];
                idx++;    
            } );

            bool msbFlag = true;
            table.ForEach(item =>
            {
                if (item.ParameterKeyName != "Heaters_MaxHeatTempDiff" && item.ParameterKeyName != "Heaters_MinOutput" && item.ParameterKeyName != "Heaters_MaxOutput") return;
                // Reads the raw device value saved in the first pass; any value other than 1 or 4
                // throws.
                int heaterId = heaterDevice[item.Id].Mask("24-31");
                if (heaterId != 1 && heaterId != 4) throw new Exception("DeviceSerial # not Valid.");
                if (heaterId == 4 && msbFlag) msbFlag = false;
                if (heaterId != 1) return;
                item.ParameterValue = "------";
                var smdt = new SecondaryMDTItem { FromRow = item.Id - 1, ToRow = item.Id - 1 , ReadonlyColumnName = item.ParameterKeyName };            
                item.SecondaryMDT = smdt;
            } );

            // Once any heater gives 4, the blanked rows stay in the table.
            if (!msbFlag) return;

            // Remove invalid rows
            // Collect items to remove
            var clone = table.Clone();

            // Every row holding "------" is removed, including any that already held it before
            // this method ran.
            foreach (var cloneItem in clone)
            {
                if (cloneItem.ParameterValue != "------") continue;
                table.Remove(cloneItem);
            }
        }
    }
}
