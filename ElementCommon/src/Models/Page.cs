/*
 * Describes the content of one menu page: title, subtitle, cache flags, command ids, affected
 * menus and its list of content items.
 */
using System.Collections.Generic;

namespace Element.Common.Models
{
    public class Page
    {
        public int MenuID { get; set; }

        public string Title { get; set; }

        public string SubTitle { get; set; }

        public bool IsCacheAvailability { get; set; }

        public bool IsHistoryTable { get; set; }

        public List<object> listCommandID { get; set; }
        public string[] AffectedMenus { get; set; }

        public List<PageContentItem> lsElement { get; set; }

        public Page()
        {
            this.listCommandID = new List<object>();
            this.lsElement = new List<PageContentItem>();
        }

        /// <summary>
        /// Each content item is copied through the PageContentItem copy constructor, while
        /// listCommandID and AffectedMenus are shared with the source. If the source has no
        /// lsElement, the copy's lsElement stays null. This differs from the parameterless
        /// constructor, which starts both lists empty.
        /// </summary>
        public Page(Page page)
        {

            this.MenuID = page.MenuID;
            this.Title = page.Title;
            this.SubTitle = page.SubTitle;
            this.listCommandID = page.listCommandID;
            this.AffectedMenus = page.AffectedMenus;
            this.IsCacheAvailability = page.IsCacheAvailability;
            this.IsHistoryTable = page.IsHistoryTable;
            if (page.lsElement != null)
            {
                this.lsElement = new List<PageContentItem>();
                page.lsElement.ForEach(item =>
                {
                    this.lsElement.Add(new PageContentItem(item));
                });
            }
        }

    }
}
