/*
 * Connects .NET event subscriptions to a COM object's connection point for one event interface, so
 * COM callbacks can reach managed handlers. The constructor keeps the object as an
 * IConnectionPointContainer, and the first add on any event calls Init, which looks up the
 * connection point and creates the helper list. Each add wraps its handler in a new sink helper,
 * passes that helper to Advise, and saves the returned cookie on it. Each remove finds the first
 * helper holding an equal delegate for that event, unlinks it and calls Unadvise with its cookie.
 * When the last helper of any event goes, the connection point is released and both fields are
 * nulled, so the next add repeats the lookup. Every add and remove accessor locks the provider
 * instance itself.
 */
namespace TGBPPLib
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Collections;

    /// <summary>
    /// Handles adding and removing event handlers for _IGPSInterfaceEvents_Event
    /// </summary>
    internal sealed partial class _IGPSInterfaceEvents_EventProvider : _IGPSInterfaceEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Set once by the constructor and never cleared, so Init can look the connection point up
        /// again after a full release.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds the sink helpers of all events together, one per successful add. It is null before
        /// the first add and again after the last remove; Init creates it and remove drops it.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// The event source's connection point, or null when nothing is subscribed. It is set by
        /// Init and cleared only by the remove that takes out the last helper, so it is always null
        /// or non-null together with the helper list.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Called by every add accessor while the lock is held and the connection point is null; it
        /// does not lock by itself. If FindConnectionPoint throws, neither field is assigned and
        /// the same add retries the lookup next time.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pCP = null;
            // The Guid(byte[]) constructor requires exactly sixteen bytes; the resulting value
            // must be the identifier of the event interface the COM source exposes, or
            // FindConnectionPoint will not find it.
            Guid eventInterfaceId = new System.Guid(new byte[] {
                    213,
                    84,
                    16,
                    247,
                    128,
                    153,
                    241,
                    72,
                    149,
                    203,
                    245,
                    144,
                    47,
                    74,
                    42,
                    188});
            // FindConnectionPoint takes the identifier by ref and returns the matching connection
            // point through the out parameter.
            m_ConnectionPointContainer.FindConnectionPoint(ref eventInterfaceId, out pCP);
            // Assigned before the list is created; the add that called Init uses this connection
            // point straight away for Advise.
            m_ConnectionPoint = pCP;
            // A new, empty list starts each connection lifetime, so helpers from a connection
            // point released earlier can never be mixed with the new one.
            m_aEventSinkHelpers = new ArrayList();
        }
        
        /// <summary>
        /// DataUpdate handlers are kept in the helper's m_DataUpdateDelegate field, the only
        /// delegate field that this add assigns, so one helper stands for exactly one subscription
        /// to one event.
        /// </summary>
        public event _IGPSInterfaceEvents_DataUpdateEventHandler DataUpdate
        {
            add
            {
                // The same lock on the provider instance guards every add and remove of every
                // event, so changes to the helper list and the connection point never interleave;
                // any outside code that locks the provider contends with them.
                System.Threading.Monitor.Enter(this);
                try
                {
                    // A null connection point means either that no handler was ever added or that
                    // the last one was removed; Init then finds the connection point again and
                    // starts an empty helper list.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    // A new helper is made for every add, even when the same delegate is already
                    // subscribed, so adding one handler twice yields two helpers, two Advise calls
                    // and two cookies.
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Advise gives the helper to the COM source as the sink to call back and
                    // returns a cookie for this one connection. If Advise throws, the finally
                    // block still releases the lock and the helper never reaches the list.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    // The cookie is stored on the helper because the remove accessor must pass
                    // exactly this value to Unadvise to end this connection and no other.
                    helper.m_dwCookie = cookie;
                    // The handler is stored only after Advise has succeeded, so a helper that
                    // reaches the list always holds both a cookie and its delegate.
                    helper.m_DataUpdateDelegate = value;
                    // Listing the helper is what lets remove find it later, and the size of the
                    // list tells remove whether any connection will be left.
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    // Exit is in finally so that a failing Init, FindConnectionPoint or Advise
                    // cannot leave the provider locked.
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // A null list means nothing is subscribed, either before the first add or
                    // after the last remove released everything, so removing is then a silent
                    // no-op.
                    if ((m_aEventSinkHelpers != null))
                    {
                        // count is read once, before the search. It bounds the scan and, after a
                        // match, shows whether the removed helper was the last one in the whole
                        // list across all events.
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        // A list that exists but is empty, for example after Init ran and Advise
                        // then threw, skips the scan entirely.
                        if ((0 < count))
                        {
                            while (true)
                            {
                                // Helpers of every event share this list, so the scan also visits
                                // other events' helpers; the test below only matches a helper
                                // whose m_DataUpdateDelegate is non-null and equal to value.
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Delegate.Equals compares target and method, and the whole
                                // invocation list for multicast delegates, so a new delegate built
                                // from the same method and instance still matches. A null value
                                // never matches, because Equals(null) is false.
                                if (((helper.m_DataUpdateDelegate != null) 
                                            && (helper.m_DataUpdateDelegate.Equals(value) == true)))
                                {
                                    // The helper leaves the list before Unadvise runs, so even if
                                    // Unadvise throws, the entry is already gone and finally still
                                    // releases the lock.
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    // Only the first match is detached. When one handler was added
                                    // twice, each remove takes out one helper, mirroring the one
                                    // helper made per add.
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    // count still holds the size from before RemoveAt. Example:
                                    // three helpers, match at index 0, count 3 > 1, so the loop
                                    // stops with two helpers left and the connection point stays
                                    // open.
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // count was 1, so the helper just removed was the only one
                                        // left for any event, and the connection point's runtime
                                        // callable wrapper is released.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        // With the connection point null, the next add of any
                                        // event calls Init again; the container is kept, so that
                                        // lookup can be repeated.
                                        m_ConnectionPoint = null;
                                        // The list is dropped together with the connection point,
                                        // returning both fields to their state before the first
                                        // add; a remove in that state stops at the null check
                                        // above.
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                // No match at this index, so the scan moves on. Example: count 2
                                // and no helper matches, index runs 0, 1, 2 and the loop exits at
                                // 2 with nothing changed.
                                index = (index + 1);
                                // Reaching count means no helper held this delegate, so removing a
                                // handler that was never added is ignored without error.
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// SatsUpdate uses the same add and remove pattern keyed on m_SatsUpdateDelegate, so a
        /// SatsUpdate remove can only match helpers created by SatsUpdate adds.
        /// </summary>
        public event _IGPSInterfaceEvents_SatsUpdateEventHandler SatsUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // After a full release caused by any event's remove, the first add of
                    // whichever event comes next, this one included, is what triggers the repeated
                    // Init.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    // Only this delegate field is assigned by this add, so the helper's cookie and
                    // this delegate together identify one SatsUpdate subscription.
                    helper.m_SatsUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        // Example: helpers [DataUpdate X, SatsUpdate Y] and value Y. Index 0 holds
                        // X for DataUpdate and is passed over; index 1 matches, count 2 > 1, so X
                        // keeps the connection point open.
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_SatsUpdateDelegate != null) 
                                            && (helper.m_SatsUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    // The test is judged across all events: one SatsUpdate helper
                                    // beside one DataUpdate helper gives count 2, so removing the
                                    // SatsUpdate one keeps the shared connection point alive.
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// RefStationUpdate subscriptions use m_RefStationUpdateDelegate; apart from that field,
        /// both accessors follow the DataUpdate pair step for step.
        /// </summary>
        public event _IGPSInterfaceEvents_RefStationUpdateEventHandler RefStationUpdate
        {
            add
            {
                // The lock on this is the single guard for Init, the helper list and the
                // connection point, shared by every event's accessors.
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Each subscription costs one Advise call to the COM source, so n
                    // RefStationUpdate handlers mean n separate connections, each with its own
                    // cookie.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_RefStationUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                // Every add in this class puts a sink helper into the list, so the
                                // cast holds for each entry.
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_RefStationUpdateDelegate != null) 
                                            && (helper.m_RefStationUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // ReleaseComObject lowers the wrapper's reference count;
                                        // m_ConnectionPoint must not be used after it, which the
                                        // next line ensures by nulling the field.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// BatteryUpdate handlers go into m_BatteryUpdateDelegate; removing one has no effect on
        /// helpers of other events unless it was the very last helper.
        /// </summary>
        public event _IGPSInterfaceEvents_BatteryUpdateEventHandler BatteryUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // Init runs under the lock, so two threads adding their first handlers at once
                    // cannot both look up the connection point and overwrite each other's list.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_BatteryUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        // The null test is on the list rather than on the connection point, but
                        // Init sets both and the final remove nulls both, so either would show
                        // whether anything is subscribed.
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_BatteryUpdateDelegate != null) 
                                            && (helper.m_BatteryUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    // Unadvise gets the cookie saved during add, which ends only
                                    // this helper's connection and leaves every other helper
                                    // advised.
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // Example: a single BatteryUpdate helper, count 1, match
                                        // at index 0; after RemoveAt the list is empty, so the
                                        // connection point is released and both fields are
                                        // cleared.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// ModemResponse handlers are stored in m_ModemResponseDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_ModemResponseEventHandler ModemResponse
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // When Init has just run, this Advise is the first call on the newly found
                    // connection point; otherwise it joins the connections already open.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_ModemResponseDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Example: handler H added twice gives helpers at index 0 and 1.
                                // The first remove takes index 0 and leaves index 1 advised; only
                                // a second remove takes that one out.
                                if (((helper.m_ModemResponseDelegate != null) 
                                            && (helper.m_ModemResponseDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    // Since the loop breaks right after a match, at most one
                                    // helper is removed per call, and the stale count is never
                                    // used to index the shortened list.
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// Packet subscriptions use m_PacketDelegate; each add and each matching remove costs one
        /// COM call, Advise or Unadvise respectively.
        /// </summary>
        public event _IGPSInterfaceEvents_PacketEventHandler Packet
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // Init is only reached when the connection point is null, so an add never
                    // replaces a connection point that other helpers are still advised on.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    // Setting the delegate after the cookie keeps the two assignments in the same
                    // order as in every other event's add.
                    helper.m_PacketDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // A helper created by another event's add is passed over here,
                                // because this test only matches a helper whose m_PacketDelegate
                                // is non-null and equal to value.
                                if (((helper.m_PacketDelegate != null) 
                                            && (helper.m_PacketDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // Reached only when count was 1, so no other helper of any
                                        // event still depends on the connection point being
                                        // released here.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// NmeaOutput handlers are kept in m_NmeaOutputDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_NmeaOutputEventHandler NmeaOutput
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // Without this lazy lookup, m_ConnectionPoint would still be null after
                    // construction and the Advise call below would fail.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    // The helper now carries this handler; the list entry added next is what later
                    // lets the remove accessor find the cookie for Unadvise.
                    helper.m_NmeaOutputDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // The match uses equality, not reference identity, so
                                // unsubscribing with a freshly created delegate for the same
                                // method and target removes the earlier subscription.
                                if (((helper.m_NmeaOutputDelegate != null) 
                                            && (helper.m_NmeaOutputDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // Once released, the connection point is looked up again
                                        // from the kept container by the next add of any event.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// DatumRTCMParametersUpdate handlers use m_DatumRTCMParametersUpdateDelegate and follow
        /// the same single-helper-per-add rule.
        /// </summary>
        public event _IGPSInterfaceEvents_DatumRTCMParametersUpdateEventHandler DatumRTCMParametersUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // Example: first add ever, connection point null, Init runs and creates an
                    // empty list; the helper added below makes the list size 1.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // A failure here leaves the connection point found by Init in place with the
                    // list unchanged; the next add reuses it without calling Init.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_DatumRTCMParametersUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Example: helpers [NmeaOutput A, DatumRTCMParametersUpdate B,
                                // DatumRTCMParametersUpdate B] with value B. Index 1 matches first
                                // and is removed, leaving [A, B], so the connection stays.
                                if (((helper.m_DatumRTCMParametersUpdateDelegate != null) 
                                            && (helper.m_DatumRTCMParametersUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        // Clearing the list here is why remove checks it for null
                                        // first; a later remove of any event in this state simply
                                        // does nothing.
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// DatumRTCMGridResidualsUpdate handlers use m_DatumRTCMGridResidualsUpdateDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_DatumRTCMGridResidualsUpdateEventHandler DatumRTCMGridResidualsUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        // Init needs the container from the constructor; it is the only source of
                        // the connection point here.
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    // Example: three adds produce three cookies, one on each helper; each remove
                    // passes back just the cookie of the helper it takes out.
                    helper.m_dwCookie = cookie;
                    helper.m_DatumRTCMGridResidualsUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_DatumRTCMGridResidualsUpdateDelegate != null) 
                                            && (helper.m_DatumRTCMGridResidualsUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    // Any helper left in the list, whether of this event or
                                    // another, keeps the connection point open; only the removal
                                    // of the last one releases it.
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                // The scan is linear from index 0, so its cost grows with the
                                // number of helpers of all events, not just this one.
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// NtripError handlers are stored in m_NtripErrorDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_NtripErrorEventHandler NtripError
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // The cookie comes back through the out parameter, so the local set to zero
                    // just before is always overwritten when Advise returns normally.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_NtripErrorDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Passing null to remove matches nothing, because Equals(null) is
                                // false for any stored delegate.
                                if (((helper.m_NtripErrorDelegate != null) 
                                            && (helper.m_NtripErrorDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // The lock is still held while the wrapper is released, so
                                        // no add can slip between the release and the nulling of
                                        // the fields.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// GPSTiltDataUpdate handlers use m_GPSTiltDataUpdateDelegate; remove compares only that
        /// field.
        /// </summary>
        public event _IGPSInterfaceEvents_GPSTiltDataUpdateEventHandler GPSTiltDataUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Each successful Advise adds one connection on the COM side, which only a
                    // matching Unadvise with the same cookie ends.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_GPSTiltDataUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                // Entries keep their add order, so when a handler is subscribed
                                // more than once, the oldest copy is the one removed first.
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_GPSTiltDataUpdateDelegate != null) 
                                            && (helper.m_GPSTiltDataUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    // Example: count 4 and a match at index 2, so 4 > 1 and the
                                    // loop breaks with three helpers remaining.
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// GPSReceiverFileListUpdate handlers are kept in m_GPSReceiverFileListUpdateDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_GPSReceiverFileListUpdateEventHandler GPSReceiverFileListUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Advise runs inside the lock, so the COM call and the list update that
                    // follows happen as one step with respect to other adds and removes.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_GPSReceiverFileListUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_GPSReceiverFileListUpdateDelegate != null) 
                                            && (helper.m_GPSReceiverFileListUpdateDelegate.Equals(value) == true)))
                                {
                                    // RemoveAt shifts later entries down by one; that is harmless
                                    // because the loop ends right after this match.
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                // Example: count 1 and the only helper belongs to another event,
                                // so index becomes 1, equals count, and the loop exits with the
                                // connection point kept.
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// GPSSessionListUpdate handlers use m_GPSSessionListUpdateDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_GPSSessionListUpdateEventHandler GPSSessionListUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // This null check is the same one every add makes, so whichever event is
                    // subscribed first pays for the connection point lookup.
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_GPSSessionListUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // The non-null test comes first so that Equals is never called on
                                // a null field.
                                if (((helper.m_GPSSessionListUpdateDelegate != null) 
                                            && (helper.m_GPSSessionListUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // Example: after removing the only helper, the next
                                        // GPSSessionListUpdate add finds the connection point null
                                        // and goes through Init again.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// GPSDataLoggingInfoUpdate handlers are kept in m_GPSDataLoggingInfoUpdateDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_GPSDataLoggingInfoUpdateEventHandler GPSDataLoggingInfoUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_GPSDataLoggingInfoUpdateDelegate = value;
                    // The list keeps a reference to the helper, which keeps it, its delegate and
                    // its cookie reachable for as long as it is subscribed.
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        // A remove that runs while the connection is being set up by another
                        // thread waits on the lock, so it always sees the list either fully built
                        // or null.
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_GPSDataLoggingInfoUpdateDelegate != null) 
                                            && (helper.m_GPSDataLoggingInfoUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        // The break is needed because count no longer matches the
                                        // list, which has been dropped entirely.
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// GPSDataLoggingFileStream handlers use m_GPSDataLoggingFileStreamDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_GPSDataLoggingFileStreamEventHandler GPSDataLoggingFileStream
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Once Advise returns, the COM source holds this helper as a sink until
                    // Unadvise is called with the cookie.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_GPSDataLoggingFileStreamDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_GPSDataLoggingFileStreamDelegate != null) 
                                            && (helper.m_GPSDataLoggingFileStreamDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    // Unadvise runs while the lock is held, so an add on another
                                    // thread cannot Advise on this connection point while it is
                                    // being taken down.
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                // Reaching count without a match leaves both the list and the
                                // connection point exactly as they were.
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// GNSSConnectionUpdate handlers are stored in m_GNSSConnectionUpdateDelegate.
        /// </summary>
        public event _IGPSInterfaceEvents_GNSSConnectionUpdateEventHandler GNSSConnectionUpdate
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Example: with two helpers already advised, this add makes a third connection
                    // and the list size becomes 3.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_GNSSConnectionUpdateDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                if (((helper.m_GNSSConnectionUpdateDelegate != null) 
                                            && (helper.m_GNSSConnectionUpdateDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    // A match that leaves other helpers stops the scan at once, so
                                    // only one GNSSConnectionUpdate subscription ends per call.
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// NtripByteCount handlers use m_NtripByteCountDelegate, the last of the delegate fields
        /// this class assigns.
        /// </summary>
        public event _IGPSInterfaceEvents_NtripByteCountEventHandler NtripByteCount
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_ConnectionPoint == null))
                    {
                        Init();
                    }
                    _IGPSInterfaceEvents_SinkHelper helper = new _IGPSInterfaceEvents_SinkHelper();
                    int cookie = 0;
                    // Any exception from Advise propagates to the caller of the += operator after
                    // finally has released the lock.
                    m_ConnectionPoint.Advise(helper, out cookie);
                    helper.m_dwCookie = cookie;
                    helper.m_NtripByteCountDelegate = value;
                    m_aEventSinkHelpers.Add(helper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if ((m_aEventSinkHelpers != null))
                    {
                        int count = m_aEventSinkHelpers.Count;
                        int index = 0;
                        if ((0 < count))
                        {
                            while (true)
                            {
                                _IGPSInterfaceEvents_SinkHelper helper = ((_IGPSInterfaceEvents_SinkHelper)(m_aEventSinkHelpers[index]));
                                // Equality rather than reference identity is what lets -= with a
                                // newly built delegate undo an earlier +=.
                                if (((helper.m_NtripByteCountDelegate != null) 
                                            && (helper.m_NtripByteCountDelegate.Equals(value) == true)))
                                {
                                    m_aEventSinkHelpers.RemoveAt(index);
                                    m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                    if ((count > 1))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // This is the one place, in each event's remove, where the
                                        // connection point is given up; adds never release it.
                                        Marshal.ReleaseComObject(m_ConnectionPoint);
                                        m_ConnectionPoint = null;
                                        m_aEventSinkHelpers = null;
                                        break;
                                    }
                                }
                                index = (index + 1);
                                if ((index >= count))
                                {
                                    break;
                                }
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
        
        /// <summary>
        /// Only the container is kept; no connection point is looked up and no COM call is made
        /// until the first add. The cast throws InvalidCastException if obj does not implement
        /// IConnectionPointContainer.
        /// </summary>
        public _IGPSInterfaceEvents_EventProvider(object obj)
        {
            m_ConnectionPointContainer = ((IConnectionPointContainer)(obj));
        }
        
        public void Dispose()
        {
            // Reflection finds the non-public instance Finalize of the runtime type, which is
            // always this class because it is sealed, and runs it with no arguments, so any
            // cleanup lives in the finalizer.
            GetType().GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            // Finalize has already run once through Dispose, so the garbage collector is told not
            // to run it again.
            System.GC.SuppressFinalize(this);
        }
    }
}
