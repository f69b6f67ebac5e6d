/*
 * Connects managed event handlers to the COM object's __TAPI event interface through a connection
 * point. Each add_ call creates a __TAPI_SinkHelper holding one delegate, advises it on the
 * connection point and keeps it, with its cookie, in a list. Each remove_ call finds the first
 * helper holding an equal delegate, unadvises it and drops it. The connection point and list are
 * fetched lazily on the first add and released when the last helper goes, so a later add starts
 * afresh. Every add_ and remove_ locks the provider instance, serializing changes to this shared
 * state.
 */
namespace pelraRel
{
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Threading;

    /// <summary>
    /// The COM event sink: the connection point calls its __TAPI methods, and each forwards its
    /// arguments to the matching delegate field. ClassInterface None means COM sees it only through
    /// __TAPI. A helper is made per subscription, so one delegate field is set and the others stay
    /// null.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class __TAPI_SinkHelper : __TAPI
    {
        /// <summary>
        /// Set by the provider after Advise; the helper methods ignore an event whose field is
        /// null.
        /// </summary>
        public __TAPI_HangingUpEventHandler m_HangingUpDelegate;
        public __TAPI_ErrorEventHandler m_ErrorDelegate;
        public __TAPI_DialingEventHandler m_DialingDelegate;
        public __TAPI_IdleEventHandler m_IdleDelegate;
        public __TAPI_DisconnectedEventHandler m_DisconnectedDelegate;
        public __TAPI_ConnectedEventHandler m_ConnectedDelegate;
        public __TAPI_BusyEventHandler m_BusyDelegate;
        /// <summary>
        /// Cookie returned by Advise for this helper; remove_ passes it to Unadvise to disconnect
        /// exactly this sink.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Each subscription has its own advised helper, so an event reaches every helper; only
        /// those holding a HangingUp delegate call it. Example: with one Busy and one HangingUp
        /// handler added, a HangingUp event reaches both helpers and runs one delegate.
        /// </summary>
        public void HangingUp(int nLine, string sPhoneNumber, int nError)
        {
            if (this.m_HangingUpDelegate != null)
            {
                this.m_HangingUpDelegate(nLine, sPhoneNumber, nError);
                return;
            }
        }

        /// <summary>
        /// Forwards the Action, error number and description to the Error delegate when one is set.
        /// </summary>
        public void Error(Action nAction, int nError, string sErrorDescr)
        {
            if (this.m_ErrorDelegate != null)
            {
                this.m_ErrorDelegate(nAction, nError, sErrorDescr);
                return;
            }
        }

        /// <summary>
        /// Forwards the line number, phone number and error code to the Dialing delegate when one
        /// is set.
        /// </summary>
        public void Dialing(int nLine, string sPhoneNumber, int nError)
        {
            if (this.m_DialingDelegate != null)
            {
                this.m_DialingDelegate(nLine, sPhoneNumber, nError);
                return;
            }
        }

        public void Idle()
        {
            if (this.m_IdleDelegate != null)
            {
                this.m_IdleDelegate();
                return;
            }
        }

        public void Disconnected()
        {
            if (this.m_DisconnectedDelegate != null)
            {
                this.m_DisconnectedDelegate();
                return;
            }
        }

        public void Connected()
        {
            if (this.m_ConnectedDelegate != null)
            {
                this.m_ConnectedDelegate();
                return;
            }
        }

        public void Busy()
        {
            if (this.m_BusyDelegate != null)
            {
                this.m_BusyDelegate();
                return;
            }
        }

        /// <summary>
        /// Internal, so helpers are made only by code in this assembly; the assignments restate the
        /// default field values.
        /// </summary>
        internal __TAPI_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_HangingUpDelegate = null;
            this.m_ErrorDelegate = null;
            this.m_DialingDelegate = null;
            this.m_IdleDelegate = null;
            this.m_DisconnectedDelegate = null;
            this.m_ConnectedDelegate = null;
            this.m_BusyDelegate = null;
        }
    }


    internal sealed partial class __TAPI_EventProvider : __TAPI_Event, IDisposable
    {
        /// <summary>
        /// Set once by the constructor and used by Init to look up the connection point.
        /// </summary>
        private UCOMIConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sink helpers advised so far, in the order added; null before the first add and again
        /// after the last remove.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first add and set back to null when the last helper is removed; add_
        /// methods treat this null as the cue to call Init.
        /// </summary>
        private UCOMIConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Called only from add_ methods, under the lock, when no connection point is held; it
        /// replaces both the connection point and the helper list.
        /// </summary>
        private void Init()
        {
            // The IID passed is the Guid attribute of __TAPI, so the connection point found is the
            // one for that event interface.
            Guid guid = typeof(__TAPI).GUID;
            // If the container has no such connection point, this call throws and the calling add_
            // fails before creating a helper.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref guid, out this.m_ConnectionPoint);
            this.m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// Subscribes a HangingUp handler by giving it its own sink connection. Example: adding the
        /// same handler twice makes two helpers with two cookies, so it runs twice per event until
        /// removed twice.
        /// </summary>
        public void add_HangingUp(__TAPI_HangingUpEventHandler handler)
        {
            // Locking the provider keeps the Init check, the Advise and the list update from
            // interleaving with other add_ or remove_ calls.
            Monitor.Enter(this);
            try
            {
                // First subscription, or first after every helper was removed: fetch the
                // connection point and start a new list.
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                // Advise hooks the helper to the COM object and returns the cookie that Unadvise
                // later needs.
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                // The delegate is set after Advise, and the helper's null check drops any event
                // delivered in between.
                helper.m_HangingUpDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                // Released in finally so an exception from Init or Advise does not leave the
                // provider locked.
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Unsubscribes one HangingUp handler: only the first helper whose delegate equals handler
        /// is removed, and a handler that was never added changes nothing.
        /// </summary>
        public void remove_HangingUp(__TAPI_HangingUpEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                // A null list means nothing is subscribed; count then stays zero and the loop is
                // skipped.
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    // Delegate equality compares target and method, so the same method bound to
                    // another object does not match.
                    if ((helper.m_HangingUpDelegate != null) && helper.m_HangingUpDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // count is the list size before this removal and covers helpers of every
                        // event kind. Example: with one HangingUp and one Busy helper, removing
                        // HangingUp sees count 2 and keeps the connection point; removing Busy
                        // then sees count 1 and releases it.
                        if (count <= 1)
                        {
                            // Releases the runtime's reference to the connection point and clears
                            // both fields, so the next add_ of any event runs Init again.
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same steps as add_HangingUp, storing the handler in m_ErrorDelegate.
        /// </summary>
        public void add_Error(__TAPI_ErrorEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_ErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same search as remove_HangingUp, matching on m_ErrorDelegate; the last removal of any
        /// kind releases the shared connection point.
        /// </summary>
        public void remove_Error(__TAPI_ErrorEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_ErrorDelegate != null) && helper.m_ErrorDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same steps as add_HangingUp, for Dialing handlers.
        /// </summary>
        public void add_Dialing(__TAPI_DialingEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_DialingDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches on m_DialingDelegate only, so a Dialing handler never removes a helper made for
        /// another event.
        /// </summary>
        public void remove_Dialing(__TAPI_DialingEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_DialingDelegate != null) && helper.m_DialingDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Adds an Idle handler through its own advised helper, as the other add_ methods do.
        /// </summary>
        public void add_Idle(__TAPI_IdleEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_IdleDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Removes the first helper whose Idle delegate equals handler and unadvises its cookie.
        /// </summary>
        public void remove_Idle(__TAPI_IdleEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_IdleDelegate != null) && helper.m_IdleDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same steps as add_HangingUp, for Disconnected handlers.
        /// </summary>
        public void add_Disconnected(__TAPI_DisconnectedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_DisconnectedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches on m_DisconnectedDelegate; otherwise identical to remove_HangingUp.
        /// </summary>
        public void remove_Disconnected(__TAPI_DisconnectedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_DisconnectedDelegate != null) && helper.m_DisconnectedDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same steps as add_HangingUp, for Connected handlers.
        /// </summary>
        public void add_Connected(__TAPI_ConnectedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_ConnectedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches on m_ConnectedDelegate; otherwise identical to remove_HangingUp.
        /// </summary>
        public void remove_Connected(__TAPI_ConnectedEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_ConnectedDelegate != null) && helper.m_ConnectedDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Same steps as add_HangingUp, for Busy handlers.
        /// </summary>
        public void add_Busy(__TAPI_BusyEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                __TAPI_SinkHelper helper = new __TAPI_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(helper, out pdwCookie);
                helper.m_dwCookie = pdwCookie;
                helper.m_BusyDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Matches on m_BusyDelegate; otherwise identical to remove_HangingUp.
        /// </summary>
        public void remove_Busy(__TAPI_BusyEventHandler handler)
        {
            Monitor.Enter(this);
            try
            {
                int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                for (int i = 0; i < count; i++)
                {
                    __TAPI_SinkHelper helper = (__TAPI_SinkHelper) this.m_aEventSinkHelpers[i];
                    if ((helper.m_BusyDelegate != null) && helper.m_BusyDelegate.Equals(handler))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if (count <= 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        return;
                    }
                }
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Casting makes the runtime query the COM object for the container interface and throws
        /// InvalidCastException if it is missing; no connection point is fetched until the first
        /// add.
        /// </summary>
        public __TAPI_EventProvider(object container)
        {
            this.m_ConnectionPointContainer = (UCOMIConnectionPointContainer) container;
        }

        public void Dispose()
        {
            this.Finalize();
            GC.SuppressFinalize(this);
        }
    }
}
