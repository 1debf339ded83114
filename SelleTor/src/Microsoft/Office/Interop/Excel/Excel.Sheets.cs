/*
 * Declares a narrow view of Excel's Sheets COM collection: the Guid and TypeIdentifier attributes
 * let the runtime treat it as equivalent to Excel's own Sheets interface. Only Add and the default
 * indexer are callable through it, both by dispatch id.
 */
namespace Microsoft.Office.Interop.Excel
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("000208D7-0000-0000-C000-000000000046"), TypeIdentifier]
    public interface Sheets : IEnumerable
    {
        [DispId(0xb5), LCIDConversion(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Add([Optional, MarshalAs(UnmanagedType.Struct), In] object Before, [Optional, MarshalAs(UnmanagedType.Struct), In] object After, [Optional, MarshalAs(UnmanagedType.Struct), In] object Count, [Optional, In, MarshalAs(UnmanagedType.Struct)] object Type) ;

        [DispId(0), IndexerName("_Default")]
        object this[[MarshalAs(UnmanagedType.Struct), In] object Index] { [return: MarshalAs(UnmanagedType.IDispatch)] [DispId(0)] get; }
    }
}
