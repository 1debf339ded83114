/*
 * Converts one page content item. Param is cast to Dictionary<string, object>, which throws if the
 * runtime type differs, and the content type is cast by value into eContentType. A null item
 * yields an empty clsPageContentItem.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class PageContentItemInterfaceConverter : BaseConverter<PageContentItem, clsPageContentItem>{

        public override clsPageContentItem Convert(PageContentItem entityFrom) {
            if(entityFrom == null)
                return new clsPageContentItem();

            return new clsPageContentItem() {
                Param = (Dictionary<string, object>)entityFrom.Param,
                Type = (eContentType)entityFrom.Type,
                lsCss = entityFrom.lsCss
            };
        }
    }
}
