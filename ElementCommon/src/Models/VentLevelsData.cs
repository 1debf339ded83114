/*
 * Blanks fan cells whose value is "255" in the ventilation levels table and makes them read-only.
 * BuildCustom walks the items row by row through their Id and leaves the Diff, On and Off columns
 * untouched. Any exception is logged with the table name and ends the walk.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Interfaces;
using Base.Std.Logging;
using Element.Common.Std.Services;

namespace Element.Common.Models
{
    public class VentLevelsData : RnblData
    {

        //Dictionary to change fans display values according to DeviceID
        private static readonly Dictionary<int, string> _FansDictionary = new Dictionary<int, string>
        {
            {1, "VentLevels_F1"},
            {2, "VentLevels_F2"},
            {3, "VentLevels_F3"},
            {4, "VentLevels_F4"},
            {5, "VentLevels_F5"},
            {6, "VentLevels_F6"},
            {7, "VentLevels_F7" },
            {8, "VentLevels_F8" }
        };
        
        protected override void BuildCustom(RnblDataTable table)
        {
            IRnblLoggerService logger = Element.Common.Std.Services.RnblServiceLocator.Instance.GetLogger();
            try
            {

                //Go through rows, since every row have all the columns (basically the entire table was flatten)
                for (int i = 1; i <= table.Count; i++)
                {
                    // Ids from 1 to table.Count are tried; an Id with no items gives an empty
                    // list.
                    List<IRnblDataItem> results = table.Where(x => x.Id == i).ToList();
                    results.ForEach(r =>
                    {
                        //Convert "fan off value" to "------" and update the right column in UI
                        if (r.ParameterKeyName != "VentLevels_Diff" && r.ParameterKeyName != "VentLevels_On" && r.ParameterKeyName != "VentLevels_Off")
                        {
                            // For example, VentLevels_F3 = "255" in the item with Id 4 becomes
                            // "------" with FromRow and ToRow set to 3, so only that cell is
                            // locked.
                            if (r.ParameterValue == "255")
                            {
                                r.ParameterValue = "------";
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
