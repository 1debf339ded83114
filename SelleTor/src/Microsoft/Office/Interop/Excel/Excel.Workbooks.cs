/*
 * Declares Excel's Workbooks COM collection for type equivalence by its Guid, exposing only Add,
 * which takes an optional template and returns a Workbook.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.InteropServices;

    [DefaultMember("_Default"), ComImport, Guid("000208DB-0000-0000-C000-000000000046"), TypeIdentifier]
    public interface Workbooks : IEnumerable
    {
        [DispId(0xb5), LCIDConversion(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Workbook Add([Optional, MarshalAs(UnmanagedType.Struct), In] object Template) ;
    }
}
