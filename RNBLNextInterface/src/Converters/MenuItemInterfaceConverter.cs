/*
 * Converts a menu tree recursively. Each submenu goes through a new MenuItemInterfaceConverter,
 * and the main page and every set-point page go through PageInterfaceConverter. The remaining
 * fields are assigned directly. A null menu yields an empty clsMenuItem, so null entries in
 * SubMenus become empty items instead of breaking the tree.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class MenuItemInterfaceConverter : BaseConverter<MenuItem, clsMenuItem>{

        public override clsMenuItem Convert(MenuItem entityFrom) {
            if(entityFrom == null)
                return new clsMenuItem();

            List<clsMenuItem> subMenus= new List<clsMenuItem>();
            // Recursion goes as deep as the menu tree, and each level keeps its submenus in source
            // order.
            entityFrom.SubMenus.ForEach(m => {
                subMenus.Add(new MenuItemInterfaceConverter().Convert(m));
            });

            // Keys keep their source strings. Each page is converted on its own, so a null page
            // value becomes an empty clsPage under its key.
            Dictionary<string,clsPage> SetPointPage= new Dictionary<string, clsPage>();
            foreach (string strDynamicListKey in entityFrom.m_objSetPointPage.Keys) {
                SetPointPage.Add(strDynamicListKey,new PageInterfaceConverter().Convert(entityFrom.m_objSetPointPage[strDynamicListKey]));
            }
            // listCommandID is cast to List<object>, which throws InvalidCastException if the
            // runtime object is any other type. DynamicListsTable starts as a table with no
            // columns, and ControllerLayoutInterfaceConverter replaces it for a layout's top menu.
            clsMenuItem item = new clsMenuItem() {
                DependentTable = entityFrom.DependentTable,
                AffectedMenus = entityFrom.AffectedMenus,
                CacheAvailability = entityFrom.CacheAvailability,
                ID = entityFrom.ID,
                IsHistoryTable = entityFrom.IsHistoryTable,
                MenuMultiLanguageNames = entityFrom.MenuMultiLanguageNames,
                MenuName = entityFrom.MenuName,
                MenuParentID = entityFrom.MenuParentID,
                MenuParentName = entityFrom.MenuParentName,
                SortOrder = entityFrom.SortOrder,
                RowsFilter = entityFrom.RowsFilter,
                SubMenus = subMenus,
                URL = entityFrom.URL,
                listCommandID = (List<object>)entityFrom.listCommandID,
                lsMenuCss = entityFrom.lsMenuCss,
                strIconID = entityFrom.strIconID,
                m_objPage = new PageInterfaceConverter().Convert(entityFrom.m_objPage),
                m_objSetPointPage = SetPointPage,
                DynamicListsTable = new System.Data.DataTable()
            };
            
            return item;
        }
    }
}
