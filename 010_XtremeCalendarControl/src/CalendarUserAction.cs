/*
 * Describes one user interaction on the calendar as five settable dispatch properties: the action
 * kind, the view group, the day, and the expand and scroll button values. Each accessor is
 * dispatched by DispId, with no managed logic.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("C0DE1850-6103-4759-955D-8E837550A5E1"), TypeLibType(0x1000), InterfaceType((short) 2)]
    public interface CalendarUserAction
    {
        [DispId(5)]
        CalendarViewGroup ViewGroup { [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] set; }

        /// <summary>
        /// The action is held as an XTPCalendarUserAction enum value, which crosses the COM
        /// boundary as its underlying integer.
        /// </summary>
        [DispId(1)]
        XTPCalendarUserAction Action { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] set; }

        [DispId(4)]
        XTPCalendarScrollDayButton ScrollDayButton { [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] set; }

        [DispId(3)]
        CalendarViewDay ViewDay { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] set; }

        [DispId(2)]
        XTPCalendarExpandDayButton ExpandDayButton { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] set; }
    }
}
