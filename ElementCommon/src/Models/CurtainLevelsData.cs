/*
 * Marks curtain-level cells as disabled when the row's device settings turn them off.
 * BeforeRnblTableInit groups response rows by id and parses each group's curtain and inlet fields,
 * each two comma-separated integers, into four on/off flags keyed by column name, stored per row
 * id. BuildCustom then looks each table item up by id and key. For flags that are off, it blanks
 * the value and makes that cell read-only. BuildCustom finds nothing for ids that
 * BeforeRnblTableInit did not store.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Extensions;
using Element.Common.Std.Services;


namespace Element.Common.Models
{
    public class CurtainLevelsData : RnblData
    {


        /// <summary>
        /// Maps a row id to the four column flags; true means the column stays as built.
        /// </summary>
        private readonly Dictionary<int, Dictionary<string, bool>> _Dictionary = new Dictionary<int, Dictionary<string, bool>>();

        protected override void BeforeRnblTableInit(HalResponseTable table)
        {
            var logger = RnblServiceLocator.Instance.GetLogger();
            try
            {
                var rowIdGroups =
                    table.Rows.GroupBy(r => r.Id, (key, g) => new
                    {
                        RowId = key,
                        Rows = g.ToList()
                    });

                foreach (var rowIdGroup in rowIdGroups)
                {
                    // SingleOrDefault throws if one group has two rows with the same name. The
                    // outer catch logs it, and the remaining groups are not processed.
                    var curtain = rowIdGroup.Rows.SingleOrDefault(x => x.Name == "CurtainLevels_CurtainDevice")?.Value;
                    var inlet = rowIdGroup.Rows.SingleOrDefault(x => x.Name == "CurtainLevels_InletDevice")?.Value;

                    // A missing or badly formed field skips only this row id, whose items
                    // BuildCustom then leaves unchanged.
                    if (curtain == null || inlet == null)
                    {
                        if (curtain == null) logger.Error("CurtainLevels_CurtainDevice field is null");
                        if (inlet == null) logger.Error("CurtainLevels_InletDevice field is null");
                        continue;
                    }
                    var curtainArr = curtain.TrySplit(',');

                    var inletArr = inlet.TrySplit(',');

                    if (curtainArr?.Length != 2 || inletArr?.Length != 2)
                    {
                        if (curtainArr?.Length != 2) logger.Error("CurtainLevels_CurtainDevice array size is not 2");
                        if (inletArr?.Length != 2) logger.Error("CurtainLevels_InletDevice array size is not 2");
                        continue;
                    }
                    if (!int.TryParse(curtainArr[0], out int curtainFirst) || !int.TryParse(curtainArr[1], out int curtainSecond) || !int.TryParse(inletArr[0], out int inletFirst) || !int.TryParse(inletArr[1], out int inletSecond))
                    {
                        logger.Error("CurtainLevels_CurtainDevice or CurtainLevels_InletDevice array items not parsing to integer");
                        continue;
                    }

                    // Any non-zero number enables a column: curtain "1,0" and inlet "0,5" give
                    // CurtainFirst true, CurtainSecond false, InletFirst false and InletSecond
                    // true.
                    var dictionary = new Dictionary<string, bool>
                    {
                        {"CurtainLevels_CurtainFirst", curtainFirst != 0},
                        {"CurtainLevels_CurtainSecond", curtainSecond != 0},
                        {"CurtainLevels_InletFirst", inletFirst != 0},
                        {"CurtainLevels_InletSecond", inletSecond != 0}
                    };

                    _Dictionary.Add(rowIdGroup.RowId, dictionary);
                }
            }
            catch (Exception e)
            {
                logger.Error($"Error in BeforeRnblTableInit {e.Message}");
            }

        }

        protected override void BuildCustom(RnblDataTable table)
        {
            var logger = RnblServiceLocator.Instance.GetLogger();
            // Each item has its own try, so a failure skips only that item.
            table.ForEach(item =>
            {
                try
                {
                    if (!_Dictionary.ContainsKey(item.Id)) return;
                    var curtainLevelsTableHelper = _Dictionary[item.Id];

                    if (!curtainLevelsTableHelper.ContainsKey(item.ParameterKeyName)) return;
                    var isEnabled = curtainLevelsTableHelper[item.ParameterKeyName];
                    if (isEnabled) return;

                    // A disabled cell shows "------" and replaces any earlier SecondaryMDT with
                    // one that limits the read-only column to row Id - 1, e.g. id 2 gives row 1.
                    item.ParameterValue = "------";
                    var secondaryMdtItem = new SecondaryMDTItem
                    {
                        FromRow = item.Id - 1,
                        ToRow = item.Id - 1,
                        ReadonlyColumnName = item.ParameterKeyName
                    };
                    item.SecondaryMDT = secondaryMdtItem;
                }
                catch (Exception e)
                {
                    logger.Error($"Error in CurtainLevelsData BuildCustom function {e.Message}");
                }
            });
        }

    }
}
