/*
 * Declares handler delegate types for calendar control events. Each takes a sender and one event
 * object whose type matches the delegate's name. Nothing here raises, stores or subscribes them.
 * Callers attach methods with matching parameters, and the code that fires the events creates the
 * argument objects.
 */
namespace AxXtremeCalendarControl {
    /// <summary>
    /// Any method taking (object, this event type) converts to this delegate. Because reference
    /// parameters are contravariant in method group conversion, a method taking (object, object)
    /// also binds.
    /// </summary>
    public delegate void _DCalendarControlEvents_BeforeDrawDayViewCellEventHandler(object sender, _DCalendarControlEvents_BeforeDrawDayViewCellEvent e);

    public delegate void _DCalendarControlEvents_BeforeDrawThemeObjectEventHandler(object sender, _DCalendarControlEvents_BeforeDrawThemeObjectEvent e);

    /// <summary>
    /// This delegate and the V variant below have the same shape but are distinct types. An
    /// instance of one can't be assigned to the other without wrapping it in a new delegate.
    /// </summary>
    public delegate void _DCalendarControlEvents_BeforeEditOperationEventHandler(object sender, _DCalendarControlEvents_BeforeEditOperationEvent e);

    public delegate void _DCalendarControlEvents_BeforeEditOperationVEventHandler(object sender, _DCalendarControlEvents_BeforeEditOperationVEvent e);

    public delegate void _DCalendarControlEvents_ContextMenuEventHandler(object sender, _DCalendarControlEvents_ContextMenuEvent e);

    /// <summary>
    /// Create, delete, read and update each come as a plain delegate and a V delegate. A subscriber
    /// that needs both argument types must attach two separate handlers.
    /// </summary>
    public delegate void _DCalendarControlEvents_DoCreateEventEventHandler(object sender, _DCalendarControlEvents_DoCreateEventEvent e);

    public delegate void _DCalendarControlEvents_DoCreateEventVEventHandler(object sender, _DCalendarControlEvents_DoCreateEventVEvent e);

    public delegate void _DCalendarControlEvents_DoCreateRPatternEventHandler(object sender, _DCalendarControlEvents_DoCreateRPatternEvent e);

    public delegate void _DCalendarControlEvents_DoCreateRPatternVEventHandler(object sender, _DCalendarControlEvents_DoCreateRPatternVEvent e);

    public delegate void _DCalendarControlEvents_DoDeleteEventEventHandler(object sender, _DCalendarControlEvents_DoDeleteEventEvent e);

    public delegate void _DCalendarControlEvents_DoDeleteEventVEventHandler(object sender, _DCalendarControlEvents_DoDeleteEventVEvent e);

    public delegate void _DCalendarControlEvents_DoDeleteRPatternEventHandler(object sender, _DCalendarControlEvents_DoDeleteRPatternEvent e);

    public delegate void _DCalendarControlEvents_DoDeleteRPatternVEventHandler(object sender, _DCalendarControlEvents_DoDeleteRPatternVEvent e);

    /// <summary>
    /// Takes only a plain argument type. No V counterpart is declared here.
    /// </summary>
    public delegate void _DCalendarControlEvents_DoGetAllEventsRawEventHandler(object sender, _DCalendarControlEvents_DoGetAllEventsRawEvent e);

    public delegate void _DCalendarControlEvents_DoGetUpcomingEventsEventHandler(object sender, _DCalendarControlEvents_DoGetUpcomingEventsEvent e);

    public delegate void _DCalendarControlEvents_DoReadEventEventHandler(object sender, _DCalendarControlEvents_DoReadEventEvent e);

    public delegate void _DCalendarControlEvents_DoReadEventVEventHandler(object sender, _DCalendarControlEvents_DoReadEventVEvent e);

    public delegate void _DCalendarControlEvents_DoReadRPatternEventHandler(object sender, _DCalendarControlEvents_DoReadRPatternEvent e);

    public delegate void _DCalendarControlEvents_DoReadRPatternVEventHandler(object sender, _DCalendarControlEvents_DoReadRPatternVEvent e);

    public delegate void _DCalendarControlEvents_DoRetrieveDayEventsEventHandler(object sender, _DCalendarControlEvents_DoRetrieveDayEventsEvent e);

    public delegate void _DCalendarControlEvents_DoUpdateEventEventHandler(object sender, _DCalendarControlEvents_DoUpdateEventEvent e);

    public delegate void _DCalendarControlEvents_DoUpdateEventVEventHandler(object sender, _DCalendarControlEvents_DoUpdateEventVEvent e);

