/*
 * Holds all items of one menu, plus LsElement, their parsed content elements in the same order.
 */
using System.Collections.Generic;
using Element.Common.Models;

namespace Element.Common.Std.Models
{
    public class MenuPageElementTable : List<MenuPageElementItem>
    {
        public MenuPageElementTable()
        {
            
        }

        public int MenuId { get; set; }

        public List<PageContentItem> LsElement { get; set; } = new List<PageContentItem>();
    }
}
