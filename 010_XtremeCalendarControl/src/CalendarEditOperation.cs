/*
 * Names the edit operations as fixed integers from 0 to 14, used as values shared with the COM
 * side.
 */
namespace XtremeCalendarControl {
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Each member has an explicit value because the number, not the name, crosses the COM
    /// boundary, so renumbering or inserting a member would change which operation a value means.
    /// Zero is xtpCalendarEO_Unknown, so an unassigned field of this type reads as Unknown.
    /// </summary>
    [Guid("C0DE1850-0B74-413A-ADDC-9E8D31104675")]
    public enum CalendarEditOperation {
        xtpCalendarEO_Unknown = 0,
        xtpCalendarEO_DragCopy = 1,
        xtpCalendarEO_DragMove = 2,
        xtpCalendarEO_DragResizeBegin = 3,
        xtpCalendarEO_DragResizeEnd = 4,
        xtpCalendarEO_EditSubject_ByF2 = 5,
        xtpCalendarEO_EditSubject_ByMouseClick = 6,
        xtpCalendarEO_EditSubject_ByTab = 7,
        xtpCalendarEO_EditSubject_AfterEventResize = 8,
        xtpCalendarEO_Cut = 9,
        xtpCalendarEO_Copy = 10,
        xtpCalendarEO_Paste = 11,
        xtpCalendarEO_DeleteSelectedEvents = 12,
        xtpCalendarEO_DeleteEvent = 13,
        xtpCalendarEO_InPlaceCreateEvent = 14
    }
}
