/*
 * Builds menu page tables from tab-separated text lines, keyed by menu id. Each line becomes a
 * MenuPageElementItem, and items are grouped by MenuId into one table per menu.
 */
using System.Collections.Generic;
using System.Linq;

namespace Element.Common.Std.Models
{
    public class MenuPageElementDictionary : Dictionary<int, MenuPageElementTable>
    {
        public MenuPageElementDictionary()
        {
            
        }

        public MenuPageElementDictionary(IEnumerable<string> dataLines)
        {
            // The first line is dropped as a header, and blank lines are ignored.
            var pageElementItem = dataLines.Skip(1).Where(l => !string.IsNullOrWhiteSpace(l)).Select(l => new MenuPageElementItem(l)).ToList();
            var result = pageElementItem.GroupBy(p => p.MenuId, (key, t) => new { MenuId = key, Items = t.ToList() });
            foreach (var grp in result)
            {
                var table = new MenuPageElementTable
                {
                    MenuId = grp.MenuId
                };
                // The table receives the items themselves, and LsElement receives each item's
                // parsed Element in the same order.
                table.AddRange(grp.Items);
                foreach (var menuPageElementItem in grp.Items)
                {
                    table.LsElement.Add(menuPageElementItem.Element);
                }
                // GroupBy yields each MenuId only once, so this Add never meets a duplicate key.
                Add(table.MenuId, table);
            }
            
        }
    }
}
