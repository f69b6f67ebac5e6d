/*
 * Declares the COM class that managed callers create and use for the calls, line lookups and error
 * queries listed below. Every member is extern, so the runtime turns each call into a call on the
 * underlying COM object, matched by its DispId and with strings passed as BSTRs. Its seven events
 * use the same delegate types as the add_ and remove_ methods of __TAPI_EventProvider, which
 * connect handlers to the COM object's __TAPI event interface.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    /// <summary>
    /// FCanCreate lets the class be instantiated directly, and ClassInterface None means it exposes
    /// no interface of its own; ComSourceInterfaces names __TAPI as the interface whose incoming
    /// calls surface as these events.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("E716337D-D9F2-4A70-8802-FBFEF4E9C2EB"), ComSourceInterfaces("pelraRel.__TAPI\0\0"), ClassInterface(ClassInterfaceType.None)]
    public class TAPIClass : _TAPI, TAPI, __TAPI_Event
    {
        /// <summary>
        /// IndexerName gives this indexer the metadata name TapiLine, and the returned cTapiLine is
        /// marshaled as a COM interface pointer.
        /// </summary>
        [DispId(0x68030003), IndexerName("TapiLine")]
        public virtual extern cTapiLine this[[In] int nLine] { [DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x68030002)]
        public virtual extern int LineCount { [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x68030001)]
        public virtual extern int LastError { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030001)] get; }
        public virtual extern event __TAPI_HangingUpEventHandler HangingUp;
        public virtual extern event __TAPI_ErrorEventHandler Error;
        public virtual extern event __TAPI_DialingEventHandler Dialing;
        public virtual extern event __TAPI_IdleEventHandler Idle;
        public virtual extern event __TAPI_DisconnectedEventHandler Disconnected;
        public virtual extern event __TAPI_ConnectedEventHandler Connected;
        public virtual extern event __TAPI_BusyEventHandler Busy;
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030006)]
        public virtual extern bool Dial([In] int nLine, [In, MarshalAs(UnmanagedType.BStr)] string sPhoneNumber);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030007)]
        public virtual extern bool HangUp();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030008)]
        public virtual extern bool LineConfig([In] int nLine);
        /// <summary>
        /// Exposed as a plain method that takes an error number and returns its text as a BSTR,
        /// which the runtime turns into a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030000)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_ErrorString([In] int nError);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030009)]
        public virtual extern bool DialProperties([In] int nLine);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6003000f)]
        public virtual extern void CloseLine();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030017)]
        public virtual extern void ShowAboutBox();
    }
}
