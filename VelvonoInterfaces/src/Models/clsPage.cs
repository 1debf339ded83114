using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class clsPage
    {
        public int MenuID;
        public string Title;
        public string SubTitle;
        public List<object> listCommandID = new List<object>();
        public List<clsPageContentItem> lsElement = new List<clsPageContentItem>();
        public bool IsCacheAvailability;
        public bool IsHistoryTable;
        public string[] AffectedMenus;
        public bool IsSendToAll;
        public string RowsFilter;
    }
}
