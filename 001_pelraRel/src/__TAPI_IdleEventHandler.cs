/*
 * Handler for the Idle event; it takes no arguments and is held in m_IdleDelegate.
 */
namespace pelraRel
{
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization.Formatters;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    [ComVisible(false)]
    public delegate void __TAPI_IdleEventHandler();
}
