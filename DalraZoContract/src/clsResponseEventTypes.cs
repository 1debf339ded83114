/*
 * Lists event types, with sub-type lists grouped under string keys; clsListItem is one entry with
 * an ID and a text.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace DalraZo.Contract
{
    public class clsResponseEventTypes
    {
        public List<clsListItem> LstEventTypes { get; set; }

        public Dictionary<string, List<clsListItem>> DicSubEventTypes { get; set; }
    }

    /// <summary>
    /// Under DataContract serialization only ID and Text are written; LangKey has no DataMember and
    /// is left out.
    /// </summary>
    [DataContract]
    public class clsListItem
    {
        [DataMember]
        public string ID { get; set; }

        [DataMember]
        public string Text { get; set; }

        public string LangKey { set; get; }
    }
}
