using System.Collections.Generic;
using System.Data;

namespace Velvono.Interfaces.Models
{
    public class clsMenuItem
    {
        public int ID;
        public string MenuName;
        public int MenuParentID;
        public string MenuParentName;
        public List<string> MenuMultiLanguageNames;
        public List<object> listCommandID;
        public List<clsMenuItem> SubMenus;
        public int SortOrder;
        public string strIconID;
        public string URL;
        public List<string> lsMenuCss;
        public clsPage m_objPage;
        public Dictionary<string, clsPage> m_objSetPointPage;
        public bool CacheAvailability;
        public bool IsHistoryTable;
        public string[] AffectedMenus;
        public string DependentTable;
        public string RowsFilter;
        public DataTable DynamicListsTable;
        public bool IsBackToMainScreenAfterSPSave;
        public int TableRefreshRate;
        public bool IsSendToAll;
    }
}
