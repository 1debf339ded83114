/*
 * Marks inactive variable fans in the fan levels table. BeforeRnblTableInit pairs each distinct
 * VarFaLevels_Mode field name with the VarFaLevels_Output field at the same position. It stores
 * the mode value under both names in _HelperList. BuildCustom then shows "------" and sets a
 * read-only secondary entry for each non-DeviceID cell whose stored value is "0", so _HelperList
 * must be filled first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Interfaces;
using Base.Std.Logging;
using Element.Common.Std.Services;

namespace Element.Common.Models
{
    public class VarFanLevelsData : RnblData
    {

        //Dictionary to set display value for all variable fan ("------" in case of inactive fans). 
        private static readonly Dictionary<int, List<string>> DeviceNumberToNameDictionary = new Dictionary<int, List<string>>
        {
            {1, new List<string>(){"VarFaLevels_OutputF1", "VarFaLevels_ModeF1"}},
            {2, new List<string>(){"VarFaLevels_OutputF2", "VarFaLevels_ModeF2"}},
            {3, new List<string>(){"VarFaLevels_OutputF3", "VarFaLevels_ModeF3"}},
            {4, new List<string>(){"VarFaLevels_OutputF4", "VarFaLevels_ModeF4"}}
        };

        //Helper list to set display value
        private readonly Dictionary<string, string> _HelperList = new Dictionary<string, string>();
        protected override void BeforeRnblTableInit(HalResponseTable table)
        {
            IRnblLoggerService logger = Element.Common.Std.Services.RnblServiceLocator.Instance.GetLogger();
            try
            {

                // Both lists keep the raw row order, and the nth distinct mode name is paired with
                // the nth output field, so the two must list the fans in the same order.
                var varFanList = table.Rows.FindAll(x => x.Name.StartsWith("VarFaLevels_Mode"));
                var varPercentList = table.Rows.FindAll(x => x.Name.StartsWith("VarFaLevels_Output"));
                int varFanCounter = 0;

                //Build the helper list for names and values
                foreach (var varfan in varFanList)
                {
                    // A mode name repeated on later rows is added once, so the counter advances
                    // once per distinct fan. If the output list is shorter, the indexing throws,
                    // the error is logged and the remaining fans are skipped.
                    if (!_HelperList.ContainsKey(varfan.Name))
                    {
                        _HelperList.Add(varfan.Name, varfan.Value);
                        _HelperList.Add(varPercentList[varFanCounter].Name, varfan.Value);
                        varFanCounter++;
                    }
                }
            }
            catch (Exception e)
            {
                logger.Error(e.Message);
            }
        }


        protected override void BuildCustom(RnblDataTable table)
        {
            IRnblLoggerService logger = Element.Common.Std.Services.RnblServiceLocator.Instance.GetLogger();
            try
            {
                for (int i = 1; i <= table.Count; i++)
                {
                    // Collects the cells of row i; an Id with no items gives an empty list.
                    List<IRnblDataItem> results = table.Where(x => x.Id == i).ToList();

                    results.ForEach(r =>
                    {
                        if (r.ParameterKeyName != "VarFaLevels_DeviceID")
                        {
                            //Convert inactive fan value to "------" and update the right column in UI
                            if (_HelperList[r.ParameterKeyName] == "0")
                            {
                                    r.ParameterValue = "------";
                                    // The row is one less than the item Id, so only this cell's
                                    // row and column become read-only.
                                    SecondaryMDTItem secondaryMDT = new SecondaryMDTItem
                                    {
                                        FromRow = r.Id - 1,
                                        ToRow = r.Id - 1,
                                        ReadonlyColumnName = r.ParameterKeyName
                                    };

                                    r.SecondaryMDT = secondaryMDT;
                            }

                        }
                    });

                }
            }
            catch (Exception e)
            {
                logger.Error("error in table: " + table.RnblTableName + ", " + e.Message);
            }
        }
    }
}
