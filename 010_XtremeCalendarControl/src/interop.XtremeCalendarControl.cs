/*
 * Connects .NET delegates to the caption-bar and date-picker event interfaces of a COM control. It
 * also declares the caption-bar COM class and two enumerations that those events and drawing hooks
 * use. For each event interface, an event provider wraps the object's IConnectionPointContainer
 * and looks up the connection point on the first add_ call. Every add_ creates a fresh sink helper
 * holding one delegate, registers it with Advise, and keeps it with its cookie in a list. When the
 * control fires an event, it calls the matching method on every advised helper, and each helper
 * invokes its delegate only if one is set. remove_ unadvises the first helper whose delegate
 * equals the handler; when that was the last helper, it releases the connection point so the next
 * add_ starts over through Init.
 */
namespace XtremeCalendarControl
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The COM object calls into this class as an implementation of _DCalendarCaptionBarEvents.
    /// FHidden marks the type hidden in type-library browsers. ClassInterfaceType.None means no
    /// class interface is generated, so COM reaches the helper only through the event interface it
    /// implements.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _DCalendarCaptionBarEvents_SinkHelper : _DCalendarCaptionBarEvents
    {
    
        /// <summary>
        /// The provider creates one helper per add_ call and sets exactly one of these four
        /// delegate fields on it. The other three stay null, so the matching event methods on that
        /// helper do nothing.
        /// </summary>
        public _DCalendarCaptionBarEvents_ExpandButtonClickEventHandler m_ExpandButtonClickDelegate;
    
        /// <summary>
        /// Set only by add_BeforeItemClick; the remove_BeforeItemClick search compares handlers
        /// against this field.
        /// </summary>
        public _DCalendarCaptionBarEvents_BeforeItemClickEventHandler m_BeforeItemClickDelegate;
    
        /// <summary>
        /// Set only by add_BeforeItemClickV, for the variant of the before-click event whose second
        /// argument is an object.
        /// </summary>
        public _DCalendarCaptionBarEvents_BeforeItemClickVEventHandler m_BeforeItemClickVDelegate;
    
        /// <summary>
        /// Set only by add_ReCreated; like ExpandButtonClick, this event carries no arguments.
        /// </summary>
        public _DCalendarCaptionBarEvents_ReCreatedEventHandler m_ReCreatedDelegate;
    
        /// <summary>
        /// Cookie returned by IConnectionPoint.Advise for this helper; remove_ passes it to
        /// Unadvise to end exactly this registration. It stays zero until Advise fills it in.
        /// </summary>
        public int m_dwCookie;
    
        /// <summary>
        /// Called by the COM object through the connection point each time the expand button event
        /// fires, once per advised helper.
        /// </summary>
        public void ExpandButtonClick()
        {
            // The null check lets one helper type serve all four events. A helper registered for
            // another event still receives this call and ignores it. The delegate is also assigned
            // only after Advise returns, so until then the helper holds no delegate.
            if ((m_ExpandButtonClickDelegate != null))
            {
                m_ExpandButtonClickDelegate();
            }
        }
    
        /// <summary>
        /// Forwards the theme object identifying the clicked item, plus a by-ref flag, to the
        /// registered handler.
        /// </summary>
        public void BeforeItemClick(XtremeCalendarControl.CalendarCaptionBarThemeObject a, ref bool b)
        {
            if ((m_BeforeItemClickDelegate != null))
            {
                // b is passed by reference, so if the handler assigns it, the COM caller sees the
                // new value after this method returns. For example, a handler that sets b to true
                // hands true back to the control.
                m_BeforeItemClickDelegate(a, ref b);
            }
        }
    
        /// <summary>
        /// Same as BeforeItemClick, but the second argument is a by-ref object, marshalled as a
        /// VARIANT on the COM side, so the handler can write back a value of any type.
        /// </summary>
        public void BeforeItemClickV(XtremeCalendarControl.CalendarCaptionBarThemeObject a, ref object b)
        {
            if ((m_BeforeItemClickVDelegate != null))
            {
                m_BeforeItemClickVDelegate(a, ref b);
            }
        }
    
        /// <summary>
        /// No arguments; the null check works as in the other event methods.
        /// </summary>
        public void ReCreated()
        {
            if ((m_ReCreatedDelegate != null))
            {
                m_ReCreatedDelegate();
            }
        }
    
        /// <summary>
        /// The constructor is internal, so only code in this assembly, such as the providers' add_
        /// methods, creates helpers. It explicitly resets the cookie to zero and clears every
        /// delegate field.
        /// </summary>
        internal _DCalendarCaptionBarEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_ExpandButtonClickDelegate = null;
            m_BeforeItemClickDelegate = null;
            m_BeforeItemClickVDelegate = null;
            m_ReCreatedDelegate = null;
        }
    }
    
    /// <summary>
    /// Implements the .NET event accessors of _DCalendarCaptionBarEvents_Event on top of a COM
    /// connection point. There is one sink helper per added handler, all tracked in one list so
    /// each can be unadvised by its cookie. The connection point is looked up lazily and released
    /// again when the last helper is removed.
    /// </summary>
    internal sealed class _DCalendarCaptionBarEvents_EventProvider : XtremeCalendarControl._DCalendarCaptionBarEvents_Event, System.IDisposable
    {
        
        /// <summary>
        /// Set once by the constructor from the wrapped COM object. Init queries it each time the
        /// connection point has to be looked up again.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// One entry per successful add_, in add order, shared by all four events. It is null
        /// before the first add_ and again after the last remove_, and is nulled together with
        /// m_ConnectionPoint.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means the connection point is not looked up yet or has been released. The add_
        /// methods test this field; the remove_ methods test the helper list instead.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point for the caption-bar event interface by its IID and starts
        /// an empty helper list. It is called only from add_ methods inside the lock, whenever
        /// m_ConnectionPoint is null. If the container has no such connection point,
        /// FindConnectionPoint throws, and both fields keep their previous null values.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tempConnectionPoint = null;
            // IID of the source interface, built from 16 bytes in System.Guid byte-array order. It
            // must match the interface the COM object exposes as a connection point, or the lookup
            // fails.
            System.Guid eventsGuid = new System.Guid(new byte[] {
                        80,
                        24,
                        222,
                        192,
                        23,
                        22,
                        219,
                        65,
                        191,
                        255,
                        47,
                        132,
                        42,
                        175,
                        2,
                        218});
            // FindConnectionPoint in the ComTypes declaration returns void, so a failing HRESULT
            // surfaces as an exception rather than a null out value.
            m_ConnectionPointContainer.FindConnectionPoint(ref eventsGuid, out tempConnectionPoint);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(tempConnectionPoint));
            // When Init runs, the list is already null: either it was never created, or remove_
            // cleared it together with m_ConnectionPoint. No live helper is dropped here.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Runs inside lock(this), so add and remove calls on one provider are serialized, and Init
        /// runs once per connection cycle. Adding the same handler twice creates two helpers and
        /// two Advise registrations, so the handler then runs twice per event.
        /// </summary>
        public void add_ExpandButtonClick(XtremeCalendarControl._DCalendarCaptionBarEvents_ExpandButtonClickEventHandler handler)
        {
            lock (this)
            {
                // This check, not a separate flag, decides whether the connection point must be
                // (re)acquired. It holds after construction and after the last remove_.
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                // A new helper per handler, even when other helpers already exist, so each
                // registration has its own cookie and can be removed on its own.
                XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = new XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper();
                int cookie = 0;
                // Advise hands the helper to the COM object, which may call it from then on. If
                // Advise throws, the list is left unchanged and the helper is not kept.
                m_ConnectionPoint.Advise(helper, out cookie);
                // The cookie must be stored before the helper is listed, because remove_ reads it
                // from the listed helper to call Unadvise.
                helper.m_dwCookie = cookie;
                helper.m_ExpandButtonClickDelegate = handler;
                // Listing the helper keeps a managed reference to it and its cookie so remove_ can
                // find it by delegate.
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Scans helpers in add order and removes only the first whose delegate equals the handler,
        /// so a duplicate registration needs a second remove_ call. Delegate Equals compares target
        /// and method, so a newly built delegate for the same method and target still matches.
        /// Removing a handler that was never added, or calling before any add_, changes nothing.
        /// </summary>
        public void remove_ExpandButtonClick(XtremeCalendarControl._DCalendarCaptionBarEvents_ExpandButtonClickEventHandler handler)
        {
            lock (this)
            {
                // A null list means nothing is connected, so the method returns without touching
                // the connection point.
                if ((m_aEventSinkHelpers != null))
                {
                    // The count is taken before any removal. The loop bound stays valid because
                    // the loop breaks right after its only RemoveAt.
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = ((XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            // Helpers registered for other events have this field null and are
                            // skipped, even though they share the list.
                            if (((helper.m_ExpandButtonClickDelegate != null) 
                                        && helper.m_ExpandButtonClickDelegate.Equals(handler)))
                            {
                                // The helper leaves the list before Unadvise. If Unadvise then
                                // throws, the helper is already gone from the list.
                                m_aEventSinkHelpers.RemoveAt(pos);
                                // Ends this helper's registration by its own cookie; other
                                // helpers, including ones holding an equal delegate, stay advised.
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                // helperCount still holds the count from before RemoveAt, so a
                                // value above 1 means other helpers remain and the connection
                                // point is kept. With helperCount 1, for example a single
                                // ExpandButtonClick handler, the list is now empty and the else
                                // branch releases everything.
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    // Releases the runtime wrapper's reference to the connection
                                    // point. Because the list is shared, this happens only when no
                                    // handler of any of the four events remains.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Nulling both fields returns the provider to its initial
                                    // state; the next add_ for any event goes through Init again.
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps as add_ExpandButtonClick, storing the handler in the helper's
        /// BeforeItemClick field.
        /// </summary>
        public void add_BeforeItemClick(XtremeCalendarControl._DCalendarCaptionBarEvents_BeforeItemClickEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = new XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_BeforeItemClickDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same search and release rules as remove_ExpandButtonClick, matching on the
        /// BeforeItemClick field only.
        /// </summary>
        public void remove_BeforeItemClick(XtremeCalendarControl._DCalendarCaptionBarEvents_BeforeItemClickEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = ((XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_BeforeItemClickDelegate != null) 
                                        && helper.m_BeforeItemClickDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps, storing the handler for the object-argument variant of the
        /// before-click event.
        /// </summary>
        public void add_BeforeItemClickV(XtremeCalendarControl._DCalendarCaptionBarEvents_BeforeItemClickVEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = new XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_BeforeItemClickVDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Matches only helpers whose BeforeItemClickV field equals the handler; a BeforeItemClick
        /// handler with the same target is not touched.
        /// </summary>
        public void remove_BeforeItemClickV(XtremeCalendarControl._DCalendarCaptionBarEvents_BeforeItemClickVEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = ((XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_BeforeItemClickVDelegate != null) 
                                        && helper.m_BeforeItemClickVDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps, for the argument-less ReCreated event.
        /// </summary>
        public void add_ReCreated(XtremeCalendarControl._DCalendarCaptionBarEvents_ReCreatedEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = new XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_ReCreatedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same removal rules; removing the last ReCreated handler releases the connection point
        /// only if no other event's helper is listed.
        /// </summary>
        public void remove_ReCreated(XtremeCalendarControl._DCalendarCaptionBarEvents_ReCreatedEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper helper = ((XtremeCalendarControl._DCalendarCaptionBarEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_ReCreatedDelegate != null) 
                                        && helper.m_ReCreatedDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Casting to IConnectionPointContainer queries the COM object for that interface. An
        /// object lacking it makes the constructor throw InvalidCastException, not the first add_.
        /// </summary>
        public _DCalendarCaptionBarEvents_EventProvider(object container)
        {
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Touches neither the connection point nor the helpers; registrations are ended only
        /// through the remove_ methods.
        /// </summary>
        public void Dispose()
        {
            // Object.Finalize does nothing for this class, and C# cannot call it (CS0245).
            System.GC.SuppressFinalize(this);
        }
    }
    
    /// <summary>
    /// Receives calls from the COM object as an implementation of _DDatePickerEvents. Like the
    /// caption-bar helper, it holds one delegate per event and a cookie, and the provider sets
    /// exactly one delegate per helper.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _DDatePickerEvents_SinkHelper : _DDatePickerEvents
    {
        
        /// <summary>
        /// Set only by add_SelectionChanged; like MonthChanged and ReCreated, this event carries no
        /// arguments.
        /// </summary>
        public _DDatePickerEvents_SelectionChangedEventHandler m_SelectionChangedDelegate;
        
        public _DDatePickerEvents_DayMetricsEventHandler m_DayMetricsDelegate;
        
        public _DDatePickerEvents_MonthChangedEventHandler m_MonthChangedDelegate;
        
        public _DDatePickerEvents_MouseMoveEventHandler m_MouseMoveDelegate;
        
        public _DDatePickerEvents_KeyDownEventHandler m_KeyDownDelegate;
        
        public _DDatePickerEvents_ReCreatedEventHandler m_ReCreatedDelegate;
        
        /// <summary>
        /// Advise cookie for this helper, read back by the date-picker provider's remove_ methods
        /// for Unadvise.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Forwards the argument-less selection event; as with every method here, a helper
        /// registered for another event ignores the call.
        /// </summary>
        public void SelectionChanged()
        {
            if ((m_SelectionChangedDelegate != null))
            {
                m_SelectionChangedDelegate();
            }
        }
        
        /// <summary>
        /// Both arguments are forwarded by value, so unlike KeyDown the handler cannot replace
        /// either one for the caller.
        /// </summary>
        public void DayMetrics(System.DateTime a, XtremeCalendarControl.DatePickerDayMetrics b)
        {
            if ((m_DayMetricsDelegate != null))
            {
                m_DayMetricsDelegate(a, b);
            }
        }
        
        public void MonthChanged()
        {
            if ((m_MonthChangedDelegate != null))
            {
                m_MonthChangedDelegate();
            }
        }
        
        /// <summary>
        /// The four arguments are forwarded unchanged and in the same order.
        /// </summary>
        public void MouseMove(short a, short b, int c, int d)
        {
            if ((m_MouseMoveDelegate != null))
            {
                m_MouseMoveDelegate(a, b, c, d);
            }
        }
        
        /// <summary>
        /// a is passed by reference, so a value the handler assigns to it is returned to the COM
        /// caller; b is forwarded by value.
        /// </summary>
        public void KeyDown(ref short a, short b)
        {
            if ((m_KeyDownDelegate != null))
            {
                m_KeyDownDelegate(ref a, b);
            }
        }
        
        public void ReCreated()
        {
            if ((m_ReCreatedDelegate != null))
            {
                m_ReCreatedDelegate();
            }
        }
        
        /// <summary>
        /// Internal constructor, as for the caption-bar helper: zero cookie and all six delegate
        /// fields explicitly null.
        /// </summary>
        internal _DDatePickerEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_SelectionChangedDelegate = null;
            m_DayMetricsDelegate = null;
            m_MonthChangedDelegate = null;
            m_MouseMoveDelegate = null;
            m_KeyDownDelegate = null;
            m_ReCreatedDelegate = null;
        }
    }
    
    /// <summary>
    /// Uses the same connection-point scheme as the caption-bar provider for the six date-picker
    /// events. All six share one helper list and one connection point, so removing the last helper
    /// of any event releases the connection point.
    /// </summary>
    internal sealed class _DDatePickerEvents_EventProvider : XtremeCalendarControl._DDatePickerEvents_Event, System.IDisposable
    {
        
        /// <summary>
        /// Set once by the constructor; Init queries it whenever the connection point has to be
        /// looked up again.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// One helper per added handler across all six events, in add order; null while no
        /// connection exists.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null until the first add_ and again after the last remove_; add_ methods rely on this to
        /// call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Same lookup as the caption-bar Init, but for the date-picker event interface; it runs
        /// only when m_ConnectionPoint is null, and at that point the list is null too.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tempConnectionPoint = null;
            // IID of the date-picker source interface in System.Guid byte-array order; it must
            // match what the COM object exposes.
            System.Guid eventsGuid = new System.Guid(new byte[] {
                        80,
                        24,
                        222,
                        192,
                        109,
                        137,
                        72,
                        75,
                        171,
                        51,
                        13,
                        222,
                        65,
                        129,
                        90,
                        27});
            m_ConnectionPointContainer.FindConnectionPoint(ref eventsGuid, out tempConnectionPoint);
            m_ConnectionPoint = ((System.Runtime.InteropServices.ComTypes.IConnectionPoint)(tempConnectionPoint));
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Under the lock: acquire the connection point if needed, advise a new helper carrying
        /// this handler, then list it with its cookie.
        /// </summary>
        public void add_SelectionChanged(XtremeCalendarControl._DDatePickerEvents_SelectionChangedEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = new XtremeCalendarControl._DDatePickerEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_SelectionChangedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first helper whose SelectionChanged delegate equals the handler; with no
        /// match, or with a null list, nothing changes.
        /// </summary>
        public void remove_SelectionChanged(XtremeCalendarControl._DDatePickerEvents_SelectionChangedEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = ((XtremeCalendarControl._DDatePickerEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_SelectionChangedDelegate != null) 
                                        && helper.m_SelectionChangedDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                // Count from before RemoveAt: 1 means the list is now empty, so
                                // the connection point is released below.
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Registers a DayMetrics handler the same way; each added handler costs one Advise call on
        /// the connection point.
        /// </summary>
        public void add_DayMetrics(XtremeCalendarControl._DDatePickerEvents_DayMetricsEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = new XtremeCalendarControl._DDatePickerEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_DayMetricsDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same removal rules, matching on the DayMetrics field only.
        /// </summary>
        public void remove_DayMetrics(XtremeCalendarControl._DDatePickerEvents_DayMetricsEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = ((XtremeCalendarControl._DDatePickerEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_DayMetricsDelegate != null) 
                                        && helper.m_DayMetricsDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps for MonthChanged.
        /// </summary>
        public void add_MonthChanged(XtremeCalendarControl._DDatePickerEvents_MonthChangedEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = new XtremeCalendarControl._DDatePickerEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_MonthChangedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same removal rules for MonthChanged; only the first equal delegate is removed per call.
        /// </summary>
        public void remove_MonthChanged(XtremeCalendarControl._DDatePickerEvents_MonthChangedEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = ((XtremeCalendarControl._DDatePickerEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_MonthChangedDelegate != null) 
                                        && helper.m_MonthChangedDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps for MouseMove. A handler added twice is advised twice and runs
        /// twice per event.
        /// </summary>
        public void add_MouseMove(XtremeCalendarControl._DDatePickerEvents_MouseMoveEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = new XtremeCalendarControl._DDatePickerEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_MouseMoveDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same removal rules for MouseMove.
        /// </summary>
        public void remove_MouseMove(XtremeCalendarControl._DDatePickerEvents_MouseMoveEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = ((XtremeCalendarControl._DDatePickerEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_MouseMoveDelegate != null) 
                                        && helper.m_MouseMoveDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps for KeyDown; the helper's KeyDown method passes the handler's
        /// assignment to a back to the control.
        /// </summary>
        public void add_KeyDown(XtremeCalendarControl._DDatePickerEvents_KeyDownEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = new XtremeCalendarControl._DDatePickerEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyDownDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same removal rules for KeyDown.
        /// </summary>
        public void remove_KeyDown(XtremeCalendarControl._DDatePickerEvents_KeyDownEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = ((XtremeCalendarControl._DDatePickerEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_KeyDownDelegate != null) 
                                        && helper.m_KeyDownDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same registration steps for the date picker's ReCreated event, which is separate from
        /// the caption bar's event of the same name.
        /// </summary>
        public void add_ReCreated(XtremeCalendarControl._DDatePickerEvents_ReCreatedEventHandler handler)
        {
            lock (this)
            {
                if ((m_ConnectionPoint == null))
                {
                    Init();
                }
                XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = new XtremeCalendarControl._DDatePickerEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_ReCreatedDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Same removal rules for ReCreated; after the last helper of any event is removed, both
        /// fields return to null.
        /// </summary>
        public void remove_ReCreated(XtremeCalendarControl._DDatePickerEvents_ReCreatedEventHandler handler)
        {
            lock (this)
            {
                if ((m_aEventSinkHelpers != null))
                {
                    int helperCount = m_aEventSinkHelpers.Count;
                    int pos = 0;
                    if ((0 < helperCount))
                    {
                        for (
                        ; (pos < helperCount); 
                        pos = (pos + 1))
                        {
                            XtremeCalendarControl._DDatePickerEvents_SinkHelper helper = ((XtremeCalendarControl._DDatePickerEvents_SinkHelper)(m_aEventSinkHelpers[pos]));
                            if (((helper.m_ReCreatedDelegate != null) 
                                        && helper.m_ReCreatedDelegate.Equals(handler)))
                            {
                                m_aEventSinkHelpers.RemoveAt(pos);
                                m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                                if ((helperCount > 1))
                                {
                                    break;
                                }
                                else
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Casts the wrapped object to IConnectionPointContainer; an object without that interface
        /// makes this cast throw.
        /// </summary>
        public _DDatePickerEvents_EventProvider(object container)
        {
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Leaves the connection point and all helpers as they are; only the remove_ methods
        /// unadvise.
        /// </summary>
        public void Dispose()
        {
            // Object.Finalize does nothing for this class, and C# cannot call it (CS0245).
            System.GC.SuppressFinalize(this);
        }
    }
    
    /// <summary>
    /// Each member is a single bit (1, 2, 4, 16, … up to 2097152), with unused bits in between,
    /// such as 8. A bitwise OR of members therefore gives a value no single member has; for
    /// example, DayViewTimeScale | DayViewCell = 1 | 64 = 65. The type carries no Flags attribute.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("C0DE1850-DD2C-47AB-8F12-9A813A074FAA")]
    public enum CalendarBeforeDrawThemeObject
    {
        
        xtpCalendarBeforeDraw_DayViewTimeScale = 1,
        
        xtpCalendarBeforeDraw_DayViewTimeScaleCaption = 2,
        
        xtpCalendarBeforeDraw_DayViewTimeScaleCell = 4,
        
        xtpCalendarBeforeDraw_DayViewDay = 16,
        
        xtpCalendarBeforeDraw_DayViewDayGroup = 32,
        
        xtpCalendarBeforeDraw_DayViewCell = 64,
        
        xtpCalendarBeforeDraw_DayViewEvent = 128,
        
        xtpCalendarBeforeDraw_AllDayViewEvent = 256,
        
        xtpCalendarBeforeDraw_MonthViewDay = 4096,
        
        xtpCalendarBeforeDraw_MonthViewEvent = 8192,
        
        xtpCalendarBeforeDraw_MonthViewWeekDayHeader = 16384,
        
        xtpCalendarBeforeDraw_MonthViewWeekHeader = 32768,
        
        xtpCalendarBeforeDraw_WeekViewDay = 1048576,
        
        xtpCalendarBeforeDraw_WeekViewEvent = 2097152,
    }
    
    /// <summary>
    /// ComImport class whose members are all extern; the runtime implements them as calls into the
    /// COM object created for this class's GUID. ComSourceInterfaces names
    /// _DCalendarCaptionBarEvents as the source interface whose events the add_ and remove_ members
    /// expose.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(38)))]
    [System.Runtime.InteropServices.ComSourceInterfacesAttribute("XtremeCalendarControl._DCalendarCaptionBarEvents\0\0")]
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("C0DE1850-E602-42FE-941F-FF71A7F0853A")]
    public class CalendarCaptionBarClass : XtremeCalendarControl._DCalendarCaptionBar, XtremeCalendarControl.CalendarCaptionBar, XtremeCalendarControl._DCalendarCaptionBarEvents_Event
    {
        
        /// <summary>
        /// Dispatch ID 50; the calendar argument is marshalled as a COM interface pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute((System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [System.Runtime.InteropServices.DispIdAttribute(((int)(50)))]
        public virtual extern void AttachToCalendar([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] XtremeCalendarControl.CalendarControl Calendar);
        
        [System.Runtime.CompilerServices.MethodImplAttribute((System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [System.Runtime.InteropServices.DispIdAttribute(((int)(51)))]
        public virtual extern void DetachFromCalendar();
        
        /// <summary>
        /// Sets the title of one caption-bar button chosen by iNumber; the title is marshalled as a
        /// BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute((System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [System.Runtime.InteropServices.DispIdAttribute(((int)(54)))]
        public virtual extern void ButtonTitle(int iNumber, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string sTitle);
        
        [System.Runtime.CompilerServices.MethodImplAttribute((System.Runtime.CompilerServices.MethodImplOptions.InternalCall | System.Runtime.CompilerServices.MethodImplOptions.PreserveSig))]
        [System.Runtime.InteropServices.DispIdAttribute(((int)(-552)))]
        public virtual extern void AboutBox();
        /// <summary>
        /// Each property uses the same dispatch ID on the property and on both accessors, so get
        /// and set reach the same COM property.
        /// </summary>
        [DispId(1)]
        public virtual extern bool ShowSwitchViewButtons { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        public virtual extern bool ShowScrollDateButtons { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(3)]
        public virtual extern bool ShowDateLabel { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(4)]
        public virtual extern bool ShowExpandButton { [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// OLE_COLOR values are carried as uint, so a .NET Color has to be converted before it is
        /// assigned here.
        /// </summary>
        [DispId(5)] [ComAliasName("stdole.OLE_COLOR")]
        public virtual extern uint BackgroundColor { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(6)] [ComAliasName("stdole.OLE_COLOR")]
        public virtual extern uint BorderColor { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(7)]
        public virtual extern int BorderWidthLeft { [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(8)]
        public virtual extern int BorderWidthTop { [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(9)]
        public virtual extern int BorderWidthRight { [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(10)]
        public virtual extern int BorderWidthBottom { [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(11)]
        public virtual extern bool ExpandButtonChecked { [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(12)]
        public virtual extern CalendarTheme VisualTheme { [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(13)]
        public virtual extern bool ShowTimelineButton { [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(14)]
        public virtual extern bool ShowMultiColumnsButton { [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(15)]
        public virtual extern bool OneLineCaptionBar { [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Both getter and setter use dispatch ID 49; the getter's return value is marshalled as an
        /// interface pointer.
        /// </summary>
        [DispId(49)]
        public virtual extern CalendarControl Calendar { [DispId(49), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(49), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Getter only, like MinHeight; the COM object supplies the value and this wrapper offers
        /// no setter.
        /// </summary>
        [DispId(52)]
        public virtual extern int MinWidth { [DispId(52), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(53)]
        public virtual extern int MinHeight { [DispId(53), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(10002000)]
        public virtual extern bool ReCreateReparented { [DispId(10002000), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(10002000), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Event accessors are extern too; handlers added here are routed to the caption-bar event
        /// interface named in ComSourceInterfaces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ExpandButtonClick(_DCalendarCaptionBarEvents_ExpandButtonClickEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ExpandButtonClick(_DCalendarCaptionBarEvents_ExpandButtonClickEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_BeforeItemClick(_DCalendarCaptionBarEvents_BeforeItemClickEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_BeforeItemClick(_DCalendarCaptionBarEvents_BeforeItemClickEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_BeforeItemClickV(_DCalendarCaptionBarEvents_BeforeItemClickVEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_BeforeItemClickV(_DCalendarCaptionBarEvents_BeforeItemClickVEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void add_ReCreated(_DCalendarCaptionBarEvents_ReCreatedEventHandler handler);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void remove_ReCreated(_DCalendarCaptionBarEvents_ReCreatedEventHandler handler);
    }
    
    /// <summary>
    /// Unknown is 0, and every other member is a single bit with gaps such as 8 and 128. Values of
    /// this type arrive as the first argument of the BeforeItemClick and BeforeItemClickV events.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("C0DE1850-0202-4D4B-B1A7-2A6C154DADD6")]
    public enum CalendarCaptionBarThemeObject
    {
        
        xtpCalendarCaptionBar_Unknown = 0,
        
        xtpCalendarCaptionBar_ButtonViewDay = 1,
        
        xtpCalendarCaptionBar_ButtonViewWeek = 2,
        
        xtpCalendarCaptionBar_ButtonViewMonth = 4,
        
        xtpCalendarCaptionBar_ShowWorkWeek = 16,
        
        xtpCalendarCaptionBar_ShowFullWeek = 32,
        
        xtpCalendarCaptionBar_ShowTimeline = 64,
        
        xtpCalendarCaptionBar_ScrollPrevDate = 256,
        
        xtpCalendarCaptionBar_ScrollNextDate = 512,
        
        xtpCalendarCaptionBar_DateLabel = 1024,
        
        xtpCalendarCaptionBar_ButtonExpand = 2048,
    }
}
