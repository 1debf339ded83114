/*
 * Hides fan output and mode cells of a ventilation-levels table when a fan is absent or has an eDI
 * or eDO auxiliary type. BeforeRnblTableInit groups response rows by id and decodes the stir-fan
 * value and up to eight fan values. Prepare turns each of these into show/hide flags per column
 * name, and the flags are stored per row id. BuildCustom then walks the built table by id,
 * replaces hidden values and makes those cells read-only. Rows with no stored flags get all device
 * columns hidden, so BeforeRnblTableInit must fill the dictionary first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Extensions;
using Element.Common.Std.Services;


namespace Element.Common.Models
{
    public class VentLevelsFullTableData : RnblData
    {
        /// <summary>
        /// Show/hide flags for one column name of one row. Both default to hidden, but Prepare
        /// always sets them explicitly.
        /// </summary>
        public class VentLevelsFullTableHelper
        {
            public string Name { get; set; }
            public bool HideOutput { get; set; } = true;
            public bool HideMode { get; set; } = true;
            public bool IsStirFan { get; set; }
        }

        /// <summary>
        /// Maps a row id to the flags built for that row; BeforeRnblTableInit fills it and
        /// BuildCustom reads it.
        /// </summary>
        private readonly Dictionary<int, List<VentLevelsFullTableHelper>> _HelperDictionaty = new Dictionary<int, List<VentLevelsFullTableHelper>>();

        /// <summary>
        /// Bit-field decoders for a packed integer string: device enum in bits 8–23, device number
        /// in bits 0–7 and aux type in the top byte. For example, "16909060" (0x01020304) gives
        /// enum 515, number 4 and aux 1. int.Parse throws on non-numeric text, and because the
        /// shift is arithmetic, a top byte of 0x80 or more yields a negative aux type.
        /// </summary>
        private static int GetDeviceEnum(string value) => (int.Parse(value) & 0x00FFFF00) >> 8;
        private static int GetDeviceNumber(string value) => (int.Parse(value) & 0x000000FF);
        private static int GetAuxType(string value) => (int.Parse(value) & unchecked((int)0xFF000000)) >> 24;


        /// <summary>
        /// Column names for fan positions 1 to 8, output first and then mode; no other position has
        /// columns.
        /// </summary>
        private static readonly Dictionary<int, List<string>> DeviceNumberToNameDictionary =
            new Dictionary<int, List<string>>
            {
                { 1, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F1", "VentilationLevelsFullTableMode_F1" } ) },
                { 2, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F2", "VentilationLevelsFullTableMode_F2" } ) },
                { 3, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F3", "VentilationLevelsFullTableMode_F3" } ) },
                { 4, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F4", "VentilationLevelsFullTableMode_F4" } ) },
                { 5, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F5", "VentilationLevelsFullTableMode_F5" } ) },
                { 6, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F6", "VentilationLevelsFullTableMode_F6" } ) },
                { 7, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F7", "VentilationLevelsFullTableMode_F7" } ) },
                { 8, new List<string>( new string[] { "VentilationLevelsFullTableOutput_F8", "VentilationLevelsFullTableMode_F8" } ) }
            };

        protected override void BeforeRnblTableInit(HalResponseTable table)
        {
            var logger = RnblServiceLocator.Instance.GetLogger();
            try
            {
                var rowIdGroups = table.Rows.GroupBy(r => r.Id, (key, g) => new { RowId = key, Rows = g.ToList() });
                foreach (var rowIdGroup in rowIdGroups)
                {
                    var list = new List<VentLevelsFullTableHelper>();
                    // FirstOrDefault takes the first of any duplicate rows. A missing row skips
                    // the whole group, leaving its id without flags, so BuildCustom hides all of
                    // that row's device columns.
                    var fanDevice = rowIdGroup.Rows.FirstOrDefault(x => x.Name.Equals("VentilationLevelsFullTable_FanDevice"));
                    var stirFanDevice = rowIdGroup.Rows.FirstOrDefault(x => x.Name.Equals("VentilationLevelsFullTable_StirFanDevice"));

                    if (fanDevice == null)
                    {
                        logger.Error($"could not detect VentilationLevelsFullTableMode_FanDevice in house {table.HouseNumber}");
                        continue;
                    }
                    if (stirFanDevice == null)
                    {
                        logger.Error($"could not detect VentilationLevelsFullTable_StirFanDevice in house {table.HouseNumber}");
                        continue;
                    }

                    // The stir fan's device kind depends only on whether its value is the literal
                    // "0": "0" maps to 0 and hides both stir columns, and anything else maps to
                    // the fixed code 8. Stir flags go into the list before the fans' flags.
                    var deviceEnumForStirFan = (DevicesEnum)(stirFanDevice.Value == "0" ? 0 : 8);
                    var deviceNumberForStirFan = GetDeviceNumber(stirFanDevice.Value);
                    var stirAuxType = (AUXILIARY_IO_TYPE)GetAuxType(stirFanDevice.Value);
                    Prepare(stirAuxType, deviceEnumForStirFan, list, new List<string>{"VentilationLevelsFullTableOutput_Stir", "VentilationLevelsFullTableMode_Stir"});

                    var i = 0;
                    // Values holds one entry per fan in order, so the 1-based counter is the fan
                    // number; the third entry configures the F3 columns. Entries past the eighth
                    // find no names and are skipped.
                    foreach (var value in fanDevice.Values)
                    {
                        i++;
                        // As with the stir fan, "0" hides both of this fan's columns, and any
                        // other value uses the fixed code 7.
                        var deviceEnum = (DevicesEnum)(value == "0" ? 0 : 7);
                        var deviceNumber = i;
                        var auxType = (AUXILIARY_IO_TYPE)GetAuxType(value);

                        if (!DeviceNumberToNameDictionary.TryGetValue(deviceNumber, out List<string> names))
                        {
                            continue;
                        }


                        Prepare(auxType, deviceEnum, list, names);
                    }
                    // Group keys are unique, so Add does not collide within one call.
                    _HelperDictionaty.Add(rowIdGroup.RowId, list);
                }
            }
            catch (Exception e)
            {
                // Any exception, such as int.Parse on a non-numeric value, ends processing of the
                // remaining groups, while ids already added keep their flags.
                logger.Error(e.Message);
            }
        }

        /// <summary>
        /// Appends flags for one device's column names. An absent device (kind 0 or
        /// eINVALID_DEVICE) hides every name. An eDI or eDO type adds only the output name, hidden,
        /// so the mode column has no flags and stays as built. Any other type shows both columns.
        /// </summary>
        private static void Prepare(AUXILIARY_IO_TYPE auxType, DevicesEnum deviceEnum, List<VentLevelsFullTableHelper> helperList,
            IEnumerable<string> deviceNames)
        {
            if (deviceEnum == 0 || deviceEnum == DevicesEnum.eINVALID_DEVICE)
            {
                helperList.AddRange(deviceNames.Select(name =>
                    new VentLevelsFullTableHelper
                    {
                        Name = name,
                        HideMode = true,
                        HideOutput = true
                    }));
                return;
            }

            
            if (auxType == AUXILIARY_IO_TYPE.eDI || auxType == AUXILIARY_IO_TYPE.eDO)
            {
                // Picks the one name starting with the output prefix; every name pair passed in
                // holds exactly one.
                var outputName = deviceNames.SingleOrDefault(n => n.StartsWith("VentilationLevelsFullTableOutput"));
                helperList.Add(new VentLevelsFullTableHelper()
                {
                    Name = outputName,
                    HideOutput = true,
                    HideMode = false,
                    IsStirFan = false
                });
                return;
            }

            helperList.AddRange(deviceNames.Select(name =>
                new VentLevelsFullTableHelper
                {
                    Name = name,
                    HideMode = false,
                    HideOutput = false
                }));
        }


        protected override void BuildCustom(RnblDataTable table)
        {
            var logger = RnblServiceLocator.Instance.GetLogger();
            try
            {
                // Ids are tried from 1 up to the item count, and ids with no items yield an empty
                // list and change nothing.
                for (var i = 1; i <= table.Count; i++)
                {
                    var rows = table.Where(x => x.Id == i).ToList();
                    // With no stored flags, every column except level, diff, on and off is made
                    // read-only. Mode columns get "0" and all others get "------".
                    if (!_HelperDictionaty.TryGetValue(i, out List<VentLevelsFullTableHelper> helpers))
                    {
                        rows.ForEach(r =>
                        {
                            if (r.ParameterKeyName != "VentilationLevelsFullTable_Level" &&
                                r.ParameterKeyName != "VentilationLevelsFullTable_Diff" &&
                                r.ParameterKeyName != "VentilationLevelsFullTable_On" &&
                                r.ParameterKeyName != "VentilationLevelsFullTable_Off" &&
                                r.ParameterKeyName != "VentilationLevelsFullTable_Level")
                            {
                                r.ParameterValue = r.ParameterKeyName.StartsWith("VentilationLevelsFullTableMode") ? "0" : "------";
                                // FromRow and ToRow both set to Id - 1 limit the read-only column
                                // to this single row; id 4 gives row 3.
                                var secondaryMdtItem = new SecondaryMDTItem
                                {
                                    FromRow = r.Id - 1,
                                    ToRow = r.Id - 1,
                                    ReadonlyColumnName = r.ParameterKeyName
                                };
                                r.SecondaryMDT = secondaryMdtItem;
                            }
                        });
                        continue;
                    }

                    foreach (var row in rows)
                    {
                        // Matching uses trimmed names. Rows without a helper, and rows whose
                        // helper says show, are left as built.
                        var helper = helpers.SingleOrDefault(x => x.Name.Trim() == row.ParameterKeyName.Trim());
                        // A hidden mode cell becomes "0" and read-only, and continue skips the
                        // output check.
                        if (helper != null && helper.Name.StartsWith("VentilationLevelsFullTableMode") && helper.HideMode)
                        {
                            row.ParameterValue = "0";
                            var secondaryMdtItem = new SecondaryMDTItem
                            {
                                FromRow = row.Id - 1,
                                ToRow = row.Id - 1,
                                ReadonlyColumnName = row.ParameterKeyName
                            };
                            row.SecondaryMDT = secondaryMdtItem;
                            continue;
                        }

                        // A hidden output cell shows "------" and is likewise made read-only for
                        // its row only.
                        if (helper != null && helper.Name.StartsWith("VentilationLevelsFullTableOutput") && helper.HideOutput)
                        {
                            row.ParameterValue = "------";
                            var secondaryMdtItem = new SecondaryMDTItem
                            {
                                FromRow = row.Id - 1,
                                ToRow = row.Id - 1,
                                ReadonlyColumnName = row.ParameterKeyName
                            };
                            row.SecondaryMDT = secondaryMdtItem;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // One try covers the whole table, so an exception stops processing of every later
                // row.
                logger.Error($"error in table: {table.RnblTableName}, {e.Message}");
            }
        }
    }
}
