/*
 * Declares the dispinterface that the COM object calls to raise its seven events;
 * __TAPI_SinkHelper implements it and forwards each call to a delegate. Because it is
 * IDispatch-only, incoming calls are matched by DispId, one to seven, and not by order or name, so
 * those numbers must stay as they are.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    [Guid("F89E15F5-67B9-47EE-9CE7-C099B2CB2CA8"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComImport, TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
    public interface __TAPI
    {
        /// <summary>
        /// PreserveSig keeps each event signature exactly as declared, with no HRESULT translation.
        /// </summary>
        [PreserveSig, DispId(1), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void Busy();
        [PreserveSig, DispId(2), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void Connected();
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(3)]
        void Disconnected();
        [PreserveSig, DispId(4), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime)]
        void Idle();
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime), PreserveSig]
        void Dialing([In] int nLine, [In, MarshalAs(UnmanagedType.BStr)] string sPhoneNumber, [In] int nError);
        /// <summary>
        /// nAction arrives as the Action enum, so its values must match the numbers the COM object
        /// sends.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(6)]
        void Error([In] pelraRel.Action nAction, [In] int nError, [In, MarshalAs(UnmanagedType.BStr)] string sErrorDescr);
        [PreserveSig, MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void HangingUp([In] int nLine, [In, MarshalAs(UnmanagedType.BStr)] string sPhoneNumber, [In] int nError);
    }
}
