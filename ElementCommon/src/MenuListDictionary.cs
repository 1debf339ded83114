using Element.Common.Extensions;
using System.Linq;
using System.Collections.Generic;
using Element.Common.Models;

namespace Element.Common
{
    /// <summary>
    /// this class will hold all menu items at app memory in a dictionary 
    /// first int id will be menu id
    /// second menu item
    /// </summary>
    public class MenuListDictionary : Dictionary<int, MenuListItem>
    {

        public MenuListDictionary(IEnumerable<string> menuDataLines)
        {
            var dictionary = menuDataLines
               .Skip(1)
               .Where(l => !string.IsNullOrWhiteSpace(l))
               .Select(l => new MenuListItem(l))
               .ToDictionary(m => m.MenuId);

            foreach (var kvp in dictionary)
            {
                this.Add(kvp.Key,kvp.Value);
            }
        }
    }
}
