/*
 * Describes one telephone line of the COM component as a dual, dispatchable interface with two
 * read-only properties: a numeric line ID and a provider text marshalled as a BSTR. The DispId
 * values identify the properties for late-bound callers.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible), Guid("E0E5EE14-48A4-4543-B593-EF283DACE636")]
    public interface cTapiLine
    {
        [DispId(0x68030001)]
        int LineID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030001)] get; }
        [DispId(0x68030000)]
        string ProviderInfo { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030000)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
