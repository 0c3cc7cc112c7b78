/*
 * Each class wraps the arguments of one calendar control event, and its constructor assigns every
 * parameter to the field of the same name in declaration order. There are no checks, defaults or
 * conversions, so a null or out-of-range argument is stored exactly as given. Several events
 * appear twice: one class has bool or int fields, and a V class has the result, cancel, disable,
 * id or key-code field typed object instead. Every field is public and writable, so any code
 * holding an instance can read or replace an argument after construction.
 */
using System;

namespace AxXtremeCalendarControl {
    using XtremeCalendarControl;

    // The argument holders of the calendar control's events (see DCalendarControlEvents.cs): each keeps
    // the event's arguments as public fields, as the caption bar's and date picker's holders do.

    public class _DCalendarControlEvents_BeforeDrawDayViewCellEvent {
        /// <summary>
        /// The single argument; a null cellParams is kept as null.
        /// </summary>
        public CalendarDayViewCellParams cellParams;

        public _DCalendarControlEvents_BeforeDrawDayViewCellEvent(CalendarDayViewCellParams cellParams) {
            this.cellParams = cellParams;
        }
    }

    /// <summary>
    /// drawParams is typed object, so this class fixes nothing about what it holds, and a reader
    /// must check its type before casting it.
    /// </summary>
    public class _DCalendarControlEvents_BeforeDrawThemeObjectEvent {
        public CalendarBeforeDrawThemeObject eObjType;
        public object drawParams;

        public _DCalendarControlEvents_BeforeDrawThemeObjectEvent(CalendarBeforeDrawThemeObject eObjType, object drawParams) {
            this.eObjType = eObjType;
            this.drawParams = drawParams;
        }
    }

    /// <summary>
    /// bCancelOperation is passed in and stored like the other argument; as a writable field, a
    /// handler can set it to true or false afterwards.
    /// </summary>
    public class _DCalendarControlEvents_BeforeEditOperationEvent {
        public CalendarEditOperationParameters opParams;
        public bool bCancelOperation;

        public _DCalendarControlEvents_BeforeEditOperationEvent(CalendarEditOperationParameters opParams, bool bCancelOperation) {
            this.opParams = opParams;
            this.bCancelOperation = bCancelOperation;
        }
    }

    /// <summary>
    /// Same arguments as _DCalendarControlEvents_BeforeEditOperationEvent, except the cancel value
    /// is an object that can hold any value, including null, so a reader must check its type before
    /// casting.
    /// </summary>
    public class _DCalendarControlEvents_BeforeEditOperationVEvent {
        public CalendarEditOperationParameters opParams;
        public object cancelOperation;

        public _DCalendarControlEvents_BeforeEditOperationVEvent(CalendarEditOperationParameters opParams, object cancelOperation) {
            this.opParams = opParams;
            this.cancelOperation = cancelOperation;
        }
    }

    /// <summary>
    /// Holds only a position, x then y, as ints in the constructor's argument order.
    /// </summary>
    public class _DCalendarControlEvents_ContextMenuEvent {
        public int x;
        public int y;

