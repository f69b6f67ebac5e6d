/*
 * Describes a hidden COM interface with the same members, DispIds and marshaling as TAPIClass,
 * without the events. It declares no InterfaceType, so it is treated as dual, and calls through
 * its vtable use slots in declaration order.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    [ComImport, TypeLibType(TypeLibTypeFlags.FHidden), Guid("7C6F66F7-455B-4A3A-8913-93218B7AC3C7")]
    public interface TAPI___v0
    {
        /// <summary>
        /// The indexer and LineCount come first, so they take the first slots after the IDispatch
        /// methods.
        /// </summary>
        [DispId(0x68030003), IndexerName("TapiLine")]
        cTapiLine this[[In] int nLine] { [DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x68030002)]
        int LineCount { [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x60030006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Dial([In] int nLine, [In, MarshalAs(UnmanagedType.BStr)] string sPhoneNumber);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030007)]
        bool HangUp();
        [DispId(0x60030008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LineConfig([In] int nLine);
        [DispId(0x60030009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool DialProperties([In] int nLine);
        /// <summary>
        /// Its place after DialProperties fixes the vtable slot of LastError and of every later
        /// member, so these members must keep their order.
        /// </summary>
        [DispId(0x68030001)]
        int LastError { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030001)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000f)]
        void CloseLine();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030000)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ErrorString([In] int nError);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030017)]
        void ShowAboutBox();
    }
}
