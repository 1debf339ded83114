/*
 * Chooses which min/max level fields to ignore, based on the min/max level control-by setting read
 * from the set-point table. The house level (room 0) uses IgnoredFields and any other room uses
 * IgnoredFieldsSG. Both dictionaries are keyed by the setting's value as a string.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Element.Common.Models
{
    public class MinMaxLevelsData : RnblData
    {
        /// <summary>
        /// House-level sets for setting values "0" to "2"; for example, "2" ignores only
        /// MinMaxLevels_SoftMin.
        /// </summary>
        protected override Dictionary<string, string[]> IgnoredFields { get; } = new Dictionary<string, string[]>()
        {
              { "0" , new[]{ "MinMaxLevels_SoftMin", "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm", "MinMaxLevels_AnimalWeight"     } },
              { "1" , new[]{ "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm", "MinMaxLevels_AnimalWeight"                           } },
              { "2" , new[]{ "MinMaxLevels_SoftMin"                                                                                      } }
        };

        /// <summary>
        /// Room-level sets for values "0" to "5"; for example, "3" ignores SoftMin, MaxLevelCold,
        /// MaxLevelWarm and Time.
        /// </summary>
        protected override Dictionary<string, string[]> IgnoredFieldsSG { get; } = new Dictionary<string, string[]>
        {
              { "0" , new[]{ "MinMaxLevels_SoftMin", "MinMaxLevels_MaxLevelCold", "MinMaxLevels_MaxLevelWarm", "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm", "MinMaxLevels_AnimalWeight",  "MinMaxLevels_Time"  } },
              { "1" , new[]{ "MinMaxLevels_MaxLevelCold", "MinMaxLevels_MaxLevelWarm", "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm", "MinMaxLevels_AnimalWeight", "MinMaxLevels_Time"                        } },
              { "2" , new[]{ "MinMaxLevels_MaxLevel", "MinMaxLevels_SoftMin",          "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm", "MinMaxLevels_AnimalWeight", "MinMaxLevels_Time"                        } },
              { "3" , new[]{ "MinMaxLevels_SoftMin",  "MinMaxLevels_MaxLevelCold",     "MinMaxLevels_MaxLevelWarm", "MinMaxLevels_Time"                                                                              } },
              { "4" , new[]{ "MinMaxLevels_Day",  "MinMaxLevels_SoftMin",  "MinMaxLevels_MaxLevelCold", "MinMaxLevels_MaxLevelWarm", "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm","MinMaxLevels_AnimalWeight" } },
              { "5" , new[]{ "MinMaxLevels_Day",  "MinMaxLevels_MaxLevelCold", "MinMaxLevels_MaxLevelWarm", "MinMaxLevels_AirPerCold", "MinMaxLevels_AirPerWarm","MinMaxLevels_AnimalWeight" } },
        };

        protected override async Task<string[]> GetIgnoredFields(int houseNum, int roomNum)
        {
            // Reads the "MinMaxLevelsSet" set-point table for the same house and room.
            var halTable = await GetSetPointTable("MinMaxLevelsSet", houseNum, roomNum);

            // Null when the row is missing; SingleOrDefault throws if it appears more than once.
            var minMaxLevelControlBy = halTable.Rows.SingleOrDefault(r => r.Name == "MinMaxLevelsSet_MinMaxLevelControlBy")?.Value;

            // A missing setting yields null. A value outside the chosen dictionary's keys, such as
            // "4" for room 0, makes the indexer throw KeyNotFoundException. Awaiting
            // Task.FromResult here only produces null.
            var valuesIgnored = roomNum != 0
                                ? (minMaxLevelControlBy != null)
                                        ? IgnoredFieldsSG[minMaxLevelControlBy]
                                        : await Task.FromResult<string[]>(null)
                                : (minMaxLevelControlBy != null)
                                        ? IgnoredFields[minMaxLevelControlBy]
                                        : await Task.FromResult<string[]>(null);

            return valuesIgnored;
        }
    }
}
