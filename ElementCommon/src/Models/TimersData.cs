/*
 * Labels timer rows, and chooses which timer fields to ignore based on two enable settings in the
 * "TimersSet" set-point table.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Std.Services;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Element.Common.Models
{
    public class TimersData : RnblData
    {
        /// <summary>
        /// Keyed "EnableCycleTimer,EnableTemperature"; for example, "1,0" ignores the on/off
        /// temperatures, and "1,1" ignores nothing.
        /// </summary>
        protected override Dictionary<string, string[]> IgnoredFields { get; } = new Dictionary<string, string[]>()
        {
            { "0,0", new string[] { "TimersDE_OnTemp", "TimersDE_OffTemp", "TimersDE_On", "TimersDE_Off" } },
            { "0,1", new string[] { "TimersDE_On", "TimersDE_Off" } },
            { "1,0", new string[] { "TimersDE_OnTemp", "TimersDE_OffTemp" } },
            { "1,1", null },
        };

        protected override void BuildCustom(RnblDataTable table)
        {
            // Get Value for Row
            foreach (var item in table)
            {
                if (item.ParameterKeyName == "TimersDE_Timer")
                {
                    // Example: a timer row is shown as "Timer " followed by what Mask returns for
                    // "8-23".
                    item.ParameterValue = "Timer " + item.ParameterValue.Mask("8-23");
                }
            }
        }

        protected override async Task<string[]> GetIgnoredFields(int houseNum, int roomNum)
        {
            var halTable = await GetSetPointTable("TimersSet", houseNum, roomNum);
            var localCurveDynamics = halTable.Rows.SingleOrDefault(r => r.Name == "TimersDESet_EnableCycleTimer")?.Value;
            var localCycleTimer = halTable.Rows.SingleOrDefault(r => r.Name == "TimersDESet_EnableTemperature")?.Value;

            // Null when either row is missing, and "1,1" also yields null. Any other unlisted pair
            // makes the indexer throw.
            return localCurveDynamics == null || localCycleTimer == null
                ? await Task.FromResult<string[]>(null)
                : IgnoredFields[localCurveDynamics + "," + localCycleTimer];
        }
    }
}