        public _DCalendarControlEvents_ContextMenuEvent(int x, int y) {
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// Carries the event together with an int newEventID and a bool bResult, both writable so a
    /// handler can fill them in.
    /// </summary>
    public class _DCalendarControlEvents_DoCreateEventEvent {
        public CalendarEvent pEvent;
        public int newEventID;
        public bool bResult;

        public _DCalendarControlEvents_DoCreateEventEvent(CalendarEvent pEvent, int newEventID, bool bResult) {
            this.pEvent = pEvent;
            this.newEventID = newEventID;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoCreateEventEvent: newEventID and bResult are objects, so a value stored there is
    /// boxed and must be unboxed to its exact type, e.g. (int)newEventID throws
    /// InvalidCastException if it holds a boxed long.
    /// </summary>
    public class _DCalendarControlEvents_DoCreateEventVEvent {
        public CalendarEvent pEvent;
        public object newEventID;
        public object bResult;

        public _DCalendarControlEvents_DoCreateEventVEvent(CalendarEvent pEvent, object newEventID, object bResult) {
            this.pEvent = pEvent;
            this.newEventID = newEventID;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// Like DoCreateEventEvent but for a CalendarRecurrencePattern, with newPatternID and bResult
    /// in place of the event id and result.
    /// </summary>
    public class _DCalendarControlEvents_DoCreateRPatternEvent {
        public CalendarRecurrencePattern pPattern;
        public int newPatternID;
        public bool bResult;

        public _DCalendarControlEvents_DoCreateRPatternEvent(CalendarRecurrencePattern pPattern, int newPatternID, bool bResult) {
            this.pPattern = pPattern;
            this.newPatternID = newPatternID;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoCreateRPatternEvent; newPatternID and bResult are object and carry no type
    /// guarantee.
    /// </summary>
    public class _DCalendarControlEvents_DoCreateRPatternVEvent {
        public CalendarRecurrencePattern pPattern;
        public object newPatternID;
        public object bResult;

        public _DCalendarControlEvents_DoCreateRPatternVEvent(CalendarRecurrencePattern pPattern, object newPatternID, object bResult) {
            this.pPattern = pPattern;
            this.newPatternID = newPatternID;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// Holds only pEvent and bResult, with no separate id field.
    /// </summary>
    public class _DCalendarControlEvents_DoDeleteEventEvent {
        public CalendarEvent pEvent;
        public bool bResult;

        public _DCalendarControlEvents_DoDeleteEventEvent(CalendarEvent pEvent, bool bResult) {
            this.pEvent = pEvent;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoDeleteEventEvent with bResult typed object.
    /// </summary>
    public class _DCalendarControlEvents_DoDeleteEventVEvent {
        public CalendarEvent pEvent;
        public object bResult;

        public _DCalendarControlEvents_DoDeleteEventVEvent(CalendarEvent pEvent, object bResult) {
            this.pEvent = pEvent;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// The pattern counterpart of DoDeleteEventEvent: a CalendarRecurrencePattern and a bool
    /// result.
    /// </summary>
    public class _DCalendarControlEvents_DoDeleteRPatternEvent {
        public CalendarRecurrencePattern pPattern;
        public bool bResult;

        public _DCalendarControlEvents_DoDeleteRPatternEvent(CalendarRecurrencePattern pPattern, bool bResult) {
            this.pPattern = pPattern;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoDeleteRPatternEvent with bResult typed object.
    /// </summary>
    public class _DCalendarControlEvents_DoDeleteRPatternVEvent {
        public CalendarRecurrencePattern pPattern;
        public object bResult;

        public _DCalendarControlEvents_DoDeleteRPatternVEvent(CalendarRecurrencePattern pPattern, object bResult) {
            this.pPattern = pPattern;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// A single CalendarEvents collection, with no date range or filter stored beside it.
    /// </summary>
    public class _DCalendarControlEvents_DoGetAllEventsRawEvent {
        public CalendarEvents events;

        public _DCalendarControlEvents_DoGetAllEventsRawEvent(CalendarEvents events) {
            this.events = events;
        }
    }

    /// <summary>
    /// dtFrom and periodMinutes are stored unchecked, so a zero or negative periodMinutes is kept
    /// exactly as given.
    /// </summary>
    public class _DCalendarControlEvents_DoGetUpcomingEventsEvent {
        public DateTime dtFrom;
        public int periodMinutes;
        public CalendarEvents events;

        public _DCalendarControlEvents_DoGetUpcomingEventsEvent(DateTime dtFrom, int periodMinutes, CalendarEvents events) {
            this.dtFrom = dtFrom;
            this.periodMinutes = periodMinutes;
            this.events = events;
        }
    }

    /// <summary>
    /// Keyed by an int eventID, with pEvent and bResult beside it; unlike DoDeleteEventEvent, the
    /// id has its own field.
    /// </summary>
    public class _DCalendarControlEvents_DoReadEventEvent {
        public int eventID;
        public CalendarEvent pEvent;
        public bool bResult;

        public _DCalendarControlEvents_DoReadEventEvent(int eventID, CalendarEvent pEvent, bool bResult) {
            this.eventID = eventID;
            this.pEvent = pEvent;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoReadEventEvent: eventID stays int, and only bResult becomes object.
    /// </summary>
    public class _DCalendarControlEvents_DoReadEventVEvent {
        public int eventID;
        public CalendarEvent pEvent;
        public object bResult;

        public _DCalendarControlEvents_DoReadEventVEvent(int eventID, CalendarEvent pEvent, object bResult) {
            this.eventID = eventID;
            this.pEvent = pEvent;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// The pattern counterpart of DoReadEventEvent: an int patternID, the pattern and a bool
    /// result.
    /// </summary>
    public class _DCalendarControlEvents_DoReadRPatternEvent {
        public int patternID;
        public CalendarRecurrencePattern pPattern;
        public bool bResult;

        public _DCalendarControlEvents_DoReadRPatternEvent(int patternID, CalendarRecurrencePattern pPattern, bool bResult) {
            this.patternID = patternID;
            this.pPattern = pPattern;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoReadRPatternEvent; patternID stays int, and only bResult becomes object.
    /// </summary>
    public class _DCalendarControlEvents_DoReadRPatternVEvent {
        public int patternID;
        public CalendarRecurrencePattern pPattern;
        public object bResult;

        public _DCalendarControlEvents_DoReadRPatternVEvent(int patternID, CalendarRecurrencePattern pPattern, object bResult) {
            this.patternID = patternID;
            this.pPattern = pPattern;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// dtDay keeps any time-of-day part it was given, since nothing here truncates it to a date.
    /// </summary>
    public class _DCalendarControlEvents_DoRetrieveDayEventsEvent {
        public DateTime dtDay;
        public CalendarEvents events;

        public _DCalendarControlEvents_DoRetrieveDayEventsEvent(DateTime dtDay, CalendarEvents events) {
            this.dtDay = dtDay;
            this.events = events;
        }
    }

    /// <summary>
    /// An event and a bool result; like the delete holder, it has no separate id field.
    /// </summary>
    public class _DCalendarControlEvents_DoUpdateEventEvent {
        public CalendarEvent pEvent;
        public bool bResult;

        public _DCalendarControlEvents_DoUpdateEventEvent(CalendarEvent pEvent, bool bResult) {
            this.pEvent = pEvent;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoUpdateEventEvent with bResult typed object.
    /// </summary>
    public class _DCalendarControlEvents_DoUpdateEventVEvent {
        public CalendarEvent pEvent;
        public object bResult;

        public _DCalendarControlEvents_DoUpdateEventVEvent(CalendarEvent pEvent, object bResult) {
            this.pEvent = pEvent;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// The pattern counterpart of DoUpdateEventEvent.
    /// </summary>
    public class _DCalendarControlEvents_DoUpdateRPatternEvent {
        public CalendarRecurrencePattern pPattern;
        public bool bResult;

        public _DCalendarControlEvents_DoUpdateRPatternEvent(CalendarRecurrencePattern pPattern, bool bResult) {
            this.pPattern = pPattern;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// V form of DoUpdateRPatternEvent with bResult typed object.
    /// </summary>
    public class _DCalendarControlEvents_DoUpdateRPatternVEvent {
        public CalendarRecurrencePattern pPattern;
        public object bResult;

        public _DCalendarControlEvents_DoUpdateRPatternVEvent(CalendarRecurrencePattern pPattern, object bResult) {
            this.pPattern = pPattern;
            this.bResult = bResult;
        }
    }

    /// <summary>
    /// The Added, Changed and Deleted notifications each come as an id form holding an int and an
    /// Ex form holding the CalendarEvent itself.
    /// </summary>
    public class _DCalendarControlEvents_EventAddedEvent {
        public int eventID;

        public _DCalendarControlEvents_EventAddedEvent(int eventID) {
            this.eventID = eventID;
        }
    }

    public class _DCalendarControlEvents_EventAddedExEvent {
        public CalendarEvent pEvent;

        public _DCalendarControlEvents_EventAddedExEvent(CalendarEvent pEvent) {
            this.pEvent = pEvent;
        }
    }

    /// <summary>
    /// Id form of the change notification; EventChangedExEvent holds the event instead.
    /// </summary>
    public class _DCalendarControlEvents_EventChangedEvent {
        public int eventID;

        public _DCalendarControlEvents_EventChangedEvent(int eventID) {
            this.eventID = eventID;
        }
    }

    public class _DCalendarControlEvents_EventChangedExEvent {
        public CalendarEvent pEvent;

        public _DCalendarControlEvents_EventChangedExEvent(CalendarEvent pEvent) {
            this.pEvent = pEvent;
        }
    }

    /// <summary>
    /// Id form of the delete notification; EventDeletedExEvent holds the event instead.
    /// </summary>
    public class _DCalendarControlEvents_EventDeletedEvent {
        public int eventID;

        public _DCalendarControlEvents_EventDeletedEvent(int eventID) {
            this.eventID = eventID;
        }
    }

    public class _DCalendarControlEvents_EventDeletedExEvent {
        public CalendarEvent pEvent;

        public _DCalendarControlEvents_EventDeletedExEvent(CalendarEvent pEvent) {
            this.pEvent = pEvent;
        }
    }

    /// <summary>
    /// Wraps one CalendarGetItemTextParams and nothing else.
    /// </summary>
    public class _DCalendarControlEvents_GetItemTextEvent {
        public CalendarGetItemTextParams itemParams;

        public _DCalendarControlEvents_GetItemTextEvent(CalendarGetItemTextParams itemParams) {
            this.itemParams = itemParams;
        }
    }

    /// <summary>
    /// bDisableOperation is a separate bool beside opParams, stored as given and left writable.
    /// </summary>
    public class _DCalendarControlEvents_IsEditOperationDisabledEvent {
        public CalendarEditOperationParameters opParams;
        public bool bDisableOperation;

        public _DCalendarControlEvents_IsEditOperationDisabledEvent(CalendarEditOperationParameters opParams, bool bDisableOperation) {
            this.opParams = opParams;
            this.bDisableOperation = bDisableOperation;
        }
    }

    /// <summary>
    /// V form of IsEditOperationDisabledEvent with disableOperation typed object.
    /// </summary>
    public class _DCalendarControlEvents_IsEditOperationDisabledVEvent {
        public CalendarEditOperationParameters opParams;
        public object disableOperation;

        public _DCalendarControlEvents_IsEditOperationDisabledVEvent(CalendarEditOperationParameters opParams, object disableOperation) {
            this.opParams = opParams;
            this.disableOperation = disableOperation;
        }
    }

    /// <summary>
    /// keyCode and shift are both short, so they hold only values from -32768 to 32767.
    /// </summary>
    public class _DCalendarControlEvents_KeyDownEvent {
        public short keyCode;
        public short shift;

        public _DCalendarControlEvents_KeyDownEvent(short keyCode, short shift) {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    /// <summary>
    /// V form in which only keyCode becomes object; shift stays short.
    /// </summary>
    public class _DCalendarControlEvents_KeyDownVEvent {
        public object keyCode;
        public short shift;

        public _DCalendarControlEvents_KeyDownVEvent(object keyCode, short shift) {
            this.keyCode = keyCode;
            this.shift = shift;
        }
    }

    /// <summary>
    /// The constructor takes button, shift, x, y in that order, so swapping x and y at a call site
    /// still compiles.
    /// </summary>
    public class _DCalendarControlEvents_MouseDownEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public _DCalendarControlEvents_MouseDownEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// Field for field the same as MouseDownEvent, but a separate type, so one cannot be passed
    /// where the other is expected.
    /// </summary>
    public class _DCalendarControlEvents_MouseMoveEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public _DCalendarControlEvents_MouseMoveEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// Same four fields as MouseDownEvent and MouseMoveEvent, again as its own type.
    /// </summary>
    public class _DCalendarControlEvents_MouseUpEvent {
        public short button;
        public short shift;
        public int x;
        public int y;

        public _DCalendarControlEvents_MouseUpEvent(short button, short shift, int x, int y) {
            this.button = button;
            this.shift = shift;
            this.x = x;
            this.y = y;
        }
    }

    /// <summary>
    /// Pairs a CalendarRemindersAction with one CalendarReminder.
    /// </summary>
    public class _DCalendarControlEvents_OnRemindersEvent {
        public CalendarRemindersAction action;
        public CalendarReminder reminder;

        public _DCalendarControlEvents_OnRemindersEvent(CalendarRemindersAction action, CalendarReminder reminder) {
            this.action = action;
            this.reminder = reminder;
        }
    }

    /// <summary>
    /// bCancel is a bool stored as given and left writable.
    /// </summary>
    public class _DCalendarControlEvents_OnUserActionEvent {
        public CalendarUserAction userAction;
        public bool bCancel;

        public _DCalendarControlEvents_OnUserActionEvent(CalendarUserAction userAction, bool bCancel) {
            this.userAction = userAction;
            this.bCancel = bCancel;
        }
    }

    /// <summary>
    /// viewType is a plain int, not an enum, so any int value is accepted.
    /// </summary>
    public class _DCalendarControlEvents_OptionsChangedEvent {
        public int viewType;

        public _DCalendarControlEvents_OptionsChangedEvent(int viewType) {
            this.viewType = viewType;
        }
    }

    /// <summary>
    /// PatternAdded, PatternChanged and PatternDeleted each hold only the int patternID; unlike the
    /// event notifications, none has an Ex class holding the pattern itself.
    /// </summary>
    public class _DCalendarControlEvents_PatternAddedEvent {
        public int patternID;

        public _DCalendarControlEvents_PatternAddedEvent(int patternID) {
            this.patternID = patternID;
        }
    }

    public class _DCalendarControlEvents_PatternChangedEvent {
        public int patternID;

        public _DCalendarControlEvents_PatternChangedEvent(int patternID) {
            this.patternID = patternID;
        }
    }

    public class _DCalendarControlEvents_PatternDeletedEvent {
        public int patternID;

        public _DCalendarControlEvents_PatternDeletedEvent(int patternID) {
            this.patternID = patternID;
        }
    }

    /// <summary>
    /// Holds one CalendarViewDay.
    /// </summary>
    public class _DCalendarControlEvents_PrePopulateDayEvent {
        public CalendarViewDay viewDay;

        public _DCalendarControlEvents_PrePopulateDayEvent(CalendarViewDay viewDay) {
            this.viewDay = viewDay;
        }
    }

    /// <summary>
    /// viewGroup and events are held side by side, each stored as given.
    /// </summary>
    public class _DCalendarControlEvents_PrePopulateEvent {
        public CalendarViewGroup viewGroup;
        public CalendarEvents events;

        public _DCalendarControlEvents_PrePopulateEvent(CalendarViewGroup viewGroup, CalendarEvents events) {
            this.viewGroup = viewGroup;
            this.events = events;
        }
    }

    /// <summary>
    /// selType is a CalendarSelectionChanged value stored as given.
    /// </summary>
    public class _DCalendarControlEvents_SelectionChangedEvent {
        public CalendarSelectionChanged selType;

        public _DCalendarControlEvents_SelectionChangedEvent(CalendarSelectionChanged selType) {
            this.selType = selType;
        }
    }
}
