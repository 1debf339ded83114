/*
 * A node of a menu tree: identity and naming, command ids, child items, display attributes, the
 * pages it shows and cache settings. Clone builds a deep copy of the tree, with new containers and
 * recursively cloned children and pages, but the element objects inside the lists are shared. Copy
 * does the opposite: it takes the other item's lists, pages and children by reference, so
 * afterwards both items share them. Copy does not touch CacheAvailability, IsHistoryTable,
 * AffectedMenus or DependentTable, which Clone does copy.
 */
using System;
using System.Collections.Generic;

namespace Element.Common.Models
{
    /// <summary>
    /// hard coded menu item (used in android smartphone)
    /// </summary>
    public class MenuItem
    {
        #region Properties

        public int ID { get; set; }

        public String MenuName { get; set; }

        public int MenuParentID { get; set; }

        public String MenuParentName { get; set; }

        public List<string> MenuMultiLanguageNames { get; set; }

        public List<object> listCommandID { get; set; }

        public List<MenuItem> SubMenus { get; set; }

        public Int32 SortOrder { get; set; }

        public String strIconID { get; set; }

        public String URL { get; set; }
        public List<string> lsMenuCss { get; set; }

        public Page m_objPage { get; set; }

        public Dictionary<string, Page> m_objSetPointPage { get; set; }

        public bool CacheAvailability { get; set; }

        public bool IsHistoryTable { get; set; }

        public string[] AffectedMenus { get; set; }

        public string DependentTable { get; set; }

        public string RowsFilter { get; set; }

        public List<Object> DynamicListsTable { get; set; }
        #endregion

        #region Ctor

        /// <summary>
        /// Every list and the set-point dictionary start empty, so callers can add to them without
        /// null checks. AffectedMenus and DependentTable start null.
        /// </summary>
        public MenuItem()
        {
            MenuMultiLanguageNames = new List<string>();
            listCommandID = new List<object>();
            SubMenus = new List<MenuItem>();
            lsMenuCss = new List<string>();
            m_objSetPointPage = new Dictionary<string, Page>();
            AffectedMenus = null;
            DependentTable = null;
            DynamicListsTable = new List<object>();
        }
        #endregion
        #region Methods

        public MenuItem Clone()
        {

            // MenuMultiLanguageNames, listCommandID and lsMenuCss must be non-null, because the
            // List copy constructor throws on null. AffectedMenus and DynamicListsTable are
            // null-checked and stay null. Strings and the objects inside the lists are shared;
            // only the containers are new.
            MenuItem cloneMenu = new MenuItem
            {
                ID = this.ID,
                MenuName = this.MenuName,
                MenuParentID = this.MenuParentID,
                MenuParentName = this.MenuParentName,
                MenuMultiLanguageNames = new List<string>(this.MenuMultiLanguageNames),
                listCommandID = new List<object>(this.listCommandID),
                SortOrder = this.SortOrder,
                RowsFilter = this.RowsFilter,
                strIconID = this.strIconID,
                URL = this.URL,
                CacheAvailability = this.CacheAvailability,
                IsHistoryTable = this.IsHistoryTable,
                AffectedMenus = this.AffectedMenus != null ? (string[])this.AffectedMenus.Clone() : null,
                DependentTable = this.DependentTable,
                DynamicListsTable = this.DynamicListsTable != null ? new List<object>(this.DynamicListsTable) : null,
            };

            cloneMenu.lsMenuCss = new List<string>(this.lsMenuCss);

            // Pages are copied with the Page copy constructor. It copies the content items but
            // shares listCommandID and AffectedMenus with the source page.
            if (m_objPage != null)
                cloneMenu.m_objPage = new Page(m_objPage);
            // If the source dictionary is null, the clone keeps the empty dictionary from its
            // constructor rather than null.
            if (m_objSetPointPage != null)
            {
                cloneMenu.m_objSetPointPage = new Dictionary<string, Page>();
                foreach (string MenuKey in m_objSetPointPage.Keys)
                {
                    cloneMenu.m_objSetPointPage.Add(MenuKey, new Page(m_objSetPointPage[MenuKey]));
                }
            }

            // If SubMenus is null, the clone likewise keeps the empty list from its constructor.
            if(this.SubMenus != null)
            {
                cloneMenu.SubMenus = new List<MenuItem>();

                this.SubMenus.ForEach(item =>
                {
                    cloneMenu.SubMenus.Add(item.Clone());
                });
            }

            return cloneMenu;

        }

        /// <summary>
        /// Example: ID 12 named "Alarms" gives "Menu #12 : Alarms".
        /// </summary>
        public override String ToString()
        {
            return "Menu #" + this.ID + " : " + this.MenuName;
        }

        /// <summary>
        /// Overwrites this item in place, so parents that hold it see the new values.
        /// ControllerLayout.SetMenuItem relies on this to update a node found by ID without
        /// replacing it in its parent's list.
        /// </summary>
        public void Copy(MenuItem cloneMenu)
        {
            this.ID = cloneMenu.ID;
            this.MenuName = cloneMenu.MenuName;
            this.MenuParentID = cloneMenu.MenuParentID;
            this.MenuParentName = cloneMenu.MenuParentName;
            // Lists are assigned by reference, so later changes to cloneMenu's lists also show
            // here.
            this.MenuMultiLanguageNames = cloneMenu.MenuMultiLanguageNames;
            this.listCommandID = cloneMenu.listCommandID;
            this.SortOrder = cloneMenu.SortOrder;
            this.strIconID = cloneMenu.strIconID;
            this.URL = cloneMenu.URL;
            this.RowsFilter = cloneMenu.RowsFilter;

            // A null DynamicListsTable, page, set-point dictionary or sub-menu list in cloneMenu
            // keeps this item's current value instead of clearing it.
            if(cloneMenu.DynamicListsTable != null)
            {
                this.DynamicListsTable = cloneMenu.DynamicListsTable;
            }

            this.lsMenuCss = cloneMenu.lsMenuCss;
            if (cloneMenu.m_objPage != null)
                this.m_objPage = cloneMenu.m_objPage;
            if (cloneMenu.m_objSetPointPage != null)
            {
                this.m_objSetPointPage = cloneMenu.m_objSetPointPage;
            }

            if (cloneMenu.SubMenus != null)
            {
                this.SubMenus = cloneMenu.SubMenus;
            }
        }
        #endregion
    }
}
