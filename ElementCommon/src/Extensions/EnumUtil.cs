/*
 * Lists every declared value of an enum type, typed as that enum.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Element.Common.Extensions {
    
    public static class EnumUtil {
        public static IEnumerable<T> GetValues<T>() {
            return Enum.GetValues(typeof(T)).Cast<T>();
        }
    }
}
