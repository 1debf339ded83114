/*
 * Converts a page and its content elements into clsPage. Each element goes through
 * PageContentItemInterfaceConverter in source order.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class PageInterfaceConverter : BaseConverter<Page, clsPage>{

        public override clsPage Convert(Page entityFrom) {
            if(entityFrom == null)
                return new clsPage();

            List<clsPageContentItem> lsElement = new List<clsPageContentItem>();
            // When lsElement is null, the null-conditional call leaves an empty list, so the
            // result never holds null here.
            entityFrom.lsElement?.ForEach(p => {
                lsElement.Add(new PageContentItemInterfaceConverter().Convert(p));
            });

            // listCommandID must be a List<object> at runtime, otherwise this cast throws
            // InvalidCastException.
            return new clsPage() {
                AffectedMenus = entityFrom.AffectedMenus,
                listCommandID = (List<object>)entityFrom.listCommandID,
                IsHistoryTable = entityFrom.IsHistoryTable,
                IsCacheAvailability = entityFrom.IsCacheAvailability,
                MenuID = entityFrom.MenuID,
                SubTitle = entityFrom.SubTitle,
                Title = entityFrom.Title,
                lsElement = lsElement
            };
        }
    }
}
