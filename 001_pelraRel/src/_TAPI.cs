/*
 * Declares the dual, hidden COM interface that TAPIClass implements for its methods, using the
 * same DispIds. It leaves out the indexer, LineCount and LastError that TAPI___v0 declares.
 * Because it is dual, callers may bind by DispId or by vtable slot, and slots follow declaration
 * order, so the seven members keep this order.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    [ComImport, TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible), Guid("A0BA80D6-0CE6-4ECC-86A2-2B945243D898")]
    public interface _TAPI
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030006)]
        bool Dial([In] int nLine, [In, MarshalAs(UnmanagedType.BStr)] string sPhoneNumber);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030007)]
        bool HangUp();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030008)]
        bool LineConfig([In] int nLine);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030009)]
        bool DialProperties([In] int nLine);
        [DispId(0x6003000f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CloseLine();
        /// <summary>
        /// The BSTR return is turned into a managed string by the runtime.
        /// </summary>
        [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ErrorString([In] int nError);
        [DispId(0x60030017), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ShowAboutBox();
    }
}
