using System.Collections.Generic;

namespace Velvono.Interfaces.Models
{
    public class clsPageContentItem
    {
        public eContentType Type;
        public Dictionary<string, object> Param = new Dictionary<string, object>();
        public List<string> lsCss = new List<string>();
    }
}
