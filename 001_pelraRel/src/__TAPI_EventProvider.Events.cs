/*
 * Connects .NET event handlers to the COM object's connection point and later detaches them. Each
 * event of __TAPI_Event is implemented explicitly and passes the handler on to this class's
 * matching add_ or remove_ method. Finalize unadvises every registered sink and then releases the
 * connection point.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.InteropServices;

    internal sealed partial class __TAPI_EventProvider
    {
        event __TAPI_HangingUpEventHandler __TAPI_Event.HangingUp { add { this.add_HangingUp(value); } remove { this.remove_HangingUp(value); } }
        event __TAPI_ErrorEventHandler __TAPI_Event.Error { add { this.add_Error(value); } remove { this.remove_Error(value); } }
        event __TAPI_DialingEventHandler __TAPI_Event.Dialing { add { this.add_Dialing(value); } remove { this.remove_Dialing(value); } }
        event __TAPI_IdleEventHandler __TAPI_Event.Idle { add { this.add_Idle(value); } remove { this.remove_Idle(value); } }
        event __TAPI_DisconnectedEventHandler __TAPI_Event.Disconnected { add { this.add_Disconnected(value); } remove { this.remove_Disconnected(value); } }
        event __TAPI_ConnectedEventHandler __TAPI_Event.Connected { add { this.add_Connected(value); } remove { this.remove_Connected(value); } }
        event __TAPI_BusyEventHandler __TAPI_Event.Busy { add { this.add_Busy(value); } remove { this.remove_Busy(value); } }

#pragma warning disable 465
        /// <summary>
        /// Unadvises the sinks before the list is cleared and the connection point released; the
        /// other order would lose the cookies the unadvise calls need.
        /// </summary>
        public void Finalize()
#pragma warning restore 465
        {
            // Any exception is swallowed, so a failure midway leaves the list and the field as
            // they stood at that point.
            try
            {
                // Null when no connection point was obtained, or when this already ran, because
                // the field is set to null below; a second call therefore does nothing.
                if (this.m_ConnectionPoint != null)
                {
                    foreach (__TAPI_SinkHelper helper in this.m_aEventSinkHelpers)
                    {
                        // Each sink was registered under the cookie held in its helper, and
                        // unadvising with that cookie stops the COM object from calling that sink.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    }
                    this.m_aEventSinkHelpers.Clear();
                    // The field is nulled before the release so that later calls skip the block
                    // above.
                    UCOMIConnectionPoint connectionPoint = this.m_ConnectionPoint;
                    this.m_ConnectionPoint = null;
                    Marshal.ReleaseComObject(connectionPoint);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
