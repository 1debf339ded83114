/*
 * Parses one tab-separated line of the menu list into a read-only menu record. The constructor
 * splits the line on tabs and assigns each column by its fixed position. It converts the id
 * columns to ints or optional ints and the flag columns to bools through the shared string
 * extensions, and keeps the rest as text. The record keeps its source line and gives a short text
 * form made of its id and display text.
 */
using System;
using System.Linq;
using Element.Common.Extensions;

namespace Element.Common
{
    public class MenuListItem
    {
        /// <summary>
        /// Key of the menu in MenuListDictionary, read from the first column; unlike ParentId,
        /// OrderId and CommandId it is not optional.
        /// </summary>
        public int MenuId { get; }
        public int? ParentId { get; }
        public int? OrderId { get; }
        public string DisplayText { get; }
        public string ControllerFamilyType { get; }
        public string VentilationType { get; }
        public string LevelControl { get; }
        public string FromMajorVer { get; }
        public string ToMajorVer { get; }
        public string FromMinorVer { get; }
        public string ToMinorVer { get; }
        public string FromMemoryVer { get; }
        public string ToMemoryVer { get; }
        public int? CommandId { get; }
        public string CommandName { get; }
        public string CSS { get; }
        public string Icon { get; }
        public string URL { get; }
        public bool CacheAvailability { get; }
        public bool CacheAtSystemLoading { get; }
        public string AffectedMenus { get; }
        public string DependentTable { get; }
        public bool IsHistoryTable { get; }
        public bool IsBackToMainScreenAfterSPSave { get; }
        public bool IsSendToAll { get; }
        public string RowsFilter { get; }
        public string Comments { get; }
        /// <summary>The list's line(s) the item was read from.</summary>
        public string[] Lines { get; }
        /// <summary>A menu whose data the controller changes by itself, so it is never served from the cache.</summary>
        public bool IsHotMenu => !CacheAvailability;

        public MenuListItem(string line)
        {
            // Split keeps empty fields, so a blank column still takes its slot and the later
            // columns keep their positions; the line must have at least 28 fields, because index
            // 27 is read, or the list indexer throws ArgumentOutOfRangeException.
            var strs = line.Split('\t').ToList();

            this.MenuId = strs[0].ToInt();
            this.ParentId = strs[1].ToOptionalInt();
            this.OrderId = strs[2].ToOptionalInt();
            this.DisplayText = strs[3];
            this.ControllerFamilyType = strs[4];
            this.VentilationType = strs[5];
            this.LevelControl = strs[6];
            this.FromMajorVer = strs[7];
            this.ToMajorVer = strs[8];
            this.FromMinorVer = strs[9];
            this.ToMinorVer = strs[10];
            this.FromMemoryVer = strs[11];
            this.ToMemoryVer = strs[12];
            this.CommandId = strs[13].ToOptionalInt();
            this.CommandName = strs[14];
            this.CSS = strs[15];
            this.Icon = strs[16];
            this.URL = strs[17];
            // IsHotMenu is the negation of this flag, so this column alone decides whether the
            // menu counts as hot.
            this.CacheAvailability = strs[18].ToBool();
            this.CacheAtSystemLoading = strs[19].ToBool();
            this.AffectedMenus = strs[20];
            this.DependentTable = strs[21];
            this.IsHistoryTable = strs[22].ToBool();
            this.IsBackToMainScreenAfterSPSave = strs[23].ToBool();
            this.IsSendToAll = strs[24].ToBool();
            this.RowsFilter = strs[26];
            this.Comments = strs[27];
            // Only the single line this item was parsed from is stored.
            this.Lines = new[] { line };
        }

        public override string ToString() => $"Menu {this.MenuId} {this.DisplayText}";
    }
}
