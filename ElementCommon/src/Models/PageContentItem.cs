/*
 * One graphical element of a page: its content type, a map of named parameters and its CSS class
 * names.
 */
using Element.Common.Models.Enums;
using System.Collections.Generic;

namespace Element.Common.Models
{
    /// <summary>
    /// Graphical object like label, datafield 
    /// </summary>
    public class PageContentItem
    {
        public ContentType Type { get; set; }

        public Dictionary<string, object> Param { get; set; }

        public List<string> lsCss { get; set; }

        public PageContentItem()
        {
            this.Param = new Dictionary<string, object>();
            this.lsCss = new List<string>();
        }
        /// <summary>
        /// Builds a new CSS list and parameter map, but the parameter values are the same objects
        /// as in the source. A null lsCss or Param in the source makes this throw.
        /// </summary>
        public PageContentItem(PageContentItem pagecontent)
        {
            this.Type = pagecontent.Type;
            this.lsCss = new List<string>(pagecontent.lsCss);
            this.Param = new Dictionary<string, object>();
            foreach ( var item in pagecontent.Param)
            {
                this.Param.Add(item.Key, item.Value);
            }
        }

    }
}
