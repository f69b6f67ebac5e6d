/*
 * Handler for Error events, receiving the Action being performed, an error number and its
 * description string.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization.Formatters;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    [ComVisible(false)]
    public delegate void __TAPI_ErrorEventHandler([In] Action nAction, [In] int nError, [In, MarshalAs(UnmanagedType.BStr)] string sErrorDescr);
}