    public delegate void _DCalendarControlEvents_DoUpdateRPatternEventHandler(object sender, _DCalendarControlEvents_DoUpdateRPatternEvent e);

    public delegate void _DCalendarControlEvents_DoUpdateRPatternVEventHandler(object sender, _DCalendarControlEvents_DoUpdateRPatternVEvent e);

    /// <summary>
    /// The Added, Changed and Deleted delegates each pair with an Ex delegate. As with the V pairs,
    /// a method written for one argument type won't convert to its partner.
    /// </summary>
    public delegate void _DCalendarControlEvents_EventAddedEventHandler(object sender, _DCalendarControlEvents_EventAddedEvent e);

    public delegate void _DCalendarControlEvents_EventAddedExEventHandler(object sender, _DCalendarControlEvents_EventAddedExEvent e);

    public delegate void _DCalendarControlEvents_EventChangedEventHandler(object sender, _DCalendarControlEvents_EventChangedEvent e);

    public delegate void _DCalendarControlEvents_EventChangedExEventHandler(object sender, _DCalendarControlEvents_EventChangedExEvent e);

    public delegate void _DCalendarControlEvents_EventDeletedEventHandler(object sender, _DCalendarControlEvents_EventDeletedEvent e);

    public delegate void _DCalendarControlEvents_EventDeletedExEventHandler(object sender, _DCalendarControlEvents_EventDeletedExEvent e);

    public delegate void _DCalendarControlEvents_GetItemTextEventHandler(object sender, _DCalendarControlEvents_GetItemTextEvent e);

    /// <summary>
    /// The plain and V forms again take different argument classes, so one handler method can't
    /// serve both unless it takes object.
    /// </summary>
    public delegate void _DCalendarControlEvents_IsEditOperationDisabledEventHandler(object sender, _DCalendarControlEvents_IsEditOperationDisabledEvent e);

    public delegate void _DCalendarControlEvents_IsEditOperationDisabledVEventHandler(object sender, _DCalendarControlEvents_IsEditOperationDisabledVEvent e);

    /// <summary>
    /// Combined delegates of these types run their handlers in the order they were added. If one
    /// handler throws, the handlers after it don't run.
    /// </summary>
    public delegate void _DCalendarControlEvents_KeyDownEventHandler(object sender, _DCalendarControlEvents_KeyDownEvent e);

    public delegate void _DCalendarControlEvents_KeyDownVEventHandler(object sender, _DCalendarControlEvents_KeyDownVEvent e);

    /// <summary>
    /// The mouse down, move and up delegates each take their own argument class rather than a
    /// shared one.
    /// </summary>
    public delegate void _DCalendarControlEvents_MouseDownEventHandler(object sender, _DCalendarControlEvents_MouseDownEvent e);

    public delegate void _DCalendarControlEvents_MouseMoveEventHandler(object sender, _DCalendarControlEvents_MouseMoveEvent e);

    public delegate void _DCalendarControlEvents_MouseUpEventHandler(object sender, _DCalendarControlEvents_MouseUpEvent e);

    public delegate void _DCalendarControlEvents_OnRemindersEventHandler(object sender, _DCalendarControlEvents_OnRemindersEvent e);

    public delegate void _DCalendarControlEvents_OnUserActionEventHandler(object sender, _DCalendarControlEvents_OnUserActionEvent e);

    public delegate void _DCalendarControlEvents_OptionsChangedEventHandler(object sender, _DCalendarControlEvents_OptionsChangedEvent e);

    /// <summary>
    /// The Added, Changed and Deleted delegates for patterns have no Ex variants, unlike the event
    /// delegates above.
    /// </summary>
    public delegate void _DCalendarControlEvents_PatternAddedEventHandler(object sender, _DCalendarControlEvents_PatternAddedEvent e);

    public delegate void _DCalendarControlEvents_PatternChangedEventHandler(object sender, _DCalendarControlEvents_PatternChangedEvent e);

    public delegate void _DCalendarControlEvents_PatternDeletedEventHandler(object sender, _DCalendarControlEvents_PatternDeletedEvent e);

    public delegate void _DCalendarControlEvents_PrePopulateDayEventHandler(object sender, _DCalendarControlEvents_PrePopulateDayEvent e);

    public delegate void _DCalendarControlEvents_PrePopulateEventHandler(object sender, _DCalendarControlEvents_PrePopulateEvent e);

    /// <summary>
    /// The selection change handler also gets its own argument class instead of plain EventArgs.
    /// </summary>
    public delegate void _DCalendarControlEvents_SelectionChangedEventHandler(object sender, _DCalendarControlEvents_SelectionChangedEvent e);
}
