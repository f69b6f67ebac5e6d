/*
 * Declares the seven events the COM object raises, each with its own handler delegate type. The
 * ComEventInterface attribute ties them to the __TAPI source interface and to
 * __TAPI_EventProvider, which adds and removes the handlers.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.InteropServices;

    [ComEventInterface(typeof(__TAPI), typeof(__TAPI_EventProvider)), ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __TAPI_Event
    {
        event __TAPI_HangingUpEventHandler HangingUp;
        event __TAPI_ErrorEventHandler Error;
        event __TAPI_DialingEventHandler Dialing;
        event __TAPI_IdleEventHandler Idle;
        event __TAPI_DisconnectedEventHandler Disconnected;
        event __TAPI_ConnectedEventHandler Connected;
        event __TAPI_BusyEventHandler Busy;
    }
}
